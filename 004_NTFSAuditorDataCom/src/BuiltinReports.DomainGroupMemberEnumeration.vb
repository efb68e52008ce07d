Imports System.IO
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.DirectoryServices
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.DirectoryServices.ActiveDirectory
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class BuiltinReports
    Dim DomainUsername As String
    Dim DomainPassword As String
    Dim IsAnalysisStopped As Boolean
    Dim strAccount As String
    ' SIDs of the groups whose members are being enumerated on the current nesting path.
    Dim EnumeratingGroupSids As New HashSet(Of String)
#Region "Internal Functions"
    Private Function EnumerateDomainGroupMembersForMemberServers1(TopUser As DirectoryEntry, AllUser As DirectoryEntry, ByVal dirGroup As DirectoryEntry, ByVal GroupSid As SecurityIdentifier, ByVal level As Integer, ByVal strServer As String)
        Dim member As Object = Nothing
        Dim strFolderGroups As String = String.Empty
        Dim strMembername As String = String.Empty
        Dim strFolderGroups1 As String = String.Empty
        Dim strFolderGroups2 As String = String.Empty
        Dim IsMemberexists As Boolean = False
        Dim cResults As SearchResultCollection = Nothing
        Dim strGroupAccountName As String = String.Empty
        Dim str As String = String.Empty
        Try
            Dim strUrl As String = String.Format("LDAP://{0}/<SID={1}>", AssignedDomainController, GroupSid.Value)
            Using dirGroupEntry As DirectoryEntry = New DirectoryEntry(strUrl)
                If Not String.IsNullOrEmpty(DomainPassword) AndAlso Not String.IsNullOrEmpty(DomainUsername) Then
                    With dirGroupEntry
                        .Username = DomainUsername
                        .Password = DomainPassword
                    End With
                End If
                If DoesGroupExist(dirGroupEntry, DomainUsername, DomainPassword) Then
                    dirGroupEntry.RefreshCache(New String() {"primaryGroupToken"})
                    Dim DirGroupPrimaryGroupToken As Integer = dirGroupEntry.Properties("primaryGroupToken").Value
                    If EnumerateEntireDirectoryWithPrimaryGroupId(DirGroupPrimaryGroupToken, cResults) Then
                        Using cResults
                            For Each result As SearchResult In cResults
                                If IsAnalysisStopped Then
                                    Exit Function
                                End If
                                Try
                                    Using de As Object = result.GetDirectoryEntry()
                                        FindDomaintypeForSID(dirGroup, dirGroupEntry, de, level, strFolderGroups2, strFolderGroups1, strFolderGroups, False)
                                        StoreBasicFolderSecurity(strFolderGroups2, strFolderGroups1, strFolderGroups)
                                        StoreBasicFolderSecurityToDB(AssignedServerName, strAccount, strFolderGroups2, strFolderGroups1, strFolderGroups)
                                        strFolderGroups2 = Nothing
                                        strFolderGroups1 = Nothing
                                        strFolderGroups = Nothing
                                    End Using
                                Catch ex As Exception
                                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "EnumerateDomainGroupMembersForMemberServers1")
                                End Try
                            Next
                        End Using
                    End If
                    member = dirGroupEntry.Properties("member")
                    If member IsNot Nothing Then
                        For Each dn As Object In member
                            IsMemberexists = True
                            If IsAnalysisStopped Then
                                Exit Function
                            End If
                            Try
                                If DoesGroupExist(String.Format("LDAP://{0}/{1}", AssignedDomainController, dn), DomainUsername, DomainPassword, str) Then
                                    Using dirItem As New DirectoryEntry((String.Format("LDAP://{0}/{1}", AssignedDomainController, dn)))
                                        If Not String.IsNullOrEmpty(DomainPassword) AndAlso Not String.IsNullOrEmpty(DomainUsername) Then
                                            With dirItem
                                                .Username = DomainUsername
                                                .Password = DomainPassword
                                            End With
                                        End If
                                        If String.Compare(dirItem.SchemaClassName, "Group", True) = 0 Then
                                            EnumerateDomainGroupMembersForMemberServers(dirGroupEntry, AllUser, dirItem, New SecurityIdentifier(DirectCast(dirItem.Properties("ObjectSid").Value, Byte()), 0), level + 1, strServer, True)
                                        Else
                                            If String.Compare(dirItem.SchemaClassName, "user", True) = 0 Then
                                                FindDomaintypeForSID(TopUser, dirGroupEntry, dirItem, level, strFolderGroups2, strFolderGroups1, strFolderGroups, False)
                                                StoreBasicFolderSecurity(strFolderGroups2, strFolderGroups1, strFolderGroups)
                                                StoreBasicFolderSecurityToDB(AssignedServerName, strAccount, strFolderGroups2, strFolderGroups1, strFolderGroups)
                                            Else
                                                Dim memberSID As New SecurityIdentifier(DirectCast(TopUser.Properties("ObjectSid").Value, Byte()), 0)
                                                Dim parentSID As New SecurityIdentifier(DirectCast(dirGroupEntry.Properties("ObjectSid").Value, Byte()), 0)
                                                ConvertSIDToAccountName(memberSID, AssignedDomainController, strMembername)
                                                ConvertSIDToAccountName(parentSID, AssignedDomainController, strGroupAccountName)
                                                If level <= 1 Then
                                                    strFolderGroups2 = strMembername
                                                    strFolderGroups1 = dirGroup.SchemaClassName
                                                    strFolderGroups = dirItem.Name
                                                Else
                                                    strFolderGroups2 = strMembername & "->" & strGroupAccountName
                                                    strFolderGroups1 = dirGroupEntry.SchemaClassName
                                                    strFolderGroups = dirItem.Name
                                                End If

                                                StoreBasicFolderSecurity(strFolderGroups2, strFolderGroups1, strFolderGroups)
                                                StoreBasicFolderSecurityToDB(AssignedServerName, strAccount, strFolderGroups2, strFolderGroups1, strFolderGroups)
                                            End If
                                        End If
                                    End Using
                                Else
                                    FindDomaintypeForSID(dirGroup, dirGroupEntry, Nothing, level, strFolderGroups2, strFolderGroups1, strFolderGroups, True)
                                    strFolderGroups = CStr(dn)
                                    StoreBasicFolderSecurity(strFolderGroups2, strFolderGroups1, strFolderGroups)
                                    StoreBasicFolderSecurityToDB(AssignedServerName, strAccount, strFolderGroups2, strFolderGroups1, strFolderGroups)
                                End If
                            Catch ex As Exception
                                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "EnumerateDomainGroupMembersForMemberServers2")
                            End Try
                        Next
                    End If
                End If
            End Using
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "EnumerateDomainGroupMembersForMemberServers1")
        End Try
    End Function
    Private Function EnumerateDomainGroupMembersForMemberServers(ByVal TopUser As DirectoryEntry, ByVal AllUser As DirectoryEntry, ByVal dirGroup As DirectoryEntry, ByVal GroupSid As SecurityIdentifier, ByVal level As Integer, ByVal strServer As String, Optional ByVal IncludeNestedGroups As Boolean = False)
        Dim member As Object = Nothing
        Dim strFolderGroups As String = String.Empty
        Dim IsMemberexists As Boolean = False
        Dim cResults As SearchResultCollection = Nothing
        Dim strName As String = String.Empty
        Dim str As String = String.Empty
        Dim strGroupAccountName As String = String.Empty
        Dim strAccountName As String = String.Empty
        Dim strGroupName As String = String.Empty
        ' A group nested back inside itself (A member of B, B member of A) is not entered again.
        If Not EnumeratingGroupSids.Add(GroupSid.Value) Then Exit Function
        Try
            Dim strUrl As String = String.Format("LDAP://{0}/<SID={1}>", AssignedDomainController, GroupSid.Value)
            Using dirGroupEntry As DirectoryEntry = New DirectoryEntry(strUrl)
                If Not String.IsNullOrEmpty(DomainPassword) AndAlso Not String.IsNullOrEmpty(DomainUsername) Then
                    With dirGroupEntry
                        .Username = DomainUsername
                        .Password = DomainPassword
                    End With
                End If
                If DoesGroupExist(dirGroupEntry, DomainUsername, DomainPassword) Then
                    dirGroupEntry.RefreshCache(New String() {"primaryGroupToken"})
                    Dim DirGroupPrimaryGroupToken As Integer = dirGroupEntry.Properties("primaryGroupToken").Value
                    If EnumerateEntireDirectoryWithPrimaryGroupId(DirGroupPrimaryGroupToken, cResults) Then
                        EnumerateDomainGroupMembersForMemberServers1(TopUser, AllUser, dirGroup, GroupSid, level, strServer)
                        Exit Function
                    End If
                    member = dirGroupEntry.Properties("member")
                    If member IsNot Nothing Then
                        For Each dn As Object In member
                            IsMemberexists = True
                            If IsAnalysisStopped Then
                                Exit Function
                            End If
                            Try
                                If DoesGroupExist(String.Format("LDAP://{0}/{1}", AssignedDomainController, dn), DomainUsername, DomainPassword, strName) Then
                                    Using dirItem As New DirectoryEntry((String.Format("LDAP://{0}/{1}", AssignedDomainController, dn)))
                                        If Not String.IsNullOrEmpty(DomainPassword) AndAlso Not String.IsNullOrEmpty(DomainUsername) Then
                                            With dirItem
                                                .Username = DomainUsername
                                                .Password = DomainPassword
                                            End With
                                        End If
                                        If String.Compare(dirItem.SchemaClassName, "Group", True) = 0 Then
                                            FindDomaintypeForSID(dirGroup, dirGroupEntry, dirItem, level, strFolderGroups, str, strGroupAccountName, False)

                                            StoreBasicFolderSecurity(strFolderGroups, str, strGroupAccountName)
                                            StoreBasicFolderSecurityToDB(AssignedServerName, strAccount, strFolderGroups, str, strGroupAccountName)
                                            EnumerateDomainGroupMembersForMemberServers(dirGroup, AllUser, dirGroupEntry, New SecurityIdentifier(DirectCast(dirItem.Properties("ObjectSid").Value, Byte()), 0), level + 1, strServer, False)
                                        Else
                                            If String.Compare(dirItem.SchemaClassName, "user", True) = 0 Then
                                                FindDomaintypeForSID(dirGroup, dirGroupEntry, dirItem, level, strFolderGroups, str, strGroupAccountName, False)
                                                StoreBasicFolderSecurity(strFolderGroups, str, strGroupAccountName)
                                                StoreBasicFolderSecurityToDB(AssignedServerName, strAccount, strFolderGroups, str, strGroupAccountName)
                                            Else
                                                Dim MemberSID As SecurityIdentifier
                                                Dim ParentSID As SecurityIdentifier
                                                If IncludeNestedGroups Then
                                                    MemberSID = New SecurityIdentifier(DirectCast(dirGroupEntry.Properties("ObjectSid").Value, Byte()), 0)
                                                Else
                                                    MemberSID = New SecurityIdentifier(DirectCast(dirGroup.Properties("ObjectSid").Value, Byte()), 0)
                                                End If
                                                ParentSID = New SecurityIdentifier(DirectCast(dirGroupEntry.Properties("ObjectSid").Value, Byte()), 0)
                                                ConvertSIDToAccountName(MemberSID, AssignedServerName, strAccountName)
                                                ConvertSIDToAccountName(ParentSID, AssignedServerName, strGroupName)
                                                If level <= 1 Then
                                                    strFolderGroups = strAccountName
                                                    str = dirGroup.SchemaClassName
                                                    strGroupAccountName = dirItem.Name
                                                Else
                                                    strFolderGroups = strAccountName & "->" & strGroupName
                                                    str = dirGroupEntry.SchemaClassName
                                                    strGroupAccountName = dirItem.Name
                                                End If
                                                StoreBasicFolderSecurity(strFolderGroups, str, strGroupAccountName)
                                                StoreBasicFolderSecurityToDB(AssignedServerName, strAccount, strFolderGroups, str, strGroupAccountName)
                                            End If
                                        End If
                                    End Using
                                Else
                                    FindDomaintypeForSID(dirGroup, dirGroupEntry, Nothing, level, strFolderGroups, str, strGroupAccountName, True)
                                    strGroupAccountName = CStr(dn)
                                    StoreBasicFolderSecurity(strFolderGroups, str, strGroupAccountName)
                                    StoreBasicFolderSecurityToDB(AssignedServerName, strAccount, strFolderGroups, str, strGroupAccountName)
                                End If
                            Catch ex As Exception
                                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "EnumerateDomainGroupMembersForMemberServers2")
                            End Try

                        Next
                    End If
                    member = Nothing
                    If Not IsMemberexists Then
                        FindDomaintypeForSID(dirGroup, dirGroupEntry, Nothing, level, strFolderGroups, str, strGroupAccountName, True)
                        strGroupAccountName = String.Empty
                        StoreBasicFolderSecurity(strFolderGroups, str, strGroupAccountName)
                        StoreBasicFolderSecurityToDB(AssignedServerName, strAccount, strFolderGroups, str, strGroupAccountName)
                    End If
                Else
                    strGroupAccountName = ""
                    str = "Group"
                    If level > 1 Then
                        Dim strUser As String = Nothing
                        Dim strMember As String = Nothing
                        ConvertSIDToAccountName(New SecurityIdentifier(DirectCast(dirGroup.Properties("ObjectSid").Value, Byte()), 0), AssignedServerName, strUser)
                        ConvertSIDToAccountName(GroupSid, AssignedServerName, strMember)
                        strFolderGroups = strUser & " -> " & strMember
                    Else
                        ConvertSIDToAccountName(GroupSid, AssignedServerName, strFolderGroups)
                    End If
                    StoreBasicFolderSecurity(strFolderGroups, str, strGroupAccountName)
                    StoreBasicFolderSecurityToDB(AssignedServerName, strAccount, strFolderGroups, str, strGroupAccountName)
                End If
            End Using
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "EnumerateDomainGroupMembersForMemberServers")
        Finally
            If cResults IsNot Nothing Then cResults.Dispose()
            EnumeratingGroupSids.Remove(GroupSid.Value)
        End Try
    End Function
    Private Function DoesGroupExist(ByVal path As String, ByVal strUserName As String, ByVal strPassword As String, ByRef accname As String) As Boolean
        Dim bln As Boolean = False
        Try
            Using dirItem As New DirectoryEntry(path)
                If Not String.IsNullOrEmpty(strPassword) AndAlso Not String.IsNullOrEmpty(strUserName) Then
                    With dirItem
                        .Username = strUserName
                        .Password = strPassword
                    End With
                End If
                accname = dirItem.Properties("name").Value
                bln = True
            End Using
        Catch ex As Exception

            bln = False
        End Try
        Return bln
    End Function
    Private Function EnumerateEntireDirectoryWithPrimaryGroupId(ByVal GroupId As Integer, ByRef resultsCollection As SearchResultCollection, Optional ByVal IsLocalMachine As Boolean = False) As Boolean
        Dim bln As Boolean = False
        Dim filter As String = String.Format("(&(primarygroupid={0})(objectclass=*))", GroupId)
        Dim path As String = Nothing
        Try
            If IsLocalMachine Then
                path = String.Format("LDAP://{0}", AssignedServerName)

            Else
                path = String.Format("LDAP://{0}", AssignedDomainController)
            End If
            Using directoryEntryObj As New DirectoryEntry(path)
                If Not String.IsNullOrEmpty(DomainPassword) AndAlso Not String.IsNullOrEmpty(DomainUsername) Then
                    With directoryEntryObj
                        .Username = DomainUsername
                        .Password = DomainPassword
                    End With
                End If
                If directoryEntryObj IsNot Nothing Then

                    Using directorySearchObj As New DirectorySearcher(directoryEntryObj, filter)
                        directorySearchObj.PageSize = 999
                        resultsCollection = directorySearchObj.FindAll()
                        If resultsCollection IsNot Nothing AndAlso resultsCollection.Count > 0 Then
                            bln = True
                        End If
                    End Using
                End If
            End Using
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "EnumerateEntireDirectoryWithPrimaryGroupId")
        End Try
        Return bln
    End Function
    Public Shared Function ConvertSIDToAccountName(SID As SecurityIdentifier, ServerName As String, ByRef strAccountName As String) As Boolean
        Dim psid() As Byte
        Dim cb As Long
        Dim bResult As Boolean
        Dim tmpName As String = ""
        Dim tmpDomain As String = ""
        ReDim psid(100)
        Try
            ConvertSIDToAccountName = False
            SID.GetBinaryForm(psid, 0)
            bResult = LookupAccountSid(ServerName, psid, tmpName, Len(tmpName), tmpDomain, Len(tmpDomain), cb)
            tmpName = StrDup(255, " ")
            tmpDomain = StrDup(255, " ")
            bResult = LookupAccountSid(ServerName, psid, tmpName, Len(tmpName), tmpDomain, Len(tmpDomain), cb)
            If bResult Then
                tmpDomain = Left(tmpDomain, InStr(tmpDomain, vbNullChar) - 1)
                tmpName = Left(tmpName, InStr(tmpName, vbNullChar) - 1)
                If Not String.IsNullOrEmpty(tmpDomain) Then
                    strAccountName = tmpDomain & "\" & tmpName
                Else
                    strAccountName = tmpName
                End If
                ConvertSIDToAccountName = True
            Else
                strAccountName = SID.Value
                ConvertSIDToAccountName = False
            End If
        Catch ex As Exception
            ConvertSIDToAccountName = False
        End Try
    End Function
    Private Function DoesGroupExist(ByVal dirItem As DirectoryEntry, ByVal strUserName As String, ByVal strPassword As String) As Boolean
        Dim bln As Boolean = False
        Dim accname As String = Nothing
        Try
            If Not String.IsNullOrEmpty(strPassword) AndAlso Not String.IsNullOrEmpty(strUserName) Then
                With dirItem
                    .Username = strUserName
                    .Password = strPassword
                End With
            End If
            accname = dirItem.Properties("name").Value
            bln = True
        Catch ex As Exception

            bln = False
        End Try
        Return bln
    End Function
    Private Function StoreBasicFolderProperties(ByVal strDatabase As String, ByVal FO_FilePath As String, ByVal FO_Owner As String, ByVal FO_CreationTime As String, ByVal FO_SharePath As String, ByVal FO_LastModifiedTime As String, ByVal FO_LastAccessTime As String, ByVal FO_ShareName As String, ByVal showFullPath As Boolean) As Boolean
        Dim cmd As Object = Nothing
        Dim CmdSQL As Object = Nothing
        Dim FO_FilePath_converted As String = String.Empty
        Try
            Dim strSQL As String = String.Empty
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GetLocationPath(FO_SharePath, FO_FilePath_converted, showFullPath)
                If Not IsValidFileSize(CurrentPath(DatabaseName)) Then DatabaseName = SwapDatabase(DatabaseName)
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If showFullPath Then
                        If FO_FilePath_converted.Length > 240 AndAlso FO_FilePath_converted.Length > 240 Then
                            FO_FilePath_converted = CreateTrimmedPath(FO_FilePath_converted)
                        End If
                    End If

                End If
                strSQL = "INSERT INTO " & strDatabase & " VALUES(" & Quotes(FO_FilePath) & "," & Quotes(FO_Owner) & "," & Quotes(FO_CreationTime) & "," & Quotes(FO_FilePath_converted) & "," & Quotes(FO_LastModifiedTime) & "," & Quotes(gPubLoginID) & "," & Quotes(FO_SharePath) & ")"
                ExecuteSQL(CurrentPath(DatabaseName), strSQL, "StoreBasicFolderProperties")
                Return True
            Else
                Return StoreBasicFolderPropertiesInSQL(strDatabase, FO_FilePath, FO_Owner, FO_CreationTime, FO_SharePath, FO_LastModifiedTime, FO_LastAccessTime, FO_ShareName, showFullPath)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderProperties")
            Return False
        Finally
            cmd = Nothing
            CmdSQL = Nothing
            FO_FilePath_converted = Nothing
        End Try
    End Function
    Private Function StoreBasicFolderPropertiesInSQL(ByVal strDatabase As String, ByVal FO_FilePath As String, ByVal FO_Owner As String, ByVal FO_CreationTime As String, ByVal FO_SharePath As String, ByVal FO_LastModifiedTime As String, ByVal FO_LastAccessTime As String, ByVal FO_ShareName As String, ByVal showFullPath As Boolean) As Boolean
        Dim MySQLCn As New SqlClient.SqlConnection
        Dim CmdSQL As SqlClient.SqlCommand
        Dim SQLQueryString As String = String.Empty
        Dim sSQL As String = String.Empty
        Dim FO_FilePath_converted As String = String.Empty
        Try
            Err.Number = 0
            GetLocationPath(FO_SharePath, FO_FilePath_converted, showFullPath)
            SQLQueryString = "SELECT * FROM [" & ADConnectionManager.GetSQLDBName() & "].dbo." & strDatabase & " Where 1=2"
            If OpenSQLConnection(MySQLCn, ADConnectionManager.GetSQLDBName()) Then
                sSQL = "Insert into [" & ADConnectionManager.GetSQLDBName() & "].dbo." & strDatabase & " values (" & Quotes(FO_FilePath) & "," & Quotes(FO_Owner) & "," & Quotes(FO_CreationTime) & "," & Quotes(FO_FilePath_converted) & "," & Quotes(FO_LastModifiedTime) & "," & Quotes(gPubLoginID) & "," & Quotes(FO_SharePath) & ")"
                CmdSQL = New SqlClient.SqlCommand(sSQL, MySQLCn)
                CmdSQL.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    CmdSQL.Cancel()
                    StoreBasicFolderPropertiesInSQL = False
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "InsertfailureStoreBasicFolderPropertiesInSQL")
                End If
                StoreBasicFolderPropertiesInSQL = True
            End If
            CloseSQLConnection(MySQLCn, True)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderPropertiesInSQL")
            CloseSQLConnection(MySQLCn, True)
            Return False
        Finally
            If CmdSQL IsNot Nothing Then CmdSQL.Dispose()
            MySQLCn = Nothing
            CmdSQL = Nothing
            FO_FilePath_converted = Nothing
        End Try
    End Function

    Private Function StoreBasicFolderSecurity(ByVal strDatabase As String, ByVal FS_FileOrFolderPath As String, ByVal FS_FileOrFolderName As String, ByVal FSUserorGroupName As String, ByVal FS_SharePath As String, ByVal FSFolderNameType As String, ByVal FSOwnerType As String, ByVal FSPermissionType As String, ByVal FSPropagationType As String, ByVal FSPermissions As String, ByVal FSInheritedFrom As String, ByVal FSEffectivePermission As String, ByVal AccountLogonName As String, ByVal AccLogonName As String, ByVal FS_FileOrFolderParentPath As String, ByVal AccessibilityState As String, ByVal showFullPath As Boolean, Optional ByVal AuditLastLogonTime As String = "") As Boolean
        Dim cmd As Object = Nothing
        Dim CmdSQL As Object = Nothing
        Dim blnResult As Boolean = False
        Dim strSQL As String = String.Empty
        Dim FS_FileOrFolderPath_converted As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GetLocationPath(FS_SharePath, FS_FileOrFolderPath_converted, showFullPath)
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If showFullPath Then
                        If FS_FileOrFolderPath_converted.Length > 240 Then
                            FS_FileOrFolderPath_converted = CreateTrimmedPath(FS_FileOrFolderPath_converted)
                        End If
                    End If
                End If
                strSQL = "INSERT INTO " & strDatabase & " VALUES('" & Replace(FS_FileOrFolderPath, "'", "''") & "','" & Replace(FS_FileOrFolderName, "'", "''") & "','" & Replace(FSUserorGroupName, "'", "''") & "','" & Replace(FS_FileOrFolderPath_converted, "'", "''") & "','" & Replace(FSFolderNameType, "'", "''") & "','" & Replace(FSOwnerType, "'", "''") & "','" & Replace(FSPermissionType, "'", "''") & "','" & Replace(FSPropagationType, "'", "''") & "','" & Replace(FSInheritedFrom, "'", "''") & "','" & Replace(FSEffectivePermission, "'", "''") & "','" & Replace(FSPermissions, "'", "''") & "','" & Replace(AccountLogonName, "'", "''") & "','" & Replace(AccLogonName, "'", "''") & "','" & Replace(FS_FileOrFolderParentPath, "'", "''") & "','" & Replace(AccessibilityState, "'", "''") & "','" & Replace(FS_SharePath, "'", "''") & "')"
                ExecuteSQL(CurrentPath(DatabaseName), strSQL, "StoreBasicFolderSecurity")
                blnResult = True
            Else
                blnResult = StoreBasicFolderSecurityInSQL(strDatabase, FS_FileOrFolderPath, FS_FileOrFolderName, FSUserorGroupName, FS_SharePath, FSFolderNameType, FSOwnerType, FSPermissionType, FSPropagationType, FSPermissions, FSInheritedFrom, FSEffectivePermission, AccountLogonName, AccLogonName, FS_FileOrFolderParentPath, AccessibilityState, showFullPath)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderSecurity")
        Finally
            cmd = Nothing
            CmdSQL = Nothing
            FS_FileOrFolderPath_converted = Nothing
        End Try
        Return blnResult
    End Function
#End Region

End Class
