' Computes per-account effective NTFS permissions for one file and writes them as report rows, and
' also stores file property rows. GetUsersEffectivePermissionFromDictionary_File walks each SID
' key of the file's permission dictionary. It merges in rights from groups the SID belongs to and
' from the well-known Authenticated Users and Everyone SIDs, then builds an inheritance text and
' passes the SID to StoreEffectivePermissionForUser_File. That method combines the allow and deny
' sets and resolves the account and its directory status through the shared mdictDomainControllers
' cache. It can drop disabled or expired users, then sends the row to the OLE DB, SQL or SQLCE
' store path chosen by ADConnectionManager.BackEndDatabase.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Security.Principal
Imports System.Text
Imports AuditorHelpers
Imports NTFSSecurityManagementSuiteCommon
Imports VB = Microsoft.VisualBasic

Partial Public Class BuiltinReports


    ''' <summary>
    ''' Skip flag decided in StoreEffectivePermissionForUser_File and read by its store branches; it
    ''' is only reassigned when DisabledAccounts or ExpiredAccounts is set, otherwise it keeps
    ''' whatever value the previous call left.
    ''' </summary>
    Private mblnSkipAccountByStatus As Boolean


    ''' <summary>
    ''' For each SID key in dicFile, folds group rights into dicNewFile, builds a line per
    ''' contributing group plus a closing "Explicitly assigned", and stores the result through
    ''' StoreEffectivePermissionForUser_File. The inheritance text for a user in one matching group
    ''' plus Authenticated Users is two lines, each the INHERITEDFRO constant, a space, the name and
    ''' CRLF, followed by "Explicitly assigned". dicNewFile is the dictionary later read with
    ''' SID-plus-suffix keys, so merges must finish before the store call for that key.
    ''' </summary>
    Private Sub GetUsersEffectivePermissionFromDictionary_File(ByRef dicFile As Dictionary(Of String, String), ByRef dicNewFile As Dictionary(Of String, String), ByRef dicMemberFile As Dictionary(Of String, String), ByRef dicMemberNewFile As Dictionary(Of String, String), ByRef dicNewFileLocalUsersAndGroups As Dictionary(Of String, String), ByRef dicFileLocalUsersAndGroups As Dictionary(Of String, String), ByRef shareName As String, ByRef folderName As String, _
                    folderPath As String, strDomainName As String, ownerName As String)
        Dim memberType As String
        Dim subGroupMembers As String
        Dim strUser As String = String.Empty

        Dim strRet As String = String.Empty
        memberType = String.Empty
        subGroupMembers = String.Empty
        Dim alUsersAndGroups As List(Of String)
        Dim sb As StringBuilder
        Dim userName As String = String.Empty
        alUsersAndGroups = New List(Of String)
        sb = New StringBuilder

        Try
            ' With an empty dicFile nothing is stored, but the two GetMembersFromDic calls after
            ' the loop still run.
            If dicFile.Count > 0 Then
                For Each fileKey As String In dicFile.Keys
                    ' When there are no member groups, only the two well-known local SIDs can
                    ' contribute rights to this key.
                    If dicMemberFile.Count > 0 Then
                        For Each memberKey As String In dicMemberFile.Keys
                            userName = String.Empty
                            ' userName is filled through the ByRef argument and only recorded when
                            ' the call reports membership.
                            If IsUserMemberOfGroup(fileKey, memberKey, userName) Then
                                alUsersAndGroups.Add(userName)
                                ' Source is the member permission dictionary and target is
                                ' dicNewFile, so the group's rights end up under this SID's keys.
                                MergeGroupPermissionToUser(memberKey, fileKey, dicMemberNewFile, dicNewFile)
                            End If
                        Next
                        ' Keys are taken from dicNewFileLocalUsersAndGroups, while the rights are
                        ' merged from dicFileLocalUsersAndGroups.
                        For Each groupKey As String In dicNewFileLocalUsersAndGroups.Keys
                            ' A guest account never receives the Authenticated Users (S-1-5-11)
                            ' rights; the Everyone check below applies whether or not the SID is a
                            ' guest.
                            If Not IsGuestAccount(fileKey) Then
                                If groupKey = "S-1-5-11" Then
                                    alUsersAndGroups.Add("Authenticated Users")
                                    MergeGroupPermissionToUser(groupKey, fileKey, dicFileLocalUsersAndGroups, dicNewFile)

                                End If
                            End If
                            ' Everyone (S-1-1-0) rights are merged but the name is not added to
                            ' alUsersAndGroups, so it does not appear in the inheritance text.
                            If groupKey = "S-1-1-0" Then
                                MergeGroupPermissionToUser(groupKey, fileKey, dicFileLocalUsersAndGroups, dicNewFile)
                            End If
                        Next

                    Else
                        ' Same well-known SID handling as the member branch, used when no member
                        ' groups exist.
                        For Each localKey As String In dicNewFileLocalUsersAndGroups.Keys
                            If Not IsGuestAccount(fileKey) Then
                                If localKey = "S-1-5-11" Then
                                    alUsersAndGroups.Add("Authenticated Users")
                                    MergeGroupPermissionToUser(localKey, fileKey, dicFileLocalUsersAndGroups, dicNewFile)

                                End If
                            End If
                            If localKey = "S-1-1-0" Then
                                MergeGroupPermissionToUser(localKey, fileKey, dicFileLocalUsersAndGroups, dicNewFile)
                            End If
                        Next

                    End If
                    ' Each recorded group name becomes one CRLF-terminated line, in the order the
                    ' names were found.
                    For Each userOrGroup As String In alUsersAndGroups
                        If sb.ToString <> "" Then
                            sb.Append(INHERITEDFRO).Append(VB.Space(1)).Append(userOrGroup).Append(vbCrLf)
                        Else
                            sb.Append(INHERITEDFRO).Append(VB.Space(1)).Append(userOrGroup).Append(vbCrLf)
                        End If
                    Next
                    ' Always added last, so a SID with no group sources gets this text alone as
                    ' its inheritance type.
                    sb.Append("Explicitly assigned")
                    ' The SID key itself is passed as sid; the built text is passed as
                    ' inheritanceType.
                    StoreEffectivePermissionForUser_File(dicNewFile, fileKey, strDomainName, shareName, folderName, folderPath, sb.ToString, ownerName)
                    ' Both buffers are reset per key so one SID's group names do not carry into
                    ' the next SID's text.
                    alUsersAndGroups.Clear()
                    sb.Length = 0
                Next
            End If

            ' Called once per invocation after every SID key is handled, first for the member
            ' dictionaries and then for the local dictionaries.
            GetMembersFromDic(dicMemberNewFile, dicMemberFile, shareName, folderName, folderPath)
            GetMembersFromDic(dicFileLocalUsersAndGroups, dicNewFileLocalUsersAndGroups, shareName, folderName, folderPath)
        Catch ex As Exception
            ' Exceptions are logged and swallowed; rows stored before the failure remain and the
            ' caller gets no signal.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetUsersEffectivePermissionFromDictionary_File")
        Finally
            strUser = Nothing
            strRet = Nothing
            memberType = Nothing
            subGroupMembers = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Inserts one effective-permission row and opens and closes its own OLE DB connection for
    ''' every call. On the MSAccess backend it derives the stored path, builds an INSERT with each
    ''' value wrapped by mFunctions.Quotes, and runs it against CurrentPath(DatabaseName). Any other
    ''' backend is forwarded to the StoreEffectivePermissionForUserSQL overload that takes no
    ''' connection. extraInfo1 and extraInfo2 are not part of the Access query and are only
    ''' forwarded. Returns True only after ExecuteNonQuery completes.
    ''' </summary>
    Private Function StoreEffectivePermissionForUserOLEDB(ByVal tableName As String, ByVal hostName As String, ByVal shareName As String, ByVal folderName As String, ByVal folderPath As String, ByVal userGroupName As String, ByVal effectivePermissions As String, ByVal extraInfo1 As String, ByVal extraInfo2 As String, ByVal inheritanceType As String, ByVal members As String, ByVal memberType As String, ByVal subGroupMembers As String, ByVal trimLongPath As Boolean, Optional ByVal accountType As String = "") As Boolean
        Dim connection As OleDbConnection = Nothing
        Dim dbWrite As Object = Nothing
        Dim returnStatus As Boolean = False
        connection = Nothing
        dbWrite = Nothing

        Dim volumeSerial As String = String.Empty
        Dim locationPath As String = String.Empty

        Try
            '// Store File Permissions
            '//
            Dim query As String

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' locationPath is filled through its ByRef argument from folderPath.
                GetLocationPath(folderPath, locationPath, trimLongPath)

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Trimming only happens when trimLongPath is True: a 300-character path goes
                    ' through CreateTrimmedPath, while a path of exactly 240 characters is kept.
                    If (trimLongPath) AndAlso locationPath.Length > 240 AndAlso locationPath.Length > 240 Then
                        locationPath = CreateTrimmedPath(locationPath)
                    End If
                End If
                ' Column and value order must stay aligned: [SecFolder/FilePath] gets the possibly
                ' trimmed locationPath, [FullFolderPath] the untrimmed folderPath, and [Account
                ' Type] gets accountType, which callers fill with an account status string.
                query = "INSERT INTO " & tableName & "([Host Name],[SecShareName],[SecFolder/FileName],[SecFolder/FilePath],[User/Group Name],[Effective Permissions],[Account Type],[Type (Inherited & Explicit)],[Members],[Member Type],[Sub-Group Members],[FullFolderPath]) VALUES (" & mFunctions.Quotes(hostName) & "," & mFunctions.Quotes(shareName) & "," & mFunctions.Quotes(folderName) & "," & mFunctions.Quotes(locationPath) & "," & mFunctions.Quotes(userGroupName) & "," & mFunctions.Quotes(effectivePermissions) & "," & mFunctions.Quotes(accountType) & "," & mFunctions.Quotes(inheritanceType) & "," & mFunctions.Quotes(members) & "," & mFunctions.Quotes(memberType) & "," & mFunctions.Quotes(subGroupMembers) & "," & mFunctions.Quotes(folderPath) & ")"

                ' If the connection cannot be opened, no insert is attempted and the result stays
                ' False.
                If mFunctions.OpenOLEDBConnection(connection, CurrentPath(DatabaseName)) = True Then
                    Try
                        Using command As New OleDbCommand()
                            With command
                                .CommandText = query
                                .Connection = connection
                                ' A timeout of 0 lets the command wait without limit instead of
                                ' failing on a slow database.
                                .CommandTimeout = 0
                                .ExecuteNonQuery()
                                .Dispose()
                                returnStatus = True
                            End With
                        End Using
                    Catch ex As Exception
                        ' A failed insert is logged and reported as False without ending the outer
                        ' Try.
                        WriteToLog(Err.Number, ex.Message, "Built-in Reports", "StoreFolderSecurity-ExecQuery")
                        returnStatus = False
                    End Try
                End If
                mFunctions.CloseOLEDBConnection(connection)
            Else

                ' The SQL signature takes accountType before inheritanceType, unlike this method's
                ' parameter order.
                returnStatus = StoreEffectivePermissionForUserSQL(tableName, hostName, shareName, folderName, folderPath, userGroupName, effectivePermissions, extraInfo1, extraInfo2, accountType, inheritanceType, members, memberType, subGroupMembers, trimLongPath)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFileSecuirty")
        Finally
            mFunctions.CloseOLEDBConnection(connection)
            connection = Nothing
            dbWrite = Nothing
            volumeSerial = Nothing
            locationPath = Nothing
        End Try
        Return returnStatus
    End Function

    ''' <summary>
    ''' Same insert as the overload above, but it uses connections the caller owns and never opens
    ''' or closes them. On the MSAccess backend the OLE DB connection must already be Open,
    ''' otherwise nothing is written and False is returned. On other backends only sqlConnection is
    ''' used and the SQL result is returned.
    ''' </summary>
    Private Function StoreEffectivePermissionForUserOLEDB(ByVal connection As OleDbConnection, ByVal sqlConnection As SqlConnection, ByVal tableName As String, ByVal hostName As String, ByVal shareName As String, ByVal folderName As String, ByVal folderPath As String, ByVal userGroupName As String, ByVal effectivePermissions As String, ByVal extraInfo1 As String, ByVal extraInfo2 As String, ByVal inheritanceType As String, ByVal members As String, ByVal memberType As String, ByVal subGroupMembers As String, ByVal trimLongPath As Boolean, Optional ByVal accountType As String = "") As Boolean

        Dim returnStatus As Boolean = False
        Dim volumeSerial As String = String.Empty
        Dim locationPath As String = String.Empty
        Try
            Dim query As String

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GetLocationPath(folderPath, locationPath, trimLongPath)

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If (trimLongPath) AndAlso locationPath.Length > 240 AndAlso locationPath.Length > 240 Then
                        locationPath = CreateTrimmedPath(locationPath)
                    End If
                End If
                query = "INSERT INTO " & tableName & "([Host Name],[SecShareName],[SecFolder/FileName],[SecFolder/FilePath],[User/Group Name],[Effective Permissions],[Account Type],[Type (Inherited & Explicit)],[Members],[Member Type],[Sub-Group Members],[FullFolderPath]) VALUES (" & mFunctions.Quotes(hostName) & "," & mFunctions.Quotes(shareName) & "," & mFunctions.Quotes(folderName) & "," & mFunctions.Quotes(locationPath) & "," & mFunctions.Quotes(userGroupName) & "," & mFunctions.Quotes(effectivePermissions) & "," & mFunctions.Quotes(accountType) & "," & mFunctions.Quotes(inheritanceType) & "," & mFunctions.Quotes(members) & "," & mFunctions.Quotes(memberType) & "," & mFunctions.Quotes(subGroupMembers) & "," & mFunctions.Quotes(folderPath) & ")"

                ' A closed or broken connection is not reopened here; the row is silently skipped.
                If connection.State = ConnectionState.Open Then
                    Try
                        Using command As New OleDbCommand()
                            With command
                                .CommandText = query
                                .Connection = connection
                                .CommandTimeout = 0
                                .ExecuteNonQuery()
                                .Dispose()
                                returnStatus = True
                            End With
                        End Using
                    Catch ex As Exception
                        WriteToLog(Err.Number, ex.Message, "Built-in Reports", "StoreFolderSecurity-ExecQuery")
                        returnStatus = False
                    End Try
                End If
            Else

                ' Forwards the caller's open SqlConnection, so the SQL insert also runs on a
                ' connection it does not own.
                returnStatus = StoreEffectivePermissionForUserSQL(sqlConnection, tableName, hostName, shareName, folderName, folderPath, userGroupName, effectivePermissions, extraInfo1, extraInfo2, accountType, inheritanceType, members, memberType, subGroupMembers, trimLongPath)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFileSecuirty")
        Finally
            volumeSerial = Nothing
            locationPath = Nothing
        End Try
        Return returnStatus
    End Function
    ''' <summary>
    ''' Inserts one effective-permission row on a caller-owned SqlConnection, qualifying the table
    ''' with the database name from ADConnectionManager.GetSQLDBName as [db].dbo.table. Unlike the
    ''' Access path, no 240-character trim is applied after GetLocationPath. Returns True when the
    ''' connection is open and ExecuteNonQuery does not throw. A closed connection returns False
    ''' without logging, and an exception is logged and also returns False.
    ''' </summary>
    Private Function StoreEffectivePermissionForUserSQL(ByVal sqlConnection As SqlConnection, ByVal tableName As String, ByVal hostName As String, ByVal shareName As String, ByVal folderName As String, ByVal folderPath As String, ByVal userGroupName As String, ByVal effectivePermissions As String, ByVal extraInfo1 As String, ByVal extraInfo2 As String, ByVal accountType As String, ByVal inheritanceType As String, ByVal members As String, ByVal memberType As String, ByVal subGroupMembers As String, ByVal trimLongPath As Boolean) As Boolean


        Dim dbWrite As SqlCommand
        Dim returnStatus As Boolean = False
        Dim query As String
        Dim volumeSerial As String = String.Empty
        Dim locationPath As String = String.Empty
        query = String.Empty


        Try
            GetLocationPath(folderPath, locationPath, trimLongPath)


            ' The connection is only checked here, never opened, so callers must open it before
            ' the first row.
            If sqlConnection.State = ConnectionState.Open Then

                ' Each value is wrapped by mFunctions.Quotes. The two path columns again receive
                ' locationPath and the full folderPath respectively.
                query = "Insert into [" & ADConnectionManager.GetSQLDBName() & "].dbo." & tableName & "([Host Name],[SecShareName],[SecFolder/FileName],[SecFolder/FilePath],[User/Group Name],[Effective Permissions] ,[Account Type],[Type (Inherited & Explicit)],[Members],[Member Type],[Sub-Group Members],[FullFolderPath]) values (" & mFunctions.Quotes(hostName) & "," & mFunctions.Quotes(shareName) & "," & mFunctions.Quotes(folderName) & "," & mFunctions.Quotes(locationPath) & "," & mFunctions.Quotes(userGroupName) & "," & mFunctions.Quotes(effectivePermissions) & "," & mFunctions.Quotes(accountType) & "," & mFunctions.Quotes(inheritanceType) & "," & mFunctions.Quotes(members) & "," & mFunctions.Quotes(memberType) & "," & mFunctions.Quotes(subGroupMembers) & "," & mFunctions.Quotes(folderPath) & ")"

                dbWrite = New SqlCommand(query, sqlConnection)

                dbWrite.ExecuteNonQuery()

                If Err.Number <> 0 Then
                    returnStatus = False
                    dbWrite.Cancel()
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFileSecuirtySQl(Storedata)")
                End If

                returnStatus = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFileSecuirtySQl")
        Finally
            dbWrite = Nothing
            volumeSerial = Nothing
            locationPath = Nothing

        End Try

        Return returnStatus
    End Function
    ''' <summary>
    ''' Stores one property row (type, path, owner) for a file or folder. On the MSAccess backend it
    ''' derives the stored path, may switch to another database file when the current one fails
    ''' IsValidFileSize, trims long paths when asked, and runs the INSERT through ExecuteSQL. Other
    ''' backends are delegated to StoreFileProperties_File. Returns the ExecuteSQL or delegate
    ''' result, or False on exception.
    ''' </summary>
    Private Function StoreFileProperties(ByVal tableName As String, ByVal hostName As String, ByVal shareName As String, ByVal folderName As String, ByVal folderType As String, ByVal fullPath As String, ByVal ownerName As String, ByVal trimLongPath As Boolean) As Boolean
        Dim connection As Object = Nothing
        Dim dbWrite As Object = Nothing
        Dim returnStatus As Boolean
        Dim volumeSerial As String = String.Empty
        Dim locationPath As String = String.Empty
        Try
            Dim query As String
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GetLocationPath(fullPath, locationPath, trimLongPath)

                ' SwapDatabase reassigns the shared DatabaseName, so this insert and every later
                ' CurrentPath(DatabaseName) use, including the permission inserts, go to the
                ' swapped file.
                If Not IsValidFileSize(CurrentPath(DatabaseName)) Then
                    DatabaseName = SwapDatabase(DatabaseName)
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Same rule as the permission insert: only when trimLongPath is True and the
                    ' path exceeds 240 characters.
                    If (trimLongPath) AndAlso locationPath.Length > 240 AndAlso locationPath.Length > 240 Then
                        locationPath = CreateTrimmedPath(locationPath)
                    End If
                End If

                query = String.Empty

                ' [Share Path] comes from strShareUNCPath, not from a parameter, so that value
                ' must be set for the current share before this is called.
                query = "INSERT INTO " & tableName & "([Host Name],[Share Name],[Folder/File Name],[Folder/File Type],[Folder/File Path],[Owner],[Share Path],[Full Path]) VALUES (" & mFunctions.Quotes(hostName) & "," & mFunctions.Quotes(shareName) & "," & mFunctions.Quotes(folderName) & "," & mFunctions.Quotes(folderType) & "," & mFunctions.Quotes(locationPath) & "," & mFunctions.Quotes(ownerName) & "," & mFunctions.Quotes(strShareUNCPath) & "," & mFunctions.Quotes(fullPath) & ")"

                ' The backend result is returned unchanged; ExecuteSQL receives the database path
                ' and a label for logging.
                returnStatus = ExecuteSQL(CurrentPath(DatabaseName), query, "StoreFileProperties")
            Else

                returnStatus = StoreFileProperties_File(tableName, hostName, shareName, folderName, folderType, fullPath, ownerName, trimLongPath)
            End If

        Catch ex As Exception
            ' Any exception reports failure to the caller after logging.
            returnStatus = False
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFileProperties")
        Finally
            connection = Nothing
            dbWrite = Nothing
            locationPath = Nothing
        End Try

        Return returnStatus
    End Function

    ''' <summary>
    ''' Turns the merged rights for one SID into a stored row. It reads four right lists from
    ''' dicPermissions, resolves effective rights in two passes, and translates the SID to a name
    ''' and type. For users it adds owner and administrator rights and looks up the account status
    ''' through a domain controller. It may skip disabled or expired users, formats the rights, and
    ''' stores the row on the MSAccess or SQLCE backend; any other backend stores nothing here.
    ''' </summary>
    Private Sub StoreEffectivePermissionForUser_File(ByVal dicPermissions As Dictionary(Of String, String), ByRef sid As String, ByVal strDomainName As String, ByRef shareName As String, ByRef folderName As String, ByRef folderPath As String, ByRef inheritanceType As String, ByRef ownerName As String)
        Dim strAccount As String
        Dim useGlobalCatalog As Boolean, dcFound As Boolean, isDisabled As Boolean
        Dim strMemberOf As String
        Dim dcSearchMode As DomainLookup.DCSearchMode
        Dim reportedValues As List(Of String)
        Dim accountStatusObject As AccountObjectStatus
        Dim dcEntry As Object, dcSearcher As Object
        Dim permissions As String()
        Dim dcConnection As Object = Nothing
        Dim accountStatus As String
        Dim allowPermissions As String = String.Empty
        Dim allowNIPermissions As String, effectivePermissions As String, effectiveNIPermissions As String
        Dim sbPermissions As StringBuilder
        Dim denyPermissions As String = String.Empty
        effectivePermissions = String.Empty
        sbPermissions = New StringBuilder
        allowNIPermissions = String.Empty
        Dim denyNIPermissions As String = String.Empty
        effectiveNIPermissions = String.Empty
        reportedValues = New List(Of String)
        strAccount = String.Empty
        strMemberOf = String.Empty
        useGlobalCatalog = False
        accountStatusObject = Nothing
        isDisabled = False
        dcSearcher = Nothing
        dcEntry = Nothing
        Dim accountADsPath As String
        Dim dcResult As Object = Nothing
        accountADsPath = String.Empty
        accountStatus = String.Empty
        Dim sbPermissionList As StringBuilder
        Dim accountType As String, accountName As String
        Dim sidObject As SecurityIdentifier
        Dim dcInfo As DomainDCInfo
        Dim index As Integer
        Dim reportedValue As String

        Try
            allowPermissions = String.Empty
            denyPermissions = String.Empty
            effectivePermissions = String.Empty
            ' Keys are the SID plus a suffix, for example the SID followed by "$AllowNI"; a
            ' missing key leaves that list as Nothing, and RemoveDuplicatePermissions then handles
            ' it.
            dicPermissions.TryGetValue(sid & ALLOW, allowPermissions)
            dicPermissions.TryGetValue(sid & DENY, denyPermissions)
            dicPermissions.TryGetValue(sid & "$AllowNI", allowNIPermissions)
            dicPermissions.TryGetValue(sid & "$DenyNI", denyNIPermissions)
            allowPermissions = RemoveDuplicatePermissions(allowPermissions)
            denyPermissions = RemoveDuplicatePermissions(denyPermissions)
            allowNIPermissions = RemoveDuplicatePermissions(allowNIPermissions)
            denyNIPermissions = RemoveDuplicatePermissions(denyNIPermissions)
            ' The first pass subtracts the plain deny list from the plain allow list; its result
            ' is appended to the NI allow list so the second pass applies the NI deny list to both
            ' sets.
            ComputeEffectivePermissions(allowPermissions, denyPermissions, effectivePermissions)
            allowNIPermissions &= effectivePermissions
            ComputeEffectivePermissions(allowNIPermissions, denyNIPermissions, effectiveNIPermissions)
            effectiveNIPermissions = RemoveDuplicatePermissions(effectiveNIPermissions)
            ' Only the second-pass result is kept as the final effective list.
            effectivePermissions = ""
            effectivePermissions &= effectiveNIPermissions
            effectivePermissions = RemoveDuplicatePermissions(effectivePermissions)
            ' The SecurityIdentifier constructor throws on a malformed SID string, which lands in
            ' the Catch and stores nothing for this key.
            sidObject = New SecurityIdentifier(sid)
            sbPermissionList = New StringBuilder
            accountName = String.Empty
            accountType = String.Empty
            ' accountName and accountType are filled through ByRef arguments; the account type
            ' then decides the user-only steps below.
            TranslateAccountSid(sidObject, AssignedServerName, accountName, accountType, "")
            If accountType = "User" Then
                ' Admin-group members and the file owner get both rights added with the same '#'
                ' separator that the Split below uses.
                If IsMemberOfAdminstrator(accountName) Then
                    effectivePermissions &= "Read Permissions#Change Permissions#"
                End If
                If String.Equals(accountName, ownerName, StringComparison.InvariantCultureIgnoreCase) Then
                    effectivePermissions &= "Read Permissions#Change Permissions#"
                End If
            End If

            ' Directory status is only looked up for user accounts; groups keep an empty status.
            If accountType = "User" Then
                dcInfo = Nothing
                ' Lookup is case-insensitive and done under the lock because the cache is shared;
                ' entries are added with upper-cased keys, so a domain given as "corp" and later
                ' "CORP" maps to one entry.
                If Not VB.IsNothing(mdictDomainControllers) AndAlso mdictDomainControllers.Count > 0 Then
                    SyncLock mdictDomainControllers
                        For Each pair As KeyValuePair(Of String, DomainDCInfo) In mdictDomainControllers
                            If String.Equals(pair.Key, strDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                                dcInfo = pair.Value
                                Exit For
                            End If
                        Next
                    End SyncLock
                End If
                ' A cache hit restores the controller name and the credential fields so the status
                ' query below uses the right domain.
                If Not VB.IsNothing(dcInfo) Then
                    AssignedDomainController = dcInfo.DCName
                    mstrDomainUserName = dcInfo.UserName
                    mstrDomainPassword = dcInfo.Password
                    mblnHasRights = dcInfo.IsHasRights
                Else


                    ' On a miss the controller is discovered, and on success it is cached together
                    ' with the credential fields as they stand after discovery.
                    AssignedDomainController = GetDomainController(strDomainName, dcConnection, dcSearchMode, dcFound, dcEntry, useGlobalCatalog, dcSearcher, dcResult)

                    ' Without a controller the lookup is only logged; the status stays empty and
                    ' the row is still stored.
                    If AssignedDomainController = String.Empty Then
                        WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "StoreEffectivePermissionForUser")
                    Else
                        SyncLock mdictDomainControllers
                            If Not mdictDomainControllers.ContainsKey(strDomainName.ToUpper) Then
                                mdictDomainControllers.Add(strDomainName.ToUpper, New DomainDCInfo With {.DomainName = strDomainName, .DCName = AssignedDomainController, .UserName = mstrDomainUserName, .Password = mstrDomainPassword, .IsHasRights = mblnHasRights})
                            End If
                        End SyncLock
                    End If


                End If
                If Not String.IsNullOrEmpty(AssignedDomainController) Then

                    ' accountADsPath is filled through its ByRef argument; an empty result leaves
                    ' the status empty.
                    GetUserADsPath(accountName, accountADsPath)

                    If Not String.IsNullOrEmpty(accountADsPath) Then
                        ' With mblnHasRights the status object gets empty credentials; otherwise
                        ' it gets the stored domain user name and password.
                        If mblnHasRights Then
                            accountStatusObject = New AccountObjectStatus(accountADsPath, "", "", False, Nothing, Nothing)
                        Else
                            accountStatusObject = New AccountObjectStatus(accountADsPath, mstrDomainUserName, mstrDomainPassword, False, Nothing, Nothing)
                        End If

                        ' The status text is wrapped with the account type, for example "Disabled"
                        ' becomes "User (Disabled)" and an empty status becomes "User (Active)";
                        ' the filter below compares these exact strings.
                        accountStatus = accountStatusObject.GetAccountStatus(False, 0)
                        If Not String.IsNullOrEmpty(accountStatus) Then
                            accountStatus = accountType & " (" & accountStatus & ")"
                        Else
                            accountStatus = accountType & " (Active)"
                        End If
                    End If


                End If
            End If

            If accountName = UNKNOWN_ACCOUNT Then
                accountStatus = UNKNOWN_ACCOUNT
            End If
            ' With only DisabledAccounts set, "User (Expired, Disabled)" is skipped but "User
            ' (Expired)" is kept; with only ExpiredAccounts set, "User (Disabled)" is kept.
            If (DisabledAccounts Or ExpiredAccounts) Then
                mblnSkipAccountByStatus = False
                If DisabledAccounts Then
                    If accountStatus = "User (Disabled)" Then
                        mblnSkipAccountByStatus = True
                    ElseIf accountStatus = "User (Expired, Disabled)" Then
                        mblnSkipAccountByStatus = True
                    End If
                End If
                If ExpiredAccounts Then
                    If accountStatus = "User (Expired)" Then
                        mblnSkipAccountByStatus = True
                    ElseIf accountStatus = "User (Expired, Disabled)" Then
                        mblnSkipAccountByStatus = True
                    End If
                End If
            End If

            ' Rights are '#'-separated, so a trailing '#' yields an empty final element, which the
            ' loop below skips.
            permissions = Split(effectivePermissions, "#")

            ' When full control is present the list is not built, since the row stores the text
            ' "Full control" instead.
            If Not IsFullControlPermission(permissions) Then
                For index = 0 To permissions.Length - 1
                    If Not String.IsNullOrEmpty(permissions(index)) Then
                        If Not String.IsNullOrEmpty(sbPermissionList.ToString) Then
                            ' Each right becomes its own line ending in a space and CRLF, so
                            ' "Read#Write#" formats as "Read \r\nWrite \r\n".
                            sbPermissionList.Append(permissions(index)).Append(" ").Append(vbCrLf)
                        Else
                            sbPermissionList.Append(permissions(index)).Append(" ").Append(vbCrLf)
                        End If
                    End If
                Next
            End If

            ' The MSAccess branch calls the self-connecting overload with empty member fields,
            ' trimLongPath False, and the account status passed as the account type. The SQLCE
            ' branch instead collects data in reportedValues.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' An account with no rights is still stored with empty permission text unless the
                ' status filter skips it.
                If IsArrayEmpty(permissions) AndAlso Not mblnSkipAccountByStatus Then
                    StoreEffectivePermissionForUserOLEDB(mstrPermissionTable, AssignedServerName, shareName, folderName, folderPath, accountName, "", "", "", inheritanceType, "", "", "", False, accountStatus)
                ElseIf IsFullControlPermission(permissions) Then
                    If Not mblnSkipAccountByStatus Then
                        StoreEffectivePermissionForUserOLEDB(mstrPermissionTable, AssignedServerName, shareName, folderName, folderPath, accountName, "Full control", "", "", inheritanceType, "", "", "", False, accountStatus)
                    End If
                ElseIf Not mblnSkipAccountByStatus Then
                    StoreEffectivePermissionForUserOLEDB(mstrPermissionTable, AssignedServerName, shareName, folderName, folderPath, accountName, sbPermissionList.ToString, "", "", inheritanceType, "", "", "", False, accountStatus)
                End If
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditor_BackEnd_Type.SQLCE35DB Then
                If IsArrayEmpty(permissions) AndAlso Not mblnSkipAccountByStatus Then
                    StoreEffectivePermissionForUser(mstrPermissionTable, AssignedServerName, shareName, folderName, folderPath, accountName, "", "", "", accountStatus, inheritanceType, "", "", "", reportedValues)
                ElseIf IsFullControlPermission(permissions) Then
                    If Not mblnSkipAccountByStatus Then
                        StoreEffectivePermissionForUser(mstrPermissionTable, AssignedServerName, shareName, folderName, folderPath, accountName, "Full control", "", "", accountStatus, inheritanceType, "", "", "", reportedValues)
                    End If
                ElseIf Not mblnSkipAccountByStatus Then
                    StoreEffectivePermissionForUser(mstrPermissionTable, AssignedServerName, shareName, folderName, folderPath, accountName, sbPermissionList.ToString, "", "", accountStatus, inheritanceType, "", "", "", reportedValues)
                End If
            End If

            ' On the SQLCE backend the values gathered by the store call are joined with ';' and
            ' handed to StoreFolderSecurity; an empty list produces an empty string.
            If ADConnectionManager.BackEndDatabase = NTFSAuditor_BackEnd_Type.SQLCE35DB Then
                reportedValue = String.Empty
                If reportedValues.Count > 0 Then
                    reportedValue = String.Join(";", reportedValues.ToArray)
                End If

                StoreFolderSecurity(mstrPermissionTable, reportedValue)
            End If


        Catch ex As Exception
            ' Exceptions are logged and swallowed, so a failure for one SID does not stop the
            ' caller's loop over the remaining keys.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreEffectivePermissionForUser_File")
        End Try
    End Sub

End Class
