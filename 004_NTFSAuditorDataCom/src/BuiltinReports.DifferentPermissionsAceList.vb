' Produces the rows of a per-folder permissions report and gathers the folder lists it runs over.
' VulnerabilitiesDifferentPermissions reads one folder's access rules and turns each rule's SID,
' rights, inheritance and allow/deny flag into text. For user accounts it can add an account
' status through a domain controller chosen by GetDCForDoaminEx; for groups it can add their
' members from mdtMemberCache or GetMemberInformation. Each row goes to
' StoreACEDetailsForSecurityVulnerabilities. Four recursive walkers add folders, and optionally
' files, to a caller's list by depth against Subfolderlevel. GetDCForDoaminEx must run before
' mblnHasRights and the mstrDomainUserName/mstrDomainPassword fields are read, because it sets
' them.
Imports NTFSSecurityManagementSuiteCommon
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Text

Partial Public Class BuiltinReports

#Region " Constants "

#End Region

    ''' <summary>
    ''' Collects the access control entries of a folder for the different permissions report
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub VulnerabilitiesDifferentPermissions(ByRef rootPath As String, ByRef displayPath As String, ByRef folderPath As String, ByRef userName As String, ByRef password As String, ByRef domainName As String)

        ' Writes one report row per access rule of folderPath. When IncludeMember is set and
        ' the rule names a group, it writes one row per member instead. Any exception ends the
        ' remaining rules for this folder; rows already passed to StoreACEDetailsForSecurityVulnerabilities are not undone.
        Dim loginCanceled As Boolean
        ' loadLocalBinding, connStatus, connectionStatus and the connection objects declared here
        ' are only passed to GetDCForDoaminEx, which takes every argument ByVal, so they keep
        ' their initial values in this method for every rule.
        Dim loadLocalBinding As Boolean
        Dim isSpecialPermission As Boolean
        Dim connStatus As mVariables.ConMGRConnectionStatusEnum
        Dim accountStatus As AccountObjectStatus
        Dim accessRules As AuthorizationRuleCollection
        Dim connAsInfo As Object
        Dim folderSecurity As DirectorySecurity = Nothing
        accessRules = Nothing
        Dim cachedConnection As Object
        Dim hasCachedMembers As Boolean
        Dim matchedRows() As DataRow
        Dim connectionStatus As Object
        Dim permissionName, accessType, objectTypeText, applyTo As String
        Dim appendBuilder, memberOption As StringBuilder
        Dim objectTypeValue As mGlob.ObjectType
        Dim specialPermissions, inherited, memberName, memberType, accountState, shareName As String
        Dim accountType As String = String.Empty
        Dim accountName As String = String.Empty
        Dim subGroupName, serverName, permissionText As String
        Dim resolvedAccountName As String = String.Empty

        serverName = String.Empty
        specialPermissions = String.Empty
        permissionName = String.Empty
        isSpecialPermission = False
        applyTo = String.Empty
        shareName = String.Empty
        inherited = String.Empty
        accessType = String.Empty
        objectTypeText = String.Empty
        appendBuilder = New StringBuilder
        accountState = String.Empty
        accountStatus = Nothing
        loginCanceled = False
        cachedConnection = Nothing
        connAsInfo = Nothing
        Dim commandType As Object = Nothing
        memberName = String.Empty
        memberType = String.Empty
        subGroupName = String.Empty
        memberOption = New StringBuilder
        hasCachedMembers = False
        matchedRows = Nothing
        ' mlstExpandedMembers is cleared here and again after every rule, so members collected for one rule
        ' never appear in the rows of the next.
        mlstExpandedMembers.Clear()
        ' permissionText starts empty and is handed to GetFolderPermissionText once per folder;
        ' the text it holds after that call is copied into every row written for this folder.
        permissionText = ""

        Try
            ' AssignedServerName is set before the loop because GetMemberInformation and every
            ' StoreACEDetailsForSecurityVulnerabilities call below read it, so rows for this
            ' folder always carry this folder's server.
            serverName = GetServerNameFromUNCPath(folderPath)
            AssignedServerName = serverName
            mstrCurrentFolder = folderPath

            ' If the ACL cannot be read, for example because the path is missing or access is
            ' refused, the Catch below logs the error and no row is written for this folder.
            folderSecurity = System.IO.Directory.GetAccessControl(folderPath)

            ' This only ever sets mblnStopRequested to True; nothing in this method sets it back to False.
            If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim) Then
                mblnStopRequested = True
            End If

            ' Runs once per folder, before the rule loop, so its result is shared by all rows of
            ' this folder.
            GetFolderPermissionText(folderPath, permissionText)

            ' Both explicit and inherited rules are returned, with identities as
            ' SecurityIdentifier values; the cast to SecurityIdentifier when translating the
            ' account relies on this type argument.
            accessRules = folderSecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))

            ' The share name is taken from strShareUNCPath, not from folderPath. Path.GetFileName keeps
            ' only the text after the last separator, so a value ending in a separator yields
            ' an empty share name.
            shareName = GetShareFolderNameFromUNCPath(strShareUNCPath)
            shareName = System.IO.Path.GetFileName(shareName)

            For Each accessRule As FileSystemAccessRule In accessRules

                ' The SID is resolved against the folder's own server, and the account name and
                ' account type it yields drive the object-type mapping, the status lookup and the
                ' group expansion further down.
                TranslateAccountSid(CType(accessRule.IdentityReference, SecurityIdentifier), serverName, accountName, accountType, "")

                ' Reset for each rule before it is passed to InterpretAccessMaskBasicRights, whose
                ' result decides below whether permissionName or the '#'-separated
                ' specialPermissions text is written to the row.
                isSpecialPermission = False

                permissionName = InterpretAccessMaskBasicRights(accessRule.FileSystemRights, isSpecialPermission, specialPermissions)

                ' The inheritance and propagation flags are passed as their numeric values; for
                ' example a rule that applies to this folder, its subfolders and its files has
                ' ContainerInherit Or ObjectInherit = 3 and PropagationFlags None = 0, so
                ' GetApplyTo receives (3, 0).
                applyTo = CStr(GetApplyTo(CShort(accessRule.InheritanceFlags), CShort(accessRule.PropagationFlags), folderPath))

                ' Any inherited rule, from whatever parent, is written as YES; only an explicit
                ' rule is written as NO.
                If accessRule.IsInherited Then
                    inherited = YES
                Else
                    inherited = NO
                End If

                ' AccessControlType has only Allow and Deny, so every rule that is not Allow is
                ' written as DENY_ONLY.
                If accessRule.AccessControlType = AccessControlType.Allow Then
                    accessType = ALLOW_ONLY
                Else
                    accessType = DENY_ONLY
                End If

                ' Alias and Group both map to Group. objectTypeValue is set only for the three
                ' known types and otherwise keeps the value of an earlier rule; member expansion
                ' reads it only for Group or Alias accounts, where it is always Group.
                If (accountType = "Alias") Or (accountType = "Group") Then
                    objectTypeText = "Group"
                    objectTypeValue = mGlob.ObjectType.Group
                ElseIf accountType = "User" Then
                    objectTypeText = "User"
                    objectTypeValue = mGlob.ObjectType.User
                ElseIf accountType = "Well Known Sid" Then
                    objectTypeText = "Well Known Sid"
                    objectTypeValue = mGlob.ObjectType.WellKnownSid
                Else
                    ' Any other account type is shown with its raw type text and gets no status
                    ' lookup.
                    objectTypeText = accountType
                End If

                'code added for Object Status.
                If accountType = "User" Then
                    'check whether the domain is given, then find its domain controller.
                    If Not String.IsNullOrEmpty(domainName) Then
                        ' The lookup repeats for every User rule when domainName is given. Its
                        ' return value overwrites AssignedDomainController, so a failed lookup
                        ' leaves it empty and skips the status step below.
                        AssignedDomainController = GetDCForDoaminEx(domainName, connectionStatus, connStatus, loadLocalBinding, connAsInfo, loginCanceled, cachedConnection, commandType)
                        If AssignedDomainController = String.Empty Then
                            WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", _
                                            "Built-in Reports", "VulnerabilitiesACEListForDifferentPermissions")
                        End If
                    End If

                    ' When domainName is empty, AssignedDomainController keeps whatever value an
                    ' earlier call gave it, and that value alone decides whether the status lookup
                    ' runs.
                    If Not String.IsNullOrEmpty(AssignedDomainController) Then
                        ' GetUserADsPath supplies resolvedAccountName; when it gives nothing, the
                        ' row keeps the plain "User" type text with no status suffix.
                        GetUserADsPath(accountName, resolvedAccountName)

                        'here we getting account name,hence proceed.
                        If Not String.IsNullOrEmpty(resolvedAccountName) Then
                            ' mblnHasRights and the mstrDomainUserName/mstrDomainPassword credentials are both set by the
                            ' last GetDCForDoaminEx call. When mblnHasRights is True, the status
                            ' lookup gets empty credentials.
                            If mblnHasRights Then
                                accountStatus = New AccountObjectStatus(resolvedAccountName, "", "", False, Nothing, Nothing)
                            Else
                                accountStatus = New AccountObjectStatus(resolvedAccountName, mstrDomainUserName, mstrDomainPassword, False, Nothing, Nothing)
                            End If

                            ' The returned status text is wrapped after the account type: a status
                            ' S gives "User (S)", and an empty status gives "User (Active)".
                            objectTypeText = accountStatus.GetAccountStatus(False, 0)
                            If Not String.IsNullOrEmpty(objectTypeText) Then
                                objectTypeText = accountType & " (" & objectTypeText & ")"
                            Else
                                objectTypeText = accountType & " (Active)"
                            End If
                        End If

                    End If
                End If


                ' And binds tighter than AndAlso, so this reads as (IncludeMember And not the
                ' unknown account) AndAlso a Group or Alias type; expansion runs only when all
                ' three hold.
                If IncludeMember And Not (accountName = UNKNOWN_ACCOUNT) AndAlso (accountType = "Group" Or accountType = "Alias") Then

                    'Getting list of members for every group is very time consuming, so contained the result in
                    'a datatable. Using that datatable get the members for the group.

                    'create the datacolumn if it is not existing.
                    If Not mdtMemberCache.Columns.Contains("ServerName") Then
                        ' The cache columns are created lazily, once per table. The cached rows
                        ' are read at ordinals 2, 3 and 4 as Members, MemberType and
                        ' SubGroupMembers, which holds when these five columns are the table's
                        ' first and added in this order, so keep that order.
                        mobjNewColumn = New DataColumn
                        mobjNewColumn.ColumnName = "ServerName"
                        mobjNewColumn.DataType = System.Type.GetType("System.String")
                        mdtMemberCache.Columns.Add(mobjNewColumn)
                    End If

                    'create the datacolumn if it is not existing.
                    If Not mdtMemberCache.Columns.Contains("UserName") Then
                        mobjNewColumn = New DataColumn
                        mobjNewColumn.ColumnName = "UserName"
                        mobjNewColumn.DataType = System.Type.GetType("System.String")
                        mdtMemberCache.Columns.Add(mobjNewColumn)
                    End If

                    If Not mdtMemberCache.Columns.Contains("Members") Then
                        mobjNewColumn = New DataColumn
                        mobjNewColumn.ColumnName = "Members"
                        mobjNewColumn.DataType = System.Type.GetType("System.String")
                        mdtMemberCache.Columns.Add(mobjNewColumn)
                    End If

                    'create the datacolumn if it is not existing.
                    If Not mdtMemberCache.Columns.Contains("MemberType") Then
                        mobjNewColumn = New DataColumn
                        mobjNewColumn.ColumnName = "MemberType"
                        mobjNewColumn.DataType = System.Type.GetType("System.String")
                        mdtMemberCache.Columns.Add(mobjNewColumn)
                    End If

                    'create the datacolumn if it is not existing.
                    If Not mdtMemberCache.Columns.Contains("SubGroupMembers") Then
                        mobjNewColumn = New DataColumn
                        mobjNewColumn.ColumnName = "SubGroupMembers"
                        mobjNewColumn.DataType = System.Type.GetType("System.String")
                        mdtMemberCache.Columns.Add(mobjNewColumn)
                    End If

                    'filter the datatable based on server name and user name.
                    If mdtMemberCache.Rows.Count > 0 Then
                        ' Single quotes are doubled to escape them in the DataTable filter syntax;
                        ' a server named a'b becomes 'a''b' inside the expression.
                        Dim filterExpression As String = "ServerName ='" & Replace(serverName, "'", "''") & "' And  UserName = '" & Replace(accountName, "'", "''") & "'"
                        matchedRows = mdtMemberCache.Select(filterExpression)
                        If matchedRows.Length > 0 Then
                            hasCachedMembers = True
                        Else
                            hasCachedMembers = False
                        End If
                    End If

                    'If the datatable has the information for this group, collect from there, or call
                    'GetMemberInformation() directly to get the members.
                    If hasCachedMembers Then
                        ' Each matching cache row is handed to WriteGroupMembersToList; CStr on a
                        ' DBNull cell would throw and end the rest of this folder through the
                        ' Catch.
                        For rowIndex As Integer = 0 To matchedRows.Length - 1
                            WriteGroupMembersToList(CStr(matchedRows(rowIndex)(2)), CStr(matchedRows(rowIndex)(3)), CStr(matchedRows(rowIndex)(4)))
                        Next
                    Else
                        ' mstrMemberSid is set to the group's account name just before
                        ' GetMemberInformation runs, and the list is emptied first so that only
                        ' this group's members are collected.
                        mstrMemberSid = accountName
                        mlstExpandedMembers.Clear()
                        GetMemberInformation(objectTypeValue, accountName, AssignedServerName)
                    End If
                End If

                If Not IncludeMember Then
                    memberOption.Clear()
                    memberOption.Append("Option not selected")
                End If

                ' The comparison ignores case, and for an unknown account the account name
                ' replaces any type or status text worked out above.
                If String.Equals(accountName, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then
                    objectTypeText = accountName
                End If

                ' A new builder is made for each rule and every permission line ends with CR LF.
                ' For a special permission, "A#B#" splits into "A", "B" and an empty part that is
                ' skipped, giving "A" CR LF "B" CR LF.
                Dim permissionBuilder As New StringBuilder
                If Not isSpecialPermission Then
                    If Not String.IsNullOrEmpty(permissionBuilder.ToString()) Then
                        permissionBuilder.Append(permissionName).Append(vbCr & vbLf)
                    Else
                        permissionBuilder.Append(permissionName).Append(vbCr & vbLf)
                    End If
                Else
                    Dim permissionParts As String() = Split(specialPermissions, "#")
                    For Each permissionPart As String In permissionParts
                        If Not String.IsNullOrEmpty(permissionPart) Then
                            If Not String.IsNullOrEmpty(permissionBuilder.ToString()) Then
                                permissionBuilder.Append(permissionPart).Append(vbCr & vbLf)
                            Else
                                permissionBuilder.Append(permissionPart).Append(vbCr & vbLf)
                            End If
                        End If
                    Next

                End If

                ' With members included, a group with N expanded members writes N rows, one per
                ' member; when no members were found, or members are not included, exactly one row
                ' is written with the member fields empty.
                If IncludeMember Then
                    If mlstExpandedMembers.Count > 0 Then
                        For Each groupMember As Object In mlstExpandedMembers
                            ' groupMember is Object, so Members, Type and SubGroup are late-bound
                            ' and resolved at run time on whatever type GetMemberInformation or
                            ' WriteGroupMembersToList stored.
                            memberName = groupMember.Members
                            memberType = groupMember.Type
                            subGroupName = groupMember.SubGroup
                            StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, AssignedServerName, shareName, displayPath, folderPath, accountName, permissionBuilder.ToString, inherited, applyTo, _
                               objectTypeText, accessType, accountState, appendBuilder.ToString(), memberName.ToString, memberType.ToString, subGroupName.ToString, permissionText, False, "")
                        Next
                    Else
                        StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, AssignedServerName, shareName, displayPath, folderPath, accountName, permissionBuilder.ToString, inherited, applyTo, _
                           objectTypeText, accessType, accountState, appendBuilder.ToString(), memberName.ToString, memberType.ToString, subGroupName.ToString, permissionText, False, "")
                    End If
                Else
                    StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, AssignedServerName, shareName, displayPath, folderPath, accountName, permissionBuilder.ToString, inherited, applyTo, _
                       objectTypeText, accessType, accountState, appendBuilder.ToString(), memberName.ToString, memberType.ToString, subGroupName.ToString, permissionText, False, "")
                End If
                ' These resets keep the members and the member fields of this rule out of the next
                ' rule's rows.
                mlstExpandedMembers.Clear()
                memberName = String.Empty
                memberType = String.Empty
                subGroupName = String.Empty
            Next

        Catch ex As Exception
            ' Inside a Catch, Visual Basic fills the Err object from the caught exception, so
            ' Err.Number and Err.Description describe ex.
            WriteToLog(Err.Number, Err.Description, _
            "Built-in Reports", "VulnerabilitiesACEListForDifferentPermissions")

        Finally

            ' These locals are cleared whether the loop finished or an exception ended it early.
            folderSecurity = Nothing
            accessRules = Nothing
            accountType = Nothing
            accountName = Nothing
            serverName = Nothing
            specialPermissions = Nothing
            permissionName = Nothing
            memberName = Nothing
            memberType = Nothing
            subGroupName = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Process Subfolders-Leaf node(s)
    ''' </summary>
    ''' <param name="rootPath">Root folder path</param>
    ''' <param name="folderList">List</param>
    ''' <remarks></remarks>
    Private Sub ProcessSVFolderLeafNLevels(ByVal rootPath As String, ByRef folderList As List(Of String))
        ' Adds only leaf folders, those with no subfolders, plus their files when IncludeFile is
        ' set, while recursing through every subfolder. For root\A\B where B has no subfolders,
        ' only B and its files are added. Each call has its own Try, so an error logs and stops
        ' only that folder's subtree.
        Dim subDirectories As String()

        Try
            ' For a leaf folder the second listing below is also empty, so the recursion stops
            ' there.
            subDirectories = IO.Directory.GetDirectories(rootPath)
            If subDirectories.Count = 0 Then
                folderList.Add(rootPath)
                If IncludeFile Then
                    Dim files As String()
                    files = IO.Directory.GetFiles(rootPath)
                    For Each filePath As String In files
                        If subDirectories.Count = 0 Then
                            folderList.Add(filePath)
                        End If
                    Next
                End If
            End If

            Dim childDirectories() As String
            childDirectories = IO.Directory.GetDirectories(rootPath)
            For Each childPath As String In childDirectories
                ProcessSVFolderLeafNLevels(childPath, folderList)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, _
            "Built-in Reports", "ProcessSVFolderLeafNLevels")
        End Try
    End Sub

    ''' <summary>
    ''' Process Subfolders below the given level
    ''' </summary>
    ''' <param name="rootPath">Root folder path</param>
    ''' <param name="level">Current level</param>
    ''' <param name="folderList">List</param>
    ''' <remarks></remarks>
    Private Sub ProcessSVFolderAfterNLevles(ByVal rootPath As String, _
   ByVal level As Integer, ByRef folderList As List(Of String))
        ' Adds a folder and, with IncludeFile, its files only when level is greater than
        ' Subfolderlevel. If the first call passes level 0 and Subfolderlevel is 1, the root and
        ' its children are skipped and grandchildren onward are added. Every folder is still
        ' visited.
        Dim entryPath As String
        Try
            If Subfolderlevel < level Then
                folderList.Add(rootPath)
                If IncludeFile Then
                    Dim files As String()
                    files = IO.Directory.GetFiles(rootPath)
                    For Each entryPath In files
                        If Subfolderlevel < level Then
                            folderList.Add(entryPath)
                        End If
                    Next
                End If
            End If

            Dim subDirectories() As String
            subDirectories = IO.Directory.GetDirectories(rootPath)
            For Each entryPath In subDirectories
                ' Each step down increases level by one, so level counts depth from the first
                ' call's starting value.
                ProcessSVFolderAfterNLevles(entryPath, level + 1, folderList)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, _
            "Built-in Reports", "ProcessSVFolderAfterNLevles")
        End Try
    End Sub

    ''' <summary>
    ''' Process Subfolders with respect to given level
    ''' </summary>
    ''' <param name="rootPath">Root folder path</param>
    ''' <param name="level">Current level</param>
    ''' <param name="folderList">List</param>
    ''' <remarks></remarks>
    Private Sub ProcessSVFoldersOnlyNLevels(ByVal rootPath As String, _
   ByVal level As Integer, ByRef folderList As List(Of String))
        Dim entryPath As String
        Try
            ' Adds only folders whose level equals Subfolderlevel, with their files when
            ' IncludeFile is set. The walk still descends through the whole tree, including
            ' folders deeper than that level, which are visited but never added.
            If Subfolderlevel = level Then
                folderList.Add(rootPath)
                If IncludeFile Then
                    Dim files As String()
                    files = IO.Directory.GetFiles(rootPath)
                    For Each entryPath In files
                        If Subfolderlevel = level Then
                            folderList.Add(entryPath)
                        End If
                    Next
                End If
            End If


            Dim subDirectories() As String
            subDirectories = IO.Directory.GetDirectories(rootPath)
            For Each entryPath In subDirectories
                ProcessSVFoldersOnlyNLevels(entryPath, level + 1, folderList)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, _
            "Built-in Reports", "ProcessSVFoldersOnlyNLevels")
        End Try
    End Sub

    ''' <summary>
    ''' Adds each folder, and its files when IncludeFile is set, whose level is at most
    ''' Subfolderlevel. Starting at level 0 with Subfolderlevel 2, the root, its children and
    ''' grandchildren are added. Deeper folders are still listed and visited, but nothing is added
    ''' for them.
    ''' </summary>
    Private Sub ProcessSVFoldersUptoNLevels(ByVal rootPath As String, _
    ByVal level As Integer, ByRef folderList As List(Of String))
        Dim entryPath As String
        Try
            If Subfolderlevel >= level Then
                folderList.Add(rootPath)
                If IncludeFile Then
                    Dim files As String()
                    files = IO.Directory.GetFiles(rootPath)
                    For Each entryPath In files
                        If Subfolderlevel >= level Then
                            folderList.Add(entryPath)
                        End If
                    Next
                End If
            End If

            Dim subDirectories() As String
            subDirectories = IO.Directory.GetDirectories(rootPath)
            For Each entryPath In subDirectories
                ProcessSVFoldersUptoNLevels(entryPath, level + 1, folderList)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, _
            "Built-in Reports", "ProcessSVFoldersUptoNLevels")
        End Try
    End Sub

    ''' <summary>
    ''' Provides Domain Controller for a Domain requested
    ''' </summary>
    ''' <param name="domainName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetDCForDoaminEx(ByVal domainName As String, ByVal connectionStatus As Object, ByVal connStatus As mVariables.ConMGRConnectionStatusEnum, _
                                        ByVal loadLocalBinding As Boolean, ByVal connAsInfo As Object, ByVal loginCanceled As Boolean, _
                                        ByVal cachedConnection As Object, ByVal commandType As Object) As String

        ' Returns the chosen domain controller name, or "" when none is found or an exception
        ' occurs. As side effects it sets AssignedDomainName, the mstrDomainUserName/mstrDomainPassword credentials
        ' and mblnHasRights.
        Dim isLocalBinding As Boolean
        ' dcName starts empty and is the value returned, so any path that finds no controller
        ' returns "".
        Dim dcName As String = ""
        isLocalBinding = False
        Dim connInfo As Object
        Dim dcList As List(Of String)
        Dim errorInfo As Object

        Try
            ' The credential fields are cleared first so that the credentials of a domain handled
            ' earlier are not reused for this one.
            AssignedDomainName = domainName
            mstrDomainUserName = String.Empty
            mstrDomainPassword = String.Empty
            connStatus = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusNotConnected
            ' An IsInteractive value of "Y" takes the connection-manager path; any other value
            ' enumerates the domain's controllers directly.
            If IsInteractive = "Y" Then
                'First checking whether the domain is already connected.if yes,no need to proceed further
                If Not String.IsNullOrEmpty(AssignedDomainName) Then
                    ' Credentials come first from ADConnectionManager, and a stored connection
                    ' object found below overwrites them and supplies the host name.
                    ADConnectionManager.GetUserNamePasswordForDomain(domainName, mstrDomainUserName, mstrDomainPassword)
                    isLocalBinding = ADConnectionManager.IsLocalBinding
                End If
                connectionStatus = mobjDomainConnectionManager.GetConnectionStatus(AssignedDomainName)

                connInfo = Nothing
                If mobjDomainConnectionManager.GetConnectionObject(AssignedDomainName, connInfo) Then
                    dcName = connInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyHostName)
                    mstrDomainUserName = connInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                    mstrDomainPassword = connInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                    connInfo = Nothing
                End If

                If Not connectionStatus = mVariables.ConMGRPropertyEnum.ConMGRPropertyLoginCanceled Then

                    ' ConnectToComputer is called only when the domain is not already connected,
                    ' and it receives the AssignedDomainController value held before this call.
                    If Not connectionStatus = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusConnected Then
                        'call ConnectToComputer() without using a thread
                        'because if user have already provided input user
                        'name and password there will be no requirement for using
                        'the thread.Calling without thread will avoid confusion
                        'on whether the connection has been successful.
                        mblnDomainConnected = mFunctions.ConnectToComputer(mobjDomainConnectionManager, AssignedDomainName, AssignedDomainController, "root\cimv2", mstrDomainUserName, mstrDomainPassword, _
                                                                cachedConnection, loginCanceled, MainWindowHandle, connStatus, loadLocalBinding, commandType, isLocalBinding)
                    End If

                    ' After any connection attempt, the stored connection object is read again so
                    ' dcName and the credentials reflect what the connection manager now holds.
                    If loadLocalBinding Then
                        If mobjDomainConnectionManager.GetConnectionObject(AssignedDomainName, connAsInfo) Then
                            dcName = connAsInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyHostName)
                            mstrDomainUserName = connAsInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                            mstrDomainPassword = connAsInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                            connAsInfo = Nothing
                        End If
                    Else
                        If mobjDomainConnectionManager.GetConnectionObject(AssignedDomainName, connAsInfo) Then
                            dcName = connAsInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyHostName)
                            mstrDomainUserName = connAsInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                            mstrDomainPassword = connAsInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                            connAsInfo = Nothing
                        End If
                    End If
                Else
                    ' On this branch a ConnectAsInfo object is created and passed in before the
                    ' connection object is requested.
                    connAsInfo = New ConnectAsInfo
                    If mobjDomainConnectionManager.GetConnectionObject(AssignedDomainName, connAsInfo) Then
                        dcName = connAsInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyHostName)
                        mstrDomainUserName = connAsInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                        mstrDomainPassword = connAsInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                    End If
                End If

                ' The field is set even when dcName is still empty, so the caller sees the same
                ' result here as in the return value.
                AssignedDomainController = dcName
                ' HasRights is evaluated again after each lookup on both paths. If an
                ' exception occurs first, mblnHasRights keeps its earlier value.
                mblnHasRights = HasRights("")
            Else
                ' On this path the credential fields are still empty from the reset above, so the
                ' controller enumeration and the LDAP attempts below run with empty credentials.
                errorInfo = Nothing
                dcList = New List(Of String)

                'get list of dcs for domains
                dcList = mFunctions.EnumerateDCsFromDomain(domainName, mstrDomainUserName, mstrDomainPassword, errorInfo)

                ' errorInfo is read as a pair, with index 0 as the error number and index 1 as the
                ' message.
                If Not IsNothing(errorInfo) Then
                    WriteToLog(errorInfo(0), errorInfo(1), "Built-in Reports", "GetDCForDomain")
                End If

                ' With no controllers, dcName stays empty and AssignedDomainController is not
                ' changed on this branch.
                If dcList.Count = 0 Then
                    WriteToLog(0, "DC count is zero for domain = " & domainName, "Built-in Reports", "GetDCForDomain")
                Else
                    'use the first domain controller that accepts the LDAP connection.
                    For Each dc As String In dcList
                        ' Controllers are tried in list order and the first one that accepts the
                        ' connection is kept; for [dc1, dc2] where dc1 fails and dc2 succeeds, dc2
                        ' is chosen.
                        If mFunctions.OpenLDAPConnectionEx(dc, mstrDomainUserName, mstrDomainPassword, isLocalBinding) Then
                            dcName = dc
                            AssignedDomainController = dc
                            Exit For
                        End If
                    Next
                End If
                mblnHasRights = HasRights("")
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetDCForDomain")
        End Try
        ' dcName is assigned after the Try, so a controller found before a later exception, such
        ' as one raised in HasRights, is still returned.
        GetDCForDoaminEx = dcName

    End Function

End Class
