' Works out which permissions selected accounts actually receive on an object for a report, and
' loads which accounts were selected. The name tests mark an account as domain or local by
' upper-cased substring matches against AssignedDomainName and AssignedServerName.
' FilterOnlyGroupsFromGivenGroup walks nested Active Directory group membership by recursion,
' sharing a visited list and a path string across the calls.
' GetSpecificUsersEffectivePermissionFromDictionary resolves and caches domain controller details
' in the shared mdictDomainControllers under a lock, then merges group and well-known SID grants
' into each account before passing the results on. GetSelectedAccounts reads the account list from
' Access or SQL Server, and GetAccountSid turns an account name into a string SID through Win32
' calls.
Imports System.Text

Imports System.Reflection.Assembly
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports System.Text.RegularExpressions

Imports System.Security.Principal
Imports System.Resources
Imports System.IO

Imports System.Collections.Concurrent
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class BuiltinReports

#Region " Private Variables "

#End Region

#Region " Private Function "

    ''' <summary>
    ''' Returns True when the upper-cased name contains "BUILTIN" or the server name, but only after
    ''' the domain test fails. For example, with domain CORP and server FS01, "corp\Admins" gives
    ''' False, "BUILTIN\Users" gives True and "FS01\Users" gives True. Any exception is logged and
    ''' False is returned.
    ''' </summary>
    Public Function IsLocalGroupWithoutChange(ByRef strGroupName As String) As Boolean
        Dim bln_Result As Boolean = False
        Dim temName As String = String.Empty
        Dim strDomainName As String = String.Empty
        Dim strServerName As String = String.Empty
        Try
            temName = strGroupName
            temName = temName.ToUpper
            strDomainName = AssignedDomainName
            strDomainName = strDomainName.ToUpper
            strServerName = AssignedServerName
            strServerName = strServerName.ToUpper
            ' The domain test runs first, so a name holding both strings is treated as domain.
            ' With domain CORP, "CORPFS\Users" returns False even when the server is CORPFS.
            If temName.Contains(strDomainName) Then
                'Its domain
                bln_Result = False
            ElseIf temName.Contains("BUILTIN") Then
                'Its local
                bln_Result = True
            ElseIf temName.Contains(strServerName) Then
                'Its local
                bln_Result = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsLocalGroupWithOutChange")
        Finally
            temName = Nothing
            strServerName = Nothing
            strDomainName = Nothing
        End Try
        Return bln_Result
    End Function

    ''' <summary>
    ''' Same ordered test as the group version, except that there is no BUILTIN case. A name that
    ''' matches neither the domain nor the server returns False, just as a domain name does.
    ''' </summary>
    Public Function IsLocalMachineUserWithoutChange(ByRef strUserName As String) As Boolean
        Dim bln_Result As Boolean = False
        Dim temUser As String = String.Empty
        Dim strDomainName As String = String.Empty
        Dim strServerName As String = String.Empty
        Try

            temUser = strUserName
            temUser = temUser.ToUpper
            strDomainName = AssignedDomainName
            strDomainName = strDomainName.ToUpper
            strServerName = AssignedServerName
            strServerName = strServerName.ToUpper
            ' Because of the order here, a server name that contains the domain name still
            ' classifies as domain.
            If temUser.Contains(strDomainName) Then
                'Its domain
                bln_Result = False
            ElseIf temUser.Contains(strServerName) Then
                'Its local
                bln_Result = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsLocalMachineUserWithoutChange")
        Finally
            temUser = Nothing
            strDomainName = Nothing
            strServerName = Nothing
        End Try
        Return bln_Result
    End Function

    ''' <summary>
    ''' True when the upper-cased strDCName contains the upper-cased strDomain. For example,
    ''' "dc1.corp.local" with "CORP" gives True. An exception is logged and gives False.
    ''' </summary>
    Private Function IsFormattedPathForLDAP(ByRef strDCName As String, ByRef strDomain As String) As Boolean
        Dim bln_Result As Boolean = False
        Dim temDC As String = String.Empty
        Dim temDomain As String = String.Empty
        Try

            temDC = strDCName
            temDomain = strDomain
            temDC = temDC.ToUpper
            temDomain = temDomain.ToUpper
            'Search the given string
            If temDC.Contains(temDomain) Then
                bln_Result = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsFormattedPathForLDAP")
        Finally
            temDomain = Nothing
            temDC = Nothing
        End Try
        Return bln_Result
    End Function

    ''' <summary>
    ''' Applies exactly the same case-insensitive containment test as IsFormattedPathForLDAP, with
    ''' its own log label.
    ''' </summary>
    Private Function IsFormattedPathForDC(ByRef strDCName As String, ByRef strDomain As String) As Boolean
        Dim bln_Result As Boolean = False
        Dim temDC As String = String.Empty
        Dim temDomain As String = String.Empty
        Try

            temDC = strDCName
            temDomain = strDomain
            temDC = temDC.ToUpper
            temDomain = temDomain.ToUpper
            'Search the given string
            If temDC.Contains(temDomain) Then
                bln_Result = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsFormattedPathForDC")
        Finally
            temDomain = Nothing
            temDC = Nothing
        End Try
        Return bln_Result
    End Function

    ''' <summary>
    ''' Returns True once strUserName is found in a group nested anywhere below strRoot.
    ''' strGroupPath is left holding the chain of group names that led to the match, and
    ''' listToTraverse collects every root visited so that membership cycles end the walk.
    ''' </summary>
    Private Function FilterOnlyGroupsFromGivenGroup(ByVal strRoot As String, ByVal strUserName As String, ByRef strGroupPath As String, ByRef listToTraverse As List(Of String)) As Boolean
        'This function will traverse the group membership and check whether the given user is in the group or not

        Dim bln_Result As Boolean = False
        Dim enumValue As Integer
        Dim userDirectoryEntry As DirectoryServices.DirectoryEntry = Nothing
        Dim userDirectorySearcher As DirectoryServices.DirectorySearcher = Nothing
        Dim searchResults As DirectoryServices.SearchResultCollection = Nothing
        Dim searchResult As DirectoryServices.SearchResult
        Dim strSAMName As String = String.Empty
        Dim strOutPut As String = String.Empty
        Try
            ' The visited check runs before any directory bind, so a group met a second time is
            ' logged as a loop and gives False rather than recursing forever.
            If Not (listToTraverse.Contains(strRoot)) Then
                listToTraverse.Add(strRoot)
            Else
                WriteToLog(0, "Looping detected in path:" & Space(1) & strGroupPath & Space(1) & "while traversing group membership for" & Space(1) & strUserName, "Built-in Reports", "FilterOnlyGroupsFromGivenGroup")
                Return bln_Result
            End If
            ' When mblnStopRequested is set no search runs and the function returns False, though the root
            ' has already been recorded as visited.
            If Not (mblnStopRequested) Then
                'Bind to active directory
                If mblnHasRights Then
                    ' With mblnHasRights set, the bind uses the current process identity;
                    ' otherwise it uses the stored domain credentials.
                    userDirectoryEntry = New DirectoryServices.DirectoryEntry(strRoot)
                Else
                    userDirectoryEntry = New DirectoryServices.DirectoryEntry(strRoot, mstrDomainUserName, mstrDomainPassword)
                End If
                ' Create a DirectorySearcher object.
                userDirectorySearcher = New DirectoryServices.DirectorySearcher(userDirectoryEntry, "(&(objectClass=group))")
                ' PageSize 999 makes the searcher page through large member lists, and SizeLimit 0
                ' sets no client-side cap on the number of results.
                userDirectorySearcher.CacheResults = False
                userDirectorySearcher.PageSize = 999
                userDirectorySearcher.SizeLimit = 0
                ' Search through the member attribute.
                userDirectorySearcher.AttributeScopeQuery = "member"
                ' The attribute-scoped query returns the objects named in strRoot's member
                ' attribute, filtered to groups, rather than searching beneath strRoot.
                searchResults = userDirectorySearcher.FindAll
                For Each searchResult In searchResults
                    strSAMName = ""
                    ' enumValue is filled in by GetGroupTypeFromPath. Members for which it equals
                    ' 2 are skipped entirely and never recursed into.
                    GetGroupTypeFromPath(searchResult.Path, enumValue)
                    If Not (enumValue = 2) Then
                        bln_Result = GroupHasMember(searchResult.Path, strUserName, strSAMName)
                        ' When a name comes back, it is appended as "->Name". For example,
                        ' "Root->A" becomes "Root->A->B" while group B is examined.
                        If Not (strSAMName = "") Then
                            strGroupPath = strGroupPath & "->" & strSAMName
                        End If
                        If bln_Result Then
                            Exit For
                        End If
                        ' Depth-first descent that reuses the same path string and visited list. A
                        ' True from any depth stops the loop at every level.
                        bln_Result = FilterOnlyGroupsFromGivenGroup(searchResult.Path, strUserName, strGroupPath, listToTraverse)
                        If bln_Result Then
                            Exit For
                        End If
                        ' Backtracking: when group B did not lead to the user, its "->B" suffix
                        ' (name length plus 2) is removed, so the path only keeps groups on a
                        ' successful chain.
                        If Not (strSAMName = "") AndAlso strGroupPath.EndsWith("->" & strSAMName, StringComparison.Ordinal) Then
                            strGroupPath = strGroupPath.Substring(0, strGroupPath.Length - strSAMName.Length - 2)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "FilterOnlyGroupsFromGivenGroup")
        Finally
            ' Disposed in reverse order of creation. This also runs on the early loop-detected
            ' return, where all three are still Nothing.
            If searchResults IsNot Nothing Then searchResults.Dispose()
            If userDirectorySearcher IsNot Nothing Then userDirectorySearcher.Dispose()
            If userDirectoryEntry IsNot Nothing Then userDirectoryEntry.Dispose()
        End Try
        Return bln_Result
    End Function

    ''' <summary>
    ''' For each account in dctID_Name, merges the permissions it gains through explicit groups and
    ''' the well-known SIDs into dct_rf_acc_record_uid, and builds an "inherited from" text. Both
    ''' then go to EnumerateAllAppliesToUserPermission. Afterwards, local and well-known entries are
    ''' processed through GetAccountsByTrusteeType.
    ''' </summary>
    Private Sub GetSpecificUsersEffectivePermissionFromDictionary(ByRef dctID_Name As Dictionary(Of String, String), ByRef dct_rf_acc_record_uid As Dictionary(Of String, String), ByRef dct_rf_acc_record_uid_explicit As Dictionary(Of String, String), ByRef dct_Local_User_SID As Dictionary(Of String, String), ByRef dct_Domain_User_SID As Dictionary(Of String, String), ByRef dct_WellKnown_SID As Dictionary(Of String, String), ByRef strDomainName As String, ByRef strServerName As String, strObjectPath As String, strObjectType As String, strAccessLevel As String, ByRef dct_Object_Access_Map As Dictionary(Of String, String), ByVal strDomainforGetPermiison As String)

        Dim rf_acc_name_uid As String = String.Empty
        Dim cr_login_name As String = String.Empty
        Dim cr_rf_access_status_uid As String = String.Empty
        Dim cr_rf_permission_type_uid As String = String.Empty
        Dim rf_acc_Retrived_FullDomainName As String = String.Empty

        Dim rf_acc_Effective_NonExp As New List(Of String)
        Dim listStoreMultipleEntries As New List(Of String)
        Dim sbInheritedFrom As New System.Text.StringBuilder

        Dim dThisEntry As DomainDCInfo = Nothing
        Dim g_strDomainName As String = String.Empty
        Dim g_strUserName As String = String.Empty
        Dim g_strPassword As String = String.Empty
        Dim g_blnHasRights As Boolean = False
        Dim objDCName As Object = Nothing
        Try

            ' Domain controller details are only looked up when a domain is given; otherwise
            ' dThisEntry stays Nothing and is passed on as is.
            If Not String.IsNullOrEmpty(strDomainforGetPermiison) Then

                ' The cache is scanned with a case-insensitive key match under the lock, because
                ' other threads read and add to the same dictionary.
                SyncLock mdictDomainControllers
                For Each de As KeyValuePair(Of String, DomainDCInfo) In mdictDomainControllers
                    If String.Equals(de.Key, strDomainforGetPermiison, StringComparison.InvariantCultureIgnoreCase) Then
                        dThisEntry = de.Value
                        ' The matched cache entry is shared, so setting ServerName here changes it
                        ' for every later reader of that domain.
                        dThisEntry.ServerName = strObjectType
                        Exit For
                    End If
                Next
                End SyncLock

                If Not IsNothing(dThisEntry) Then
                    g_strDomainName = dThisEntry.DCName
                    g_strUserName = dThisEntry.UserName
                    g_strPassword = dThisEntry.Password
                    g_blnHasRights = dThisEntry.IsHasRights
                Else
                    ' The lookup and insert happen under one lock. The ContainsKey check still
                    ' guards Add, because a key stored in another case or by an earlier caller
                    ' would make Add throw.
                    SyncLock mdictDomainControllers
                        GetDomainControllerInfo(strDomainforGetPermiison, objDCName, g_strDomainName, g_strUserName, g_strPassword, g_blnHasRights)

                        If g_strDomainName = String.Empty Then
                            WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "ProcessUserAndGroupsFromAceList")
                        Else
                            ' New entries are keyed by the upper-cased domain. The scan above
                            ' compares case-insensitively, so both spellings find them.
                            If Not mdictDomainControllers.ContainsKey(strDomainforGetPermiison.ToUpper) Then
                                Dim dThisEntry1 As New DomainDCInfo
                                dThisEntry1.DomainName = strDomainforGetPermiison
                                dThisEntry1.DCName = g_strDomainName
                                dThisEntry1.UserName = g_strUserName
                                dThisEntry1.Password = g_strPassword
                                dThisEntry1.IsHasRights = g_blnHasRights
                                dThisEntry1.ServerName = strObjectType

                                dThisEntry = dThisEntry1
                                mdictDomainControllers.Add(strDomainforGetPermiison.ToUpper, dThisEntry)
                            End If
                        End If
                    End SyncLock
                End If
            End If

            ' Each key is an account; its dctID_Name value marks whether its grant is explicit
            ' (see "NEXP" below).
            If dctID_Name.Count > 0 Then
                For Each key As String In dctID_Name.Keys
                    ' Group expansion only happens when explicit group entries exist and the
                    ' account has an entry in the access map. The well-known SID handling that
                    ' follows is the same in both branches.
                    If dct_rf_acc_record_uid_explicit.Count > 0 Then
                        If dct_Object_Access_Map.ContainsKey(key) Then
                            For Each keyD As String In dct_rf_acc_record_uid_explicit.Keys
                                rf_acc_Retrived_FullDomainName = String.Empty
                                ' rf_acc_Retrived_FullDomainName is reset before each test so that
                                ' only the name returned for a matching group is recorded as a
                                ' source.
                                If IsUserMemberOfGroup(key, keyD, dThisEntry, rf_acc_Retrived_FullDomainName) Then
                                    rf_acc_Effective_NonExp.Add(rf_acc_Retrived_FullDomainName)
                                    MergeGroupPermissionToUser(keyD, key, dct_Local_User_SID, dct_rf_acc_record_uid)
                                End If
                            Next
                        End If

                        ' S-1-5-11 (Authenticated Users) is merged only for accounts that
                        ' IsGuestAccount rejects, and it is also listed as a source. S-1-1-0
                        ' (Everyone) is merged for every account but not listed.
                        For Each keyD As String In dct_Domain_User_SID.Keys
                            If Not IsGuestAccount(key) Then
                                If keyD = "S-1-5-11" Then
                                    rf_acc_Effective_NonExp.Add("Authenticated Users")
                                    MergeGroupPermissionToUser(keyD, key, dct_WellKnown_SID, dct_rf_acc_record_uid)
                                End If
                            End If
                            If keyD = "S-1-1-0" Then
                                MergeGroupPermissionToUser(keyD, key, dct_WellKnown_SID, dct_rf_acc_record_uid)
                            End If
                        Next
                    Else
                        For Each keyD As String In dct_Domain_User_SID.Keys
                            If Not IsGuestAccount(key) Then
                                If keyD = "S-1-5-11" Then
                                    rf_acc_Effective_NonExp.Add("Authenticated Users")
                                    MergeGroupPermissionToUser(keyD, key, dct_WellKnown_SID, dct_rf_acc_record_uid)
                                End If
                            End If
                            If keyD = "S-1-1-0" Then
                                MergeGroupPermissionToUser(keyD, key, dct_WellKnown_SID, dct_rf_acc_record_uid)
                            End If
                        Next
                    End If

                    ' Each contributing group becomes one line made of INHERITEDFRO, a space, the
                    ' account name and CRLF. The text is built fresh for every key.
                    For Each strAccount As String In rf_acc_Effective_NonExp
                        If Not (sbInheritedFrom.ToString = "") Then
                            sbInheritedFrom.Append(INHERITEDFRO).Append(Space(1)).Append(strAccount).Append(vbCrLf)
                        Else
                            sbInheritedFrom.Append(INHERITEDFRO).Append(Space(1)).Append(strAccount).Append(vbCrLf)
                        End If
                    Next

                    Dim regval2 As String = String.Empty

                    ' TryGetValue leaves regval2 empty if the key is missing, so any value other
                    ' than "NEXP" adds "Explicitly assigned" after the inherited lines.
                    dctID_Name.TryGetValue(key, regval2)
                    If Not (regval2 = "NEXP") Then
                        sbInheritedFrom.Append("Explicitly assigned")
                    End If

                    EnumerateAllAppliesToUserPermission(dct_rf_acc_record_uid, strDomainforGetPermiison, strObjectType, key, strDomainName, strServerName, strObjectPath, sbInheritedFrom.ToString(), dct_Object_Access_Map, strAccessLevel)
                    ' The source list and the text are cleared after each account; without this,
                    ' the sources from one account would appear in the next account's row.
                    rf_acc_Effective_NonExp.Clear()
                    sbInheritedFrom.Length = 0
                Next
            End If

            ' Called after the per-account loop so that the merges made above are already in
            ' place. The second call pairs the well-known SIDs with the domain SID dictionary
            ' instead of the explicit entries.
            GetAccountsByTrusteeType(dct_Local_User_SID, strObjectType, strDomainforGetPermiison, dct_rf_acc_record_uid_explicit, strDomainName, strServerName, strObjectPath, dct_Object_Access_Map, strAccessLevel)
            GetAccountsByTrusteeType(dct_WellKnown_SID, strObjectType, strDomainforGetPermiison, dct_Domain_User_SID, strDomainName, strServerName, strObjectPath, dct_Object_Access_Map, strAccessLevel)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetSpecificUsersEffectivePermissionFromDictionary")
        Finally
            rf_acc_name_uid = Nothing
            cr_login_name = Nothing
            cr_rf_permission_type_uid = Nothing
            cr_rf_access_status_uid = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns account names mapped to a one-item list holding the ServerName of the first row read
    ''' for that account. Later rows for the same name are ignored, and no rows, or a failed
    ''' connection, give an empty dictionary.
    ''' </summary>
    Private Function GetSelectedAccounts() As Dictionary(Of String, List(Of String))
        Dim ADOcn As Object = Nothing
        Dim ADOrs As Object = Nothing
        Dim dictAccounts As New Dictionary(Of String, List(Of String))
        Dim strDB As String = String.Empty
        Dim listForFilterentries As List(Of String)
        Dim listForSinglEntries As List(Of String)
        Dim strQuery As String = String.Empty
        Try

            ' For Access, the data file depends on ReportId; for SQL Server, both branches pick
            ' the same database, and the table name is built from the table prefix, BRTaskName and
            ' TimeStampName.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                If ReportId = "Report255" Then
                    strDB = CurrentPath("PowerSearch.dat")
                Else
                    strDB = CurrentPath("NTFSSABR.ark")
                End If

                If mGlob.OpenConnection(ADOcn, strDB) Then
                    strQuery = "SELECT * FROM  [tblAccountsList] " & "Where [ReportID]=" & Quotes(ReportId)

                    If mGlob.OpenRecordSet(ADOrs, strQuery, ADOcn, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient) Then
                        'Looping for getting accounts
                        Try
                        ' The inner Try logs read errors and then lets the code below close the
                        ' recordset and connection, so a bad row does not leave them open.
                        While Not (ADOrs.Eof)
                            ' Dictionary keys compare case-sensitively by default, so names
                            ' differing only in case become separate entries.
                            If Not dictAccounts.ContainsKey(ADOrs("Account Name").value) Then
                                listForFilterentries = New List(Of String)
                                listForFilterentries.Add(ADOrs("ServerName").value)
                                dictAccounts.Add(ADOrs("Account Name").value, listForFilterentries)
                                listForFilterentries = Nothing
                            End If
                            ADOrs.movenext()
                        End While
                        Catch exRead As Exception
                            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetSelectedAccounts")
                        End Try
                    End If
                    mGlob.CloseRecordset(ADOrs, True)
                End If

                mGlob.CloseConnection(ADOcn)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                'SQL
                If ReportId = "Report255" Then
                    strDB = ADConnectionManager.GetSQLDBName()
                Else
                    strDB = ADConnectionManager.GetSQLDBName()
                End If

                If mGlob.OpenDBConnectionEx(ADOcn, strDB) Then
                    ' Rows are filtered to the current ReportId in the same way as on the Access
                    ' path.
                    strQuery = "SELECT * FROM  [" & ADConnectionManager.GetSQLTablesName() & BRTaskName & TimeStampName & "tblAccountsList] " & "Where [ReportID]=" & Quotes(ReportId)

                    If mGlob.OpenRecordsetEx(ADOcn, ADOrs, strQuery) Then
                        'Looping for getting accounts
                        Try
                        While Not (ADOrs.Eof)
                            If Not dictAccounts.ContainsKey(ADOrs("Account Name").value) Then
                                listForSinglEntries = New List(Of String)
                                listForSinglEntries.Add(ADOrs("ServerName").value)
                                dictAccounts.Add(ADOrs("Account Name").value, listForSinglEntries)
                                listForSinglEntries = Nothing
                            End If

                            ADOrs.movenext()
                        End While
                        Catch exRead As Exception
                            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetSelectedAccounts")
                        End Try
                    End If

                    mGlob.CloseRecordsetEx(ADOrs)
                End If
                mGlob.CloseDBConnectionEx(ADOcn)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetSelectedAccounts")
        End Try
        ' The dictionary is returned even after a logged error, so it may hold only the rows read
        ' before the failure.
        Return dictAccounts
    End Function

    ''' <summary>
    ''' Returns the account's SID in string form, or an empty string when every lookup fails.
    ''' </summary>
    Public Function GetAccountSid(ByVal username As String, ByVal systemname As String) As String
        ' A pointer (DWORD) to the SID 
        Dim lpSid As IntPtr
        'A pointer (DWORD) to the alloc'd SID buffer 
        Dim lpSid2 As IntPtr
        ' Size required for the SID name in bytes 
        Dim dwSidLen As Integer
        ' Size of the referenced domain name 
        Dim dwDnLen As Integer
        Dim intPeUse As Integer

        Dim ptrSid As IntPtr

        Dim Account_Sid As String = String.Empty
        Dim sbSID As New System.Text.StringBuilder
        Dim strOwner As String = String.Empty

        Dim Result As Boolean

        Dim strSID As String
        Dim strOut As String

        ' Two-call pattern: the first LookupAccountName with no buffers only reports the sizes
        ' needed in dwSidLen and dwDnLen. The second call fills a SID buffer of that size and a
        ' domain buffer of dwDnLen spaces.
        Try
            'See How much space is required for the SID 
            Result = LookupAccountName(systemname, username,
             lpSid, dwSidLen, Nothing, dwDnLen, intPeUse)
            'Allocate space to accept the SID 
            lpSid2 = Marshal.AllocHGlobal(dwSidLen)
            sbSID.EnsureCapacity(dwDnLen)
            'Now Get the SID 
            Result = LookupAccountName(systemname, username,
             lpSid2, dwSidLen, Space(dwDnLen), dwDnLen, intPeUse)
            ' Only a successful lookup is converted to text. The string buffer from
            ' ConvertSidToStringSid is copied into a managed string before it is freed.
            If Result = True Then
                If ConvertSidToStringSid(lpSid2, ptrSid) Then

                    strOut = Marshal.PtrToStringAuto(ptrSid)
                    strOwner = strOut
                    ' Return allocated memory to system.
                    Marshal.FreeHGlobal(ptrSid)
                End If
            End If

            'Release allocated memory
            Marshal.FreeHGlobal(lpSid2)

            ' A SID found on the first attempt skips the retry below.
            If Not strOwner = "" Then
                Exit Try
            End If

            'CheckRegistryAccess
            If strOwner = "" Then
                ' The retry only runs when CheckSessionStatus and IsRegistryAccessAllowed both
                ' succeed for the target system. It then repeats the same size-then-fill lookup.
                If CheckSessionStatus(systemname, IsInteractive) Then
                    If IsRegistryAccessAllowed(systemname, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall") Then
                        'See How much space is required for the SID 
                        Result = LookupAccountName(systemname, username,
                   lpSid, dwSidLen, Nothing, dwDnLen, intPeUse)
                        'Allocate space to accept the SID 
                        lpSid2 = Marshal.AllocHGlobal(dwSidLen)
                        sbSID.EnsureCapacity(dwDnLen)
                        'Now Get the SID 
                        Result = LookupAccountName(systemname, username,
                   lpSid2, dwSidLen, Space(dwDnLen), dwDnLen, intPeUse)
                        If Result = True Then
                            If ConvertSidToStringSid(lpSid2, ptrSid) Then

                                strSID = Marshal.PtrToStringAuto(ptrSid)

                                strOwner = strSID
                                ' Return allocated memory to system.
                                Marshal.FreeHGlobal(ptrSid)
                            End If
                        End If
                        'Release allocated memory
                        Marshal.FreeHGlobal(lpSid2)
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetAccountSid")
        End Try
        ' An exception at any step is logged, and whatever strOwner held at that point, often
        ' empty, is returned.
        Return strOwner
    End Function

#End Region

End Class
