Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports System
Imports VB = Microsoft.VisualBasic

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Builds one report row for a single account SID: resolves its allow and deny rights, adds
    ''' implicit owner and administrator rights, looks up the account status, and stores the row
    ''' through StoreFolderSecurityForEffectiveInVulnerabilities.
    ''' </summary>
    Private Sub StoreSpecificEffectivePermissionForUserInVulnerabilities(ByVal permissions As Dictionary(Of String, String), ByVal domainName As String, ByRef accountSid As String, ByRef shareName As String, ByRef folderName As String, ByRef folderPath As String, ByRef permissionType As String, _
        ByRef accounts As Dictionary(Of String, String), ByRef ownerName As String)
        '**********************************************************************************
        'Routine Name	:	StoreSpecificEffectivePermissionForUserInVulnerabilities
        '**********************************************************************************
        Dim connectFlag As Boolean
        Dim credentialsChanged As Boolean
        Dim aceFlag As Boolean
        Dim domainPrefix As String

        Dim connectionStatus As mVariables.ConMGRConnectionStatusEnum
        Dim accountStatus As NTFSSecurityManagementSuiteCommon.AccountObjectStatus
        Dim retryConnectInfo As Object
        Dim connectionObject As Object
        Dim permissionList() As String
        Dim loginStatus As Object
        Dim accountStatusText As String

        Dim allowPermissions As String = String.Empty
        Dim allowNIPermissions As String
        Dim effectivePermissions As String
        Dim combinedPermissions As String
        Dim tempBuilder As New System.Text.StringBuilder
        Dim denyPermissions As String = String.Empty
        effectivePermissions = String.Empty
        allowNIPermissions = String.Empty
        Dim denyNIPermissions As String = String.Empty
        combinedPermissions = String.Empty
        domainPrefix = String.Empty
        connectFlag = False
        aceFlag = False
        connectionObject = Nothing
        retryConnectInfo = Nothing
        Dim objectType As String
        Dim tempText1 As String
        Dim tempText2 As String
        Dim accountPath As String
        Dim connectionContext As Object = Nothing
        tempText1 = String.Empty
        tempText2 = String.Empty
        accountPath = String.Empty
        accountStatus = Nothing
        accountStatusText = String.Empty
        objectType = String.Empty


        Try
            GetFolderPermissionText(folderPath, objectType)

            allowPermissions = String.Empty
            denyPermissions = String.Empty
            effectivePermissions = String.Empty

            ' Accounts not in the accounts dictionary are skipped silently, so no row is written
            ' for them.
            If accounts.ContainsKey(accountSid) = False Then
                Exit Sub
            End If

            ' TryGetValue sets the output to Nothing when a key is missing, so every one of the
            ' four lists may arrive empty.
            permissions.TryGetValue(accountSid + ALLOW, allowPermissions)
            permissions.TryGetValue(accountSid + DENY, denyPermissions)

            permissions.TryGetValue(accountSid + "$AllowNI", allowNIPermissions)
            permissions.TryGetValue(accountSid + "$DenyNI", denyNIPermissions)

            allowPermissions = RemoveDuplicatePermissions(allowPermissions)
            denyPermissions = RemoveDuplicatePermissions(denyPermissions)
            allowNIPermissions = RemoveDuplicatePermissions(allowNIPermissions)
            denyNIPermissions = RemoveDuplicatePermissions(denyNIPermissions)

            ComputeEffectivePermissions(allowPermissions, denyPermissions, effectivePermissions)

            allowNIPermissions = allowNIPermissions + effectivePermissions

            ComputeEffectivePermissions(allowNIPermissions, denyNIPermissions, combinedPermissions)

            combinedPermissions = RemoveDuplicatePermissions(combinedPermissions)

            effectivePermissions = ""
            effectivePermissions = effectivePermissions + combinedPermissions
            effectivePermissions = RemoveDuplicatePermissions(effectivePermissions)
            Dim permissionText As System.Text.StringBuilder
            Dim index As Integer

            ' An invalid SID string throws here, which is logged by the Catch block, and no row is
            ' stored.
            Dim securityIdentifier As System.Security.Principal.SecurityIdentifier = New System.Security.Principal.SecurityIdentifier(accountSid)
            permissionText = New System.Text.StringBuilder
            Dim serverName As String
            Dim accountType As String
            Dim accountName As String
            accountName = String.Empty
            accountType = String.Empty
            serverName = String.Empty

            Me.TranslateAccountSid(securityIdentifier, AssignedServerName, accountName, accountType, "")

            If accountType = "User" Then

                If IsMemberOfAdminstrator(accountName) Then
                    effectivePermissions = effectivePermissions & "Read Permissions#Change Permissions#"

                End If

                If String.Equals(accountName, ownerName, StringComparison.InvariantCultureIgnoreCase) Then
                    effectivePermissions = effectivePermissions & "Read Permissions#Change Permissions#"
                End If

            End If

            If accountType = "User" Then
                Dim isLocalBinding As Boolean
                Dim reportObject As Object
                Dim domainParts() As String
                Dim connectInfo As Object
                If Not String.IsNullOrEmpty(domainName) Then

                    reportObject = CreateObject("NTFSSecAuditorRPT.ARKStandardReports")

                    reportObject.WndHandle = 0
                    reportObject.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")

                    reportObject.DBFileName = CurrentPath("Reports")

                    ' Takes the part before the first backslash and drops its first character,
                    ' e.g. "ACORP\svc" gives "CORP". A leading backslash gives an empty first
                    ' part, which is skipped.
                    domainParts = domainName.Split(CChar("\"))
                    If domainParts.Length > 0 AndAlso String.IsNullOrEmpty(domainParts(0)) = False Then
                        domainPrefix = domainParts(0).Remove(0, 1)
                    End If

                    AssignedDomainName = domainName

                    ' Stored credentials are cleared so that values from an earlier call are not
                    ' reused for this domain.
                    mstrDomainUserName = String.Empty
                    mstrDomainPassword = String.Empty

                    serverName = GetServerNameFromUNCPath(folderPath)

                    reportObject.GetDCName(domainName, serverName, AssignedDomainController)

                    reportObject = Nothing

                    ' Removes the leading "\\" from the controller name, e.g. "\\DC01" becomes
                    ' "DC01".
                    AssignedDomainController = AssignedDomainController.Replace("\\", "").Trim()
                    If AssignedDomainController = String.Empty Then
                        WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", _
                       "StoreSpecificEffectivePermissionForUserInVulnerabilities")

                    End If
                End If

                connectionStatus = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusNotConnected
                connectFlag = True
                If IsInteractive = "Y" Then
                    If Not String.IsNullOrEmpty(AssignedDomainName) Then
                        NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(AssignedDomainName, mstrDomainUserName, mstrDomainPassword)
                        isLocalBinding = NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsLocalBinding
                    End If
                    ' This uses "And", not "AndAlso", so HasRights is always evaluated. The
                    ' connection manager is used only when there are no rights and no stored
                    ' credentials.
                    If HasRights("") = False And String.IsNullOrEmpty(mstrDomainUserName) = True And String.IsNullOrEmpty(mstrDomainPassword) = True Then
                        loginStatus = mobjDomainConnectionManager.GetConnectionStatus(AssignedDomainName)
                        connectInfo = Nothing
                        If mobjDomainConnectionManager.GetConnectionObject(AssignedDomainName, connectInfo) Then
                            mstrDomainUserName = connectInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                            mstrDomainPassword = connectInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                            connectInfo = Nothing
                        End If
                        ' If the login was cancelled, no connection is attempted.
                        If Not (loginStatus = mVariables.ConMGRPropertyEnum.ConMGRPropertyLoginCanceled) Then
                            mblnDomainConnected = mFunctions.ConnectToComputer(mobjDomainConnectionManager, AssignedDomainName, AssignedDomainController, "root\cimv2", mstrDomainUserName, mstrDomainPassword, connectionObject, connectFlag, MainWindowHandle, connectionStatus, credentialsChanged, connectionContext, isLocalBinding)
                            ' The connection step may replace the credentials, so they are read
                            ' again from the connection manager.
                            If credentialsChanged = True Then
                                If mobjDomainConnectionManager.GetConnectionObject(AssignedDomainName, retryConnectInfo) Then
                                    mstrDomainUserName = retryConnectInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                                    mstrDomainPassword = retryConnectInfo.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                                    retryConnectInfo = Nothing
                                End If
                            End If
                        End If

                    Else
                        mblnDomainConnected = True
                    End If

                Else
                    ' mblnHasRights is assigned only in non-interactive mode. In interactive mode it
                    ' keeps whatever value it already had.
                    mblnHasRights = HasRights("")
                End If


                If Not String.IsNullOrEmpty(AssignedDomainController) Then

                    GetUserADsPath(accountName, accountPath)
                    If Not String.IsNullOrEmpty(accountPath) Then
                        ' When mblnHasRights is set, the status lookup gets an empty user name and
                        ' password instead of the stored ones.
                        If mblnHasRights Then
                            accountStatus = New NTFSSecurityManagementSuiteCommon.AccountObjectStatus(accountPath, "", "", False, Nothing, Nothing)
                        Else
                            accountStatus = New NTFSSecurityManagementSuiteCommon.AccountObjectStatus(accountPath, mstrDomainUserName, mstrDomainPassword, False, Nothing, Nothing)
                        End If

                        accountStatusText = accountStatus.GetAccountStatus(False, 0)
                        If String.IsNullOrEmpty(accountStatusText) = False Then
                            ' An example result is "User (Disabled)". An empty status is reported
                            ' as "User (Active)".
                            accountStatusText = accountType & " (" & accountStatusText & ")"
                        Else
                            accountStatusText = accountType & " (Active)"
                        End If
                    End If
                End If

            End If

            effectivePermissions = RemoveDuplicatePermissions(effectivePermissions)

            permissionList = Split(effectivePermissions, "#")
            If IsFullControlPermission(permissionList) = False Then
                For index = 0 To permissionList.Length - 1
                    If String.IsNullOrEmpty(permissionList(index)) = False Then
                        If String.IsNullOrEmpty(permissionText.ToString()) = False Then
                            ' Each right goes on its own line followed by a space, e.g.
                            ' "Read#Write#" becomes "Read " & vbCrLf & "Write " & vbCrLf.
                            permissionText.Append(permissionList(index)).Append(" ").Append(vbCrLf)
                        Else
                            permissionText.Append(permissionList(index)).Append(" ").Append(vbCrLf)
                        End If
                    End If
                Next
            End If
            ' For an unresolved account, the status column shows the account name instead of a
            ' status.
            If String.Equals(accountName, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then
                accountStatusText = accountName
            End If
            If IsArrayEmpty(permissionList) = True Then
            End If
            ' When IsFullControlPermission holds for the list, the row stores "Full control" instead of the
            ' individual rights.
            If IsFullControlPermission(permissionList) Then

                ' accountStatusText is passed as the optional accountType argument, so it lands in
                ' the "Account Type" column.
                StoreFolderSecurityForEffectiveInVulnerabilities(mstrPermissionTable, AssignedServerName, shareName, folderName, folderPath, accountName, "Full control", "", "", permissionType, "", "", "", False, objectType, , accountStatusText)
            Else
                StoreFolderSecurityForEffectiveInVulnerabilities(mstrPermissionTable, AssignedServerName, shareName, folderName, folderPath, accountName, permissionText.ToString, "", "", permissionType, "", "", "", False, objectType, , accountStatusText)

            End If


        Catch ex As Exception

            ' All failures end here. Err carries the details, and nothing is rethrown to the
            ' caller.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSpecificEffectivePermissionForUserInVulnerabilities")

        End Try

    End Sub
    'Added for storing effective permission

    Private Function StoreFolderSecurityForEffectiveInVulnerabilities(ByVal tableName As String, ByVal hostName As String, ByVal shareName As String, ByVal folderName As String, ByVal folderPath As String, ByVal accountName As String, ByVal permissions As String, ByVal extraValue1 As String, _
        ByVal extraValue2 As String, ByVal permissionType As String, ByVal members As String, ByVal memberType As String, ByVal subGroupMembers As String, ByVal trimPath As Boolean, ByVal objectType As String, Optional ByVal reservedValue As String = "", Optional ByVal accountType As String = "") As Boolean
        '**********************************************************************************
        'Routine Name	:	StoreFolderSecuirtyForEffectiveInVulnerabilities
        '**********************************************************************************
        Dim isStored As Boolean = False
        Dim connection As Object = Nothing
        Dim recordset As Object = Nothing
        Dim sqlQuery As String = String.Empty
        Dim storedPath As String = String.Empty
        Try
            ' Only the MS Access backend writes the row here. Other backends go through WriteEffectivePermissionsSQL, which
            ' receives the untrimmed folderPath.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GetLocationPath(folderPath, storedPath, trimPath)
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If trimPath = True Then
                        ' Paths longer than 240 characters are shortened only for Access, and only
                        ' when trimPath is True.
                        If storedPath.Length > 240 Then
                            If storedPath.Length > 240 Then
                                storedPath = CreateTrimmedPath(storedPath)
                            End If
                        End If
                    End If
                End If
                If NTFSSecurityManagementSuiteCommon.mGlob.OpenConnection(connection, CurrentPath(DatabaseName)) Then
                    ' "1=2" matches no rows. The empty recordset only supplies the table schema
                    ' for AddNew.
                    sqlQuery = "SELECT * FROM " & tableName & " Where 1=2"
                    If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordSet(recordset, sqlQuery, connection, NTFSSecurityManagementSuiteCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSSecurityManagementSuiteCommon.mGlob.LockTypeEnum.adLockOptimistic, NTFSSecurityManagementSuiteCommon.mGlob.CursorLocationEnum.adUseClient) Then
                        recordset.AddNew()
                        recordset("Host Name") = hostName
                        recordset("SecShareName") = shareName
                        recordset("SecFolderName") = folderName
                        recordset("SecFolderPath") = storedPath
                        ' extraValue1, extraValue2 and reservedValue are not written in this
                        ' branch.
                        recordset("User/Group Name") = accountName
                        recordset("Effective Permissions") = permissions
                        recordset("Account Type") = accountType
                        recordset("Type (Inherited & Explicit)") = permissionType
                        recordset("Members") = members
                        recordset("Member Type") = memberType
                        recordset("Sub-Group Members") = subGroupMembers
                        recordset("Object Type") = objectType
                        If Err.Number Then
                            isStored = False
                            recordset.CancelUpdate()
                            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderSecuirty-Storedata")
                        End If
                        recordset.Update()
                        isStored = True
                    End If
                    NTFSSecurityManagementSuiteCommon.mGlob.CloseRecordset(recordset, True)
                End If

                ' The connection is closed even when OpenConnection failed.
                NTFSSecurityManagementSuiteCommon.mGlob.CloseConnection(connection)


            Else
                ' WriteEffectivePermissionsSQL takes accountType before permissionType, unlike this function's parameter
                ' order.
                isStored = WriteEffectivePermissionsSQL(tableName, hostName, shareName, folderName, folderPath, accountName, permissions, extraValue1, extraValue2, accountType, permissionType, members, memberType, subGroupMembers, trimPath, objectType)

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderSecuirtyForEffectiveInVulnerabilities")
            If recordset IsNot Nothing Then NTFSSecurityManagementSuiteCommon.mGlob.CloseRecordset(recordset, True)
            If connection IsNot Nothing Then NTFSSecurityManagementSuiteCommon.mGlob.CloseConnection(connection)

        Finally
            connection = Nothing

            recordset = Nothing

            storedPath = Nothing
        End Try
        ' Returns False when the connection or recordset did not open, or when an exception was
        ' caught.
        Return isStored

    End Function

End Class
