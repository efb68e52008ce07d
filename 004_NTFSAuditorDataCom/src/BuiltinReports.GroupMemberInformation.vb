' Expands a group named in a folder's permissions into its members, and records each member in two
' places: the mlstExpandedMembers list and the mdtMemberCache table. GetMemberInformation trims
' the group name and then chooses one of two walks. Local groups are enumerated over WinNT, and
' domain groups are read over LDAP from AssignedDomainController. Both walks call into each other
' and themselves for nested groups, adding one to depth on each step down.
' GetBasicMemberinformation or GetMemberDetailsFromDC turn the entries into member, type and
' sub-group strings. The walks share AssignedServerName, AssignedDomainController,
' LocalMachineSid, the domain credentials and mblnStopRequested, and mdtMemberCache needs its five
' columns before any row is stored.
Imports System.IO
Imports System.DirectoryServices
Imports System.Security.Principal
Imports NTFSSecurityManagementSuiteCommon.mGlob

Partial Public Class BuiltinReports


    ''' <summary>
    ''' Scratch holder reused for each missing column, so after a check it refers only to the last
    ''' column added, or to none.
    ''' </summary>
    Private mobjNewColumn As DataColumn

    ''' <summary>
    ''' Check member table contains all the required columns
    ''' </summary>
    Private Function CheckMemberTableContainsColumns() As Boolean
        ' The result is True when all five columns already exist or were added, and False only
        ' when adding one throws. Because StoreGroupMembersToTable fills rows by position, this
        ' must run before any member is stored.
        Dim blnResult As Boolean = True
        Try

            ' Columns are added in the order ServerName, UserName, Members, MemberType,
            ' SubGroupMembers. A table that already has some of them gets the missing ones
            ' appended at the end, so that order holds only for an empty table or one already in
            ' this order.
            If Not mdtMemberCache.Columns.Contains("ServerName") Then
                mobjNewColumn = New DataColumn
                mobjNewColumn.ColumnName = "ServerName"
                mobjNewColumn.DataType = Type.GetType("System.String")
                mdtMemberCache.Columns.Add(mobjNewColumn)
            End If

            If Not mdtMemberCache.Columns.Contains("UserName") Then
                mobjNewColumn = New DataColumn
                mobjNewColumn.ColumnName = "UserName"
                mobjNewColumn.DataType = Type.GetType("System.String")
                mdtMemberCache.Columns.Add(mobjNewColumn)
            End If

            If Not mdtMemberCache.Columns.Contains("Members") Then
                mobjNewColumn = New DataColumn
                mobjNewColumn.ColumnName = "Members"
                mobjNewColumn.DataType = Type.GetType("System.String")
                mdtMemberCache.Columns.Add(mobjNewColumn)
            End If

            If Not mdtMemberCache.Columns.Contains("MemberType") Then
                mobjNewColumn = New DataColumn
                mobjNewColumn.ColumnName = "MemberType"
                mobjNewColumn.DataType = Type.GetType("System.String")
                mdtMemberCache.Columns.Add(mobjNewColumn)
            End If

            If Not mdtMemberCache.Columns.Contains("SubGroupMembers") Then
                mobjNewColumn = New DataColumn
                mobjNewColumn.ColumnName = "SubGroupMembers"
                mobjNewColumn.DataType = Type.GetType("System.String")
                mdtMemberCache.Columns.Add(mobjNewColumn)
            End If

        Catch ex As Exception
            ' The exception is logged and reported as False; columns added before the failure stay
            ' in the table.
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "CheckMemberTableContainsColumns")
            blnResult = False
        End Try
        Return blnResult
    End Function

    ''' <summary>
    ''' Get members from groups
    ''' </summary>
    Public Function GetMemberInformation(ByVal objType As NTFSSecurityManagementSuiteCommon.mGlob.ObjectType, ByVal strObjectName As String, ByVal strServerName As String) As Object
        ' The function never assigns a return value, so callers get Nothing. Its results are the
        ' rows that the walks below append to mlstExpandedMembers and mdtMemberCache.
        Dim objActEntry As DirectoryEntry = Nothing
        Dim lstMembers As List(Of String) = New List(Of String)
        Dim objGroupEntry As DirectoryEntry = Nothing
        Dim strGroupName As String = String.Empty
        Dim strDomain As String = String.Empty
        Dim objParentEntry As DirectoryEntry = Nothing
        ' Only the last path segment of mstrCurrentFolder is shown in the progress text.
        Me.ShowDetailedProgressTrack(mstrRootFolder, "Enumerating group members from " & strObjectName & " in " & Path.GetFileName(mstrCurrentFolder) & " folder", "", False, True)
        strGroupName = strObjectName
        ' Strips the prefix so the name can go into a WinNT path. For example,
        ' "BUILTIN\Administrators" becomes "Administrators", and "SRV01\Users" with strServerName
        ' "SRV01" becomes "Users". Contains is case-sensitive and Replace removes every
        ' occurrence, not just the leading one.
        If strGroupName.Contains("BUILTIN") Then
            strGroupName = Trim(strGroupName.Replace("BUILTIN", ""))
            strGroupName = Trim(strGroupName.Replace("\", ""))
            strGroupName = Trim(strGroupName.Replace("/", ""))
        ElseIf strGroupName.Contains(strServerName) Then
            strGroupName = Trim(strGroupName.Replace(strServerName, ""))
            strGroupName = Trim(strGroupName.Replace("\", ""))
            strGroupName = Trim(strGroupName.Replace("/", ""))
        End If
        ' The untrimmed strObjectName decides the walk and is what the domain walk receives. Only
        ' the local walk uses the trimmed strGroupName.
        If Not Me.IsLocalGroupForMembership(strObjectName) Then
            GetGroupMembersFromDcForGroup(objGroupEntry, objActEntry, objParentEntry, strObjectName, 0, strServerName, False)
        Else
            ' At the top level the same group entry is passed as node, act and parentEntry, with
            ' depth 0.
            objGroupEntry = New DirectoryEntry("WinNT://" & strServerName & "/" & strGroupName)
            Me.GetLocalGroupMemberForGroup(objGroupEntry, objGroupEntry, objGroupEntry, strObjectName, 0, strServerName)
        End If
    End Function

    ''' <summary>
    ''' Get group members from AD
    ''' </summary>
    Private Function GetGroupMembersFromDcForGroup(ByVal node As DirectoryEntry, ByVal act As DirectoryEntry, ByVal parentEntry As DirectoryEntry, ByVal GP As String, ByVal depth As Integer, ByVal strServerName As String, Optional ByVal IsSubGroupEnabled As Boolean = False) As Object

        ' Walks a domain group named "DOMAIN\Group" in GP. parentEntry is the entry one level up,
        ' and act is updated to the most recent nested group seen. IsSubGroupEnabled is True when
        ' the local walk calls in, and then a nested domain group is recorded as a row before it
        ' is expanded.
        Dim blnDcFound As Boolean
        Dim objDcOption As mVariables.ConMGRConnectionStatusEnum
        Dim intGroupToken As Integer = 0
        Dim objDomainInfo As Object
        Dim lstMembers As List(Of String) = New List(Of String)
        Dim objDomain As Object = Nothing
        Dim objGroupEntry As DirectoryEntry
        Dim objMemberEntry As DirectoryEntry
        Dim objForest As Object = Nothing
        Dim blnIsProcessed As Boolean = False
        Dim strDomainName As String = String.Empty
        Dim strGroupPath As String = String.Empty
        Dim strMember As String = String.Empty
        Dim strMemberType As String = String.Empty
        Dim strSubGroupMembers As String = String.Empty
        Dim blnHasMembers As Boolean = False
        Dim blnIsRemote As Boolean = False
        Dim objSite As Object = Nothing
        Dim objMachineEntry As DirectoryEntry
        Dim objMemberSid As Object
        Try
            ' Continues only if mobjDomainConnectionManager is set, IsInteractive is not "N", or mblnHasRights is set.
            ' Otherwise it returns without writing anything.
            If mobjDomainConnectionManager IsNot Nothing OrElse Me.IsInteractive <> "N" OrElse mblnHasRights Then
            Else
                Exit Function
            End If
            ' While mblnStopRequested is set, the call records nothing.
            If Not mblnStopRequested Then

                ' Takes the text before the first backslash, so "DOM\Sales" gives "DOM". A GP
                ' without a backslash makes Mid get a length of -1, which throws, and the Catch at
                ' the end logs it.
                strDomainName = Mid(GP, 1, InStr(GP, "\") - 1)
                If Not String.IsNullOrEmpty(strDomainName) Then
                    Me.AssignedDomainController = Me.GetDomainController(strDomainName, objDomainInfo, objDcOption, blnDcFound, objDomain, blnIsRemote, objForest, objSite)

                    ' A missing domain controller is only logged. The walk goes on, and the LDAP
                    ' paths built below then carry an empty host.
                    If AssignedDomainController = String.Empty Then
                        WriteToLog(0, "Domain: " & strDomainName & ",GroupName: " & GP, "Built-in Reports", "GetGroupMembersFromDcForGroup")
                        WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "GetGroupMembersFromDcForGroup")
                    End If
                End If

                ' GetUserADsPath fills strGroupPath by reference. If it stays empty, nothing below
                ' runs and no row is written.
                GetUserADsPath(GP, strGroupPath)
                objMachineEntry = New DirectoryEntry(String.Format("WinNT://{0}", Me.AssignedServerName))
                ' LocalMachineSid is looked up again from AssignedServerName on every call,
                ' including each recursive one.
                LocalMachineSid = Me.GetMachineSID(objMachineEntry)
                objMachineEntry = Nothing
                If Not String.IsNullOrEmpty(strGroupPath) Then
                    ' GetGroupTokenFrompath sets intGroupToken by reference. There are three
                    ' outcomes: 2 records nothing; 513 to 518 take the ElseIf branch; any other
                    ' value enumerates the "member" attribute.
                    GetGroupTokenFrompath(strGroupPath, intGroupToken)

                    If Not (intGroupToken = 2) And Not (intGroupToken = 517 Or intGroupToken = 515 Or intGroupToken = 516 Or intGroupToken = 514 Or intGroupToken = 518 Or intGroupToken = 513) Then

                        ' With mblnHasRights set, binding uses no explicit credentials. Otherwise mstrDomainUserName
                        ' and mstrDomainPassword are passed as the user name and password.
                        If mblnHasRights Then
                            objGroupEntry = New DirectoryEntry(strGroupPath)
                        Else
                            objGroupEntry = New DirectoryEntry(strGroupPath, Me.mstrDomainUserName, Me.mstrDomainPassword)
                        End If

                        ' Each value of "member" is a distinguished name and is bound through
                        ' AssignedDomainController. A group with no values records no rows in this
                        ' branch.
                        For Each mem As String In objGroupEntry.Properties("member")
                            blnHasMembers = True
                            Dim sid As SecurityIdentifier = Nothing
                            Dim sub_grp_entry As DirectoryEntry
                            If mblnHasRights Then
                                sub_grp_entry = New DirectoryEntry("LDAP://" & Me.AssignedDomainController & "/" & mem)
                            Else
                                sub_grp_entry = New DirectoryEntry("LDAP://" & Me.AssignedDomainController & "/" & mem, Me.mstrDomainUserName, Me.mstrDomainPassword)
                            End If

                            ' Members whose path check fails are skipped without a log entry.
                            If PathExists(sub_grp_entry, Me.mstrDomainUserName, Me.mstrDomainPassword) Then
                                If (String.Compare(sub_grp_entry.SchemaClassName, "Group", True) = 0) Then
                                    ' When the member is a group, act is rebuilt from its path and
                                    ' keeps that value for the rest of the loop.
                                    act = New DirectoryEntry(sub_grp_entry.Path)
                                End If
                                sid = New SecurityIdentifier(CType(sub_grp_entry.Properties("objectSid").Value, Byte()), 0)
                                ' SIDs outside an account domain are described relative to node.
                                ' Account members that are not groups are described relative to
                                ' act instead.
                                If Not sid.IsAccountSid Then
                                    GetMemberDetailsFromDC(node, objGroupEntry, sub_grp_entry, depth, strMember, strMemberType, strSubGroupMembers, False)
                                    WriteGroupMembersToList(strMember, strMemberType, strSubGroupMembers)
                                    StoreGroupMembersToTable(strServerName, Me.mstrMemberSid, strMember, strMemberType, strSubGroupMembers)
                                ElseIf sid.IsAccountSid And Not (String.Compare(sub_grp_entry.SchemaClassName, "Group", True) = 0) Then
                                    GetMemberDetailsFromDC(act, objGroupEntry, sub_grp_entry, depth, strMember, strMemberType, strSubGroupMembers, False)
                                    WriteGroupMembersToList(strMember, strMemberType, strSubGroupMembers)
                                    StoreGroupMembersToTable(strServerName, Me.mstrMemberSid, strMember, strMemberType, strSubGroupMembers)

                                ElseIf (String.Compare(sub_grp_entry.SchemaClassName, "Group", True) = 0) Then
                                    If sid.IsAccountSid.Equals(Me.LocalMachineSid) Then
                                        GetGroupMembersFromDcForGroup(node, objGroupEntry, sub_grp_entry, sub_grp_entry.Name, depth + 1, strServerName, False)
                                    Else
                                        ' When called from the local walk, the nested domain group
                                        ' is first written as its own row, then expanded one level
                                        ' deeper with objGroupEntry as every entry argument.
                                        If IsSubGroupEnabled Then
                                            GetMemberDetailsFromDC(act, objGroupEntry, sub_grp_entry, depth, strMember, strMemberType, strSubGroupMembers, False)
                                            WriteGroupMembersToList(strMember, strMemberType, strSubGroupMembers)
                                            StoreGroupMembersToTable(strServerName, Me.mstrMemberSid, strMember, strMemberType, strSubGroupMembers)
                                            GetLocalGroupMemberFromDC(objGroupEntry, objGroupEntry, objGroupEntry, sid, depth + 1, strServerName, False)
                                        Else
                                            GetLocalGroupMemberFromDC(node, objGroupEntry, sub_grp_entry, sid, depth + 1, strServerName, False)
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    ElseIf (intGroupToken = 517 Or intGroupToken = 515 Or intGroupToken = 516 Or intGroupToken = 514 Or intGroupToken = 518 Or intGroupToken = 513) Then
                        ' For the listed token values the "member" attribute is not read. The
                        ' group's own SID is handed on at the same depth, together with the
                        ' caller's parentEntry.
                        If mblnHasRights Then
                            objMemberEntry = New DirectoryEntry(strGroupPath)
                        Else
                            objMemberEntry = New DirectoryEntry(strGroupPath, Me.mstrDomainUserName, Me.mstrDomainPassword)
                        End If

                        objMemberSid = New SecurityIdentifier(CType(objMemberEntry.Properties("ObjectSid").Value, Byte()), 0)
                        GetLocalGroupMemberFromDC(objMemberEntry, parentEntry, Nothing, CType(objMemberSid, SecurityIdentifier), depth, strServerName, False)

                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception ends the walk for this group only, and rows already added stay in the
            ' list and table.
            WriteToLog(Err.Number, Err.Description & "GP: " & GP, "Built-in Reports", "GetGroupMembersFromDcForGroup ")
        End Try
    End Function

    ''' <summary>
    ''' Get local group members
    ''' </summary>
    Private Function GetLocalGroupMemberForGroup(ByVal node As DirectoryEntry, ByVal act As DirectoryEntry, ByVal parentEntry As DirectoryEntry, ByVal GP As String, ByVal depth As Integer, ByVal strServerName As String) As Object
        ' parentEntry is the group being enumerated, act is the group one level above it, and node
        ' is the top-level group. The depth starts at 0 and grows by one with each nested group.
        Dim intCount As Integer = 0
        Dim lstMembers As New List(Of String)
        Dim ptrBuffer As IntPtr = New IntPtr()
        Dim strAccountName As String = String.Empty
        Dim strMember As String = String.Empty
        Dim strMemberType As String = String.Empty
        Dim strSubGroupMembers As String = String.Empty
        Dim blnHasMembers As Boolean = False
        Try
            ' The same gate as the domain walk applies: with no connection manager, IsInteractive
            ' equal to "N" and no rights flag, nothing is written.
            If mobjDomainConnectionManager IsNot Nothing OrElse Me.IsInteractive <> "N" OrElse mblnHasRights Then
            Else
                Exit Function
            End If


            If Not mblnStopRequested Then
                Dim objMachineEntry As DirectoryEntry = New DirectoryEntry(String.Format("WinNT://{0}", Me.AssignedServerName))
                LocalMachineSid = Me.GetMachineSID(objMachineEntry)
                objMachineEntry = Nothing
                Dim objGroupSid As SecurityIdentifier = New SecurityIdentifier(CType(parentEntry.Properties("ObjectSid").Value, Byte()), 0)

                Dim members As Object = Nothing

                ' Invokes the ADSI members method of the WinNT group. Each enumerated COM object
                ' is wrapped in a DirectoryEntry below.
                members = parentEntry.Invoke("members", Nothing)
                For Each objMember As Object In CType(members, IEnumerable)

                    blnHasMembers = True
                    ' Checked for every member, so the walk stops mid-group once mblnStopRequested is set.
                    ' Rows already written stay in mlstExpandedMembers and mdtMemberCache.
                    If (mblnStopRequested) Then
                        Exit Function
                    End If
                    ' The Try is per member, so a member whose SID or class cannot be read is
                    ' logged and the loop goes on to the next one.
                    Try
                        Dim sid As SecurityIdentifier = Nothing

                        ' The Using block disposes the member entry only after any recursive walk
                        ' that received it has returned.
                        Using objMemberEntry As DirectoryEntry = New DirectoryEntry(objMember)

                            sid = New SecurityIdentifier(DirectCast(objMemberEntry.Properties("ObjectSid").Value, Byte()), 0)
                            ' Members whose SID lies outside an account domain are always recorded
                            ' with the type "Well Known SID", whatever their class.
                            If Not sid.IsAccountSid Then
                                GetBasicMemberinformation(node, parentEntry, objMemberEntry, depth, strMember, strMemberType, strSubGroupMembers, False)
                                WriteGroupMembersToList(strMember, "Well Known SID", strSubGroupMembers)
                                StoreGroupMembersToTable(strServerName, Me.mstrMemberSid, strMember, "Well Known SID", strSubGroupMembers)
                            ElseIf sid.IsAccountSid And Not (String.Compare(objMemberEntry.SchemaClassName, "Group", True) = 0) Then
                                GetBasicMemberinformation(node, parentEntry, objMemberEntry, depth, strMember, strMemberType, strSubGroupMembers, False)
                                WriteGroupMembersToList(strMember, strMemberType, strSubGroupMembers)
                                StoreGroupMembersToTable(strServerName, Me.mstrMemberSid, strMember, strMemberType, strSubGroupMembers)

                            ElseIf (String.Compare(objMemberEntry.SchemaClassName, "Group", True) = 0) Then
                                ' A nested group's SID is resolved to an account name on
                                ' AssignedServerName, and that name decides which walk expands it.
                                ConvertSIDToAccountName(sid, Me.AssignedServerName, strAccountName)
                                strMember = strAccountName
                                If Not Me.IsLocalGroupForMembership(strMember) Then
                                    ' IsSubGroupEnabled is passed as True, so the domain walk
                                    ' writes the nested group as a row before expanding it.
                                    GetGroupMembersFromDcForGroup(node, act, parentEntry, strMember, depth + 1, strServerName, True)
                                Else
                                    ' Shifts the roles one level down: node stays the same, the
                                    ' current group becomes act, and the nested group becomes
                                    ' parentEntry.
                                    GetLocalGroupMemberForGroup(node, parentEntry, objMemberEntry, objMemberEntry.Name, depth + 1, strServerName)
                                End If
                            End If
                        End Using
                        ' Reset after each member, so a member whose helper call fails, or a group
                        ' branch that sets nothing, does not carry over the previous member's
                        ' strings.
                        strMember = String.Empty
                        strMemberType = String.Empty
                        strSubGroupMembers = String.Empty
                    Catch ex As Exception
                        WriteToLog(Err.Number, Err.Description & "GP: " & GP, "Built-in Reports", "GetLocalGroupMemberForGroup")
                    End Try
                Next

                ' blnHasMembers stays False only when the enumeration yields nothing.
                If Not blnHasMembers Then
                    ' if no member in group just write empty member
                    If depth = 0 Then
                        WriteGroupMembersToList("", "", "")
                        StoreGroupMembersToTable(strServerName, Me.mstrMemberSid, "", "", "")
                    Else
                        ' A nested empty group is written as a row naming the group itself. It is
                        ' passed as act with no parentEntry, so its sub-group text stays empty.
                        GetBasicMemberinformation(node, parentEntry, Nothing, depth, strMember, strMemberType, strSubGroupMembers, False)
                        WriteGroupMembersToList(strMember, strMemberType, "")
                        StoreGroupMembersToTable(strServerName, Me.mstrMemberSid, strMember, strMemberType, "")
                    End If

                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description & "GP: " & GP, "Built-in Reports", "GetLocalGroupMemberForGroup")
        End Try
        strMember = Nothing
        strMemberType = Nothing
        strSubGroupMembers = Nothing
    End Function

    ''' <summary>
    ''' Builds the strings for one row from SIDs resolved to account names. At depth 0, Members and
    ''' Type come from parentEntry and SubGroup is empty. At depth 1 or more, Members and Type come
    ''' from act and SubGroup from parentEntry. For example, a user U in nested local group G at
    ''' depth 1 gives Members "G", Type "Group" and SubGroup "U". Names resolve against
    ''' AssignedDomainController when IsSubGroupEnabled is set, and against AssignedServerName
    ''' otherwise.
    ''' </summary>
    Private Function GetBasicMemberinformation(ByVal node As DirectoryEntry, ByVal act As DirectoryEntry, ByVal parentEntry As DirectoryEntry _
                , ByVal depth As Integer, ByRef ParentMember As String, ByRef ParentType As String, ByRef ParentSubGroupMembers As String, Optional ByVal IsSubGroupEnabled As Boolean = False) As Object

        Dim ParentSID As SecurityIdentifier = Nothing
        Dim ChildSID As SecurityIdentifier = Nothing
        Dim strChildAccount As String = Nothing
        Dim ParentAccountName As String = Nothing
        Dim ChildAccount As String = Nothing
        Dim ParentSID1 As SecurityIdentifier = Nothing

        Try
            If (depth >= 1) Then ' for every depth except zero
                ParentSID1 = New SecurityIdentifier(CType(act.Properties("ObjectSid").Value, Byte()), 0)
                If (parentEntry IsNot Nothing) Then
                    ParentSID = New SecurityIdentifier(CType(parentEntry.Properties("ObjectSid").Value, Byte()), 0)
                    If (IsSubGroupEnabled) Then
                        ConvertSIDToAccountName(ParentSID, Me.AssignedDomainController, strChildAccount)
                        ParentSubGroupMembers = strChildAccount
                    Else
                        ConvertSIDToAccountName(ParentSID, Me.AssignedServerName, strChildAccount)
                        ParentSubGroupMembers = strChildAccount
                    End If
                End If
                ParentType = act.SchemaClassName
                ' Deeper than one level, Members is prefixed with node's name. For example, top
                ' group T and act G at depth 2 give "T -> G".
                If (depth > 1) Then
                    ChildSID = New SecurityIdentifier(CType(node.Properties("ObjectSid").Value, Byte()), 0)
                    If IsSubGroupEnabled Then
                        ConvertSIDToAccountName(ChildSID, Me.AssignedDomainController, ChildAccount)
                        ConvertSIDToAccountName(ParentSID1, Me.AssignedDomainController, ParentAccountName)
                    Else
                        ConvertSIDToAccountName(ChildSID, Me.AssignedServerName, ChildAccount)
                        ConvertSIDToAccountName(ParentSID1, Me.AssignedServerName, ParentAccountName)
                    End If
                    ParentMember = ChildAccount & " -> " & ParentAccountName
                Else
                    If (IsSubGroupEnabled) Then
                        ConvertSIDToAccountName(ParentSID1, Me.AssignedDomainController, ParentAccountName)
                        ParentMember = ParentAccountName
                    Else
                        ConvertSIDToAccountName(ParentSID1, Me.AssignedServerName, ParentAccountName)
                        ParentMember = ParentAccountName
                    End If
                End If
            Else
                ' At depth 0 parentEntry must be set, because its objectSid is read here without a
                ' null check.
                ParentSID = New SecurityIdentifier(CType(parentEntry.Properties("ObjectSid").Value, Byte()), 0)
                ParentSubGroupMembers = String.Empty
                ConvertSIDToAccountName(ParentSID, Me.AssignedServerName, strChildAccount)

                ParentMember = strChildAccount
                ParentType = parentEntry.SchemaClassName
            End If
        Catch ex As Exception
            ' On failure the ByRef outputs keep whatever they held before or were partly assigned,
            ' and the caller still writes them as a row.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetMemberDetails")
        End Try

    End Function

    ''' <summary>
    ''' Returns the account-domain part of the first local user's SID, so S-1-5-21-X-Y-Z-R yields
    ''' S-1-5-21-X-Y-Z. It returns Nothing when no user qualifies or an exception is logged.
    ''' </summary>
    Private Function GetMachineSID(parentEntry As DirectoryEntry) As SecurityIdentifier
        Dim machineSID As SecurityIdentifier = Nothing
        Dim domainSid As SecurityIdentifier = Nothing
        Dim children As DirectoryEntries = Nothing

        Try
            children = parentEntry.Children
            ' The schema filter limits the enumeration to user objects, so groups and other
            ' children are not examined.
            children.SchemaFilter.Add("user")

            For Each localMember As DirectoryEntry In children
                Dim localSID As SecurityIdentifier = New SecurityIdentifier(CType(localMember.Properties("objectSID").Value, Byte()), 0)
                domainSid = localSID.AccountDomainSid
                ' A SID without an account-domain part gives Nothing, and the loop moves on to the
                ' next user.
                If domainSid IsNot Nothing Then
                    machineSID = domainSid
                    Exit For
                End If
            Next

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetMachineSID")
        Finally
            children = Nothing
        End Try

        Return machineSID
    End Function

    ''' <summary>
    ''' Gets parent object details
    ''' </summary>
    Private Function GetMemberDetailsFromDC(ByVal node As DirectoryEntry, ByVal act As DirectoryEntry, ByVal parentEntry As DirectoryEntry, _
    ByVal depth As Integer, ByRef ParentMember As String, ByRef ParentType As String, ByRef ParentSubGroupMembers As String, Optional ByVal IsSubGroupEnabled As Boolean = False) As List(Of String)

        ' Produces the same strings as GetBasicMemberinformation for the domain walk, with the
        ' same depth rules and name resolution. It differs only in the arrow text and the log
        ' label.
        Dim ParentSID As SecurityIdentifier = Nothing
        Dim ChildSID As SecurityIdentifier = Nothing
        Dim strChildAccount As String = Nothing
        Dim ParentAccountName As String = Nothing
        Dim ChildAccount As String = Nothing
        Dim ParentSID1 As SecurityIdentifier = Nothing

        Try
            If (depth >= 1) Then ' for every depth except zero
                ParentSID1 = New SecurityIdentifier(CType(act.Properties("ObjectSid").Value, Byte()), 0)
                If (parentEntry IsNot Nothing) Then
                    ParentSID = New SecurityIdentifier(CType(parentEntry.Properties("ObjectSid").Value, Byte()), 0)
                    If (IsSubGroupEnabled) Then
                        ConvertSIDToAccountName(ParentSID, Me.AssignedDomainController, strChildAccount)
                        ParentSubGroupMembers = strChildAccount
                    Else
                        ConvertSIDToAccountName(ParentSID, Me.AssignedServerName, strChildAccount)
                        ParentSubGroupMembers = strChildAccount
                    End If
                End If
                ParentType = act.SchemaClassName
                If (depth > 1) Then
                    ChildSID = New SecurityIdentifier(CType(node.Properties("ObjectSid").Value, Byte()), 0)
                    If (IsSubGroupEnabled) Then
                        ConvertSIDToAccountName(ChildSID, Me.AssignedDomainController, ChildAccount)
                        ConvertSIDToAccountName(ParentSID1, Me.AssignedDomainController, ParentAccountName)
                    Else
                        ConvertSIDToAccountName(ChildSID, Me.AssignedServerName, ChildAccount)
                        ConvertSIDToAccountName(ParentSID1, Me.AssignedServerName, ParentAccountName)
                    End If
                    ' Here the arrow has no spaces, so top group T and act G at depth 2 give
                    ' "T->G", whereas the local helper gives "T -> G".
                    ParentMember = ChildAccount & "->" & ParentAccountName
                Else
                    If IsSubGroupEnabled Then
                        ConvertSIDToAccountName(ParentSID1, Me.AssignedDomainController, ParentAccountName)
                        ParentMember = ParentAccountName
                    Else
                        ConvertSIDToAccountName(ParentSID1, Me.AssignedServerName, ParentAccountName)
                        ParentMember = ParentAccountName
                    End If
                End If
            Else
                ParentSID = New SecurityIdentifier(CType(parentEntry.Properties("ObjectSid").Value, Byte()), 0)
                ParentSubGroupMembers = String.Empty
                ConvertSIDToAccountName(ParentSID, Me.AssignedServerName, strChildAccount)
                ParentMember = strChildAccount
                ParentType = parentEntry.SchemaClassName
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetGroupMemberDetails")
        End Try

    End Function

    ''' <summary>
    ''' Add member information to the result list
    ''' </summary>
    Private Sub WriteGroupMembersToList(ByVal ParentMember As String, ByVal ParentType As String, ByVal ParentSubGroupMembers As String)
        ' Every call site in this class pairs this with StoreGroupMembersToTable using the same
        ' values. The list and the table therefore grow together unless one of the two adds fails.
        Try
            ' The entries are anonymous types with Members, Type and SubGroup. Since mlstExpandedMembers holds
            ' Object, readers reach these properties only through late binding or reflection.
            With Me.mlstExpandedMembers
                .Add(New With {.Members = ParentMember, .Type = ParentType, .SubGroup = ParentSubGroupMembers})
            End With
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "WriteGroupMembersToList")
        End Try
    End Sub

    ''' <summary>
    ''' Values are placed by position, not by column name. mstrMemberSid lands in the UserName slot.
    ''' </summary>
    Private Sub StoreGroupMembersToTable(ByVal Servername As String, ByVal UserName As String, ByVal ParentMember As String, ByVal ParentType As String, ByVal ParentSubGroupMembers As String)
        Try
            ' Rows.Add throws when there are more values than columns. The row is then lost, but
            ' the matching list entry stays.
            Me.mdtMemberCache.Rows.Add(Servername, UserName, ParentMember, ParentType, ParentSubGroupMembers)
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "StoreGroupMembersToTable")
        End Try

    End Sub

End Class
