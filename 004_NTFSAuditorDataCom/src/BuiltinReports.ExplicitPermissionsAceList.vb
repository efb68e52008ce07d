' Builds rows of a security vulnerability report from the explicit entries in one folder's NTFS
' access list. It also stores a folder's basic properties, either in an Access database through
' ADO-style recordsets or in SQL Server. VulnerabilitiesACEListForExplicitPermissions reads the
' folder's explicit access rules, resolves each trustee and can expand group members through the
' shared member cache. It hands each resulting row to StoreACEDetailsForSecurityVulnerabilities.
' It relies on state shared with the rest of BuiltinReports, such as mlstExpandedMembers,
' mdtMemberCache, mdictExceptionalPermissions, strShareUNCPath and AssignedServerName.
' StoreBasicFolderPropertiesForSecurityVulnerabilities picks its storage path from
' ADConnectionManager.BackEndDatabase and calls its InSQL counterpart for SQL Server.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSAuditorCommon
Imports System.Security.AccessControl

Partial Public Class BuiltinReports

#Region "Private variables Declaration"

#End Region

    ''' <summary>
    ''' Account names that act as a filter: when the dictionary has keys, only entries for these
    ''' accounts are reported. Only the keys are read here, and they are compared with the resolved
    ''' account name ignoring case. The field must be assigned before
    ''' VulnerabilitiesACEListForExplicitPermissions runs, because its Count is read without a check
    ''' for Nothing.
    ''' </summary>
    Private mdictExceptionalPermissions As Dictionary(Of String, List(Of String))

    ''' <summary>
    ''' Writes report rows for the explicit entries of the folder at strPath. GetAccessRules is
    ''' called with inherited rules excluded and identities typed as SecurityIdentifier, so each
    ''' rule carries a raw SID that TranslateAccountSid then resolves. One entry yields one row per
    ''' expanded group member, or a single row with empty member fields when no members were
    ''' expanded. Any exception is logged and ends the remaining entries for this folder; nothing is
    ''' rethrown.
    ''' </summary>
    Private Sub VulnerabilitiesACEListForExplicitPermissions(ByRef strServerName As String, ByRef ReportPath As String, ByRef strPath As String, ByRef strComments As String, ByRef strSearchString As String, ByRef assignDC As String)

        Dim ace As FileSystemAccessRule
        Dim objAccStatusAccount As NTFSSecurityManagementSuiteCommon.AccountObjectStatus = Nothing
        Dim acl As System.Security.AccessControl.AuthorizationRuleCollection = Nothing
        Dim objProtectSystemFile As Object = Nothing
        Dim objFileSecurity As System.Security.AccessControl.DirectorySecurity = Nothing
        Dim blnIsMemberFound As Boolean = False
        Dim drFilter() As DataRow = Nothing
        Dim strGroupName As String = String.Empty
        Dim strAccRights As String = String.Empty
        Dim strIsInherited As String = String.Empty
        Dim strAccType As String = String.Empty
        Dim strApplyTo As String = String.Empty
        Dim strAccResolvedFrom As String = String.Empty
        Dim Group As String = String.Empty
        Dim strInheritAccess As String = String.Empty
        Dim strGroupPath As String = String.Empty
        Dim strTemp As String = String.Empty
        Dim strAgeRule As String = String.Empty
        Dim sBuilder As New System.Text.StringBuilder
        Dim sMembersBuilder As New System.Text.StringBuilder
        Dim strServerNameNew As String = String.Empty
        Dim strMembers As String = String.Empty
        Dim strType As String = String.Empty
        Dim strTrusteeName As String = String.Empty
        Dim securityType As String = String.Empty
        Dim blnIsEveryoneGroup As Boolean = False
        Dim enumObjectType As NTFSSecurityManagementSuiteCommon.mGlob.ObjectType
        Dim objMappedDrive As Object = Nothing
        Dim objCredential As NTFSAuditorCommon.Impersonation.Credential
        Dim impersonate As Boolean
        Dim blnIsProtected As Boolean = False
        Dim objReg As Object = Nothing
        Dim hKey As Object = Nothing

        ' mlstExpandedMembers is shared across calls, so it is emptied first to keep members from a previous folder
        ' out of this folder's rows.
        mlstExpandedMembers.Clear()
        Dim strSingleAccRights As String = String.Empty

        Try
            ' The server name is taken from the UNC path itself, and AssignedServerName is set
            ' from it, so later member lookups and stored rows use the folder's host.
            strServerNameNew = GetServerNameFromUNCPath(strPath)
            AssignedServerName = strServerNameNew

            mstrCurrentFolder = strPath

            'Get the access control list
            objFileSecurity = System.IO.Directory.GetAccessControl(strPath)
            ' Any non-blank text in CancelTextBox raises mblnStopRequested; this method does not
            ' read the flag and still finishes the current folder.
            If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then
                mblnStopRequested = True
            End If
            ' strSingleAccRights, as left by GetFolderPermissionText, is passed unchanged to every
            ' row stored for this folder.
            GetFolderPermissionText(strPath, strSingleAccRights)
            'Get the access control list
            acl = objFileSecurity.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))

            ' The share name is taken from the share's UNC path, keeping only its last segment: if
            ' the share folder name comes back as \\srv\Data, GetFileName leaves Data. The value
            ' is the same for every row of this folder.
            strGroupPath = GetShareFolderNameFromUNCPath(strShareUNCPath)
            strGroupPath = IO.Path.GetFileName(strGroupPath)

            'Process for each record in the access control list
            For Each ace In acl
                ' Resolves this SID against the folder's server into strAccResolvedFrom, the
                ' account name, and Group, the account kind such as User, Group, Alias or Well
                ' Known Sid.
                TranslateAccountSid(CType(ace.IdentityReference, System.Security.Principal.SecurityIdentifier), strServerNameNew, strAccResolvedFrom, Group, "")
                ' The flag is reset for each entry because InterpretAccessMaskBasicRights may set
                ' it; when set, the rights text further down is built from strInheritAccess
                ' instead of strAccRights.
                blnIsEveryoneGroup = False
                strAccRights = InterpretAccessMaskBasicRights(ace.FileSystemRights, blnIsEveryoneGroup, strInheritAccess)
                ' GetApplyTo turns the inheritance and propagation flags into the applies-to text
                ' for the row.
                strApplyTo = GetApplyTo(ace.InheritanceFlags, ace.PropagationFlags, strPath)

                If ace.IsInherited = True Then
                    strIsInherited = YES
                Else
                    strIsInherited = NO
                End If

                If (ace.AccessControlType = AccessControlType.Allow) Then
                    strAccType = ALLOW_ONLY
                Else
                    strAccType = DENY_ONLY
                End If


                ' Alias and Group are reported alike as Group. Any other kind is copied as it
                ' stands and leaves enumObjectType with its earlier value; that value is read only
                ' in the group branch below, where it is always Group.
                If Group = "Alias" Or Group = "Group" Then
                    strGroupName = "Group"
                    enumObjectType = NTFSSecurityManagementSuiteCommon.mGlob.ObjectType.Group
                ElseIf Group = "User" Then
                    strGroupName = "User"
                    enumObjectType = NTFSSecurityManagementSuiteCommon.mGlob.ObjectType.User
                ElseIf Group = "Well Known Sid" Then
                    strGroupName = "Well Known Sid"
                    enumObjectType = NTFSSecurityManagementSuiteCommon.mGlob.ObjectType.WellKnownSID
                Else
                    strGroupName = Group
                End If

                ' For a user, the kind is extended with the account status: a status X returned by
                ' GetAccountStatus gives User (X), and an empty status gives User (Active).
                If Group = "User" Then
                    ' A domain controller is looked up for every user entry when assignDC is
                    ' given; otherwise the AssignedDomainController already held by the class is
                    ' used as it stands.
                    If Not String.IsNullOrEmpty(assignDC) Then
                        ' The mapped-drive, credential, protection and registry variables handed
                        ' over here start as Nothing or False in this method.
                        AssignedDomainController = GetDomainController(assignDC, objMappedDrive,
                            objCredential, impersonate, objProtectSystemFile, blnIsProtected, objReg, hKey)

                        ' An empty result is logged, and the status lookup below is then skipped,
                        ' so the row keeps the plain kind User.
                        If AssignedDomainController = String.Empty Then
                            WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect",
                                "Built-in Reports", "VulnerabilitiesACEListForExplicitPermissions")
                        End If
                    End If

                    If Not String.IsNullOrEmpty(AssignedDomainController) Then

                        GetSamAccountNameFromName(strAccResolvedFrom, strTrusteeName)

                        If Not String.IsNullOrEmpty(strTrusteeName) Then

                            ' With mblnHasRights the status check runs with empty credentials;
                            ' otherwise the stored domain user name and password are passed.
                            If mblnHasRights Then
                                objAccStatusAccount = New AccountObjectStatus(strTrusteeName, "",
                                    "", False, Nothing, Nothing)
                            Else
                                objAccStatusAccount = New AccountObjectStatus(strTrusteeName,
                                    mstrDomainUserName, mstrDomainPassword, False, Nothing, Nothing)
                            End If

                            strGroupName = objAccStatusAccount.GetAccountStatus(False, 0)

                            If Not String.IsNullOrEmpty(strGroupName) Then
                                strGroupName = Group & " (" & strGroupName & ")"
                            Else
                                strGroupName = Group & " (Active)"
                            End If
                        End If
                    End If
                End If

                ' Members are expanded only when the option is on, the account resolved, and the
                ' entry is a group or alias; users and well known SIDs get no member list.
                If IncludeMember = True And strAccResolvedFrom <> UNKNOWN_ACCOUNT Then
                    If (Group = "Group" Or Group = "Alias") Then


                        ' The five text columns are added on first use and in this order, so the
                        ' cache can be filtered by server and account and read back by position
                        ' below.
                        If Not mdtMemberCache.Columns.Contains("ServerName") Then
                            mobjNewColumn = New DataColumn
                            mobjNewColumn.ColumnName = "ServerName"
                            mobjNewColumn.DataType = System.Type.GetType("System.String")
                            mdtMemberCache.Columns.Add(mobjNewColumn)
                        End If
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
                        If Not mdtMemberCache.Columns.Contains("MemberType") Then
                            mobjNewColumn = New DataColumn
                            mobjNewColumn.ColumnName = "MemberType"
                            mobjNewColumn.DataType = System.Type.GetType("System.String")
                            mdtMemberCache.Columns.Add(mobjNewColumn)
                        End If
                        If Not mdtMemberCache.Columns.Contains("SubGroupMembers") Then
                            mobjNewColumn = New DataColumn
                            mobjNewColumn.ColumnName = "SubGroupMembers"
                            mobjNewColumn.DataType = System.Type.GetType("System.String")
                            mdtMemberCache.Columns.Add(mobjNewColumn)
                        End If

                        If mdtMemberCache.Rows.Count > 0 Then
                            ' Single quotes are doubled, as DataTable filter expressions require,
                            ' so an account named A'B appears in the filter as 'A''B'.
                            Dim sSearchString As String = "ServerName ='" & Replace(strServerNameNew, "'", "''") & "' And  UserName = '" & Replace(strAccResolvedFrom, "'", "''") & "'"
                            drFilter = mdtMemberCache.Select(sSearchString)
                            If drFilter.Length > 0 Then
                                blnIsMemberFound = True
                            Else
                                blnIsMemberFound = False
                            End If
                        End If
                        'If member is there in data table.
                        If blnIsMemberFound = True Then
                            ' Cached rows for this server and account are replayed into the list
                            ' through WriteGroupMembersToList. Ordinals 2, 3 and 4 are Members,
                            ' MemberType and SubGroupMembers when the columns were added in the
                            ' order above.
                            For j As Integer = 0 To drFilter.Length - 1
                                WriteGroupMembersToList(drFilter(j).Item(2), drFilter(j).Item(3), drFilter(j).Item(4))
                            Next
                        Else
                            ' On a cache miss, the account name is kept in mstrMemberSid and
                            ' GetMemberInformation expands the group against AssignedServerName;
                            ' the row writing below reads the result from mlstExpandedMembers.
                            mstrMemberSid = strAccResolvedFrom
                            ' mlstExpandedMembers is emptied before GetMemberInformation so that it holds only this
                            ' group's members.
                            mlstExpandedMembers.Clear()
                            GetMemberInformation(enumObjectType, strAccResolvedFrom, AssignedServerName)
                        End If

                    End If
                End If

                If IncludeMember = False Then
                    sBuilder.Clear()
                    sBuilder.Append("Option not selected")
                End If

                ' An unresolved account shows the unknown-account text in place of the kind or
                ' status, replacing any value set above.
                If String.Equals(strAccResolvedFrom, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then
                    strGroupName = strAccResolvedFrom
                End If
                ' Built fresh for each entry, it holds one rights line per permission, each ending
                ' with a space and a line break.
                Dim sFolderBuilder As New System.Text.StringBuilder

                If Not blnIsEveryoneGroup Then
                    If Not String.IsNullOrEmpty(sFolderBuilder.ToString()) Then
                        sFolderBuilder.Append(strAccRights).Append(" ").Append(vbCrLf)
                    Else
                        sFolderBuilder.Append(strAccRights).Append(" ").Append(vbCrLf)
                    End If
                Else
                    ' For a flagged entry, strInheritAccess holds permissions separated by #. For
                    ' example, A#B# gives the two lines "A " and "B ", and the empty trailing
                    ' piece is skipped.
                    Dim aryFolder() As String = Split(strInheritAccess, "#")
                    For Each item As String In aryFolder
                        If Not String.IsNullOrEmpty(item) Then
                            If Not String.IsNullOrEmpty(sFolderBuilder.ToString()) Then
                                sFolderBuilder.Append(item).Append(" ").Append(vbCrLf)
                            Else
                                sFolderBuilder.Append(item).Append(" ").Append(vbCrLf)
                            End If
                        End If
                    Next
                End If

                ' When mdictExceptionalPermissions has keys, a row is written only for an account matching a key, ignoring
                ' case. Entries for other accounts produce no row. When mdictExceptionalPermissions is empty, every entry
                ' is written.
                If mdictExceptionalPermissions.Count > 0 Then
                    For Each key As String In mdictExceptionalPermissions.Keys
                        If String.Equals(key, strAccResolvedFrom, StringComparison.InvariantCultureIgnoreCase) Then
                            ' Inside a match, rows are written as in the unfiltered branch: one
                            ' per expanded member, or else a single row with the member fields as
                            ' they stand.
                            If IncludeMember Then
                                If mlstExpandedMembers.Count > 0 Then
                                    ' mlstExpandedMembers holds Object, so Members, Type and SubGroup are resolved
                                    ' by late binding at run time. An item without them throws,
                                    ' which ends this folder through the Catch.
                                    For Each item In mlstExpandedMembers
                                        strMembers = item.Members
                                        strType = item.Type
                                        securityType = item.SubGroup
                                        StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, AssignedServerName, strGroupPath,
                                       ReportPath, strPath, strAccResolvedFrom, sFolderBuilder.ToString(), strIsInherited, strApplyTo, strGroupName, strAccType,
                                       strAgeRule, sMembersBuilder.ToString(), strMembers.ToString(), strType.ToString(), securityType.ToString(), strSingleAccRights, False, "")
                                    Next
                                Else
                                    StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, AssignedServerName, strGroupPath,
                                        ReportPath, strPath, strAccResolvedFrom, sFolderBuilder.ToString(), strIsInherited, strApplyTo, strGroupName, strAccType,
                                        strAgeRule, sMembersBuilder.ToString(), strMembers.ToString(), strType.ToString(), securityType.ToString(), strSingleAccRights, False, "")
                                End If
                            Else
                                StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, AssignedServerName, strGroupPath,
                                         ReportPath, strPath, strAccResolvedFrom, sFolderBuilder.ToString(), strIsInherited, strApplyTo, strGroupName, strAccType,
                                         strAgeRule, sMembersBuilder.ToString(), strMembers.ToString(), strType.ToString(), securityType.ToString(), strSingleAccRights, False, "")
                            End If
                            ' Stopping after the first matching key means that keys differing only
                            ' in case cannot write the same entry twice.
                            Exit For
                        End If
                    Next
                Else
                    ' Without member expansion, or with an empty member list, one row is written.
                    ' strMembers, strType and securityType are empty then, because they are reset
                    ' after each entry.
                    If IncludeMember Then
                        If mlstExpandedMembers.Count > 0 Then
                            For Each item In mlstExpandedMembers
                                strMembers = item.Members
                                strType = item.Type
                                securityType = item.SubGroup
                                StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, AssignedServerName, strGroupPath,
                                       ReportPath, strPath, strAccResolvedFrom, sFolderBuilder.ToString(), strIsInherited, strApplyTo, strGroupName, strAccType,
                                       strAgeRule, sMembersBuilder.ToString(), strMembers.ToString(), strType.ToString(), securityType.ToString(), strSingleAccRights, False, "")
                            Next
                        Else
                            StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, AssignedServerName, strGroupPath,
                                       ReportPath, strPath, strAccResolvedFrom, sFolderBuilder.ToString(), strIsInherited, strApplyTo, strGroupName, strAccType,
                                       strAgeRule, sMembersBuilder.ToString(), strMembers.ToString(), strType.ToString(), securityType.ToString(), strSingleAccRights, False, "")
                        End If
                    Else
                        StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, AssignedServerName, strGroupPath,
                                      ReportPath, strPath, strAccResolvedFrom, sFolderBuilder.ToString(), strIsInherited, strApplyTo, strGroupName, strAccType,
                                      strAgeRule, sMembersBuilder.ToString(), strMembers.ToString(), strType.ToString(), securityType.ToString(), strSingleAccRights, False, "")
                    End If
                End If
                ' The list and member fields are cleared after each entry, so members of one group
                ' are never written against the next entry.
                mlstExpandedMembers.Clear()

                strMembers = String.Empty
                strType = String.Empty
                securityType = String.Empty
            Next

        Catch ex As Exception
            ' Err.Number and Err.Description describe the caught exception here, because Visual
            ' Basic sets Err when a Catch block runs.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "VulnerabilitiesACEListForExplicitPermissions")

        Finally
            objFileSecurity = Nothing
            acl = Nothing
            Group = Nothing
            strAccResolvedFrom = Nothing
            strServerNameNew = Nothing
            strInheritAccess = Nothing
            strAccRights = Nothing
            strTemp = Nothing
            strMembers = Nothing
            strType = Nothing
            securityType = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Stores one row of folder properties: host, share name, sub-folders, folder path, owner,
    ''' share path and full path. On the Access path it returns True once Update runs, and False
    ''' when the connection or recordset fails to open, since False is the Boolean default.
    ''' Exceptions are logged and return False; other back ends return the result of the SQL Server
    ''' variant.
    ''' </summary>
    Private Function StoreBasicFolderPropertiesForSecurityVulnerabilities(ByVal strRecordSetName As String, ByVal strServerName As String, ByVal strShareDirectory As String, ByVal strSubFolders As String, ByVal strPath As String, ByVal strFileServer As String, ByVal strComments As String, ByVal strSearchString As String, ByVal blnIsProtected As Boolean) As Boolean

        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim strQuery As String = String.Empty
        Dim strFullPath As String = String.Empty

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                'Get the full path
                GetLocationPath(strPath, strFullPath, blnIsProtected)
                ' The database file size is checked before the connection opens. When
                ' IsValidFileSize rejects the current file, SwapDatabase changes DatabaseName, so
                ' this row is written to the swapped file.
                If Not IsValidFileSize(CurrentPath(DatabaseName)) Then
                    DatabaseName = SwapDatabase(DatabaseName)
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Only protected paths longer than 240 characters are shortened through
                    ' CreateTrimmedPath. A protected 300-character path is trimmed, while an
                    ' unprotected path of the same length is stored in full.
                    If blnIsProtected = True AndAlso strFullPath.Length > 240 Then
                        If strFullPath.Length > 240 Then
                            strFullPath = CreateTrimmedPath(strFullPath)
                        End If
                    End If
                End If
                If OpenConnection(objConnection, CurrentPath(DatabaseName)) = True Then
                    ' The 1=2 condition matches no rows, giving an empty recordset that carries
                    ' the table's columns, ready for AddNew.
                    strQuery = "SELECT * FROM " & strRecordSetName & " Where 1=2"
                    If OpenRecordSet(objRecordset, strQuery, objConnection, NTFSSecurityManagementSuiteCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSSecurityManagementSuiteCommon.mGlob.LockTypeEnum.adLockOptimistic, NTFSSecurityManagementSuiteCommon.mGlob.CursorLocationEnum.adUseClient) = True Then
                        ' Err.Number is reset so that a leftover error code does not make the
                        ' check after the field assignments cancel a good row.
                        Err.Number = 0
                        objRecordset.AddNew()
                        objRecordset("Host Name") = strServerName
                        objRecordset("Share Name") = strShareDirectory
                        objRecordset("Sub-Folders") = strSubFolders
                        objRecordset("Folder Path") = strFullPath
                        objRecordset("Owner") = strFileServer
                        ' The Share Path column takes the shared field strShareUNCPath, not a
                        ' parameter. strShareDirectory goes to Share Name.
                        objRecordset("Share Path") = strShareUNCPath
                        objRecordset("Full Path") = strPath

                        ' On a nonzero code the pending row is dropped with CancelUpdate and False
                        ' is returned; otherwise Update saves it.
                        If Err.Number <> 0 Then
                            objRecordset.CancelUpdate()
                            StoreBasicFolderPropertiesForSecurityVulnerabilities = False
                            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderPropertiesForSecurityVulnerabilities-RecordSetStore")
                        Else
                            objRecordset.Update()
                            StoreBasicFolderPropertiesForSecurityVulnerabilities = True
                        End If
                    End If
                End If
            Else
                ' Any back end other than Access goes to the SQL Server variant with the same
                ' arguments.
                StoreBasicFolderPropertiesForSecurityVulnerabilities = StoreBasicFolderPropertiesForSecurityVulnerabilitiesInSQL(strRecordSetName, strServerName, strShareDirectory, strSubFolders, strPath, strFileServer, strComments, strSearchString, blnIsProtected)
            End If

        Catch ex As Exception
            StoreBasicFolderPropertiesForSecurityVulnerabilities = False
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderPropertiesForSecurityVulnerabilities")
        Finally
            ' The recordset is closed before its connection, and each is closed only if it was
            ' created.
            If objRecordset IsNot Nothing Then
                CloseRecordset(objRecordset, True)
            End If
            If objConnection IsNot Nothing Then
                CloseConnection(objConnection)
            End If
            objConnection = Nothing
            objRecordset = Nothing
            strFullPath = Nothing
        End Try

    End Function

    ''' <summary>
    ''' SQL Server counterpart of the Access path. It inserts the same seven values with one
    ''' parameterized INSERT into the table named by strRecordSetName, in the database given by
    ''' ADConnectionManager.GetSQLDBName. No path trimming is done here. It returns False when the
    ''' connection does not open or an exception is raised.
    ''' </summary>
    Private Function StoreBasicFolderPropertiesForSecurityVulnerabilitiesInSQL(ByVal strRecordSetName As String, ByVal strServerName As String, ByVal strShareDirectory As String, ByVal strSubFolders As String, ByVal strPath As String, ByVal strFileServer As String, ByVal strComments As String, ByVal strSearchString As String, ByVal blnIsProtected As Boolean) As Boolean

        Dim objSQLConnection As New SqlClient.SqlConnection
        Dim objSQLCommand As SqlClient.SqlCommand
        Dim strQuery As String = String.Empty
        Dim strFullPath As String = String.Empty

        Try
            Err.Number = 0
            'Get the full path
            GetLocationPath(strPath, strFullPath, blnIsProtected)
            strQuery = "SELECT * FROM [" & ADConnectionManager.GetSQLDBName & "].dbo." & strRecordSetName & " Where 1=2"

            If OpenSQLConnection(objSQLConnection, ADConnectionManager.GetSQLDBName) = True Then
                ' The insert names no columns, so the table's columns must be exactly these seven,
                ' in this order. Only the values are parameters; the database and table names are
                ' joined into the command text.
                strQuery = "Insert into [" & ADConnectionManager.GetSQLDBName & "].dbo." & strRecordSetName & " values (@HostName,@ShareName,@SubFolders,@FolderPath,@Owner,@SharePath,@FullPath)"
                objSQLCommand = New SqlClient.SqlCommand(strQuery, objSQLConnection)
                ' If(CObj(x), DBNull.Value) sends DBNull for a Nothing string and the string
                ' itself otherwise, so an empty string is stored as empty text, not NULL.
                objSQLCommand.Parameters.AddWithValue("@HostName", If(CObj(strServerName), DBNull.Value))
                objSQLCommand.Parameters.AddWithValue("@ShareName", If(CObj(strShareDirectory), DBNull.Value))
                objSQLCommand.Parameters.AddWithValue("@SubFolders", If(CObj(strSubFolders), DBNull.Value))
                objSQLCommand.Parameters.AddWithValue("@FolderPath", If(CObj(strFullPath), DBNull.Value))
                objSQLCommand.Parameters.AddWithValue("@Owner", If(CObj(strFileServer), DBNull.Value))
                ' As on the Access path, Share Path takes the shared field strShareUNCPath.
                objSQLCommand.Parameters.AddWithValue("@SharePath", If(CObj(strShareUNCPath), DBNull.Value))
                objSQLCommand.Parameters.AddWithValue("@FullPath", If(CObj(strPath), DBNull.Value))
                objSQLCommand.ExecuteNonQuery()

                If Err.Number <> 0 Then
                    objSQLCommand.Cancel()
                    StoreBasicFolderPropertiesForSecurityVulnerabilitiesInSQL = False
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderPropertiesForSecurityVulnerabilitiesInSQL")
                End If
                StoreBasicFolderPropertiesForSecurityVulnerabilitiesInSQL = True
            End If

        Catch ex As Exception
            StoreBasicFolderPropertiesForSecurityVulnerabilitiesInSQL = False
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreBasicFolderPropertiesForSecurityVulnerabilitiesInSQL")
        Finally
            ' CloseSQLConnection runs whether or not the insert succeeded.
            CloseSQLConnection(objSQLConnection, True)
            objSQLConnection = Nothing
            objSQLCommand = Nothing
            strFullPath = Nothing
        End Try

    End Function

End Class
