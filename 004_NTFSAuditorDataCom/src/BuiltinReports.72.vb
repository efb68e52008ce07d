Imports System.Data.SqlClient
Imports System.DirectoryServices
Imports NTFSSecurityManagementSuiteCommon
Imports SqlDataAccess


Partial Public Class BuiltinReports

#Region "Private Variables"

#End Region

#Region "Public Methods"

#Region "Get Account Memberships Collection/Storing Functions"

    ''' <summary>
    ''' Records every account reachable from one group for one share folder, following subgroups and
    ''' primary-group members. TraversedGroupList must not be Nothing and must be shared by all
    ''' calls of one traversal; start with an empty list. Errors are logged, not thrown.
    ''' </summary>
    Public Sub GetMembershipForGroupFromDCForNestedGroupsInVulnerabilities(ByVal strGrouppath As String, ByVal strServerName As String, ByVal ShareName As String, ByVal ShareFolderName As String, ByVal ShareFolderPath As String, _
                                                                        ByVal Permissions As String, ByVal Inherited As String, ByVal ApplyTo As String, ByVal AccessType As String, ByVal TraversalOrder As String, ByVal TraversedGroupList As List(Of String), ByVal StrDomainName As String, Optional ByVal fromGroup As Boolean = False)
        Dim objADGroup As New DirectoryEntry
        Dim objmember As New DirectoryEntry
        Dim member As Object = Nothing
        Dim objmember1 As Object = Nothing
        Dim objMembersGroup As Object = Nothing
        Dim Property1() As String = {"samaccountname", "member"}
        Dim objSearcher As DirectorySearcher
        Dim objProperty As Object
        Dim ObjSearchResult As System.DirectoryServices.SearchResult
        Dim acctObjstatus As NTFSSecurityManagementSuiteCommon.AccountObjectStatus = Nothing
        Dim ObjPDC As Object = Nothing
        Dim OjectStatus As String = String.Empty
        Dim StrConvPath As String = String.Empty
        Dim ErrDescription As String = String.Empty
        Dim Grouppath As String = String.Empty
        Dim strerr As String = String.Empty
        Dim traversalDetails As String = String.Empty
        Dim account_Type As String = String.Empty
        Dim PrimaryAccountType As String = String.Empty
        Dim isNestedGroup As Boolean = False
        Dim Failureflag As Boolean = False
        Dim alreadyInserted As Boolean = False
        Dim TraversedGroupDNCollection As List(Of String) = New List(Of String)
        Dim ParentGroupPath As String = String.Empty
        Dim ForeignDomainName As String = String.Empty
        Dim PrimaryGroupName As String = String.Empty
        Dim lngPrimaryGroupToken As Integer = 0
        Dim PrimaryGroupRID As Integer = 0
        Dim tmpDomainSid As System.Security.Principal.SecurityIdentifier = Nothing
        Dim strSid As System.Security.Principal.SecurityIdentifier = Nothing
        Dim SharefolderPathType As String = String.Empty
        Try
            ' A non-empty CancelTextBox text sets mblnStopRequested and returns at once. Every further call returns
            ' the same way while the text stays non-empty, and
            ' EnumerateEntireDirectoryForVulnerabilities stops on mblnStopRequested as well.
            If Not CancelTextBox Is Nothing AndAlso Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then
                mblnStopRequested = True
                Exit Sub
            End If

            GetInitialPath(ShareFolderPath, SharefolderPathType)
            ' Work continues only when mobjDomainConnectionManager is set, IsInteractive is not "N", or mblnHasRights is True.
            ' Otherwise the lack of access is logged and nothing is stored.
            If Not mobjDomainConnectionManager Is Nothing OrElse IsInteractive <> "N" Then
            ElseIf mblnHasRights Then
            Else
                WriteToLog(5, "Unable to access domain controller with current credentials", "Built-in Reports", "GetMembershipForGroupFromDCForNestedGroupsInVulnerabilities")
                Exit Try
            End If
            ' mblnStopRequested is a field that nothing in this method clears, so once it is set, every later
            ' call stops here.
            If mblnStopRequested Then
                Exit Try
            End If
            ' Recursive calls pass a DirectoryEntry path with fromGroup = True, so only the
            ' top-level path goes through GetTargetPath.
            If Not fromGroup Then
                GetUserADsPath(strGrouppath, Grouppath)
            Else
                Grouppath = strGrouppath
            End If
            ' An empty resolved path ends the call without recording anything.
            If String.IsNullOrEmpty(Grouppath) Then
                Exit Try
            End If
            ' TraversedGroupList is one list object shared by the whole recursion, and no entry is
            ' ever removed. A group reached a second time through any branch, not only through a
            ' cycle, is not expanded again.
            If Not TraversedGroupList.Contains(Grouppath) Then
                'If path not already part of the group nesting then add.
                TraversedGroupList.Add(Grouppath)
            Else
                If Not String.IsNullOrEmpty(TraversalOrder) Then
                    TraversalOrder = TraversalOrder + " ->" + objmember.Name
                Else
                    TraversalOrder = TraversalOrder + objmember.Name
                End If
                WriteToLog(0, "Looping detected from path:" + TraversalOrder, "Built-in Reports", "GetMembershipForGroupFromDCForNestedGroupsInVulnerabilities")
                Exit Try
            End If
            GetGroupTokenFrompath(Grouppath, lngPrimaryGroupToken)

            ' Groups with one of the listed tokens are handled by a directory-wide primaryGroupID
            ' search instead of reading member. A token of 2 matches neither branch, so such a
            ' group is neither expanded nor searched.
            If lngPrimaryGroupToken <> 2 And (lngPrimaryGroupToken <> 517 And lngPrimaryGroupToken <> 515 And lngPrimaryGroupToken <> 516 And lngPrimaryGroupToken <> 514 And lngPrimaryGroupToken <> 513 And lngPrimaryGroupToken <> 518) Then
                ShowDetailedProgressTrack(mstrRootFolder, Grouppath, String.Empty, True, False)
                If mblnHasRights Then
                    ' With mblnHasRights True the current credentials are used. Otherwise mstrDomainUserName and
                    ' mstrDomainPassword are passed as user name and password, and every bind below follows
                    ' the same rule.
                    objADGroup = New DirectoryEntry(Grouppath)
                Else
                    objADGroup = New DirectoryEntry(Grouppath, mstrDomainUserName, mstrDomainPassword)
                End If
                ' Non-group members are stored in this first pass, before the second loop appends
                ' subgroup names to TraversalOrder. Each record therefore carries the chain that
                ' led to this group.
                For Each member In objADGroup.Properties("member")
                    If mblnHasRights Then
                        objmember = New System.DirectoryServices.DirectoryEntry("LDAP://" & AssignedDomainController & "/" & member.ToString)
                    Else
                        objmember = New System.DirectoryServices.DirectoryEntry("LDAP://" & AssignedDomainController & "/" & member.ToString, mstrDomainUserName, mstrDomainPassword)
                    End If
                    ' Every member whose schema class is not "group", computers included, is
                    ' recorded with account type "User".
                    If Not objmember Is Nothing AndAlso objmember.SchemaClassName <> "group" Then
                        'If it is not group, add the account details to the database   
                        account_Type = "User"
                        ' An empty DN skips the status lookup and is recorded as "User (Active)".
                        ' An empty status from GetAccountStatus also becomes "(Active)", while a
                        ' status "X" becomes "User (X)".
                        If Not String.IsNullOrEmpty(member.ToString()) Then
                            If mblnHasRights Then
                                acctObjstatus = New NTFSSecurityManagementSuiteCommon.AccountObjectStatus("LDAP://" & AssignedDomainController & "/" & member.ToString, "", "", False)
                            Else
                                acctObjstatus = New NTFSSecurityManagementSuiteCommon.AccountObjectStatus("LDAP://" & AssignedDomainController & "/" & member.ToString, mstrDomainUserName, mstrDomainPassword, False)
                            End If
                            OjectStatus = acctObjstatus.GetAccountStatus(False, 0)
                            If Not String.IsNullOrEmpty(OjectStatus) Then
                                OjectStatus = account_Type + " (" + OjectStatus + ")"
                            Else
                                OjectStatus = account_Type + " (Active)"
                            End If
                        Else
                            OjectStatus = account_Type + " (Active)"
                        End If
                        StoreBasicFolderSecurityNestedGroupsForVulnerabilities(mstrPermissionTable, strServerName, ShareName, ShareFolderName, ShareFolderPath, objmember.Name, _
                                                                           Permissions, Inherited, ApplyTo, OjectStatus, AccessType, "", TraversalOrder, SharefolderPathType)
                    End If
                Next
                ' Accounts whose primary group is this group are not listed in its member
                ' attribute. They are found by searching for objects whose primaryGroupID equals
                ' the group's RID.
                If GetCustomPrimaryGroup(objADGroup, tmpDomainSid) Then
                    If GetRIDFromSID(tmpDomainSid.ToString, PrimaryGroupRID) Then
                        If mblnHasRights Then
                            objmember = New System.DirectoryServices.DirectoryEntry("LDAP://" & AssignedDomainController)
                        Else
                            objmember = New System.DirectoryServices.DirectoryEntry("LDAP://" & AssignedDomainController, mstrDomainUserName, mstrDomainPassword)
                        End If
                        If Not objmember Is Nothing Then
                            ' For a RID of 1105 the filter becomes
                            ' "(&(objectClass=*)(primaryGroupID=1105))".
                            objSearcher = New DirectorySearcher(objmember, "(&(objectClass=*)(primaryGroupID=" & PrimaryGroupRID & "))")
                            ' A failure in the primary-group search is logged here, so the
                            ' subgroup loop below still runs.
                            Try
                                For Each ObjSearchResult In objSearcher.FindAll()
                                    For Each objProperty In ObjSearchResult.Properties("objectSid")
                                        ' objectSid holds the binary SID, read from offset 0.
                                        strSid = New System.Security.Principal.SecurityIdentifier(CType(objProperty, Byte()), 0)
                                        Call TranslateAccountSid(strSid, AssignedDomainController, PrimaryGroupName, PrimaryAccountType, "")
                                        ' Only results that resolve to "User" and whose ADsPath is
                                        ' found are stored; all others are skipped without a log
                                        ' entry.
                                        If PrimaryAccountType = "User" Then
                                            GetUserADsPath(PrimaryGroupName, ForeignDomainName)
                                            If Not String.IsNullOrEmpty(ForeignDomainName) Then
                                                If mblnHasRights Then
                                                    acctObjstatus = New NTFSSecurityManagementSuiteCommon.AccountObjectStatus(ForeignDomainName, "", "", False)
                                                Else
                                                    acctObjstatus = New NTFSSecurityManagementSuiteCommon.AccountObjectStatus(ForeignDomainName, mstrDomainUserName, mstrDomainPassword, False)
                                                End If
                                                OjectStatus = acctObjstatus.GetAccountStatus(False, 0)
                                                If Not String.IsNullOrEmpty(OjectStatus) Then
                                                    OjectStatus = PrimaryAccountType + " (" + OjectStatus + ")"
                                                Else
                                                    OjectStatus = PrimaryAccountType + " (Active)"
                                                End If
                                                StoreBasicFolderSecurityNestedGroupsForVulnerabilities(mstrPermissionTable, strServerName, ShareName, ShareFolderName, ShareFolderPath, PrimaryGroupName, Permissions, _
                                                              Inherited, ApplyTo, OjectStatus, AccessType, "", TraversalOrder, SharefolderPathType)
                                            End If
                                        End If
                                    Next
                                Next
                            Catch ex As Exception
                                strerr = Err.Description
                                If strerr.Contains("An operations error occurred") Then
                                    WriteToLog(5, "Unable to access the domain controller " & AssignedDomainController & " with current credentials", "Built-in Reports", "GetMembershipForGroupFromDCForNestedGroups")
                                Else
                                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetMembershipForGroupFromDCForNestedGroups")
                                End If
                            End Try
                        End If
                    End If
                End If
                For Each member In objADGroup.Properties("member")
                    If mblnHasRights Then
                        objmember = New System.DirectoryServices.DirectoryEntry("LDAP://" & AssignedDomainController & "/" & member.ToString)
                    Else
                        objmember = New System.DirectoryServices.DirectoryEntry("LDAP://" & AssignedDomainController & "/" & member.ToString, mstrDomainUserName, mstrDomainPassword)
                    End If
                    If Not objmember Is Nothing AndAlso objmember.SchemaClassName = "group" Then
                        ' Subgroups are recorded under objmember.Path. The recursive call passes
                        ' fromGroup = True, so the callee stores that same string unchanged and
                        ' this Contains check matches it.
                        If Not TraversedGroupList.Contains(objmember.Path) Then
                            'If subgroup path does not exist in the group nesting then continue the recursion
                            If Not String.IsNullOrEmpty(TraversalOrder) Then
                                TraversalOrder = TraversalOrder + " ->" + objmember.Name
                            Else
                                TraversalOrder = TraversalOrder + objmember.Name
                            End If
                            ' TraversalOrder is a String passed ByVal, so names the callee appends
                            ' do not come back to this call.
                            GetMembershipForGroupFromDCForNestedGroupsInVulnerabilities(objmember.Path, strServerName, ShareName, ShareFolderName, ShareFolderPath, Permissions, Inherited, ApplyTo, AccessType, TraversalOrder, TraversedGroupList, StrDomainName, True)
                        Else
                            If Not String.IsNullOrEmpty(TraversalOrder) Then
                                TraversalOrder = TraversalOrder + " ->" + objmember.Name
                            Else
                                TraversalOrder = TraversalOrder + objmember.Name
                            End If
                            WriteToLog(0, "Looping detected from path:" + TraversalOrder, "Built-in Reports", "GetMembershipForGroupFromDCForNestedGroupsInVulnerabilities")
                        End If
                    End If
                Next
            ElseIf (lngPrimaryGroupToken = 517 Or lngPrimaryGroupToken = 515 Or lngPrimaryGroupToken = 516 Or lngPrimaryGroupToken = 514 Or lngPrimaryGroupToken = 513 Or lngPrimaryGroupToken = 518) AndAlso objADGroup IsNot Nothing Then
                EnumerateEntireDirectoryForVulnerabilities(lngPrimaryGroupToken, Grouppath, strServerName, ShareName, ShareFolderName, ShareFolderPath, Permissions, Inherited, ApplyTo, AccessType, TraversalOrder)
            End If
        Catch ex As Exception
            strerr = Err.Description
            If strerr.Contains("An operations error occurred") Then
                WriteToLog(5, "Unable to access the domain controller " & AssignedDomainController & " with current credentials", "Built-in Reports", "GetMembershipForGroupFromDCForNestedGroupsInVulnerabilities")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetMembershipForGroupFromDCForNestedGroupsInVulnerabilities")
            End If
        End Try
        objADGroup = Nothing
        acctObjstatus = Nothing
    End Sub


    ''' <summary>
    ''' Stores every account whose primaryGroupID equals lngPrimaryGroupToken, found by a search of
    ''' the whole domain through AssignedDomainController.
    ''' </summary>
    Public Function EnumerateEntireDirectoryForVulnerabilities(ByVal lngPrimaryGroupToken As Integer, ByVal MainGroupName As String, ByVal strServerName As String, ByVal ShareName As String, ByVal ShareFolderName As String, ByVal ShareFolderPath As String, _
                                                             ByVal Permissions As String, ByVal Inherited As String, ByVal ApplyTo As String, ByVal Accesstype As String, ByVal TraversalOrder As String) As Boolean
        Dim doSearch As Boolean = False
        Dim strDomainADsPath As String = String.Empty
        Dim strSearchFilter As String = String.Empty
        Dim objDomain As DirectoryEntry
        Dim objSearcher As DirectorySearcher
        Dim objSID As System.Security.Principal.SecurityIdentifier = Nothing
        Dim objResult As SearchResult
        Dim objProperty As Object
        Dim AccountName As String = String.Empty
        Dim account_Type As String = String.Empty
        Dim DomainName As String = String.Empty
        Dim strType As String = String.Empty
        Dim OjectStatus As String = String.Empty
        Dim acctObjstatus As NTFSSecurityManagementSuiteCommon.AccountObjectStatus = Nothing
        Dim SharefolderPathType As String = String.Empty
        Try
            GetInitialPath(ShareFolderPath, SharefolderPathType)
            ' For token 513 the filter is "(&(primarygroupid=513)(objectclass=*))".
            strSearchFilter = "(&(primarygroupid=" & lngPrimaryGroupToken & ")(objectclass=*))"
            strDomainADsPath = "LDAP://" & AssignedDomainController
            ' The bind here follows HasRights(""), while the status lookups below follow mblnHasRights.
            If HasRights("") = False Then
                objDomain = New DirectoryEntry(strDomainADsPath, mstrDomainUserName, mstrDomainPassword)
            Else
                objDomain = New DirectoryEntry(strDomainADsPath)
            End If
            If Not objDomain Is Nothing Then
                ShowDetailedProgressTrack(mstrRootFolder, MainGroupName, String.Empty, True, False)
                Dim strEntAttributes() As String = {"name", "displayname"}
                objSearcher = New DirectorySearcher(objDomain, strSearchFilter)
                ' SizeLimit 0 leaves the count to the server limit. PageSize 999 turns on paged
                ' retrieval, so FindAll returns matches beyond one server page. CacheResults False
                ' avoids holding the whole result set in memory, and Tombstone True also returns
                ' deleted objects that still match.
                objSearcher.SizeLimit = 0
                objSearcher.Filter = strSearchFilter
                objSearcher.PageSize = 999
                objSearcher.CacheResults = False
                objSearcher.Tombstone = True
                For Each objResult In objSearcher.FindAll()
                    For Each objProperty In objResult.Properties("objectSid")
                        objSID = New System.Security.Principal.SecurityIdentifier(CType(objProperty, Byte()), 0)
                        Call TranslateAccountSid(objSID, AssignedDomainController, AccountName, account_Type, "")
                        If account_Type = "User" Then
                            GetUserADsPath(AccountName, DomainName)
                            If Not String.IsNullOrEmpty(DomainName) Then
                                If mblnHasRights Then
                                    acctObjstatus = New NTFSSecurityManagementSuiteCommon.AccountObjectStatus(DomainName, "", "", False)
                                Else
                                    acctObjstatus = New NTFSSecurityManagementSuiteCommon.AccountObjectStatus(DomainName, mstrDomainUserName, mstrDomainPassword, False)
                                End If
                                OjectStatus = acctObjstatus.GetAccountStatus(False, 0)
                                If Not String.IsNullOrEmpty(OjectStatus) Then
                                    OjectStatus = account_Type + " (" + OjectStatus + ")"
                                Else
                                    OjectStatus = account_Type + " (Active)"
                                End If
                                StoreBasicFolderSecurityNestedGroupsForVulnerabilities(mstrPermissionTable, strServerName, ShareName, ShareFolderName, ShareFolderPath, AccountName, Permissions, _
                                                                        Inherited, ApplyTo, OjectStatus, Accesstype, "", TraversalOrder, SharefolderPathType)
                            End If
                        End If
                    Next
                    ' The flag is read after each search result, so a stop takes effect between
                    ' results.
                    If mblnStopRequested Then
                        Exit For
                    End If

                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "EnumerateEntireDirectoryForVulnerabilities")
        Finally
            objSearcher = Nothing
            objDomain = Nothing
            strDomainADsPath = Nothing
            objResult = Nothing
            strSearchFilter = Nothing
            objSID = Nothing
            acctObjstatus = Nothing
        End Try
    End Function
#End Region

#Region "Private Functions"

#Region "SQL Server Database"

    ''' <summary>
    ''' Writes one row per account to TableName in the active back end. Returns True once the row is
    ''' written; errors are logged and give False.
    ''' </summary>
    Private Function StoreBasicFolderSecurityNestedGroupsForVulnerabilities(ByVal TableName As String, ByVal HostName As String, ByVal SecShareName As String, ByVal secFolderName As String, ByVal SecFolderPath As String, ByVal UserName As String, _
                                                                        ByVal Security As String, ByVal Inherited As String, ByVal ApplyTo As String, ByVal InheritedFrom As String, ByVal AccessType As String, ByVal DirectMember As String, _
                                                                   ByVal TraversedOrderDetails As String, ByVal SharefolderPath As String, Optional ByVal bEnableLongPathSupport As Boolean = False) As Boolean
        Dim cnADO As Object
        Dim rsADO As Object
        Dim BoolReturn As Boolean = False
        Dim StrSQl As String
        Dim FolderSharePath As String

        'Create New Connection
        cnADO = Nothing
        rsADO = Nothing
        StrSQl = ""
        FolderSharePath = String.Empty
        Try
            ' BackEndDatabase 0 writes through ADO to the local database; any other value writes
            ' to SQL Server.
            If ADConnectionManager.BackEndDatabase = 0 Then
                GetLocationPath(SecFolderPath, FolderSharePath, bEnableLongPathSupport)
                If ADConnectionManager.BackEndDatabase = 0 Then
                    ' Paths longer than 240 characters go through CreateTrimmedPath only when long
                    ' path support is enabled, and only for the local database.
                    If bEnableLongPathSupport AndAlso FolderSharePath.Length > 240 AndAlso FolderSharePath.Length > 240 Then
                        FolderSharePath = CreateTrimmedPath(FolderSharePath)
                    End If
                End If
                'Open connection with the database.
                If mGlob.OpenConnection(cnADO, CurrentPath(DatabaseName)) Then
                    'Open the recordset with the database table
                    StrSQl = "SELECT * FROM " & TableName & " Where 1=2"
                    If mGlob.OpenRecordSet(rsADO, StrSQl, cnADO, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient) = True Then
                        rsADO.AddNew()
                        rsADO("Host Name") = HostName
                        rsADO("SecShareName") = SecShareName
                        rsADO("SecFolderName") = secFolderName
                        rsADO("SecFolderPath") = FolderSharePath
                        rsADO("User Name") = UserName
                        rsADO("Security") = Security
                        rsADO("Inherited") = Inherited
                        rsADO("Apply To") = ApplyTo
                        rsADO("Access Type") = AccessType
                        ' The "Inherited From" column gets the group chain, for example "CN=Sales
                        ' ->CN=East", not the InheritedFrom parameter.
                        rsADO("Inherited From") = TraversedOrderDetails
                        ' The InheritedFrom parameter carries the account status text, for example
                        ' "User (Active)", and is written to the "Account Type" column.
                        rsADO("Account Type") = InheritedFrom
                        rsADO("Object Type") = SharefolderPath
                        If Err.Number <> 0 Then
                            BoolReturn = False
                            rsADO.CancelUpdate()
                            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecurityNestedGroupsForVulnerabilities-Storedata")
                        End If
                        rsADO.Update()
                        ' True is set only after Update has run; an exception goes to Catch and
                        ' leaves False.
                        BoolReturn = True
                    End If
                    mGlob.CloseRecordset(rsADO, True)
                End If
                'Close the connection
                mGlob.CloseConnection(cnADO)
            Else
                ' Arguments go in by position, not by the names they meet. The traversal chain
                ' lands in the SQL method's DirectMember slot, an empty string in SharefolderPath,
                ' and the path type in strObjecttype. So both back ends fill "Inherited From" with
                ' the chain and "Object Type" with the path type.
                BoolReturn = StoreBasicFolderSecurityNestedGroupsForVulnerabilitiesSQL(TableName, HostName, SecShareName, secFolderName, SecFolderPath, UserName, Security, Inherited, ApplyTo, InheritedFrom, AccessType, _
                                                                                     TraversedOrderDetails, DirectMember, "", bEnableLongPathSupport, SharefolderPath)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecurityNestedGroupsForVulnerabilities")
            If rsADO IsNot Nothing Then mGlob.CloseRecordset(rsADO, True)
            If cnADO IsNot Nothing Then mGlob.CloseConnection(cnADO)
        Finally
            cnADO = Nothing
            rsADO = Nothing
            FolderSharePath = Nothing
        End Try

        Return BoolReturn
    End Function

    ''' <summary>
    ''' SQL Server counterpart of the local insert; it opens and closes its own connection for each
    ''' row.
    ''' </summary>
    Private Function StoreBasicFolderSecurityNestedGroupsForVulnerabilitiesSQL(ByVal TableName As String, ByVal HostName As String, ByVal SecShareName As String, ByVal secFolderName As String, ByVal SecFolderPath As String, ByVal UserName As String, _
                                                                ByVal Security As String, ByVal Inherited As String, ByVal ApplyTo As String, ByVal InheritedFrom As String, ByVal AccessType As String, ByVal DirectMember As String, _
                                                             ByVal TraversedOrderDetails As String, ByVal SharefolderPath As String, ByVal bEnableLongPathSupport As Boolean, ByVal strObjecttype As String) As Boolean
        Dim cn As New SqlConnection
        Dim cmd As SqlCommand
        Dim BoolReturn As Boolean = False
        Dim strSql As String
        Dim Required As String = String.Empty
        Dim FolderSharePath As String = String.Empty

        strSql = ""
        Try
            GetLocationPath(SecFolderPath, FolderSharePath, bEnableLongPathSupport)
            strSql = "SELECT * FROM [" & ADConnectionManager.GetSQLDBName() & "].dbo." & TableName & " Where 1=2"
            If OpenSQLConnection(cn, ADConnectionManager.GetSQLDBName()) = True Then
                ' TableName and the database name are spliced into the statement text because
                ' identifiers cannot be parameters; the values go in as parameters.
                Required = "Insert into [" & ADConnectionManager.GetSQLDBName() & "].dbo." & TableName & _
                "([Host Name],[SecShareName],[SecFolderName],[SecFolderPath],[User Name],[Security] ,[Inherited],[Apply To],[Inherited From],[Access Type],[Account Type],[Object Type]) values (" & _
                    "@HostName,@SecShareName,@SecFolderName,@SecFolderPath," & _
                    "@UserName,@Security,@Inherited,@ApplyTo," & _
                    "@InheritedFrom,@AccessType,@AccountType,@ObjectType )"

                cmd = New SqlCommand(Required, cn)
                ' A Nothing value would leave the parameter unsent and the insert would fail. Each
                ' value therefore falls back to an empty string, stored as '' rather than NULL.
                cmd.Parameters.AddWithValue("@HostName", If(HostName, String.Empty))
                cmd.Parameters.AddWithValue("@SecShareName", If(SecShareName, String.Empty))
                cmd.Parameters.AddWithValue("@SecFolderName", If(secFolderName, String.Empty))
                cmd.Parameters.AddWithValue("@SecFolderPath", If(FolderSharePath, String.Empty))
                cmd.Parameters.AddWithValue("@UserName", If(UserName, String.Empty))
                cmd.Parameters.AddWithValue("@Security", If(Security, String.Empty))
                cmd.Parameters.AddWithValue("@Inherited", If(Inherited, String.Empty))
                cmd.Parameters.AddWithValue("@ApplyTo", If(ApplyTo, String.Empty))
                ' DirectMember holds the traversal chain here, because the caller passes the
                ' arguments by position.
                cmd.Parameters.AddWithValue("@InheritedFrom", If(DirectMember, String.Empty))
                cmd.Parameters.AddWithValue("@AccessType", If(AccessType, String.Empty))
                ' The status text, for example "User (Active)", goes to the "Account Type" column.
                cmd.Parameters.AddWithValue("@AccountType", If(InheritedFrom, String.Empty))
                cmd.Parameters.AddWithValue("@ObjectType", If(strObjecttype, String.Empty))
                cmd.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    BoolReturn = False
                    cmd.Cancel()
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecurityNestedGroupsForVulnerabilitiesSQL")
                End If

                ' Any exception from ExecuteNonQuery goes to Catch, so reaching this line means
                ' the insert ran.
                BoolReturn = True

            End If

            CloseSQLConnection(cn, True)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecuritySQLForNestedGroups")
            If cn IsNot Nothing Then cn.Close()
        Finally
            cn = Nothing
            cmd = Nothing
            FolderSharePath = Nothing
        End Try

        Return BoolReturn
    End Function
#End Region

#End Region

#End Region

End Class
