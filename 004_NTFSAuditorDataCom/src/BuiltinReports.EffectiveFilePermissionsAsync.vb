' Turns per-folder access data, held in string dictionaries keyed by an account SID plus a suffix,
' into effective-permission report rows for one share folder.
' GetUsersSpecificEffectivePermissionFromDictionary_FileAsync is the entry point. It resolves a
' domain controller, merges each user's group, Authenticated Users and Everyone permissions into
' HTSecurityData, and builds an access-type text. It passes each user to
' StoreEffectivePermissionForUserFileAsync, then passes the other-group and builtin-group sets to
' StoreEffectivePermissionFileAsync. Both storing methods fold the permission lists into one
' "#"-delimited list and turn it into text. On a SQL Server backend they write each row at once;
' on SQLite they collect statements and write them in one StoreFolderSecurity call. The domain
' controller cache _DomainDCInfoDictionary is shared across calls and is searched and added to
' under a SyncLock on itself, with keys added in upper case.
#Region "Imports Directives"

Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.DirectoryServices
Imports System.IO
Imports System.IO.Compression
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft
Imports Microsoft.Win32

Imports Pelvera.NTFSAuditor.DynamicAccessControl
Imports Pelvera.NTFSSecurityManagementSuite.Common
Imports NTFSSecurityManagementSuiteCommon


#End Region


Partial Public Class BuiltinReports

#Region "Constant Declaration"


#End Region

#Region "Private Variable Declaration"
    'This variable holds the name of the saved report
    Private SavedFileName As String
    'This variable tells whether account status is read without credentials
    Private _IsSIDNameReportRSD As Boolean
    'This variable holds the domain controller information of each domain
    Private _DomainDCInfoDictionary As Dictionary(Of String, DomainDCInfo)
    'This variable holds the group members to be expanded later
    Private SIDGroupMemberInfoList As List(Of GroupMemeberInfo)

#End Region

#Region "Effective Permissions for files"
    'This function Return Effective Permission on Disk Folders from Dictionary
    'This function returns all the permission for the current specified user/group
    ' <summary>
    ' This function Return Effective Permission on Disk Folders from Dictionary
    ' This function returns all the permission for the current specified user/group
    ' </summary>
    '
    ' <param name="strServerName"></param>
    ' <param name="htUserPermissions"></param>
    ' <param name="hstOtherMemberSidName"></param>
    ' <param name="strShareName"></param>
    ' <param name="strFolderName"></param>
    ' <param name="strFolderPath"></param>
    Private Sub StoreEffectivePermissionFileAsync(strServerName As String, htUserPermissions As Dictionary(Of String, String), ByRef hstOtherMemberSidName As Dictionary(Of String, String), ByRef strShareName As String, ByRef strFolderName As String, ByRef strFolderPath As String)
        'Declarations
        Dim strAce As String = String.Empty
        ' Locals are declared once and reused for every SID in the loop, which is why the loop
        ' resets the strings it reads before each TryGetValue.
        Dim strDACLPer As String = String.Empty
        Dim strEffPermission As [String] = String.Empty
        Dim lstDACLStatement As New List(Of String)()
        Dim msg As New System.Text.StringBuilder()
        Dim strNotInheritedUsers As String = String.Empty
        Dim strNotInheritedGroups As [String] = String.Empty
        Dim strEffectivePermission As [String] = String.Empty
        Dim strTypeofAccount As String = String.Empty
        Dim strEnviUser As String = String.Empty

        ' Only the keys of hstOtherMemberSidName are used, each as a SID into htUserPermissions.
        ' An exception on any SID ends the whole loop, and the catch only logs, so statements
        ' already collected for SQLite are not written.
        Try
            For Each SidName As String In hstOtherMemberSidName.Keys

                strEnviUser = String.Empty
                strAce = String.Empty
                strEffectivePermission = String.Empty

                ' On a missing key, TryGetValue sets the variable to Nothing, and that Nothing is
                ' what gets passed to RemoveDuplicatePermissions.
                htUserPermissions.TryGetValue(SidName & ALLOW, strEnviUser)
                htUserPermissions.TryGetValue(SidName & DENY, strAce)

                strNotInheritedUsers = String.Empty
                strNotInheritedGroups = String.Empty

                ' Despite the variable names, strNotInheritedUsers and strNotInheritedGroups hold
                ' the allow and deny permission lists stored under the "$AllowNI" and "$DenyNI"
                ' suffixes, not user or group names.
                htUserPermissions.TryGetValue(SidName & "$AllowNI", strNotInheritedUsers)
                htUserPermissions.TryGetValue(SidName & "$DenyNI", strNotInheritedGroups)

                strEnviUser = RemoveDuplicatePermissions(strEnviUser)
                strAce = RemoveDuplicatePermissions(strAce)
                strNotInheritedUsers = RemoveDuplicatePermissions(strNotInheritedUsers)
                strNotInheritedGroups = RemoveDuplicatePermissions(strNotInheritedGroups)


                ' First combination: the ALLOW and DENY lists go to ComputeEffectivePermissions
                ' together with strEffectivePermission, which the next line appends. This call
                ' must therefore run before the "$AllowNI" list is extended.
                ComputeEffectivePermissions(strEnviUser, strAce, strEffectivePermission)

                ' Plain concatenation. If each list ends with its "#" delimiter, as the entries
                ' appended later in this file do, then "Read#" plus "Write#" gives "Read#Write#".
                ' Repeats are left for the later RemoveDuplicatePermissions calls.
                strNotInheritedUsers = strNotInheritedUsers + strEffectivePermission

                ' Second combination: the extended "$AllowNI" list against the "$DenyNI" list. Its
                ' output, strDACLPer, becomes the final list for this SID.
                ComputeEffectivePermissions(strNotInheritedUsers, strNotInheritedGroups, strDACLPer)

                strDACLPer = RemoveDuplicatePermissions(strDACLPer)

                ' strEffPermission is rebuilt from strDACLPer alone on each iteration, so nothing
                ' from the previous SID carries over.
                strEffPermission = ""
                strEffPermission = strEffPermission + strDACLPer
                strEffPermission = RemoveDuplicatePermissions(strEffPermission)
                ' SidName must be a SID string in the "S-1-1-0" form. Otherwise the constructor
                ' throws, and the catch ends processing of every remaining SID.
                Dim objSID As New SecurityIdentifier(SidName)

                Dim strAccountName As String = String.Empty
                Dim strCreatedObject As New System.Text.StringBuilder()
                Dim strAccountDomainName As String = String.Empty
                ' Resolution here uses AssignedServerName rather than strServerName. It fills the
                ' account name, the account type (compared below with "Group" and "Alias") and the
                ' domain.
                TranslateAccountSid(objSID, AssignedServerName, strAccountName, strTypeofAccount, strAccountDomainName)
                ' These three are never assigned in this method, so they are empty in every row it
                ' stores.
                Dim strExpDisabled As String = [String].Empty
                Dim strLastModifiedDate As [String] = [String].Empty
                Dim strLastAccessDate As [String] = [String].Empty


                ' Split with limit -1 keeps every piece, including the empty one after a trailing
                ' "#": "Read#Write#" gives {"Read", "Write", ""}. When the list is not full
                ' control, the loop skips empty pieces and builds "Read \r\nWrite \r\n", one entry
                ' per line with a trailing space.
                Dim splitString As [String]() = Split(strEffPermission, "#", -1, CompareMethod.Binary)
                If Not IsFullControl(splitString) Then
                    For incr As Integer = 0 To splitString.Length - 1 Step 1
                        If Not String.IsNullOrEmpty(splitString(incr)) Then
                            If Not String.IsNullOrEmpty(strCreatedObject.ToString()) Then
                                strCreatedObject.Append(splitString(incr)).Append(" ").Append(vbCrLf)
                            Else
                                strCreatedObject.Append(splitString(incr)).Append(" ").Append(vbCrLf)
                            End If
                        End If
                    Next
                End If

                ' SQL Server backend: each row is written immediately through
                ' StoreEffectivePermissionForUserOLEDB. "Explicitly assigned group" goes in the
                ' access-type position and the account type in the last position.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    ' A list that IsArrayEmpty reports as empty stores a row with blank permission
                    ' text. The full-control check below is a separate If, so it still runs on the
                    ' same array afterwards.
                    If IsArrayEmpty(splitString) Then
                        ' When IncludeMember is on, a Group or Alias account is not stored here.
                        ' It is queued in SIDGroupMemberInfoList with the same folder data and
                        ' permission text, for member expansion later. Every other account type is
                        ' stored directly.
                        If Me.IncludeMember And (strTypeofAccount = "Group" Or strTypeofAccount = "Alias") Then
                            SIDGroupMemberInfoList.Add(New GroupMemeberInfo() With {
                                    .ServerName = strServerName,
                                    .strShareName = strShareName,
                                    .strFolderName = strFolderName,
                                    .strFolderPath = strFolderPath,
                                    .strSidValue = strAccountName,
                                    .strAccessType = "Explicitly assigned group",
                                    .strAccountType = strTypeofAccount,
                                    .strPermission = ""
                                    })
                        Else
                            StoreEffectivePermissionForUserOLEDB(SavedFileName, strServerName, strShareName, strFolderName, strFolderPath, strAccountName, "", "", "", "Explicitly assigned group", strExpDisabled, strLastModifiedDate, strLastAccessDate, False, strTypeofAccount)
                        End If
                    End If
                    ' Full control is stored as the fixed text "Full control" instead of the
                    ' per-entry list, which is why strCreatedObject is left empty in that case.
                    If IsFullControl(splitString) Then
                        If Me.IncludeMember And (strTypeofAccount = "Group" Or strTypeofAccount = "Alias") Then
                            SIDGroupMemberInfoList.Add(New GroupMemeberInfo() With {
                                    .ServerName = strServerName,
                                    .strShareName = strShareName,
                                    .strFolderName = strFolderName,
                                    .strFolderPath = strFolderPath,
                                    .strSidValue = strAccountName,
                                    .strAccessType = "Explicitly assigned group",
                                    .strAccountType = strTypeofAccount,
                                    .strPermission = "Full control"
                                    })
                        Else
                            StoreEffectivePermissionForUserOLEDB(SavedFileName, strServerName, strShareName, strFolderName, strFolderPath, strAccountName, "Full control", "", "", "Explicitly assigned group", strExpDisabled, strLastModifiedDate, strLastAccessDate, False, strTypeofAccount)
                        End If
                    Else
                        ' Any other list stores the multi-line text built above, one permission
                        ' per line.
                        If Me.IncludeMember And (strTypeofAccount = "Group" Or strTypeofAccount = "Alias") Then
                            SIDGroupMemberInfoList.Add(New GroupMemeberInfo() With {
                                    .ServerName = strServerName,
                                    .strShareName = strShareName,
                                    .strFolderName = strFolderName,
                                    .strFolderPath = strFolderPath,
                                    .strSidValue = strAccountName,
                                    .strAccessType = "Explicitly assigned group",
                                    .strAccountType = strTypeofAccount,
                                    .strPermission = strCreatedObject.ToString()
                                    })
                        Else
                            StoreEffectivePermissionForUserOLEDB(SavedFileName, strServerName, strShareName, strFolderName, strFolderPath, strAccountName, strCreatedObject.ToString(), "", "", "Explicitly assigned group", strExpDisabled, strLastModifiedDate, strLastAccessDate, False, strTypeofAccount)
                        End If
                    End If
                ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditor_BackEnd_Type.Sqlite Then

                    ' SQLite backend: the same three cases apply, but
                    ' StoreEffectivePermissionForUser adds a statement to lstDACLStatement instead
                    ' of writing. Nothing reaches the database until the batch after the loop.
                    If IsArrayEmpty(splitString) Then
                        If Me.IncludeMember And (strTypeofAccount = "Group" Or strTypeofAccount = "Alias") Then
                            SIDGroupMemberInfoList.Add(New GroupMemeberInfo() With {
                                        .ServerName = strServerName,
                                        .strShareName = strShareName,
                                        .strFolderName = strFolderName,
                                        .strFolderPath = strFolderPath,
                                        .strSidValue = strAccountName,
                                        .strAccessType = "Explicitly assigned group",
                                        .strAccountType = strTypeofAccount,
                                        .strPermission = ""
                                        })
                        Else
                            ' The argument order differs from StoreEffectivePermissionForUserOLEDB: here the
                            ' account type comes before the access type. The row is only added to
                            ' lstDACLStatement, not written yet.
                            StoreEffectivePermissionForUser(SavedFileName, strServerName, strShareName, strFolderName, strFolderPath, strAccountName, "", "", "", strTypeofAccount, "Explicitly assigned group", strExpDisabled, strLastModifiedDate, strLastAccessDate, lstDACLStatement)
                        End If
                    End If
                    If IsFullControl(splitString) Then
                        If Me.IncludeMember And (strTypeofAccount = "Group" Or strTypeofAccount = "Alias") Then
                            SIDGroupMemberInfoList.Add(New GroupMemeberInfo() With {
                                        .ServerName = strServerName,
                                        .strShareName = strShareName,
                                        .strFolderName = strFolderName,
                                        .strFolderPath = strFolderPath,
                                        .strSidValue = strAccountName,
                                        .strAccessType = "Explicitly assigned group",
                                        .strAccountType = strTypeofAccount,
                                        .strPermission = "Full control"
                                        })
                        Else
                            StoreEffectivePermissionForUser(SavedFileName, strServerName, strShareName, strFolderName, strFolderPath, strAccountName, "Full control", "", "", strTypeofAccount, "Explicitly assigned group", strExpDisabled, strLastModifiedDate, strLastAccessDate, lstDACLStatement)
                        End If
                    Else
                        If Me.IncludeMember And (strTypeofAccount = "Group" Or strTypeofAccount = "Alias") Then
                            SIDGroupMemberInfoList.Add(New GroupMemeberInfo() With {
                                        .ServerName = strServerName,
                                        .strShareName = strShareName,
                                        .strFolderName = strFolderName,
                                        .strFolderPath = strFolderPath,
                                        .strSidValue = strAccountName,
                                        .strAccessType = "Explicitly assigned group",
                                        .strAccountType = strTypeofAccount,
                                        .strPermission = strCreatedObject.ToString()
                                        })
                        Else
                            StoreEffectivePermissionForUser(SavedFileName, strServerName, strShareName, strFolderName, strFolderPath, strAccountName, strCreatedObject.ToString(), "", "", strTypeofAccount, "Explicitly assigned group", strExpDisabled, strLastModifiedDate, strLastAccessDate, lstDACLStatement)
                        End If
                    End If
                End If
            Next

            ' If the database is SQlite inserting datatable data into database
            ' Empty the datatable after insering into database.
            If ADConnectionManager.BackEndDatabase = NTFSAuditor_BackEnd_Type.Sqlite Then
                ' Statements collected for all SIDs are joined with ";" into one string and
                ' written in one StoreFolderSecurity call; statements A and B give "A;B". When
                ' nothing was collected, no call is made.
                Dim projectedToStr As String = String.Empty
                If lstDACLStatement.Count > 0 Then
                    projectedToStr = String.Join(";", lstDACLStatement.ToArray())

                    StoreFolderSecurity(SavedFileName, projectedToStr)
                End If

            End If
        Catch Exp As Exception
            ' Err.Number and Err.Description come from the Visual Basic Err object, which the
            ' runtime fills on entering the Catch. The log therefore holds the caught exception's
            ' code and message.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreEffectivePermissionFileAsync")
        End Try
    End Sub


    'This function Return Effective Permission on Disk Folders from Dictionary
    'This function returns all the permission for the current specified user
    ' <summary>
    ' This function Return Effective Permission on Disk Folders from Dictionary
    ' This function returns all the permission for the current specified user
    ' </summary>
    '
    ' <param name="strServerName"></param>
    ' <param name="htUserPermissions"></param>
    ' <param name="strUserSid"></param>
    ' <param name="strDefaultDCKey"></param>
    ' <param name="strShareName"></param>
    ' <param name="strFolderName"></param>
    ' <param name="strFolderPath"></param>
    ' <param name="strNotInherited"></param>
    ' <param name="strSearchPattern"></param>
    Private Sub StoreEffectivePermissionForUserFileAsync(strServerName As String, htUserPermissions As Dictionary(Of String, String), ByRef strUserSid As String, strDefaultDCKey As String, ByRef strShareName As String, ByRef strFolderName As String, ByRef strFolderPath As String, ByRef strNotInherited As String, ByRef strSearchPattern As String)

        'Declarations
        Dim msg As New System.Text.StringBuilder()
        ' Computes and stores one user's row. It uses the same four-list combination as
        ' StoreEffectivePermissionFileAsync, then looks up the user's domain controller for extra
        ' rights and account status. The row is skipped when that status matches a selected
        ' disabled or expired filter.
        Dim strEnviUser As String = String.Empty
        Dim strAce As String = String.Empty
        Dim strDACLPer As String = String.Empty
        Dim strEffPermission As [String] = String.Empty
        Dim lstDACLStatement As New List(Of String)()
        Dim strNotInheritedUsers As String = String.Empty
        Dim strNotInheritedGroups As [String] = String.Empty
        Dim strEffectivePermission As [String] = String.Empty

        ' strStatus becomes the row's account-status text. It stays empty unless the account is a
        ' User whose directory path was found, or the account is UNKNOWN_ACCOUNT.
        Dim strStatus As [String] = [String].Empty

        ' objAstatus reads the account status. ObjAccountStatus is only passed to
        ' GetDomainControllerInfo.
        Dim objAstatus As NTFSSecurityManagementSuiteCommon.AccountObjectStatus = Nothing
        Dim ObjAccountStatus As Object = Nothing
        Dim strMemberGroup As String = String.Empty
        Dim boolDisabled As Boolean = False

        Try
            strEnviUser = String.Empty
            strAce = String.Empty
            strEffectivePermission = String.Empty

            ' Retrieve security data from Dictionary
            htUserPermissions.TryGetValue(strUserSid + ALLOW, strEnviUser)
            htUserPermissions.TryGetValue(strUserSid + DENY, strAce)

            strNotInheritedUsers = String.Empty
            strNotInheritedGroups = String.Empty
            htUserPermissions.TryGetValue(strUserSid + "$AllowNI", strNotInheritedUsers)
            htUserPermissions.TryGetValue(strUserSid + "$DenyNI", strNotInheritedGroups)

            strEnviUser = RemoveDuplicatePermissions(strEnviUser)
            strAce = RemoveDuplicatePermissions(strAce)
            strNotInheritedUsers = RemoveDuplicatePermissions(strNotInheritedUsers)
            strNotInheritedGroups = RemoveDuplicatePermissions(strNotInheritedGroups)

            ' These combination steps mirror StoreEffectivePermissionFileAsync in the same order,
            ' so user rows and group rows are computed alike.
            ComputeEffectivePermissions(strEnviUser, strAce, strEffectivePermission)

            strNotInheritedUsers = strNotInheritedUsers + strEffectivePermission

            ComputeEffectivePermissions(strNotInheritedUsers, strNotInheritedGroups, strDACLPer)

            strDACLPer = RemoveDuplicatePermissions(strDACLPer)

            strEffPermission = ""
            strEffPermission = strEffPermission + strDACLPer
            strEffPermission = RemoveDuplicatePermissions(strEffPermission)
            Dim strAccountDC As String = String.Empty
            Dim strUserName As String = String.Empty
            Dim strPassword As String = String.Empty
            Dim isHasRights As Boolean = False
            Dim strDCKey As String = String.Empty

            ' An invalid strUserSid throws here and the catch logs it. No row is stored for this
            ' user, but the caller's loop goes on to its next user.
            Dim sid As New SecurityIdentifier(strUserSid)
            Dim strCreatedObject As New System.Text.StringBuilder()
            Dim strAccountTypeofAccount As String = String.Empty
            Dim strAccountName As String = String.Empty
            Dim strAccountDomainName As String = String.Empty
            ' Unlike the group method, resolution here uses strServerName. Only accounts typed
            ' "User" get a domain controller lookup, the extra rights and a status.
            TranslateAccountSid(sid, strServerName, strAccountName, strAccountTypeofAccount, strAccountDomainName)

            If strAccountTypeofAccount = "User" Then
                ' A non-empty domain that contains none of EVERYONE, BUILTIN, NT AUTHORITY or the
                ' server name becomes the trimmed cache key. Otherwise strDefaultDCKey is used.
                ' For example, domain "SALES " on server "FS01" gives key "SALES", while "FS01"
                ' falls back to the default. Contains is case-sensitive, so only these exact
                ' spellings fall back.
                If Not String.IsNullOrEmpty(strAccountDomainName) And Not strAccountDomainName.Contains("EVERYONE") And Not strAccountDomainName.Contains("BUILTIN") And Not strAccountDomainName.Contains("NT AUTHORITY") And Not strAccountDomainName.Contains(strServerName) Then
                    strDCKey = strAccountDomainName.Trim()
                Else
                    strDCKey = strDefaultDCKey
                End If
                Dim objDomainDC As DomainDCInfo = Nothing
                ' The cache is matched by walking its entries with a case-insensitive compare,
                ' because keys added in this file are upper-case and strDCKey may not be. A hit
                ' also overwrites the shared entry's ServerName with this call's server.
                If _DomainDCInfoDictionary.Count > 0 Then
                    SyncLock (_DomainDCInfoDictionary)
                    For Each keyValue As KeyValuePair(Of String, DomainDCInfo) In _DomainDCInfoDictionary
                        If String.Equals(keyValue.Key, strDCKey, StringComparison.InvariantCultureIgnoreCase) Then
                            objDomainDC = keyValue.Value
                            objDomainDC.ServerName = strServerName
                            Exit For
                        End If
                    Next
                    End SyncLock
                End If
                ' Cached DC name, credentials and rights are copied out, so later directory calls
                ' use the same connection data as earlier lookups for this domain.
                If Not IsNothing(objDomainDC) Then
                    strAccountDC = objDomainDC.DCName
                    strUserName = objDomainDC.UserName
                    strPassword = objDomainDC.Password
                    isHasRights = objDomainDC.IsHasRights
                Else

                    ' The lookup above releases this lock before discovery, so two threads can both miss and
                    ' both run discovery. The ContainsKey re-check below keeps the second Add from
                    ' throwing on a duplicate key.
                    SyncLock (_DomainDCInfoDictionary)
                        ' On a miss, discovery fills the DC name, user name, password and rights
                        ' flag. An empty DC name is only logged and nothing is cached, so
                        ' objDomainDC stays Nothing and the status lookup below is skipped.
                        GetDomainControllerInfo(strDCKey, ObjAccountStatus, strAccountDC, strUserName, strPassword, isHasRights)
                        If strAccountDC = String.Empty Then
                            WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "ProcessUserAndGroupsFromAceList")
                        Else
                            ' The re-check and the Add both use strDCKey.ToUpper(), the same form
                            ' as every key this file adds.
                            If Not _DomainDCInfoDictionary.ContainsKey(strDCKey.ToUpper()) Then
                                Dim objDomainDCInfo As New DomainDCInfo()
                                objDomainDCInfo.DomainName = strDCKey
                                objDomainDCInfo.DCName = strAccountDC
                                objDomainDCInfo.UserName = strUserName
                                objDomainDCInfo.Password = strPassword
                                objDomainDCInfo.IsHasRights = isHasRights
                                objDomainDCInfo.ServerName = strServerName
                                objDomainDC = objDomainDCInfo
                                _DomainDCInfoDictionary.Add(strDCKey.ToUpper(), objDomainDC)
                            End If
                        End If
                    End SyncLock
                End If
                'get effective permissions of user
                If IsMemberOfAdminstrator(strAccountName, objDomainDC) Then

                    ' Members reported by IsMemberOfAdminstrator, and a user whose name equals
                    ' strSearchPattern ignoring case, get "Read Permissions" and "Change
                    ' Permissions" appended. This happens after deduplication, and each entry ends
                    ' in "#" so the Split below sees them as separate entries.
                    strEffPermission = strEffPermission + "Read Permissions" & "#" + "Change Permissions" & "#"
                End If
                If String.Equals(strAccountName, strSearchPattern, StringComparison.InvariantCultureIgnoreCase) Then
                    strEffPermission = strEffPermission + "Read Permissions" & "#" + "Change Permissions" & "#"
                End If
            End If

            If strAccountTypeofAccount = "User" Then
                If Not String.IsNullOrEmpty(strAccountDC) Then
                    ' The directory path is looked up only when a DC is known. Its result,
                    ' strMemberGroup, is the object whose status is read next; when it is empty,
                    ' strStatus stays empty.
                    GetUserADsPath(strAccountName, strMemberGroup, strAccountDomainName, strAccountDC, strUserName, strPassword, isHasRights)

                    If Not String.IsNullOrEmpty(strMemberGroup) Then
                        strStatus = String.Empty
                        ' With _IsSIDNameReportRSD set, status is read with empty credentials;
                        ' otherwise it is read with the domain user name and password found above.
                        If _IsSIDNameReportRSD Then
                            objAstatus = New NTFSSecurityManagementSuiteCommon.AccountObjectStatus(strMemberGroup, "", "", False, DirectCast(Nothing, String), DirectCast(Nothing, String))
                        Else
                            objAstatus = New NTFSSecurityManagementSuiteCommon.AccountObjectStatus(strMemberGroup, strUserName, strPassword, False, DirectCast(Nothing, String), DirectCast(Nothing, String))
                        End If
                        ' A returned status is wrapped with the account type: "Disabled" gives
                        ' "User (Disabled)", and an empty result gives "User (Active)". These
                        ' exact strings are what the filters below compare against.
                        strStatus = objAstatus.GetAccountStatus(False, 0)
                        If Not String.IsNullOrEmpty(strStatus) Then
                            strStatus = strAccountTypeofAccount & " (" & strStatus & ")"
                        Else
                            strStatus = strAccountTypeofAccount & " (Active)"
                        End If
                    End If
                End If
            End If
            ' UNKNOWN_ACCOUNT replaces any status, so such an account never matches the disabled
            ' or expired filters.
            If strAccountName = UNKNOWN_ACCOUNT Then
                strStatus = UNKNOWN_ACCOUNT
            End If


            ' boolDisabled marks a row to skip. With DisabledAccounts on, "User (Disabled)" and
            ' "User (Expired, Disabled)" are skipped; with ExpiredAccounts on, "User (Expired)"
            ' and "User (Expired, Disabled)" are skipped. Matching is exact, so any other text is
            ' stored normally.
            If Me.DisabledAccounts Or Me.ExpiredAccounts Then

                boolDisabled = False
                If Me.DisabledAccounts Then

                    If strStatus = "User (Disabled)" Then
                        boolDisabled = True
                    ElseIf strStatus = "User (Expired, Disabled)" Then
                        boolDisabled = True
                    End If


                End If

                If Me.ExpiredAccounts Then

                    If strStatus = "User (Expired)" Then
                        boolDisabled = True
                    ElseIf strStatus = "User (Expired, Disabled)" Then
                        boolDisabled = True
                    End If


                End If

            End If



            ' Same split and text building as in StoreEffectivePermissionFileAsync, now including
            ' any rights appended above.
            Dim splitString As [String]() = Split(strEffPermission, "#", -1, CompareMethod.Binary)
            If Not IsFullControl(splitString) Then
                For incr As Integer = 0 To splitString.Length - 1
                    If Not String.IsNullOrEmpty(splitString(incr)) Then
                        If Not String.IsNullOrEmpty(strCreatedObject.ToString()) Then
                            strCreatedObject.Append(splitString(incr)).Append(" ").Append(vbCrLf)
                        Else
                            strCreatedObject.Append(splitString(incr)).Append(" ").Append(vbCrLf)
                        End If
                    End If
                Next
            End If
            ' Rows go to AssignedServerName. strNotInherited, the access-type text built by the
            ' caller, and strStatus take the positions that hold the access type and account type
            ' in the group rows.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If IsArrayEmpty(splitString) Then
                    If Not boolDisabled Then

                        StoreEffectivePermissionForUserOLEDB(SavedFileName, AssignedServerName, strShareName, strFolderName, strFolderPath, strAccountName, "", "", "", strNotInherited, "", "", "", False, strStatus)
                    End If
                End If
                If IsFullControl(splitString) Then
                    If Not boolDisabled Then

                        StoreEffectivePermissionForUserOLEDB(SavedFileName, AssignedServerName, strShareName, strFolderName, strFolderPath, strAccountName, "Full control", "", "", strNotInherited, "", "", "", False, strStatus)
                    End If
                Else
                    If Not boolDisabled Then
                        StoreEffectivePermissionForUserOLEDB(SavedFileName, AssignedServerName, strShareName, strFolderName, strFolderPath, strAccountName, strCreatedObject.ToString(), "", "", strNotInherited, "", "", "", False, strStatus)
                    End If
                End If
            ElseIf ADConnectionManager.BackEndDatabase = NTFSAuditor_BackEnd_Type.Sqlite Then
                ' SQLite rows pass the status before the access type, the same argument order
                ' StoreEffectivePermissionForUser gets in StoreEffectivePermissionFileAsync.
                If IsArrayEmpty(splitString) Then
                    If Not boolDisabled Then

                        StoreEffectivePermissionForUser(SavedFileName, AssignedServerName, strShareName, strFolderName, strFolderPath, strAccountName, "", "", "", strStatus, strNotInherited, "", "", "", lstDACLStatement)
                    End If
                End If
                If IsFullControl(splitString) Then
                    If Not boolDisabled Then

                        StoreEffectivePermissionForUser(SavedFileName, AssignedServerName, strShareName, strFolderName, strFolderPath, strAccountName, "Full control", "", "", strStatus, strNotInherited, "", "", "", lstDACLStatement)
                    End If
                Else
                    If Not boolDisabled Then
                        StoreEffectivePermissionForUser(SavedFileName, AssignedServerName, strShareName, strFolderName, strFolderPath, strAccountName, strCreatedObject.ToString(), "", "", strStatus, strNotInherited, "", "", "", lstDACLStatement)
                    End If
                End If


            End If



            ' lstDACLStatement is local, so this batch holds only this user's rows.
            ' StoreFolderSecurity is called even when nothing was collected, with an empty string.
            If ADConnectionManager.BackEndDatabase = NTFSAuditor_BackEnd_Type.Sqlite Then

                Dim projectedToStr As String = String.Empty
                If lstDACLStatement.Count > 0 Then
                    projectedToStr = String.Join(";", lstDACLStatement.ToArray())
                End If
                StoreFolderSecurity(SavedFileName, projectedToStr)

            End If
        Catch Exp As Exception
            ' Any failure, from SID parsing to directory or database calls, is logged under this
            ' method's name and not rethrown, so the caller continues.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreEffectivePermissionForUserFileAsync")
        End Try

    End Sub

#End Region

#Region "Get User Specified Permission From Dictionary File"
    'Get User Specified Permissions from Dictionary on Disk Folders
    ' <summary>
    ' Get User Specified Permission From Dictionary File
    ' </summary>
    '
    ' <param name="dirUsers"></param>
    ' <param name="HTSecurityData"></param>
    ' <param name="OtherMemberdir"></param>
    ' <param name="DirOtherGroupMembers"></param>
    ' <param name="BuiltinMemberdir"></param>
    ' <param name="DirBuiltinGroupMembers"></param>
    ' <param name="strShareName"></param>
    ' <param name="strFolderName"></param>
    ' <param name="strFolderPath"></param>
    ' <param name="strDomainName"></param>
    ' <param name="dirUserPermissionSet"></param>
    ' <param name="strSearchPattern"></param>
    ' <param name="strServerName"></param>
    Private Sub GetUsersSpecificEffectivePermissionFromDictionary_FileAsync(ByRef dirUsers As Dictionary(Of String, String), ByRef HTSecurityData As Dictionary(Of String, String), ByRef OtherMemberdir As Dictionary(Of String, String), ByRef DirOtherGroupMembers As Dictionary(Of String, String), ByRef BuiltinMemberdir As Dictionary(Of String, String), ByRef DirBuiltinGroupMembers As Dictionary(Of String, String), ByRef strShareName As String, ByRef strFolderName As String, strFolderPath As String, strDomainName As String, ByRef dirUserPermissionSet As Dictionary(Of String, String), strSearchPattern As String, strServerName As String)

        ' Entry point for one folder. It resolves the domain controller for strDomainName once,
        ' then handles each user in dirUsers: it merges the permissions of that user's groups and
        ' builtin groups into HTSecurityData and stores the user's row. Finally it stores rows for
        ' the groups themselves.
        Dim strEffectivePermission As [String] = String.Empty
        Dim strPermission As [String] = String.Empty
        Dim strTrustee As String = String.Empty
        Dim strUserStatus As String = String.Empty

        'Declarations
        Dim isHasRights As Boolean = False
        ' lstInheritedGroups and strInheritPermission are shared across users and emptied after
        ' each user's store call, so each user's access-type text lists only that user's groups.
        Dim lstInheritedGroups As New List(Of String)()
        Dim objDomainDC As DomainDCInfo = Nothing
        Dim strInheritPermission As New System.Text.StringBuilder()
        Dim strAccountDC As String = String.Empty
        Dim strGroupName As String = String.Empty
        Dim strUserName As String = String.Empty
        Dim strPassword As String = String.Empty
        Dim ObjAccountStatus As Object = Nothing
        Dim strExplicitFlag As String = String.Empty

        Try
            ' With an empty strDomainName no lookup is made, and objDomainDC stays Nothing when it
            ' is passed to IsUserMemberOfGroup.
            If Not String.IsNullOrEmpty(strDomainName) Then
                ' Same cache search and discovery as in StoreEffectivePermissionForUserFileAsync,
                ' but keyed by strDomainName instead of a key derived from the account.
                SyncLock (_DomainDCInfoDictionary)
                For Each keyValue As KeyValuePair(Of String, DomainDCInfo) In _DomainDCInfoDictionary
                    If String.Equals(keyValue.Key, strDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                        objDomainDC = keyValue.Value
                        objDomainDC.ServerName = strServerName
                        Exit For
                    End If
                Next
                End SyncLock
                If Not IsNothing(objDomainDC) Then
                    strAccountDC = objDomainDC.DCName
                    strUserName = objDomainDC.UserName
                    strPassword = objDomainDC.Password
                    isHasRights = objDomainDC.IsHasRights
                Else
                    SyncLock (_DomainDCInfoDictionary)
                        GetDomainControllerInfo(strDomainName, ObjAccountStatus, strAccountDC, strUserName, strPassword, isHasRights)
                        If strAccountDC = String.Empty Then
                            WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "ProcessUserAndGroupsFromAceList")
                        Else
                            If Not _DomainDCInfoDictionary.ContainsKey(strDomainName.ToUpper()) Then
                                Dim objDomainDCInfo As New DomainDCInfo()
                                objDomainDCInfo.DomainName = strDomainName
                                objDomainDCInfo.DCName = strAccountDC
                                objDomainDCInfo.UserName = strUserName
                                objDomainDCInfo.Password = strPassword
                                objDomainDCInfo.IsHasRights = isHasRights
                                objDomainDCInfo.ServerName = strServerName
                                objDomainDC = objDomainDCInfo
                                _DomainDCInfoDictionary.Add(strDomainName.ToUpper(), objDomainDC)
                            End If
                        End If
                    End SyncLock
                End If
            End If

            If dirUsers.Count > 0 Then
                For Each strUserSid As String In dirUsers.Keys
                    If OtherMemberdir.Count > 0 Then
                        ' Permissions inherited through group membership
                        For Each strGroupSid As String In OtherMemberdir.Keys
                            strGroupName = String.Empty
                            ' A group counts only when the user has an entry in
                            ' dirUserPermissionSet and IsUserMemberOfGroup confirms membership
                            ' using objDomainDC. strGroupName, reset before each check, is the
                            ' name then listed.
                            If dirUserPermissionSet.ContainsKey(strUserSid) AndAlso IsUserMemberOfGroup(strUserSid, strGroupSid, objDomainDC, strGroupName) Then
                                lstInheritedGroups.Add(strGroupName)
                                ' All merges for this user finish before
                                ' StoreEffectivePermissionForUserFileAsync reads HTSecurityData below.
                                MergeGroupPermissionToUser(strGroupSid, strUserSid, DirOtherGroupMembers, HTSecurityData)
                            End If
                        Next
                        ' Permissions inherited through Authenticated Users and Everyone
                        For Each strBuiltinSid As String In BuiltinMemberdir.Keys
                            ' S-1-5-11 is the well-known Authenticated Users SID. Its permissions
                            ' merge into every user except those IsGuestAccount reports, and it is
                            ' named in the access-type text.
                            If Not IsGuestAccount(strUserSid) AndAlso strBuiltinSid = "S-1-5-11" Then
                                lstInheritedGroups.Add("Authenticated Users")
                                MergeGroupPermissionToUser(strBuiltinSid, strUserSid, DirBuiltinGroupMembers, HTSecurityData)
                            End If
                            ' S-1-1-0 is Everyone. Its permissions merge into every user, guests
                            ' included, but it is never named in the access-type text.
                            If strBuiltinSid = "S-1-1-0" Then
                                MergeGroupPermissionToUser(strBuiltinSid, strUserSid, DirBuiltinGroupMembers, HTSecurityData)
                            End If
                        Next
                    Else
                        ' With no other groups present, only the two builtin groups are
                        ' considered, with the same rules as the loop above.
                        For Each strBuiltinSid As String In BuiltinMemberdir.Keys
                            If Not IsGuestAccount(strUserSid) AndAlso strBuiltinSid = "S-1-5-11" Then
                                lstInheritedGroups.Add("Authenticated Users")
                                MergeGroupPermissionToUser(strBuiltinSid, strUserSid, DirBuiltinGroupMembers, HTSecurityData)
                            End If
                            If strBuiltinSid = "S-1-1-0" Then
                                MergeGroupPermissionToUser(strBuiltinSid, strUserSid, DirBuiltinGroupMembers, HTSecurityData)
                            End If
                        Next
                    End If

                    ' Each group gives one line: INHERITEDFRO, a space, the group name and a line
                    ' break. With groups "Sales" and "Authenticated Users" and an explicit entry,
                    ' the text is those two lines followed by "Explicitly assigned".
                    For Each strInheritedGroup As String In lstInheritedGroups
                        If strInheritPermission.ToString() <> "" Then
                            strInheritPermission.Append(INHERITEDFRO).Append(Space(1)).Append(strInheritedGroup).Append(vbCrLf)
                        Else
                            strInheritPermission.Append(INHERITEDFRO).Append(Space(1)).Append(strInheritedGroup).Append(vbCrLf)
                        End If
                    Next

                    strExplicitFlag = String.Empty
                    ' The key comes from dirUsers' own keys, so the lookup always finds it. Any
                    ' value other than "NEXP" marks the user as explicitly assigned.
                    dirUsers.TryGetValue(strUserSid, strExplicitFlag)
                    If strExplicitFlag <> "NEXP" Then
                        strInheritPermission.Append("Explicitly assigned")
                    End If

                    ' HTSecurityData now holds the group permissions merged for this user, which
                    ' is why this call comes after both merge loops. The text built here travels
                    ' as strNotInherited.
                    Me.StoreEffectivePermissionForUserFileAsync(strServerName, HTSecurityData, strUserSid, strDomainName, strShareName, strFolderName, strFolderPath, strInheritPermission.ToString(), strSearchPattern)
                    lstInheritedGroups.Clear()
                    strInheritPermission.Length = 0
                Next
            End If

            ' Group rows are stored last: first the other groups, with DirOtherGroupMembers as
            ' their permission dictionary and OtherMemberdir as their SIDs, then the builtin
            ' groups, with DirBuiltinGroupMembers and BuiltinMemberdir. Both run even when
            ' dirUsers is empty.
            StoreEffectivePermissionFileAsync(strServerName, DirOtherGroupMembers, OtherMemberdir, strShareName, strFolderName, strFolderPath)
            StoreEffectivePermissionFileAsync(strServerName, DirBuiltinGroupMembers, BuiltinMemberdir, strShareName, strFolderName, strFolderPath)
        Catch ex As Exception
            ' A failure not caught inside the called methods skips the remaining users and both
            ' group stores, and is only logged.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetUsersSpecificEffectivePermissionFromDictionary_FileAsync")
        Finally
            strEffectivePermission = Nothing
            strPermission = Nothing
            strTrustee = Nothing
            strUserStatus = Nothing
        End Try

    End Sub

#End Region

End Class
