' Finds the audit entries for a chosen set of accounts and hands them to the report store. The
' private Sub resolves each key of mdictFilterAccounts to a SID and translates it to a name and
' type. For a user, group/alias or well-known SID found in the matching SID dictionary, it calls
' the Function overload of the same name with that type's basic and advanced permission
' dictionaries. That overload reads up to six basic entries, keyed by the SID plus SUCCESS,
' FAILURE or ALL, each with or without NOTINHERITED; it splits each entry into permissions inside
' and outside BasicPermissions and passes the lists to SearchForAuditAdvancedPermissions, which
' matches AdvancedPermissions and calls StoreSearchCompactedPermissions according to
' AuditReportInfoSelection.InheritanceMode. Each method catches exceptions, logs them through
' WriteToLog and does not rethrow.
Imports System.Security.Principal
Imports System.Text

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Walks every SID in mdictFilterAccounts and resolves it. For each resolved user, group/alias or well-known
    ''' account found in the matching Sid dictionary, it runs the audit search against that
    ''' type's permission dictionaries. The whole loop sits in one Try, so an exception for one
    ''' account ends the loop for all remaining accounts and is logged once.
    ''' </summary>
    Private Sub SearchAuditEntriesForPrincipalPermissions(ByRef UserSidDict As Dictionary(Of String, String), ByRef UserBasicPermDict As Dictionary(Of String, String), ByRef UserAdvancedPermDict As Dictionary(Of String, String), ByRef GroupSidDict As Dictionary(Of String, String), ByRef GroupBasicPermDict As Dictionary(Of String, String), ByRef GroupAdvancedPermDict As Dictionary(Of String, String), ByRef WellKnownSidDict As Dictionary(Of String, String), ByRef WellKnownBasicPermDict As Dictionary(Of String, String), ByRef WellKnownAdvancedPermDict As Dictionary(Of String, String), ByRef strFoldername As String, ByRef strShareFolderName As String, ByVal Ace As String, ByVal strServerName As String, ByVal strUserName As String, ByVal ObjectType As String)
        Dim strLine As String = String.Empty
        Dim strValue As String = String.Empty
        Dim strInputValue As String = String.Empty
        Dim strMainInputValue As String = String.Empty
        Dim AuditList As New List(Of String)()
        Dim MainAceList As New List(Of String)()
        Dim tempSB As New StringBuilder()
        Dim tempstrFolderid As String = String.Empty
        Dim SIDMapSidToPrincipal As SecurityIdentifier
        Try
            For Each currentSID As String In mdictFilterAccounts.Keys
                ' These locals are declared inside the loop, so each account starts with an empty
                ' SID, name and type. An account that fails to resolve therefore cannot reuse the
                ' name or type of the account before it, and the name comparison further down
                ' rejects it.
                Dim PrincipaDomainAccountName As String = String.Empty
                Dim strPrincipalname As String = String.Empty
                Dim strPrincipaltype As String = String.Empty
                Dim strSourceName As String = String.Empty
                Dim BaseSecurityList As List(Of String) = New List(Of String)()
                Dim objCurrentSid As String = String.Empty
                objCurrentSid = currentSID
                ' The key comes from mdictFilterAccounts.Keys, so TryGetValue always finds it; a Nothing list
                ' would make Count throw and end the loop.
                mdictFilterAccounts.TryGetValue(currentSID, BaseSecurityList)
                ' Both branches resolve the same way. First they try the account's first list
                ' entry as the source for GetAccountSid, then strServerName if that returned
                ' nothing. With an empty list, no lookup is made, the SID stays empty and the
                ' account is logged as untranslated below.
                If IsInteractive <> "Y" Then
                    If BaseSecurityList.Count > 0 Then
                        If Not String.IsNullOrEmpty(BaseSecurityList(0).ToString()) Then
                            ' A blank first entry skips this attempt, so resolution goes straight
                            ' to strServerName.
                            PrincipaDomainAccountName = GetAccountSid(currentSID, BaseSecurityList(0).ToString())
                        End If
                        ' The server is the fallback only when the first attempt gave an empty
                        ' string. A non-empty result from the list entry is kept even if the
                        ' server would resolve differently.
                        If String.IsNullOrEmpty(PrincipaDomainAccountName) Then
                            PrincipaDomainAccountName = GetAccountSid(currentSID, strServerName)
                        End If
                    End If
                Else
                    If BaseSecurityList.Count > 0 Then
                        If Not String.IsNullOrEmpty(BaseSecurityList(0).ToString()) Then
                            PrincipaDomainAccountName = GetAccountSid(currentSID, BaseSecurityList(0).ToString())
                        End If
                        If String.IsNullOrEmpty(PrincipaDomainAccountName) Then
                            PrincipaDomainAccountName = GetAccountSid(currentSID, strServerName)
                        End If
                    End If
                End If
                ' The SID string from GetAccountSid is the only input to translation. When it is
                ' empty, no name or type is filled in and the account only gets a log line.
                If Not String.IsNullOrEmpty(PrincipaDomainAccountName) Then
                    ' The SecurityIdentifier constructor throws on a string that is not in SID
                    ' form. Because the Try wraps the whole loop, one malformed value stops the
                    ' search for every account after it.
                    SIDMapSidToPrincipal = New SecurityIdentifier(PrincipaDomainAccountName)
                    Dim strDomainName As String = ""
                    ' The name and type come back through strPrincipalname and strPrincipaltype,
                    ' which the comparison and the Select Case below read. strDomainName is filled
                    ' but not read afterwards in this method.
                    TranslateAccountSid(SIDMapSidToPrincipal, strServerName, strPrincipalname, strPrincipaltype, strDomainName)
                    ' An UNKNOWN_ACCOUNT result is logged but does not end this iteration. The
                    ' name comparison below then decides whether the account is searched at all.
                    If String.Equals(strPrincipalname, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then
                        WriteToLog(Err.Number, "Unable to translate the account" + Space(1) + objCurrentSid + Space(1) + "on" + Space(1) + strServerName, "Built-in Reports", "SearchForSpecificUsersPermissionFromDictionary")
                    End If
                Else
                    ' This log line carries the mdictFilterAccounts key and the server name, so an
                    ' account that could not be resolved can be traced in the log.
                    WriteToLog(Err.Number, "Unable to translate the account" + Space(1) + objCurrentSid + Space(1) + "on" + Space(1) + strServerName, "Built-in Reports", "SearchForSpecificUsersPermissionFromDictionary")
                End If
                ' Only accounts whose resolved name equals the mdictFilterAccounts key, ignoring case, are
                ' searched. When GetAccountSid returns nothing, strPrincipalname stays empty,
                ' so the comparison fails for any non-empty key.
                If String.Equals(objCurrentSid, strPrincipalname, StringComparison.InvariantCultureIgnoreCase) Then
                    ' Only the three type strings below lead to a search. Any other type that
                    ' TranslateAccountSid reports is passed over silently for this account.
                    Select Case strPrincipaltype
                        Case "User"
                            ' Membership is checked by the resolved SID, not by the mdictFilterAccounts key.
                            If UserSidDict.ContainsKey(PrincipaDomainAccountName) Then
                                If AdvancedPermissions.Count > 0 Then
                                    ' The AuditReportInfoSelection flags decide which of the
                                    ' success, failure and all key families the overload reads.
                                    ' The resolved SID, not the filter key, is what forms those
                                    ' dictionary keys.
                                    SearchAuditEntriesForPrincipalPermissions(UserBasicPermDict, UserAdvancedPermDict, AuditReportInfoSelection.IsSuccess, AuditReportInfoSelection.IsFailure, PrincipaDomainAccountName, strPrincipalname, Ace, strPrincipaltype, strFoldername, strShareFolderName, strServerName, ObjectType, AuditReportInfoSelection.IsAll)
                                Else
                                    SearchAuditEntriesForPrincipalPermissions(UserBasicPermDict, UserAdvancedPermDict, AuditReportInfoSelection.IsSuccess, AuditReportInfoSelection.IsFailure, PrincipaDomainAccountName, strPrincipalname, Ace, strPrincipaltype, strFoldername, strShareFolderName, strServerName, ObjectType, AuditReportInfoSelection.IsAll)
                                End If
                            End If
                        Case "Group", "Alias"
                            ' Groups and aliases share the group SID dictionary and the group
                            ' permission dictionaries, so an alias is found only if the group data
                            ' contains its SID.
                            If GroupSidDict.ContainsKey(PrincipaDomainAccountName) Then
                                If AdvancedPermissions.Count > 0 Then
                                    SearchAuditEntriesForPrincipalPermissions(GroupBasicPermDict, GroupAdvancedPermDict, AuditReportInfoSelection.IsSuccess, AuditReportInfoSelection.IsFailure, PrincipaDomainAccountName, strPrincipalname, Ace, strPrincipaltype, strFoldername, strShareFolderName, strServerName, ObjectType, AuditReportInfoSelection.IsAll)
                                Else
                                    SearchAuditEntriesForPrincipalPermissions(GroupBasicPermDict, GroupAdvancedPermDict, AuditReportInfoSelection.IsSuccess, AuditReportInfoSelection.IsFailure, PrincipaDomainAccountName, strPrincipalname, Ace, strPrincipaltype, strFoldername, strShareFolderName, strServerName, ObjectType, AuditReportInfoSelection.IsAll)
                                End If
                            End If
                        Case "Well Known Sid"
                            ' Well-known SIDs use their own three dictionaries. A well-known
                            ' account that is missing from WellKnownSidDict is skipped even though
                            ' its name matched the key.
                            If WellKnownSidDict.ContainsKey(PrincipaDomainAccountName) Then
                                If AdvancedPermissions.Count > 0 Then
                                    SearchAuditEntriesForPrincipalPermissions(WellKnownBasicPermDict, WellKnownAdvancedPermDict, AuditReportInfoSelection.IsSuccess, AuditReportInfoSelection.IsFailure, PrincipaDomainAccountName, strPrincipalname, Ace, strPrincipaltype, strFoldername, strShareFolderName, strServerName, ObjectType, AuditReportInfoSelection.IsAll)
                                Else
                                    SearchAuditEntriesForPrincipalPermissions(WellKnownBasicPermDict, WellKnownAdvancedPermDict, AuditReportInfoSelection.IsSuccess, AuditReportInfoSelection.IsFailure, PrincipaDomainAccountName, strPrincipalname, Ace, strPrincipaltype, strFoldername, strShareFolderName, strServerName, ObjectType, AuditReportInfoSelection.IsAll)
                                End If
                            End If
                    End Select
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAuditEntriesForPrincipalPermissions")
        Finally
            strLine = Nothing
            strValue = Nothing
            strMainInputValue = Nothing
            strInputValue = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Collects the basic audit permissions stored for one SID and feeds them, with the advanced
    ''' dictionary, to SearchForAuditAdvancedPermissions. For each family the flags allow (success,
    ''' failure, all), it reads the inherited key (SID plus family) and the not-inherited key (SID
    ''' plus family plus NOTINHERITED). It splits each value into permissions found in
    ''' BasicPermissions and permissions outside it, deduplicated. Then it makes one advanced search
    ''' per family. strFolderpath, strFoldername and strShareFolderName are only passed on, and
    ''' PrincipalobjectType is not read here.
    ''' </summary>
    Public Function SearchAuditEntriesForPrincipalPermissions(ByRef ExistingBasicPermDict As Dictionary(Of String, String), ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String), ByVal IsSuccess As Boolean, ByVal IsFailure As Boolean, ByVal SearchObjectSID As String, ByVal strUserName As String, ByVal strFolderpath As String, ByVal PrincipalobjectType As String, ByVal strFoldername As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ItemObjectType As String, ByVal IsAll As Boolean) As Boolean
        ' blnReturn is never changed, so the function returns False on every path, after an
        ' exception included. The caller shown in this file ignores the result.
        Dim blnReturn As Boolean = False
        Dim ace As String = String.Empty
        ' Each family fills four lists. "Equal" holds values present in BasicPermissions, "diff"
        ' holds the rest, and the "ni" suffix marks values read from the NOTINHERITED key. For
        ' example, with BasicPermissions containing X but not Y, the value split into X and Y
        ' gives Equal = [X] and diff = [Y].
        Dim SearchlistEqualSuccess As New List(Of String)()
        Dim SearchlistdiffSuccess As New List(Of String)() 'difference basic permissions
        Dim SearchlistEqualSuccessni As New List(Of String)()
        Dim SearchlistdiffSuccessni As New List(Of String)() 'difference basic permissions
        Dim SearchlistEqualFailure As New List(Of String)()
        Dim SearchlistdiffFailure As New List(Of String)() 'difference basic permissions
        Dim SearchlistEqualFailureni As New List(Of String)()
        Dim SearchlistdiffFailureni As New List(Of String)() 'difference basic permissions
        Dim SearchlistEqualfailureAll As New List(Of String)()
        Try
            ace = String.Empty
            ' Without a SID no key can be built, so nothing is searched or stored and only the log
            ' line in the Else branch is written.
            If Not String.IsNullOrEmpty(SearchObjectSID) Then
                If IsSuccess Then

                    ' Keys are built by plain string concatenation of the SID and the family
                    ' constant. The dictionary must be keyed the same way for any entry to be
                    ' found.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID + BuiltinReports.SUCCESS) Then

                        ExistingBasicPermDict.TryGetValue(SearchObjectSID + BuiltinReports.SUCCESS, ace)
                        ' An empty stored value adds nothing, but the advanced search below still
                        ' runs for this family with whatever the lists hold.
                        If Not String.IsNullOrEmpty(ace) Then
                            Dim ValueList13 As New List(Of String)()
                            ' GetSeperatedBasicPermissions turns the stored value into individual
                            ' permission strings. These strings are then checked one by one
                            ' against BasicPermissions.
                            ValueList13 = GetSeperatedBasicPermissions(ace)
                            ' When IsBasicPermission rejects the split list, none of its items
                            ' reach either list. The inherited lists then stay empty for this
                            ' family.
                            If IsBasicPermission(ValueList13) Then

                                ' The Contains checks keep each permission once per list, so a
                                ' value that repeats a permission still yields one entry.
                                For Each strExistingAceBasicPerms As String In ValueList13

                                    If BasicPermissions.Contains(strExistingAceBasicPerms) Then
                                        If Not SearchlistEqualSuccess.Contains(strExistingAceBasicPerms) Then
                                            SearchlistEqualSuccess.Add(strExistingAceBasicPerms)
                                        End If
                                    Else
                                        If Not BasicPermissions.Contains(strExistingAceBasicPerms) Then
                                            If Not SearchlistdiffSuccess.Contains(strExistingAceBasicPerms) Then
                                                SearchlistdiffSuccess.Add(strExistingAceBasicPerms)
                                            End If
                                        End If
                                    End If
                                Next
                            End If

                        End If

                    End If
                    ace = String.Empty
                    SearchlistEqualSuccessni.Clear()
                    ' The not-inherited entry is read into its own "ni" lists, so inherited and
                    ' not-inherited permissions stay apart when they reach the advanced search.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID + BuiltinReports.SUCCESS + BuiltinReports.NOTINHERITED) Then

                        ExistingBasicPermDict.TryGetValue(SearchObjectSID + BuiltinReports.SUCCESS + BuiltinReports.NOTINHERITED, ace)
                        If Not String.IsNullOrEmpty(ace) Then
                            Dim ValueList13 As New List(Of String)()
                            ValueList13 = GetSeperatedBasicPermissions(ace)
                            If IsBasicPermission(ValueList13) Then

                                For Each strExistingAceBasicPerms As String In ValueList13

                                    If BasicPermissions.Contains(strExistingAceBasicPerms) Then
                                        If Not SearchlistEqualSuccessni.Contains(strExistingAceBasicPerms) Then
                                            SearchlistEqualSuccessni.Add(strExistingAceBasicPerms)
                                        End If
                                    Else
                                        If Not BasicPermissions.Contains(strExistingAceBasicPerms) Then
                                            If Not SearchlistdiffSuccessni.Contains(strExistingAceBasicPerms) Then
                                                SearchlistdiffSuccessni.Add(strExistingAceBasicPerms)
                                            End If
                                        End If
                                    End If
                                Next
                            End If

                        End If

                    End If

                    ' This call runs whenever IsSuccess is set, even if neither basic key existed.
                    ' That way advanced-only success entries can still produce report rows.
                    SearchForAuditAdvancedPermissions(SearchlistEqualSuccess, SearchlistEqualSuccessni, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, BuiltinReports.SUCCESS, strFoldername, strShareFolderName, strServerName, ItemObjectType, SearchlistdiffSuccess, SearchlistdiffSuccessni)
                End If
                ' Failure entries follow the same steps as success. They use their own lists and
                ' the FAILURE constant in every key.
                If IsFailure Then
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID + BuiltinReports.FAILURE) Then

                        ExistingBasicPermDict.TryGetValue(SearchObjectSID + BuiltinReports.FAILURE, ace)
                        If Not String.IsNullOrEmpty(ace) Then
                            Dim ValueList13 As New List(Of String)()
                            ValueList13 = GetSeperatedBasicPermissions(ace)
                            If IsBasicPermission(ValueList13) Then

                                For Each strExistingAceBasicPerms As String In ValueList13

                                    If BasicPermissions.Contains(strExistingAceBasicPerms) Then
                                        If Not SearchlistEqualFailure.Contains(strExistingAceBasicPerms) Then
                                            SearchlistEqualFailure.Add(strExistingAceBasicPerms)
                                        End If
                                    Else
                                        If Not BasicPermissions.Contains(strExistingAceBasicPerms) Then
                                            If Not SearchlistdiffFailure.Contains(strExistingAceBasicPerms) Then
                                                SearchlistdiffFailure.Add(strExistingAceBasicPerms)
                                            End If
                                        End If
                                    End If
                                Next
                            End If

                        End If

                    End If
                    ace = String.Empty
                    ' The NOTINHERITED suffix is added after FAILURE, matching the key order used
                    ' for success.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID + BuiltinReports.FAILURE + BuiltinReports.NOTINHERITED) Then

                        ExistingBasicPermDict.TryGetValue(SearchObjectSID + BuiltinReports.FAILURE + BuiltinReports.NOTINHERITED, ace)
                        If Not String.IsNullOrEmpty(ace) Then
                            Dim ValueList13 As New List(Of String)()
                            ValueList13 = GetSeperatedBasicPermissions(ace)
                            If IsBasicPermission(ValueList13) Then

                                For Each strExistingAceBasicPerms As String In ValueList13

                                    If BasicPermissions.Contains(strExistingAceBasicPerms) Then
                                        If Not SearchlistEqualFailureni.Contains(strExistingAceBasicPerms) Then
                                            SearchlistEqualFailureni.Add(strExistingAceBasicPerms)
                                        End If
                                    Else
                                        If Not BasicPermissions.Contains(strExistingAceBasicPerms) Then
                                            If Not SearchlistdiffFailureni.Contains(strExistingAceBasicPerms) Then
                                                SearchlistdiffFailureni.Add(strExistingAceBasicPerms)
                                            End If
                                        End If
                                    End If
                                Next
                            End If

                        End If

                    End If

                    ' The failure lists are used up by this call before the All block replaces
                    ' them, so reusing those variable names below does not change what this call
                    ' received.
                    SearchForAuditAdvancedPermissions(SearchlistEqualFailure, SearchlistEqualFailureni, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, BuiltinReports.FAILURE, strFoldername, strShareFolderName, strServerName, ItemObjectType, SearchlistdiffFailure, SearchlistdiffFailureni)
                End If
                ' The All pass starts from fresh lists, so the All rows carry only the
                ' all-access permissions; the Contains checks only prevent repeats.
                If IsAll Then
                    SearchlistEqualFailure = New List(Of String)()
                    SearchlistdiffFailure = New List(Of String)()
                    SearchlistEqualFailureni = New List(Of String)()
                    SearchlistdiffFailureni = New List(Of String)()
                    ' The All family uses the same key scheme with BuiltinReports.ALL. It is read
                    ' only when IsAll is set, separately from the success and failure flags.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID + BuiltinReports.ALL) Then

                        ExistingBasicPermDict.TryGetValue(SearchObjectSID + BuiltinReports.ALL, ace)
                        If Not String.IsNullOrEmpty(ace) Then
                            Dim ValueList13 As New List(Of String)()
                            ValueList13 = GetSeperatedBasicPermissions(ace)
                            If IsBasicPermission(ValueList13) Then

                                For Each strExistingAceBasicPerms As String In ValueList13

                                    If BasicPermissions.Contains(strExistingAceBasicPerms) Then
                                        If Not SearchlistEqualFailure.Contains(strExistingAceBasicPerms) Then
                                            SearchlistEqualFailure.Add(strExistingAceBasicPerms)
                                        End If
                                    Else
                                        If Not BasicPermissions.Contains(strExistingAceBasicPerms) Then
                                            If Not SearchlistdiffFailure.Contains(strExistingAceBasicPerms) Then
                                                SearchlistdiffFailure.Add(strExistingAceBasicPerms)
                                            End If
                                        End If
                                    End If
                                Next
                            End If

                        End If

                    End If
                    ace = String.Empty
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID + BuiltinReports.ALL + BuiltinReports.NOTINHERITED) Then

                        ExistingBasicPermDict.TryGetValue(SearchObjectSID + BuiltinReports.ALL + BuiltinReports.NOTINHERITED, ace)
                        If Not String.IsNullOrEmpty(ace) Then
                            Dim ValueList13 As New List(Of String)()
                            ValueList13 = GetSeperatedBasicPermissions(ace)
                            If IsBasicPermission(ValueList13) Then

                                For Each strExistingAceBasicPerms As String In ValueList13

                                    If BasicPermissions.Contains(strExistingAceBasicPerms) Then
                                        If Not SearchlistEqualFailureni.Contains(strExistingAceBasicPerms) Then
                                            SearchlistEqualFailureni.Add(strExistingAceBasicPerms)
                                        End If
                                    Else
                                        If Not BasicPermissions.Contains(strExistingAceBasicPerms) Then
                                            If Not SearchlistdiffFailureni.Contains(strExistingAceBasicPerms) Then
                                                SearchlistdiffFailureni.Add(strExistingAceBasicPerms)
                                            End If
                                        End If
                                    End If
                                Next
                            End If

                        End If

                    End If

                    ' This call passes BuiltinReports.ALL, which selects the ALL branch of
                    ' SearchForAuditAdvancedPermissions and the ALL_ONLY rows.
                    SearchForAuditAdvancedPermissions(SearchlistEqualFailure, SearchlistEqualFailureni, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, BuiltinReports.ALL, strFoldername, strShareFolderName, strServerName, ItemObjectType, SearchlistdiffFailure, SearchlistdiffFailureni)
                End If

            Else
                ' Reached only when the SID is empty. No dictionary is read in that case.
                WriteToLog(Err.Number, "Unable to translate SID", "Built-in Reports", "SearchEntriesForPrincipalPermissions")
            End If
        Catch ex As Exception
            ' An exception here ends the search for this SID only. Any rows already stored by
            ' earlier advanced searches in this call stay in place.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAuditEntriesForPrincipalPermissions")
        End Try
        Return blnReturn
    End Function

    ''' <summary>
    ''' Builds the report rows for one SID and one family (SUCCESS, FAILURE or ALL) from the basic
    ''' lists it receives and the advanced entry stored under the same key. The inherited pass and
    ''' the not-inherited pass each write at most one row. A pass that finds advanced matches, or
    ''' has basic permissions, stores them together; when the advanced lookup is skipped, a row with
    ''' only the basic permissions is written. AuditReportInfoSelection.InheritanceMode decides
    ''' which of the two passes may store anything.
    ''' </summary>
    Public Function SearchForAuditAdvancedPermissions(ByVal PresentBaseInheritedPermissions As List(Of String), ByVal PresentBaseNotInheritedPermissions As List(Of String), ByRef HoldingAdvancePerms As Dictionary(Of String, String), ByVal Username As String, ByVal strFolderPath As String, ByVal strCurrentSID As String, ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ItemObejectType As String, ByVal PresentBaseInheritedExtraPermisions As List(Of String), ByVal PresentBaseNotInheritedExtraPermisions As List(Of String)) As Boolean
        ' SearchForEqualityPermissions fills these two lists. They are cleared between the
        ' inherited and the not-inherited pass so that matches from one pass never appear in the
        ' other's row.
        Dim BaseNonInheritedPermsList As New List(Of String)()
        Dim BaseInheritedPermissionsListAliasValues As New List(Of String)()
        ' Nothing sets blnReturn after this line, so the function always returns False.
        Dim blnReturn As Boolean = False
        Dim strcurrentacevalue As String = String.Empty
        ' These flags stop the fallback store from writing a second row for a pass that already
        ' stored one with its advanced matches.
        Dim blnInheritedWritten As Boolean = False
        Dim blnNotInheritedWritten As Boolean = False
        Dim blnAll As Boolean = False
        Dim blnAllInherited As Boolean = False
        Dim blnAllNotInherited As Boolean = False
        Try
            ' Mode 0 allows both passes, 1 only the inherited pass and 2 only the not-inherited
            ' pass. Any other value leaves all three flags False, so no row is stored, although
            ' the advanced lookups still run.
            If AuditReportInfoSelection.InheritanceMode = 0 Then
                blnAll = True
            ElseIf AuditReportInfoSelection.InheritanceMode = 1 Then
                blnAllInherited = True
            ElseIf AuditReportInfoSelection.InheritanceMode = 2 Then
                blnAllNotInherited = True
            End If

            ' The family constant selects the branch. A value that matches none of SUCCESS,
            ' FAILURE or ALL does nothing and returns False.
            Select Case (InheritanceType)
                Case BuiltinReports.SUCCESS
                    ' An empty AdvancedPermissions skips the advanced lookup entirely. In that
                    ' case only the basic fallback rows below can be written.
                    If AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID + BuiltinReports.SUCCESS) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID + BuiltinReports.SUCCESS, strcurrentacevalue)
                            If Not String.IsNullOrEmpty(strcurrentacevalue) Then
                                ' The selected AdvancedPermissions and the stored advanced value
                                ' are compared for this SID. The matches are added to
                                ' BaseNonInheritedPermsList and
                                ' BaseInheritedPermissionsListAliasValues.
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strcurrentacevalue, BaseNonInheritedPermsList, BaseInheritedPermissionsListAliasValues)
                                If blnAll Or blnAllInherited Then
                                    ' A row is written when either source found something. For
                                    ' example, no basic inherited permissions but one advanced
                                    ' match still stores a row, and the advanced lists reach
                                    ' StoreSearchCompactedPermissions together with the basic
                                    ' lists.
                                    If PresentBaseInheritedPermissions.Count > 0 Or BaseNonInheritedPermsList.Count > 0 Then
                                        ' SUCCESS_ONLY, YES and "I" mark this as the inherited
                                        ' success row. Both basic lists and both extra lists are
                                        ' passed on every call, and these markers tell them apart.
                                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, BaseNonInheritedPermsList, BaseInheritedPermissionsListAliasValues, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, BuiltinReports.YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        blnInheritedWritten = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' This fallback can fire only when the advanced block above did not store.
                    ' Given the checks above, that happens only when the advanced lookup was
                    ' skipped.
                    If blnAll Or blnAllInherited Then
                        If PresentBaseInheritedPermissions.Count > 0 Then
                            If Not blnInheritedWritten Then
                                ' Here the advanced lists are still empty, so the row carries only
                                ' the basic inherited permissions.
                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, BaseNonInheritedPermsList, BaseInheritedPermissionsListAliasValues, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, BuiltinReports.YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                            End If
                        End If
                    End If
                    ' Clearing here is needed because the not-inherited pass adds to the same two
                    ' lists.
                    BaseNonInheritedPermsList.Clear()
                    BaseInheritedPermissionsListAliasValues.Clear()
                    strcurrentacevalue = String.Empty
                    ' The advanced lookup for the NOTINHERITED key runs even when the mode
                    ' excludes not-inherited rows. Only the store is gated by the mode.
                    If AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID + BuiltinReports.SUCCESS + NOTINHERITED) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID + BuiltinReports.SUCCESS + NOTINHERITED, strcurrentacevalue)
                            If Not String.IsNullOrEmpty(strcurrentacevalue) Then
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strcurrentacevalue, BaseNonInheritedPermsList, BaseInheritedPermissionsListAliasValues)
                                If blnAll Or blnAllNotInherited Then
                                    If PresentBaseNotInheritedPermissions.Count > 0 Or BaseNonInheritedPermsList.Count > 0 Then
                                        ' NO and NOTINHERITED mark the not-inherited success row,
                                        ' in place of YES and "I".
                                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, BaseNonInheritedPermsList, BaseInheritedPermissionsListAliasValues, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, BuiltinReports.NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        blnNotInheritedWritten = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' As with the inherited fallback, this stores the basic not-inherited
                    ' permissions alone when the advanced lookup was skipped.
                    If blnAll Or blnAllNotInherited Then
                        If PresentBaseNotInheritedPermissions.Count > 0 Then
                            If Not blnNotInheritedWritten Then
                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, BaseNonInheritedPermsList, BaseInheritedPermissionsListAliasValues, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, BuiltinReports.NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                            End If
                        End If
                    End If
                ' Failure rows go through the same two passes, with FAILURE in the keys and
                ' FAILURE_ONLY as the row marker.
                Case BuiltinReports.FAILURE
                    If AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID + BuiltinReports.FAILURE) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID + BuiltinReports.FAILURE, strcurrentacevalue)
                            If Not String.IsNullOrEmpty(strcurrentacevalue) Then
                                ' Matches come from the advanced value stored under SID plus
                                ' FAILURE, compared against the same AdvancedPermissions as the
                                ' success family.
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strcurrentacevalue, BaseNonInheritedPermsList, BaseInheritedPermissionsListAliasValues)
                                If blnAll Or blnAllInherited Then
                                    If PresentBaseInheritedPermissions.Count > 0 Or BaseNonInheritedPermsList.Count > 0 Then
                                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, BaseNonInheritedPermsList, BaseInheritedPermissionsListAliasValues, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, BuiltinReports.YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        blnInheritedWritten = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' The inherited failure fallback writes a basic-only row when the advanced
                    ' lookup was skipped, as in the success family.
                    If blnAll Or blnAllInherited Then
                        If PresentBaseInheritedPermissions.Count > 0 Then
                            If Not blnInheritedWritten Then
                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, BaseNonInheritedPermsList, BaseInheritedPermissionsListAliasValues, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, BuiltinReports.YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                            End If
                        End If
                    End If
                    ' The lists are reset before the not-inherited failure pass so that inherited
                    ' matches are not reported twice.
                    BaseNonInheritedPermsList.Clear()
                    BaseInheritedPermissionsListAliasValues.Clear()
                    strcurrentacevalue = String.Empty
                    If AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID + BuiltinReports.FAILURE + NOTINHERITED) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID + BuiltinReports.FAILURE + NOTINHERITED, strcurrentacevalue)
                            If Not String.IsNullOrEmpty(strcurrentacevalue) Then
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strcurrentacevalue, BaseNonInheritedPermsList, BaseInheritedPermissionsListAliasValues)
                                If blnAll Or blnAllNotInherited Then
                                    If PresentBaseNotInheritedPermissions.Count > 0 Or BaseNonInheritedPermsList.Count > 0 Then
                                        ' This is the not-inherited failure row, written when
                                        ' basic not-inherited permissions or advanced matches
                                        ' exist.
                                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, BaseNonInheritedPermsList, BaseInheritedPermissionsListAliasValues, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, BuiltinReports.NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        blnNotInheritedWritten = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' The fallback for not-inherited failure entries writes the basic permissions
                    ' alone.
                    If blnAll Or blnAllNotInherited Then
                        If PresentBaseNotInheritedPermissions.Count > 0 Then
                            If Not blnNotInheritedWritten Then
                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, BaseNonInheritedPermsList, BaseInheritedPermissionsListAliasValues, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, BuiltinReports.NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                            End If
                        End If
                    End If
                ' The All family repeats the same passes with ALL in the keys and ALL_ONLY as the
                ' row marker.
                Case BuiltinReports.ALL
                    If AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID + BuiltinReports.ALL) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID + BuiltinReports.ALL, strcurrentacevalue)
                            If Not String.IsNullOrEmpty(strcurrentacevalue) Then
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strcurrentacevalue, BaseNonInheritedPermsList, BaseInheritedPermissionsListAliasValues)
                                If blnAll Or blnAllInherited Then
                                    If PresentBaseInheritedPermissions.Count > 0 Or BaseNonInheritedPermsList.Count > 0 Then
                                        ' ALL_ONLY with YES and "I" identifies the inherited
                                        ' all-access row.
                                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, BaseNonInheritedPermsList, BaseInheritedPermissionsListAliasValues, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.ALL_ONLY, BuiltinReports.YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        blnInheritedWritten = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If blnAll Or blnAllInherited Then
                        If PresentBaseInheritedPermissions.Count > 0 Then
                            If Not blnInheritedWritten Then
                                ' This is the basic-only inherited row for the All family, used
                                ' when the advanced lookup was skipped.
                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, BaseNonInheritedPermsList, BaseInheritedPermissionsListAliasValues, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.ALL_ONLY, BuiltinReports.YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                            End If
                        End If
                    End If
                    ' The lists are reset before the All not-inherited pass, as in the other
                    ' families.
                    BaseNonInheritedPermsList.Clear()
                    BaseInheritedPermissionsListAliasValues.Clear()
                    strcurrentacevalue = String.Empty
                    If AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID + BuiltinReports.ALL + NOTINHERITED) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID + BuiltinReports.ALL + NOTINHERITED, strcurrentacevalue)
                            If Not String.IsNullOrEmpty(strcurrentacevalue) Then
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strcurrentacevalue, BaseNonInheritedPermsList, BaseInheritedPermissionsListAliasValues)
                                If blnAll Or blnAllNotInherited Then
                                    If PresentBaseNotInheritedPermissions.Count > 0 Or BaseNonInheritedPermsList.Count > 0 Then
                                        ' This is the not-inherited all-access row, written when
                                        ' either source has entries.
                                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, BaseNonInheritedPermsList, BaseInheritedPermissionsListAliasValues, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.ALL_ONLY, BuiltinReports.NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        blnNotInheritedWritten = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If blnAll Or blnAllNotInherited Then
                        If PresentBaseNotInheritedPermissions.Count > 0 Then
                            If Not blnNotInheritedWritten Then
                                ' This is the basic-only not-inherited row for the All family.
                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, BaseNonInheritedPermsList, BaseInheritedPermissionsListAliasValues, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.ALL_ONLY, BuiltinReports.NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                            End If
                        End If
                    End If
            End Select
        Catch ex As Exception
            ' The exception is logged and the function returns False. Rows stored before the
            ' failure are kept.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAuditAdvancedPermissions")
        End Try
        Return blnReturn
    End Function

End Class
