' Searches the stored permission data for one security principal and records the matches for a
' built-in report. SearchEntriesForPrincipalPermissions reads "#"-joined basic permission strings,
' keyed by SID plus an allow or deny suffix, and sorts them into wanted and extra lists. It then
' passes those lists to SearchForAdvancedPermissions, which checks advanced permissions under the
' same keys and uses InheritanceMode and the two exclusion flags to decide whether to write
' inherited ("I") and non-inherited ("NI") records. Smaller helpers split and de-duplicate
' permission strings, and the storage pair writes item rows to the local PowerSearch.dat store or
' to SQL Server. Failures are logged through WriteToLog and are not rethrown.
Imports System.Data.SqlClient


Partial Public Class BuiltinReports


#Region "Members"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Takes each ACE type in Acetypes and collects the principal's basic permissions from
    ''' ExistingBasicPermDict, then runs the advanced and Full Control searches for that type. Only
    ''' ALLOW_ONLY and DENY_ONLY are handled; any other value in Acetypes is skipped. Both
    ''' dictionaries are passed on by reference to the searches this method calls.
    ''' </summary>
    Public Function SearchEntriesForPrincipalPermissions(ByRef ExistingBasicPermDict As Dictionary(Of String, String), ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String), ByVal Acetypes As List(Of String), ByVal SearchObjectSID As String, ByVal strUserName As String, ByVal strFolderpath As String, ByVal PrincipalobjectType As String, ByVal strFoldername As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ItemObjectType As String, ByVal IsExcInherited As Boolean, ByVal IsExcExplicit As Boolean) As Boolean

        ' The eight lists are created once, before the loop. Entries therefore build up across
        ' iterations if Acetypes repeats a type, except for AllowListNIPresentSearch, which is
        ' cleared before it is refilled.
        Dim AllowListPresentSearch As New List(Of String)
        Dim AllowListNIPresentSearch As New List(Of String)
        Dim AllowListExtraPremissions As New List(Of String)
        Dim AllowListExtraPremissionsNI As New List(Of String)
        Dim DenyListPresentSearch As New List(Of String)
        Dim DenyListNIPresentSearch As New List(Of String)
        Dim DenyListExtraPremissions As New List(Of String)
        Dim DenyListExtraPremissionsNI As New List(Of String)

        Try
            ' strTempPsModules is reset at the start of each ACE type, so a value read for an
            ' earlier type never carries into the next lookup.
            For Each acetype As String In Acetypes
                Dim strTempPsModules As String = String.Empty
                ' An empty SID cannot form a dictionary key, so that iteration only logs and moves
                ' on.
                If Not String.IsNullOrEmpty(SearchObjectSID) Then
                    Select Case acetype
                        Case ALLOW_ONLY
                            ' When BasicPermissions is empty no basic entries are collected, but
                            ' the advanced and Full Control searches below still run, with empty
                            ' lists.
                            If BasicPermissions.Count > 0 Then
                                ' Inherited allow entries are stored under the SID followed by the
                                ' ALLOW suffix. The non-inherited ones below use the SID followed
                                ' by "$AllowNI".
                                If ExistingBasicPermDict.ContainsKey(SearchObjectSID & ALLOW) Then
                                    ExistingBasicPermDict.TryGetValue(SearchObjectSID & ALLOW, strTempPsModules)
                                    If Not String.IsNullOrEmpty(strTempPsModules) Then
                                        Dim strPermArray As New List(Of String)
                                        ' Splits the stored string and de-duplicates it. For
                                        ' example, "Read#Write#Read" becomes ["Read", "Write"].
                                        strPermArray = GetSeperatedBasicPermissions(strTempPsModules)
                                        ' The list is sorted only if IsBasicPermission accepts it
                                        ' as a whole; otherwise this key adds nothing.
                                        If IsBasicPermission(strPermArray) = True Then
                                            For Each strBasicPerm As String In strPermArray
                                                ' Each permission goes to exactly one list. If it is
                                                ' among the selected BasicPermissions it counts as
                                                ' present; otherwise it counts as extra. With
                                                ' BasicPermissions {"Read"}, the list ["Read",
                                                ' "Write"] gives present ["Read"] and extra
                                                ' ["Write"].
                                                If BasicPermissions.Contains(strBasicPerm) = True Then
                                                    If Not AllowListPresentSearch.Contains(strBasicPerm) Then
                                                        AllowListPresentSearch.Add(strBasicPerm)
                                                    End If
                                                ElseIf BasicPermissions.Contains(strBasicPerm) = False Then
                                                    If Not AllowListExtraPremissions.Contains(strBasicPerm) Then
                                                        AllowListExtraPremissions.Add(strBasicPerm)
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                            End If

                            If BasicPermissions.Count > 0 Then 'FND-02506
                                strTempPsModules = String.Empty
                                ' The non-inherited present list is emptied before it is refilled.
                                ' The extra NI list is not emptied.
                                AllowListNIPresentSearch.Clear()
                                If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$AllowNI") Then
                                    ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$AllowNI", strTempPsModules)
                                    If Not String.IsNullOrEmpty(strTempPsModules) Then
                                        Dim strPermArray As New List(Of String)
                                        strPermArray = GetSeperatedBasicPermissions(strTempPsModules)
                                        If IsBasicPermission(strPermArray) = True Then
                                            For Each strBasicPerm As String In strPermArray
                                                If BasicPermissions.Contains(strBasicPerm) = True Then
                                                    If Not AllowListNIPresentSearch.Contains(strBasicPerm) Then
                                                        AllowListNIPresentSearch.Add(strBasicPerm)
                                                    End If
                                                ElseIf BasicPermissions.Contains(strBasicPerm) = False Then
                                                    If Not AllowListExtraPremissionsNI.Contains(strBasicPerm) Then
                                                        AllowListExtraPremissionsNI.Add(strBasicPerm)
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                            End If

                            ' The basic lists must be complete before this call, because the
                            ' advanced search uses their counts to decide whether a record is
                            ' written even when no advanced entry matches.
                            SearchForAdvancedPermissions(AllowListPresentSearch, AllowListNIPresentSearch, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strFoldername, strShareFolderName, strServerName, ItemObjectType, AllowListExtraPremissions, AllowListExtraPremissionsNI, IsExcInherited, IsExcExplicit)
                            ' Runs after the advanced search for the same ACE type and receives
                            ' the raw dictionaries instead of the sorted lists.
                            SearchAllItemsForFullControlPermissions(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strFoldername, strShareFolderName, strServerName, ItemObjectType, IsExcInherited, IsExcExplicit)

                        ' Mirrors the allow branch, using the DENY suffix, the "$DenyNI" suffix
                        ' and the deny lists.
                        Case DENY_ONLY
                            If BasicPermissions.Count > 0 Then
                                If ExistingBasicPermDict.ContainsKey(SearchObjectSID & DENY) Then
                                    ExistingBasicPermDict.TryGetValue(SearchObjectSID & DENY, strTempPsModules)
                                    If Not String.IsNullOrEmpty(strTempPsModules) Then
                                        Dim strPermArray As New List(Of String)
                                        strPermArray = GetSeperatedBasicPermissions(strTempPsModules)
                                        If IsBasicPermission(strPermArray) = True Then
                                            For Each strBasicPerm As String In strPermArray
                                                If BasicPermissions.Contains(strBasicPerm) = True Then
                                                    If Not DenyListPresentSearch.Contains(strBasicPerm) Then
                                                        DenyListPresentSearch.Add(strBasicPerm)
                                                    End If
                                                ElseIf BasicPermissions.Contains(strBasicPerm) = False Then
                                                    If Not DenyListExtraPremissions.Contains(strBasicPerm) Then
                                                        DenyListExtraPremissions.Add(strBasicPerm)
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                            End If

                            'FND-02506
                            strTempPsModules = String.Empty
                            ' Unlike the allow branch, strTempPsModules is cleared before the
                            ' BasicPermissions check. Either way the NI lookup starts from an
                            ' empty value.
                            If BasicPermissions.Count > 0 Then
                                If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$DenyNI") Then
                                    ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$DenyNI", strTempPsModules)
                                    If Not String.IsNullOrEmpty(strTempPsModules) Then
                                        Dim strPermArray As New List(Of String)
                                        strPermArray = GetSeperatedBasicPermissions(strTempPsModules)
                                        If IsBasicPermission(strPermArray) = True Then
                                            For Each strBasicPerm As String In strPermArray
                                                If BasicPermissions.Contains(strBasicPerm) = True Then
                                                    If Not DenyListNIPresentSearch.Contains(strBasicPerm) Then
                                                        DenyListNIPresentSearch.Add(strBasicPerm)
                                                    End If
                                                ElseIf BasicPermissions.Contains(strBasicPerm) = False Then
                                                    If Not DenyListExtraPremissionsNI.Contains(strBasicPerm) Then
                                                        DenyListExtraPremissionsNI.Add(strBasicPerm)
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                            End If

                            ' The deny lists are passed in the same argument positions as the
                            ' allow lists above, so SearchForAdvancedPermissions treats both cases
                            ' alike apart from the ACE type.
                            SearchForAdvancedPermissions(DenyListPresentSearch, DenyListNIPresentSearch, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, strFoldername, strShareFolderName, strServerName, ItemObjectType, DenyListExtraPremissions, DenyListExtraPremissionsNI, IsExcInherited, IsExcExplicit)
                            SearchAllItemsForFullControlPermissions(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, strFoldername, strShareFolderName, strServerName, ItemObjectType, IsExcInherited, IsExcExplicit)

                    End Select
                Else
                    ' Reached when SearchObjectSID is null or empty. The log entry treats that as
                    ' a SID that could not be translated.
                    WriteToLog(Err.Number, "Unable to translate SID", "Built-in Reports", "SearchEntriesForPrincipalPermissions")
                End If
            Next
        Catch ex As Exception
            ' Any exception ends the loop for every remaining ACE type. It is logged and not
            ' rethrown.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchEntriesForPrincipalPermissions")
        End Try
    End Function

    ''' <summary>
    ''' For one SID and ACE type, compares the stored advanced permissions against
    ''' AdvancedPermissions and writes inherited ("I", YES) and non-inherited ("NI", NO) records
    ''' through StoreSearchCompactedPermissions. Each side can be written at most once per call:
    ''' either the advanced-match write or the basic-only fallback, never both.
    ''' </summary>
    Public Function SearchForAdvancedPermissions(ByVal PresentBaseInheritedPermissions As List(Of String), ByVal PresentBaseNotInheritedPermissions As List(Of String), ByRef HoldingAdvancePerms As Dictionary(Of String, String), ByVal Username As String, ByVal strFolderPath As String, ByVal strCurrentSID As String, ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ItemObejectType As String, ByVal PresentBaseInheritedExtraPermisions As List(Of String), ByVal PresentBaseNotInheritedExtraPermisions As List(Of String), ByVal IsExcInherited As Boolean, ByVal IsExcExplicit As Boolean) As Boolean
        Dim ListPresentBaseInheritedPermissions As New List(Of String)
        Dim ListPresentBaseNotInheritedPermissions As New List(Of String)
        Dim strPresentAdvancePerms As String = String.Empty
        Dim blnRecordAdded As Boolean = False
        Dim blnRecordNIAdded As Boolean = False
        Dim blnAllowIAdvancedFound As Boolean = False
        Dim blnAllowNIAdvancedFound As Boolean = False
        Dim blnDenyIAdvancedFound As Boolean = False

        Try
            If InheritanceMode = 0 Then
                blnAllowIAdvancedFound = True
            ElseIf InheritanceMode = 1 Then
                blnAllowNIAdvancedFound = True
            ElseIf InheritanceMode = 2 Then
                blnDenyIAdvancedFound = True
            ElseIf InheritanceMode = 3 Then 'FND-02868
            End If

            'FND-03717
            Select Case InheritanceType
                ' The inherited allow record is keyed by SID plus ALLOW.
                ' SearchForEqualityPermissions fills the two local lists that are passed into the
                ' store calls.
                Case ALLOW_ONLY
                    ' An empty AdvancedPermissions list skips the advanced lookup. The fallback
                    ' block below can still write a record from the basic lists.
                    If AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALLOW) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & ALLOW, strPresentAdvancePerms)
                            If Not String.IsNullOrEmpty(strPresentAdvancePerms) Then
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strPresentAdvancePerms, ListPresentBaseInheritedPermissions, ListPresentBaseNotInheritedPermissions)
                                'FND-03091, FND-04699, FND-04702
                                If (blnAllowIAdvancedFound Or blnAllowNIAdvancedFound Or (InheritanceMode = 3 And IsExcInherited = True And IsExcExplicit = True)) Then
                                    ' The record is written if either basic inherited permissions
                                    ' were found by the caller or the advanced comparison filled
                                    ' its first list.
                                    If PresentBaseInheritedPermissions.Count > 0 OrElse ListPresentBaseInheritedPermissions.Count > 0 Then 'FND-02961, 02944, 03016, 02966, 02868
                                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ListPresentBaseInheritedPermissions, ListPresentBaseNotInheritedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        ' This flag stops the fallback below from writing the same
                                        ' inherited record a second time.
                                        blnRecordAdded = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    'FND-02833, FND-02868
                    If (blnAllowIAdvancedFound Or blnAllowNIAdvancedFound Or (InheritanceMode = 3 And IsExcInherited = True And IsExcExplicit = True)) Then
                        ' The fallback covers a principal that has matching basic permissions but
                        ' no advanced entry, or an advanced entry that produced no matches. The
                        ' local advanced lists passed here may be empty.
                        If PresentBaseInheritedPermissions.Count > 0 Then
                            If blnRecordAdded = False Then 'FND-02961, 02944, 03016, 02966
                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ListPresentBaseInheritedPermissions, ListPresentBaseNotInheritedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                            End If
                        End If
                    End If

                    ' The same two lists and the string are reused for the NI lookup, so they must
                    ' be emptied first. Otherwise inherited advanced matches would leak into the
                    ' non-inherited record.
                    ListPresentBaseInheritedPermissions.Clear()
                    ListPresentBaseNotInheritedPermissions.Clear()
                    strPresentAdvancePerms = String.Empty

                    ' The non-inherited allow record is keyed by SID plus "$AllowNI" and is gated
                    ' on blnAllowIAdvancedFound or blnDenyIAdvancedFound, not on
                    ' blnAllowNIAdvancedFound.
                    If AdvancedPermissions.Count > 0 Then 'FND-02506
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$AllowNI") Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & "$AllowNI", strPresentAdvancePerms)
                            If Not String.IsNullOrEmpty(strPresentAdvancePerms) Then 'FND-01778
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strPresentAdvancePerms, ListPresentBaseInheritedPermissions, ListPresentBaseNotInheritedPermissions)
                                'FND-03091, FND-04658, FND-04702
                                If blnAllowIAdvancedFound Or blnDenyIAdvancedFound Or (InheritanceMode = 3 And IsExcInherited = True And IsExcExplicit = True) Then
                                    ' Write condition for NI: basic non-inherited permissions
                                    ' exist, or the advanced comparison's first list is non-empty.
                                    If PresentBaseNotInheritedPermissions.Count > 0 OrElse ListPresentBaseInheritedPermissions.Count > 0 Then 'FND-02961, 02944, 03016, 02966, 02868
                                        ' NO marks the record as non-inherited, together with the
                                        ' "NI" tag.
                                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ListPresentBaseInheritedPermissions, ListPresentBaseNotInheritedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, NO, ItemObejectType, "NI", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        blnRecordNIAdded = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    'FND-02833, FND-02944
                    If (blnAllowIAdvancedFound Or blnDenyIAdvancedFound Or (InheritanceMode = 3 And IsExcInherited = True And IsExcExplicit = True)) Then
                        ' NI fallback, which writes from the basic non-inherited list when the
                        ' advanced path added nothing.
                        If PresentBaseNotInheritedPermissions.Count > 0 Then
                            If blnRecordNIAdded = False Then 'FND-02961, 02944, 03016, 02966
                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ListPresentBaseInheritedPermissions, ListPresentBaseNotInheritedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, NO, ItemObejectType, "NI", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                            End If
                        End If
                    End If

                ' Same sequence as the allow case, using the DENY and "$DenyNI" keys and the
                ' DENY_ONLY type, with the same gate conditions.
                Case DENY_ONLY
                    If AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & DENY) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & DENY, strPresentAdvancePerms)
                            If Not String.IsNullOrEmpty(strPresentAdvancePerms) Then
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strPresentAdvancePerms, ListPresentBaseInheritedPermissions, ListPresentBaseNotInheritedPermissions)
                                'FND-03091, FND-04857
                                If (blnAllowIAdvancedFound Or blnAllowNIAdvancedFound Or (InheritanceMode = 3 And IsExcInherited = True And IsExcExplicit = True)) Then
                                    ' As on the allow side, this requires either caller-supplied
                                    ' basic inherited deny permissions or advanced matches.
                                    If PresentBaseInheritedPermissions.Count > 0 OrElse ListPresentBaseInheritedPermissions.Count > 0 Then 'FND-02961, 02944, 03016, 02966, 02868
                                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ListPresentBaseInheritedPermissions, ListPresentBaseNotInheritedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        blnRecordAdded = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    'FND-02833, 02868
                    If (blnAllowIAdvancedFound Or blnAllowNIAdvancedFound Or (InheritanceMode = 3 And IsExcInherited = True And IsExcExplicit = True)) Then
                        ' Deny inherited fallback, guarded by blnRecordAdded so the record is
                        ' written only once.
                        If PresentBaseInheritedPermissions.Count > 0 Then
                            If blnRecordAdded = False Then 'FND-02961, 02944, 03016, 02966
                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ListPresentBaseInheritedPermissions, ListPresentBaseNotInheritedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                            End If
                        End If
                    End If

                    ' The lists are cleared for the same reason as on the allow side: the NI
                    ' lookup refills them.
                    ListPresentBaseInheritedPermissions.Clear()
                    ListPresentBaseNotInheritedPermissions.Clear()
                    strPresentAdvancePerms = String.Empty

                    If AdvancedPermissions.Count > 0 Then 'FND-02506
                        ' Non-inherited deny entries are looked up under SID plus "$DenyNI".
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$DenyNI") Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & "$DenyNI", strPresentAdvancePerms)
                            If Not String.IsNullOrEmpty(strPresentAdvancePerms) Then 'FND-01778
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, strPresentAdvancePerms, ListPresentBaseInheritedPermissions, ListPresentBaseNotInheritedPermissions)
                                'FND-03091, FND-04658, 04702
                                If blnAllowIAdvancedFound Or blnDenyIAdvancedFound Or (InheritanceMode = 3 And IsExcInherited = True And IsExcExplicit = True) Then
                                    ' Write condition for the NI deny record, which mirrors the
                                    ' allow NI condition.
                                    If PresentBaseNotInheritedPermissions.Count > 0 OrElse ListPresentBaseInheritedPermissions.Count > 0 Then 'FND-02961, 02944, 03016, 02966, 02868
                                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ListPresentBaseInheritedPermissions, ListPresentBaseNotInheritedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, NO, ItemObejectType, "NI", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        blnRecordNIAdded = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    'FND-02833
                    If (blnAllowIAdvancedFound Or blnDenyIAdvancedFound Or (InheritanceMode = 3 And IsExcInherited = True And IsExcExplicit = True)) Then
                        ' NI deny fallback, written only if the advanced path added no NI record.
                        If PresentBaseNotInheritedPermissions.Count > 0 Then
                            If blnRecordNIAdded = False Then 'FND-02961, 02944, 03016, 02966
                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, ListPresentBaseInheritedPermissions, ListPresentBaseNotInheritedPermissions, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, NO, ItemObejectType, "NI", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                            End If
                        End If
                    End If
            End Select

        Catch ex As Exception
            ' Any exception stops the remaining writes for this call. It is logged and not
            ' rethrown.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchForAdvancedPermissions")
        End Try
    End Function

    ''' <summary>
    ''' Replaces each value in the dictionary, in place, with the result of
    ''' RemoveDuplicatePermissions. Keys are never added or removed.
    ''' </summary>
    Public Function FilterExactPermissions(ByRef HoldingPermissions As Dictionary(Of String, String)) As Boolean
        Dim HoldingKeys As Dictionary(Of String, String).KeyCollection
        Try
            HoldingKeys = HoldingPermissions.Keys
            ' Enumerates a copied list of keys, so assigning values inside the loop does not run
            ' against the live key collection.
            For Each strKey As String In HoldingKeys.ToList()
                Dim strValue As String = String.Empty
                HoldingPermissions.TryGetValue(strKey, strValue)
                ' A key that maps to Nothing passes Nothing to RemoveDuplicatePermissions.
                HoldingPermissions(strKey) = RemoveDuplicatePermissions(strValue)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "FilterExactPermissions")
        End Try
    End Function

    ''' <summary>
    ''' Splits a "#"-joined permission string into the entries found in SelectedPermissions and all
    ''' the rest, keeping first-seen order and dropping duplicates.
    ''' </summary>
    Public Function GetMatchingPermissions(ByRef SelectedPermissions As List(Of String), ByVal ObjectSID As String, ByVal StoredPermissions As String, ByRef PresentPermissions As List(Of String), ByRef Extrapermissions As List(Of String)) As Boolean
        Dim strStoredPerms() As String
        Dim ListPresent As New List(Of String)
        Dim ListExtra As New List(Of String)
        Try
            ' Empty segments from doubled or trailing "#" are skipped below. For example, with
            ' SelectedPermissions {"Read", "Modify"}, the string "Read##Modify#Read#Write" gives
            ' present ["Read", "Modify"] and extra ["Write"].
            strStoredPerms = Split(StoredPermissions, "#")
            For Each strPerm As String In strStoredPerms
                If Not String.IsNullOrEmpty(strPerm) Then
                    ' A permission is checked against the selected list first, so it lands in only
                    ' one of the two lists.
                    If SelectedPermissions.Contains(strPerm) Then
                        If Not ListPresent.Contains(strPerm) Then
                            ListPresent.Add(strPerm)
                        End If
                    ElseIf Not ListExtra.Contains(strPerm) Then
                        ListExtra.Add(strPerm)
                    End If
                End If
            Next
            ' The ByRef outputs are replaced with new lists only after the whole loop succeeds. If
            ' an exception occurs, the caller's lists are left as they were.
            PresentPermissions = ListPresent
            Extrapermissions = ListExtra
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetMatchingPermissions")
        End Try
    End Function

    ''' <summary>
    ''' BackEndDatabase 0 writes to the local PowerSearch.dat store. Any other value goes to SQL
    ''' Server. TaskName comes from ReportName and Share Path from strShareUNCPath, not from the
    ''' parameters.
    ''' </summary>
    Private Function StoreSearchProperties(ByVal strTableName As String, ByVal strHostName As String, ByVal strShareName As String, ByVal strItemName As String, ByVal strFullPath As String, ByVal strOwner As String, ByVal strItemType As String, ByVal strPermissions As String) As Boolean
        Dim objConnection As Object = Nothing
        Dim objCommand As Object = Nothing
        Dim strFolderPath As String = String.Empty
        Try
            ' Branches on the configured back end. The comparison is against the MSAccess enum
            ' member.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' Derives the item's folder path from its full path into strFolderPath, which
                ' fills the [Folder/File Path] column.
                GetLocationPath(strFullPath, strFolderPath, False)
                Dim strInsertQuery As String = ""
                ' The column list names eight columns and supplies eight quoted values in matching
                ' order. Every value goes through mFunctions.Quotes.
                strInsertQuery = "INSERT INTO " & strTableName & "([TaskName],[Host Name],[Share Name],[Folder/File Name],[Folder/File Path],[Owner],[Share Path],[Full Path]) VALUES (" & _
                    mFunctions.Quotes(ReportName) & "," & _
                    mFunctions.Quotes(strHostName) & "," & _
                    mFunctions.Quotes(strShareName) & "," & _
                    mFunctions.Quotes(strItemName) & "," & _
                    mFunctions.Quotes(strFolderPath) & "," & _
                    mFunctions.Quotes(strOwner) & "," & _
                    mFunctions.Quotes(strShareUNCPath) & "," & _
                    mFunctions.Quotes(strFullPath) & ")"
                ' The result of ExecuteSQL becomes this method's result, with PowerSearch.dat
                ' located through CurrentPath.
                StoreSearchProperties = ExecuteSQL(CurrentPath("PowerSearch.dat"), strInsertQuery, "StoreSearchProperties")
            Else
                ' The SQL Server branch is given the same arguments and returns its own success
                ' flag.
                StoreSearchProperties = StoreSearchPropertiesInSQL(strTableName, strHostName, strShareName, strItemName, strFullPath, strOwner, strItemType, strPermissions)
            End If
        Catch ex As Exception
            StoreSearchProperties = False
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchProperties")
        Finally
            objConnection = Nothing
            objCommand = Nothing
            strFolderPath = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserts one search-result row into the named table in the configured SQL Server database. It
    ''' returns False if the connection cannot be opened or the insert throws.
    ''' </summary>
    Private Function StoreSearchPropertiesInSQL(ByVal strTableName As String, ByVal strHostName As String, ByVal strShareName As String, ByVal strItemName As String, ByVal strFullPath As String, ByVal strOwner As String, ByVal strItemType As String, ByVal strPermissions As String) As Boolean
        Dim sqlConn As New SqlConnection()
        Dim sqlCmd As SqlCommand
        Dim strFolderPath As String = String.Empty
        Try
            ' Splits the folder path off the full path the same way the local-store branch does,
            ' so both back ends store matching rows.
            GetLocationPath(strFullPath, strFolderPath, False)
            ' The connection is opened against "Master". The target database is named explicitly
            ' in the three-part table name below.
            If mFunctions.OpenSQLConnection(sqlConn, "Master") Then
                ' No column list is given, so the eight values must match the table's column
                ' order: task, host, share, item, folder path, owner, share path and full path.
                Dim strInsertQuery As String = "Insert into [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName() & "].dbo." & strTableName & " values (" & _
                    mFunctions.Quotes(ReportName) & "," & _
                    mFunctions.Quotes(strHostName) & "," & _
                    mFunctions.Quotes(strShareName) & "," & _
                    mFunctions.Quotes(strItemName) & "," & _
                    mFunctions.Quotes(strFolderPath) & "," & _
                    mFunctions.Quotes(strOwner) & "," & _
                    mFunctions.Quotes(strShareUNCPath) & "," & _
                    mFunctions.Quotes(strFullPath) & ")"
                ' ExecuteNonQuery throws on a SQL error, which moves control to the Catch block.
                ' That block sets False and closes the connection.
                sqlCmd = New SqlCommand(strInsertQuery, sqlConn)
                sqlCmd.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    sqlCmd.Cancel()
                    StoreSearchPropertiesInSQL = False
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchPropertiesInSQL")
                End If
                StoreSearchPropertiesInSQL = True
            End If
            ' Closes the connection on the normal path. The Catch block closes it too, so it is
            ' closed after both outcomes.
            mFunctions.CloseSQLConnection(sqlConn, True)
        Catch ex As Exception
            StoreSearchPropertiesInSQL = False
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSearchPropertiesInSQL")
            mFunctions.CloseSQLConnection(sqlConn, True)
        Finally
            sqlConn = Nothing
            sqlCmd = Nothing
            strFolderPath = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Turns a "#"-joined string into a list of distinct entries in first-seen order. For example,
    ''' "Modify##Read#Modify" becomes ["Modify", "Read"].
    ''' </summary>
    Public Function GetSeperatedBasicPermissions(ByVal strCombinedPermissions As String) As List(Of String)
        Dim strSeperatedPerms() As String
        Dim ListPermissions As New List(Of String)
        Dim strSeperator() As String = {"#"}
        Try
            ' RemoveEmptyEntries drops the segments left by doubled, leading or trailing
            ' separators. A Nothing input throws here; the exception is logged and an empty list
            ' is returned.
            strSeperatedPerms = strCombinedPermissions.Split(strSeperator, StringSplitOptions.RemoveEmptyEntries)
            For Each strPerm As String In strSeperatedPerms
                ' Contains makes this an ordinal, case-sensitive de-duplication, so "Read" and
                ' "read" are both kept.
                If Not String.IsNullOrEmpty(strPerm) AndAlso Not ListPermissions.Contains(strPerm) Then
                    ListPermissions.Add(strPerm)
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetSeperatedBasicPermissions")
        End Try
        ' Always returns a list, possibly empty, even after an error.
        Return ListPermissions
    End Function

    ''' <summary>
    ''' Returns True when at least one entry in the list matches a recognised basic permission name.
    ''' An empty list returns False.
    ''' </summary>
    Public Function IsBasicPermission1(ByVal strSecurity As List(Of String)) As Boolean
        Dim blnIsBasic As Boolean = False
        Try
            For Each strPerm As String In strSecurity
                Select Case strPerm
                    ' Four names are literal strings and three come from the READ, WRITE and
                    ' READ_AND_WRITE constants. The comparison is exact and case-sensitive.
                    Case "Full Control", "Modify", "Read and Execute (List Folder Contents)", "Read,Write and Execute", READ, WRITE, READ_AND_WRITE
                        blnIsBasic = True
                End Select
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsBasicPermission")
        End Try
        ' The loop does not stop at the first match, but the result is the same because the flag
        ' is never set back to False.
        Return blnIsBasic
    End Function

#End Region
End Class
