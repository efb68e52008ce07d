' Builds an effective-permission report for a folder tree. FindSubFolderDACPermissions resolves
' the domain controller and connection credentials, records the starting folder, then picks a
' traversal mode and passes each selected subfolder to a per-folder routine.
' StoreEffectiveDACPermissionForFolder checks each account in m_AccountList against a folder.
' GetFolderObjectEffectiveDACPermissionsforfolder instead checks each distinct identity found in
' the folder's own access rules. Both write a folder row first, then hand each account's
' permission list to StoreEffectiveDACPermissionForUser, which adds an account status and writes
' one row per non-empty permission. Credentials and the logged-in-rights flag are held in shared
' fields that the traversal and the per-user routine both read and refresh.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Connection credentials shared by FindSubFolderDACPermissions and
    ''' StoreEffectiveDACPermissionForUser. They are cleared when a domain is given, then refilled
    ''' from the AD connection manager or from a stored connection object.
    ''' </summary>
    Private m_LoggedinUserName As String
    Private m_LoggedinPassword As String
    ''' <summary>
    ''' Root folder of the current run. Traversal loops compare each listed path against it so the
    ''' root, which is stored up front, is not processed twice.
    ''' </summary>
    Private m_FolderName As String
    Private m_ConnectionManager As NTFSSecurityManagementSuiteCommon.ConnectionManager
    Private m_ErrorLogFileName As String
    ''' <summary>
    ''' Indexed by position in StoreEffectiveDACPermissionForUser, where element i supplies the
    ''' value written alongside the i-th permission entry. The methods below declare a local with
    ''' the same name, so they do not fill this field.
    ''' </summary>
    Private itemsToAdd() As String
    ''' <summary>
    ''' Set from HasRights("") in non-interactive mode. When True,
    ''' StoreEffectiveDACPermissionForUser queries account status with empty credentials instead of
    ''' the stored ones.
    ''' </summary>
    Private m_IsConnectAsloggedinchecked As Boolean
    Private m_bStatus As Boolean
    ''' <summary>
    ''' Account name mapped to a list of strings. The first element is tried as the lookup target
    ''' for the account's SID. It must be filled before StoreEffectiveDACPermissionForFolder runs;
    ''' if it is Nothing, reading Keys throws, and that folder's account rows are skipped after the
    ''' error is logged.
    ''' </summary>
    Private m_AccountList As Dictionary(Of String, List(Of String))

    ''' <summary>
    ''' Entry point for one share folder. Any exception stops processing of all remaining
    ''' subfolders, because the whole walk sits inside one Try; the error is logged and no exception
    ''' reaches the caller.
    ''' </summary>
    Private Sub FindSubFolderDACPermissions(ByVal strShareName As String, ByVal folderName As String, ByVal shareFolder As Dictionary(Of String, List(Of String)), ByVal is_include_subfolders As Boolean, ByVal lnSubLevel As Long, ByVal is_subfolder_level_specified As Boolean, ByVal domainName As String)
        Dim itemsTest As New List(Of String)
        Dim testName As String = ""
        Dim testNameIncludeafter As String = ""
        Dim testNameIncludeOnylon As String = ""
        Dim testNameIncludeLeaf As String = ""
        Dim connectStatus As mVariables.ConMGRConnectionStatusEnum
        Dim connectionStatus As Object
        Dim accCreated As Boolean = False
        Dim ReturnStatus As Boolean
        Dim connectAsObj As Object = Nothing
        Dim connectedObj As Object = Nothing
        Dim ConnectAsLoggedIn As Object = Nothing
        Dim accountObject As Object = Nothing
        Dim strDomainPrefix As String = String.Empty
        Dim IsConnectAsloggedinchecked As Boolean = False
        Dim bIsLocalBinding As Boolean
        Dim dcObject As Object
        Dim domainParts As String()
        Try
            m_FolderName = folderName
            If Not String.IsNullOrEmpty(domainName) Then
                ' Only when a domain is supplied is a late-bound report object created to look up
                ' the domain controller. Without a domain, AssignedDomainName and
                ' AssignedDomainController keep whatever values they already hold.
                dcObject = CreateObject("NTFSSecAuditorRPT.ARKStandardReports", "")
                dcObject.WndHandle = 0
                dcObject.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")
                dcObject.DBFileName = CurrentPath("Reports")
                ' The first backslash-separated segment loses its first character. For example,
                ' "xDOM\srv" splits into "xDOM" and "srv", which gives "DOM". An empty first
                ' segment, as in "\DOM", is skipped.
                domainParts = domainName.Split("\"c)
                If domainParts.Length > 0 AndAlso Not String.IsNullOrEmpty(domainParts(0)) Then
                    strDomainPrefix = domainParts(0).Remove(0, 1)
                End If
                AssignedDomainName = domainName
                ' Clearing the credentials here makes the interactive branch below fetch fresh
                ' ones for the new domain, rather than reusing values left over from an earlier
                ' share.
                m_LoggedinUserName = String.Empty
                m_LoggedinPassword = String.Empty
                dcObject.GetDCName(domainName, strShareName, AssignedDomainController)
                dcObject = Nothing
                ' Every "\\" is removed and the result is trimmed, so "\\DC01 " becomes "DC01". An
                ' empty result is logged, but the report still continues.
                AssignedDomainController = AssignedDomainController.Replace("\\", "").Trim()
                If AssignedDomainController = String.Empty Then
                    WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "FindSubFolderDACPermissions")
                End If
            End If

            connectStatus = mVariables.ConMGRConnectionStatusEnum.ConMGRConnectionStatusNotConnected
            accCreated = True
            ' Interactive runs resolve credentials now so that later account-status lookups can
            ' bind to the domain. Non-interactive runs only record whether the current process
            ' already has rights.
            If IsInteractive = "Y" Then
                If Not String.IsNullOrEmpty(AssignedDomainName) Then
                    ADConnectionManager.GetUserNamePasswordForDomain(AssignedDomainName, m_LoggedinUserName, m_LoggedinPassword)
                    bIsLocalBinding = ADConnectionManager.IsLocalBinding
                End If
                ' Because this uses And rather than AndAlso, HasRights("") is evaluated even when
                ' credentials are already known. A connection attempt is made only when the
                ' process lacks rights and neither a user name nor a password was found.
                If Not HasRights("") And String.IsNullOrEmpty(m_LoggedinUserName) And String.IsNullOrEmpty(m_LoggedinPassword) Then

                    connectionStatus = m_ConnectionManager.GetConnectionStatus(AssignedDomainName)
                    connectAsObj = Nothing
                    ' Credentials cached in an existing connection object are preferred over
                    ' prompting; they are passed to ConnectToComputer below.
                    If m_ConnectionManager.GetConnectionObject(AssignedDomainName, connectAsObj) Then
                        m_LoggedinUserName = connectAsObj.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                        m_LoggedinPassword = connectAsObj.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                        connectAsObj = Nothing

                    End If
                    ' If the stored status equals the login-canceled value, no new connection is
                    ' attempted and the run proceeds with whatever credentials are held.
                    If Not (connectionStatus = mVariables.ConMGRPropertyEnum.ConMGRPropertyLoginCanceled) Then
                        m_bStatus = mFunctions.ConnectToComputer(m_ConnectionManager, AssignedDomainName, AssignedDomainController, "root\cimv2", m_LoggedinUserName, m_LoggedinPassword, ConnectAsLoggedIn, accCreated, MainWindowHandle, connectStatus, ReturnStatus, accountObject, bIsLocalBinding)

                        ' After a successful connect, credentials are re-read from the connection
                        ' object, because the connect step may have obtained different ones, for
                        ' example from a prompt.
                        If ReturnStatus Then
                            If m_ConnectionManager.GetConnectionObject(AssignedDomainName, connectedObj) Then
                                m_LoggedinUserName = connectedObj.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                                m_LoggedinPassword = connectedObj.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                                connectedObj = Nothing
                            End If
                        End If
                    End If
                Else
                    ' Either the process has rights or credentials were found, so the status is
                    ' treated as connected without a connect attempt.
                    m_bStatus = True
                End If
            Else
                m_IsConnectAsloggedinchecked = HasRights("")
            End If

            ShowDetailedProgressTrack(m_FolderName, m_FolderName, "", False, False)
            ' The root is always stored, whatever traversal options are set. The root is stored
            ' with AssignedDomainName, while subfolders below receive the domainName argument.
            StoreEffectiveDACPermissionForFolder(strShareName, m_FolderName, is_subfolder_level_specified, AssignedDomainName)
            ' Full recursion is chosen only when subfolders are included, no depth is given and
            ' leaf mode is off. For example, is_include_subfolders = True, lnSubLevel = 0 and
            ' IncludeLeaf = False goes to ProcessDirectory. With subfolders excluded, a depth of 0
            ' and leaf mode off, only the root is reported.
            If is_include_subfolders And lnSubLevel = 0 And Not IncludeLeaf Then
                ProcessDirectory(is_include_subfolders, m_FolderName, strShareName, is_subfolder_level_specified, domainName)
            ElseIf lnSubLevel <> 0 Or IncludeLeaf Then
                ' The mode flags are tested in a fixed order: up-to, only-on, after, then leaf.
                ' The first one that is True decides the walk, even if several are set. When none
                ' is set, only the root is reported.
                If IncludeUpto Then
                    TraverseSubFolders(folderName, lnSubLevel, itemsTest)
                    For Each testName In itemsTest
                        ShowDetailedProgressTrack(m_FolderName, testName, "", False, False)
                        ' The traversal list can contain the root itself, and that entry is
                        ' skipped here because the root was already stored above.
                        If Not String.Equals(testName, m_FolderName) Then
                            StoreEffectiveDACPermissionForFolder(strShareName, testName, is_subfolder_level_specified, domainName)
                        End If

                    Next
                ElseIf IncludeOnlyon Then
                    TraverseSubFoldersOnlyOn(folderName, 0, itemsTest)

                    For Each testNameIncludeOnylon In itemsTest
                        ShowDetailedProgressTrack(m_FolderName, testNameIncludeOnylon, "", False, False)
                        If Not String.Equals(testNameIncludeOnylon, m_FolderName) Then
                            StoreEffectiveDACPermissionForFolder(strShareName, testNameIncludeOnylon, is_subfolder_level_specified, domainName)
                        End If

                    Next
                ElseIf IncludeAfter Then
                    TraverseSubFoldersAfter(folderName, 0, itemsTest)

                    For Each testNameIncludeafter In itemsTest
                        ShowDetailedProgressTrack(m_FolderName, testNameIncludeafter, "", False, False)
                        If Not String.Equals(testNameIncludeafter, m_FolderName) Then
                            StoreEffectiveDACPermissionForFolder(strShareName, testNameIncludeafter, is_subfolder_level_specified, domainName)
                        End If

                    Next
                    'Rights Folders
                ElseIf IncludeLeaf Then
                    ' Leaf mode reports on the identities present in each folder's access rules,
                    ' rather than on the configured account list used by the other modes.
                    TraverseSubFoldersOnLeaf(folderName, itemsTest)

                    For Each testNameIncludeLeaf In itemsTest
                        ShowDetailedProgressTrack(m_FolderName, testNameIncludeLeaf, "", False, False)
                        If Not String.Equals(testNameIncludeLeaf, m_FolderName) Then
                            GetFolderObjectEffectiveDACPermissionsforfolder(strShareName, testNameIncludeLeaf, is_subfolder_level_specified, domainName)
                        End If

                    Next

                End If


            End If

        Catch ex As Exception
            ' Access-denied errors get a fixed message. All other errors record the VB Err number
            ' and description, which the runtime fills from the caught exception.
            If TypeOf ex Is UnauthorizedAccessException Then
                WriteToLog(Err.Number, "Acess is denied", "Built-in Reports", "FindSubFolderDACPermissions")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "FindSubFolderDACPermissions")
            End If
        Finally
        End Try


    End Sub

    ''' <summary>
    ''' Writes one statistics row for a folder, holding its share, display name, owner and applied
    ''' central access policy. No per-account rows are written.
    ''' </summary>
    Private Sub GetFolderAppliedDACPermissions(ByVal strShareName As String, ByVal folderName As String, ByVal is_subfolder_level_specified As Boolean, ByVal domainName As String)
        Dim objFolderDACPermissions As DirectorySecurity = Nothing
        Dim accessCntrl As AuthorizationRuleCollection = Nothing
        Dim shareNameUNCPath As String = String.Empty
        Dim shareFolder As String = String.Empty
        Dim displayFolderName As String = String.Empty
        Dim strFolderOwner As String = String.Empty
        Dim unknownSIDs As String = String.Empty
        Dim dacPermissions As String = String.Empty
        Dim appliedCAP As String = String.Empty
        Dim testName As String = ""
        Dim itemsToAdd As String()
        Dim objbuiltinreportsDAC As NTFSAuditorDynamicAccesscontrol.BuildinReportsDAC

        Try
            ' The share's display name is the last path segment of the share's UNC path. For
            ' example, if the helper returns "srv\share", the result is "share".
            shareFolder = GetShareFolderNameFromUNCPath(strShareUNCPath)
            shareFolder = System.IO.Path.GetFileName(shareFolder)
            ' For the share root, the UNC path is reused as is. For a subfolder, it becomes "\\"
            ' plus the parent path; for example, "srv\share\a\b" becomes "\\srv\share\a", with
            ' display name "b".
            If String.Equals(strShareUNCPath, folderName) Then
                shareNameUNCPath = strShareUNCPath
                displayFolderName = GetShareFolderNameFromUNCPath(folderName)
                displayFolderName = System.IO.Path.GetFileName(displayFolderName)
            Else
                shareNameUNCPath = GetShareFolderNameFromUNCPath(folderName)
                shareNameUNCPath = System.IO.Path.GetDirectoryName(shareNameUNCPath)
                shareNameUNCPath = "\\" & shareNameUNCPath
                displayFolderName = GetShareFolderNameFromUNCPath(folderName)
                displayFolderName = System.IO.Path.GetFileName(displayFolderName)
            End If
            ' Listing subfolders throws for an unreadable folder, so with error details on, such a
            ' folder ends in the Catch before its ACL is read.
            If IncludeErrorDetails Then
                itemsToAdd = System.IO.Directory.GetDirectories(folderName)
            End If
            objFolderDACPermissions = System.IO.Directory.GetAccessControl(folderName)
            ' Rules are read with explicit and inherited entries both included, and identities are
            ' returned as SIDs rather than account names.
            accessCntrl = objFolderDACPermissions.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            GetFolderOwner(objFolderDACPermissions, strShareName, strFolderOwner)
            objbuiltinreportsDAC = New NTFSAuditorDynamicAccesscontrol.BuildinReportsDAC
            ' appliedCAP is filled by the dynamic access control helper, then written into the row
            ' together with the owner.
            objbuiltinreportsDAC.GetAppliedCAPonFolders(folderName, appliedCAP)
            Write2StatisticsTableDAC(MainTable, strShareName, shareFolder, displayFolderName, folderName, appliedCAP, strFolderOwner, False, "")
            objbuiltinreportsDAC = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "GetFolderAppliedDACPermissions", "Built-in Reports")
        End Try

    End Sub

        '* To get the permission entries for the folder and its effective permission object for user
        Private Sub GetFolderObjectEffectiveDACPermissionsforfolder(ByVal strShareName As String, ByVal folderName As String, ByVal is_subfolder_level_specified As Boolean, ByVal domainName As String)
            ' Leaf-mode worker. It writes the folder row, and only if that write returns True does
            ' it compute and store effective permissions for each identity in the ACL.
            Dim objFolderDACPermissions As DirectorySecurity = Nothing
            Dim accessCntrl As AuthorizationRuleCollection = Nothing
            Dim shareNameUNCPath As String = String.Empty
            Dim shareFolder As String = String.Empty
            Dim displayFolderName As String = String.Empty
            Dim strFolderOwner As String = String.Empty
            Dim unknownSIDs As String = String.Empty
            Dim dacPermissions As String = String.Empty
            Dim appliedCAP As String = String.Empty
            Dim itemsToAdd As String()
            Dim testName As String = ""
            Dim listDACEntries As List(Of String) = New List(Of String)
            Dim listEffectiveDACPermission As List(Of String) = New List(Of String)
            Dim objEffectivePermission As NTFSAuditorDynamicAccesscontrol.BuildinReportsDAC
        Try
            shareFolder = GetShareFolderNameFromUNCPath(strShareUNCPath)
            shareFolder = System.IO.Path.GetFileName(shareFolder)
            If String.Equals(strShareUNCPath, folderName) Then
                shareNameUNCPath = strShareUNCPath
                displayFolderName = GetShareFolderNameFromUNCPath(folderName)
                displayFolderName = System.IO.Path.GetFileName(displayFolderName)
            Else
                shareNameUNCPath = GetShareFolderNameFromUNCPath(folderName)
                shareNameUNCPath = System.IO.Path.GetDirectoryName(shareNameUNCPath)
                shareNameUNCPath = "\\" & shareNameUNCPath
                displayFolderName = GetShareFolderNameFromUNCPath(folderName)
                displayFolderName = System.IO.Path.GetFileName(displayFolderName)
            End If
            If IncludeErrorDetails Then
                itemsToAdd = System.IO.Directory.GetDirectories(folderName)
            End If
            objFolderDACPermissions = System.IO.Directory.GetAccessControl(folderName)
            accessCntrl = objFolderDACPermissions.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            GetFolderOwner(objFolderDACPermissions, strShareName, strFolderOwner)
            Dim strDomainName As String = ""
            Dim strServerName As String = ""
            If StoreFolderProperties(MainTable, strShareName, shareFolder, displayFolderName, folderName, strFolderOwner, "", "", False) Then
                objEffectivePermission = New NTFSAuditorDynamicAccesscontrol.BuildinReportsDAC
                ' An identity may own several access entries, such as allow and deny or explicit
                ' and inherited. The list keeps one copy of each SID string, so two entries for
                ' S-1-5-32-544 yield a single permission lookup.
                For Each accessRule As System.Security.AccessControl.FileSystemAccessRule In accessCntrl
                    If Not (listDACEntries.Contains(accessRule.IdentityReference.ToString)) Then
                        listDACEntries.Add(accessRule.IdentityReference.ToString)
                    End If
                Next

                For Each AccntObject As String In listDACEntries
                    ' Each SID is checked together with the folder owner. The owner string is also
                    ' passed on as the owner column of the rows written for that identity.
                    listEffectiveDACPermission = objEffectivePermission.GetShareSpecificAccountDACPermissions(folderName, AccntObject, strFolderOwner)
                    StoreEffectiveDACPermissionForUser(listEffectiveDACPermission, AccntObject, domainName, shareFolder, displayFolderName, folderName, strFolderOwner)
                Next

            End If
            objEffectivePermission = Nothing

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "GetFolderObjectEffectiveDACPermissionsforfolder", "Built-in Reports")
        End Try
    End Sub

        ''' <summary>
        ''' Used by every mode except leaf. It writes the folder row and then, for each account in
        ''' m_AccountList, resolves a SID and stores that account's effective permissions on this
        ''' folder.
        ''' </summary>
        Private Sub StoreEffectiveDACPermissionForFolder(ByVal strShareName As String, ByVal folderName As String, ByVal is_subfolder_level_specified As Boolean, ByVal domainName As String)
            Dim objFolderDACPermissions As DirectorySecurity = Nothing
            Dim accessCntrl As AuthorizationRuleCollection = Nothing
            Dim shareNameUNCPath As String = String.Empty
            Dim shareFolder As String = String.Empty
            Dim displayFolderName As String = String.Empty
            Dim strFolderOwner As String = String.Empty
            Dim unknownSIDs As String = String.Empty
            Dim dacPermissions As String = String.Empty
            Dim appliedCAP As String = String.Empty
            Dim testName As String = ""
            Dim itemsToAdd As String()
            Try
                shareFolder = GetShareFolderNameFromUNCPath(strShareUNCPath)
                shareFolder = System.IO.Path.GetFileName(shareFolder)
                If String.Equals(strShareUNCPath, folderName) Then
                    shareNameUNCPath = strShareUNCPath
                    displayFolderName = GetShareFolderNameFromUNCPath(folderName)
                    displayFolderName = System.IO.Path.GetFileName(displayFolderName)
                Else
                    shareNameUNCPath = GetShareFolderNameFromUNCPath(folderName)
                    shareNameUNCPath = System.IO.Path.GetDirectoryName(shareNameUNCPath)
                    shareNameUNCPath = "\\" & shareNameUNCPath
                    displayFolderName = GetShareFolderNameFromUNCPath(folderName)
                    displayFolderName = System.IO.Path.GetFileName(displayFolderName)
                End If
                If IncludeErrorDetails Then
                    itemsToAdd = System.IO.Directory.GetDirectories(folderName)
                End If
                objFolderDACPermissions = System.IO.Directory.GetAccessControl(folderName)
                accessCntrl = objFolderDACPermissions.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
                GetFolderOwner(objFolderDACPermissions, strShareName, strFolderOwner)

                ' Per-account rows are produced only when the folder row was stored. When
                ' StoreFolderProperties returns False, the folder has no permission rows.
                If StoreFolderProperties(MainTable, strShareName, shareFolder, displayFolderName, folderName, strFolderOwner, "", "", False) Then
                    Dim objEffectivePermission As New NTFSAuditorDynamicAccesscontrol.BuildinReportsDAC
                    For Each key As String In m_AccountList.Keys
                        Dim SIDAccount As String = String.Empty
                        Dim _ShortAccountName As String = String.Empty
                        Dim strShortAccountName As String = String.Empty
                        Dim strDomain As String = String.Empty
                        Dim listUsers As New List(Of String)
                        strShortAccountName = key
                        ' TryGetValue with a key taken from the dictionary itself always succeeds,
                        ' so listUsers is replaced by the stored list.
                        m_AccountList.TryGetValue(key, listUsers)
                        ' Both branches perform the same lookup. The SID is first resolved against
                        ' the first list entry; if that fails or the entry is empty, it is
                        ' resolved against the share name. For example, {"user1": ["DC01"]} tries
                        ' GetAccountSid("user1", "DC01") and then GetAccountSid("user1",
                        ' strShareName). An empty list leaves the SID empty, and the account is
                        ' skipped.
                        If IsInteractive <> "Y" Then
                            If listUsers.Count > 0 Then
                                If Not String.IsNullOrEmpty(listUsers(0).ToString) Then
                                    SIDAccount = GetAccountSid(key, listUsers(0).ToString)
                                End If
                                If String.IsNullOrEmpty(SIDAccount) Then
                                    SIDAccount = GetAccountSid(key, strShareName)
                                End If
                            End If
                        Else
                            If listUsers.Count > 0 Then
                                If Not String.IsNullOrEmpty(listUsers(0).ToString) Then
                                    SIDAccount = GetAccountSid(key, listUsers(0).ToString)
                                End If
                                If String.IsNullOrEmpty(SIDAccount) Then
                                    SIDAccount = GetAccountSid(key, strShareName)
                                End If
                            End If
                        End If
                        If Not String.IsNullOrEmpty(SIDAccount) Then
                            Dim listPermissionStatus As List(Of String) = New List(Of String)
                            ' appliedCAP is still empty at this point, so the permission query and
                            ' the stored rows receive an empty string in that position.
                            listPermissionStatus = objEffectivePermission.GetShareSpecificAccountDACPermissions(folderName, SIDAccount, appliedCAP)
                            ' An empty result means no permission entries came back, and no
                            ' account-status lookup or row writing happens for that account.
                            If listPermissionStatus.Count <> 0 Then
                                StoreEffectiveDACPermissionForUser(listPermissionStatus, SIDAccount, domainName, shareFolder, displayFolderName, folderName, appliedCAP)
                            End If
                        End If
                    Next

                    objEffectivePermission = Nothing
                End If


            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderObjectEffectiveDACPermissions")
            End Try


        End Sub

        ''' <summary>
        ''' Writes one permission-table row for each non-empty entry in lstDACPermissions. Each row
        ''' is tagged with the account's SAM name and a status text that is built only for user
        ''' accounts.
        ''' </summary>
        Private Sub StoreEffectiveDACPermissionForUser(ByVal lstDACPermissions As List(Of String), ByVal strAccountName As String, ByVal strDomainName As String, ByVal shareFolder As String, ByVal displayFolderName As String, ByVal folderName As String, ByVal strFolderOwner As String)
            Dim connectionStatus As Object
            Dim connectStatus As mVariables.ConMGRConnectionStatusEnum
            Dim ReturnStatus As Boolean
            Dim connectAs As String = String.Empty
        Dim strSIdUser As String = String.Empty
        Dim accntObjectStatus As NTFSSecurityManagementSuiteCommon.AccountObjectStatus = Nothing
        Dim bAccountMatched As Boolean = False

        Dim intI As Integer
        Dim connectAsObj As Object
        Dim connectedObj As Object = Nothing
        Dim ConnectAsLoggedIn As Object = Nothing
        Dim bIsLocalBinding As Boolean
        Dim accountObject As Object = Nothing
        Dim accCreated As Boolean = False
        Try
            ' strAccountName must be in SID string form such as "S-1-5-21-...". Any other text
            ' makes the constructor throw, which is logged in the Catch, and no rows are written
            ' for that account.
            Dim strSIduser1 As New SecurityIdentifier(strAccountName)
            Dim strSamAccName1 As String = String.Empty
            Dim strAccType1 As String = String.Empty
            ' Resolves the SID against AssignedServerName into a SAM name and an account type.
            ' Only the type "User" leads to a status lookup.
            TranslateAccountSid(strSIduser1, AssignedServerName, strSamAccName1, strAccType1, "")
            If strAccType1 = "User" Then
                ' Repeats the credential resolution from FindSubFolderDACPermissions, so
                ' credentials can be refreshed per user if they were still missing.
                If IsInteractive = "Y" Then
                    If Not String.IsNullOrEmpty(AssignedDomainName) Then
                        ADConnectionManager.GetUserNamePasswordForDomain(AssignedDomainName, m_LoggedinUserName, m_LoggedinPassword)
                        bIsLocalBinding = ADConnectionManager.IsLocalBinding
                    End If
                    If Not HasRights("") And String.IsNullOrEmpty(m_LoggedinUserName) And String.IsNullOrEmpty(m_LoggedinPassword) Then

                        connectionStatus = m_ConnectionManager.GetConnectionStatus(AssignedDomainName)
                        connectAsObj = Nothing
                        If m_ConnectionManager.GetConnectionObject(AssignedDomainName, connectAsObj) Then
                            m_LoggedinUserName = connectAsObj.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                            m_LoggedinPassword = connectAsObj.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                            connectAsObj = Nothing
                        End If
                        If Not (connectionStatus = mVariables.ConMGRPropertyEnum.ConMGRPropertyLoginCanceled) Then
                            m_bStatus = mFunctions.ConnectToComputer(m_ConnectionManager, AssignedDomainName, AssignedDomainController, "root\cimv2", m_LoggedinUserName, m_LoggedinPassword, ConnectAsLoggedIn, accCreated, MainWindowHandle, connectStatus, ReturnStatus, accountObject, bIsLocalBinding)

                            If ReturnStatus Then
                                If m_ConnectionManager.GetConnectionObject(AssignedDomainName, connectedObj) Then
                                    m_LoggedinUserName = connectedObj.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyUserName)
                                    m_LoggedinPassword = connectedObj.GetInfo(mVariables.ConMGRPropertyEnum.ConMGRPropertyPassword)
                                    connectedObj = Nothing
                                End If
                            End If
                        End If
                    Else
                        m_bStatus = True
                    End If
                Else
                    m_IsConnectAsloggedinchecked = HasRights("")
                End If
                ' The status lookup needs a known domain controller. Without one, connectAs stays
                ' empty for user accounts.
                If Not String.IsNullOrEmpty(AssignedDomainController) Then
                    strSIdUser = GetAccountSid(strSamAccName1, AssignedDomainController)
                    If Not String.IsNullOrEmpty(strSIdUser) Then
                        ' With logged-in rights, status is queried under the current identity by
                        ' passing empty credentials; otherwise the stored user name and password
                        ' are passed.
                        If m_IsConnectAsloggedinchecked Then
                            accntObjectStatus = New NTFSSecurityManagementSuiteCommon.AccountObjectStatus(strSIdUser, "", "", False, Nothing, Nothing)
                        Else
                            accntObjectStatus = New NTFSSecurityManagementSuiteCommon.AccountObjectStatus(strSIdUser, m_LoggedinUserName, m_LoggedinPassword, False, Nothing, Nothing)
                        End If
                        connectAs = accntObjectStatus.GetAccountStatus(False, 0)
                        ' An empty status is reported as active. For example, type "User" with
                        ' status "Disabled" gives "User (Disabled)", and with no status it gives
                        ' "User (Active)".
                        If Not String.IsNullOrEmpty(connectAs) Then
                            connectAs = strAccType1 & " (" & connectAs & ")"
                        Else
                            connectAs = strAccType1 & " (Active)"
                        End If
                    End If
                End If
            End If
            ' An unresolved account overrides any status text, so its rows show the
            ' unknown-account name in the status column.
            If strSamAccName1 = UNKNOWN_ACCOUNT Then
                connectAs = strSamAccName1
            End If


            If lstDACPermissions.Count <> 0 Then
                intI = 0
                ' intI follows the position within lstDACPermissions, so it advances on skipped
                ' entries too. This keeps itemsToAdd(intI) aligned with its entry. For example,
                ' ["", "Read", "Write"] writes rows using itemsToAdd(1) and itemsToAdd(2), which
                ' requires itemsToAdd to hold at least as many elements as the list.
                For Each _DACPermissions As String In lstDACPermissions
                    ' Only an entry equal to the empty string is skipped. A Nothing entry does not
                    ' equal String.Empty under this comparison, so it is treated as a permission
                    ' and written.
                    If Not (String.Equals(_DACPermissions, String.Empty, StringComparison.InvariantCultureIgnoreCase)) Then
                        bAccountMatched = True
                        Write2TableEffectiveDACPermission(mstrPermissionTable, AssignedServerName, shareFolder, displayFolderName, folderName, strFolderOwner, strSamAccName1, itemsToAdd(intI).ToString, _DACPermissions, False, connectAs)
                        intI = intI + 1
                    Else
                        intI = intI + 1
                    End If
                Next
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreEffectiveDACPermissionForUser")
        End Try

    End Sub

End Class
