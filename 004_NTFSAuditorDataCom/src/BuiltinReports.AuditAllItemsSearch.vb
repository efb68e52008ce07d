' For each principal key in three audit dictionaries, the code resolves the key to an account name
' and searches the basic and advanced permission strings stored for it.
' SearchAllItemsForAuditPrincipalPermissions reads the strings kept under the key with success,
' failure and all suffixes, in inherited and "NI" variants. It splits each string and sorts the
' entries into basic and extra lists, then passes each pair of lists to
' SearchAllItemsForAuditAdvancedPermissions. That method matches the advanced strings held for the
' same key against AdvancedPermissions and stores report rows through
' StoreSearchCompactedPermissions. Whether it stores inherited rows, not-inherited rows or both is
' decided by the shared AuditReportInfoSelection.InheritanceMode.
' SearchAuditEntriesForAllPrincipalPermissions follows the same shape over allow and deny strings,
' and every method shown here logs exceptions through WriteToLog instead of raising them.
Imports System.Text
Imports System.Resources
Imports System.Security.Principal
Imports NTFSSecurityManagementSuiteCommon
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml.Office2010.Word
Imports DocumentFormat.OpenXml.Drawing
Imports Text = DocumentFormat.OpenXml.Drawing.Text
Imports Color = DocumentFormat.OpenXml.Drawing.Color

Partial Public Class BuiltinReports


#Region "Constants"
#End Region

#Region "Advanced-ACE"

    ''' <summary>
    ''' Walks the keys of AllowSuccessDict, DenySuccessDict and AllowAllDict, in that order, and
    ''' reads only their keys. Each key is searched in a different pair of dictionaries:
    ''' AllowFailureDict with AllowFailureNIDict, DenyFailureDict with DenyFailureNIDict, and
    ''' DenyAllDict with DenyAllNIDict. Within each pair, the first dictionary supplies the basic
    ''' permission strings and the second supplies the advanced ones. The dictionaries are passed
    ''' ByRef, but this method only forwards them and does not replace them.
    ''' </summary>
    Private Sub MapPrincipals(ByRef AllowSuccessDict As Dictionary(Of String, String), ByRef AllowFailureDict As Dictionary(Of String, String), ByRef AllowFailureNIDict As Dictionary(Of String, String), ByRef DenySuccessDict As Dictionary(Of String, String), ByRef DenyFailureDict As Dictionary(Of String, String), ByRef DenyFailureNIDict As Dictionary(Of String, String), ByRef AllowAllDict As Dictionary(Of String, String), ByRef DenyAllDict As Dictionary(Of String, String), ByRef DenyAllNIDict As Dictionary(Of String, String), ByRef MapdisplayAccntName As String, ByRef ObjectPath As String, ByVal ACEToMap As String, ByVal strUserparamSID As String, ByVal strUserparam As String, ByVal ObjectType As String)
        Dim strCurrentParentFolder As String
        Dim strCurrentDirectoryName As String = String.Empty
        Dim shareName As String = String.Empty
        Dim shareFolderName As String = String.Empty
        Dim strCurrentFolderCompareShare As String = String.Empty
        strCurrentParentFolder = String.Empty

        Dim AllowSuccessBase As New List(Of String)
        Dim AllowSuccessExtra As New List(Of String)
        Dim sbPermissions As New StringBuilder
        Try
            ' Null or empty keys are skipped. So are keys for which GetAccountNameFromSid leaves
            ' SSID empty, so only keys that resolve to a non-empty name ever reach a search.
            For Each ItemCode In AllowSuccessDict.Keys
                If Not String.IsNullOrEmpty(ItemCode) Then
                    Dim SSID As String = String.Empty
                    ' GetAccountNameFromSid gets the key and the user parameter SID and writes its
                    ' result into SSID. SSID is read straight after the call, so the result comes
                    ' back through that argument.
                    GetAccountNameFromSid(ItemCode, strUserparamSID, SSID)
                    If Not String.IsNullOrEmpty(SSID) Then
                        ' The branch reads the shared AdvancedPermissions collection for every
                        ' key. When it holds entries, the advanced-aware search runs. When it is
                        ' empty, SearchAllItemsForAuditAllPrincipalPermissions handles the key
                        ' with the same arguments.
                        If AdvancedPermissions.Count > 0 Then
                            ' Arguments line up by position. The key becomes SearchObjectSID and
                            ' SSID becomes the user name. ACEToMap fills the folder-path slot,
                            ' MapdisplayAccntName and ObjectPath fill the two share slots, and
                            ' strUserparamSID fills the server-name slot. The success, failure and
                            ' all flags come from AuditReportInfoSelection and do not depend on
                            ' which dictionary is being walked.
                            SearchAllItemsForAuditPrincipalPermissions(AllowFailureDict, AllowFailureNIDict, AuditReportInfoSelection.IsSuccess, AuditReportInfoSelection.IsFailure, ItemCode, SSID, ACEToMap, MapdisplayAccntName, ObjectPath, strUserparamSID, ObjectType, AuditReportInfoSelection.IsAll)
                        Else
                            ' Same argument order as the advanced-aware call, so the two searches
                            ' are interchangeable from this method's point of view.
                            SearchAllItemsForAuditAllPrincipalPermissions(AllowFailureDict, AllowFailureNIDict, AuditReportInfoSelection.IsSuccess, AuditReportInfoSelection.IsFailure, ItemCode, SSID, ACEToMap, MapdisplayAccntName, ObjectPath, strUserparamSID, ObjectType, AuditReportInfoSelection.IsAll)
                        End If
                    End If
                End If
            Next
            ' Same steps for the deny-success keys. These are looked up, with suffixes, in
            ' DenyFailureDict for basic strings and DenyFailureNIDict for advanced ones.
            For Each ItemCode In DenySuccessDict.Keys
                Dim SSID As String = String.Empty
                SSID = String.Empty
                If Not String.IsNullOrEmpty(ItemCode) Then
                    GetAccountNameFromSid(ItemCode, strUserparamSID, SSID)
                    If Not String.IsNullOrEmpty(SSID) Then
                        If AdvancedPermissions.Count > 0 Then
                            SearchAllItemsForAuditPrincipalPermissions(DenyFailureDict, DenyFailureNIDict, AuditReportInfoSelection.IsSuccess, AuditReportInfoSelection.IsFailure, ItemCode, SSID, ACEToMap, MapdisplayAccntName, ObjectPath, strUserparamSID, ObjectType, AuditReportInfoSelection.IsAll)
                        Else
                            SearchAllItemsForAuditAllPrincipalPermissions(DenyFailureDict, DenyFailureNIDict, AuditReportInfoSelection.IsSuccess, AuditReportInfoSelection.IsFailure, ItemCode, SSID, ACEToMap, MapdisplayAccntName, ObjectPath, strUserparamSID, ObjectType, AuditReportInfoSelection.IsAll)
                        End If
                    End If
                End If
            Next
            ' Same steps for the allow-all keys, which are searched in DenyAllDict and
            ' DenyAllNIDict. A key present in more than one of the three walked dictionaries is
            ' searched once per dictionary it appears in.
            For Each ItemCode In AllowAllDict.Keys
                Dim SSID As String = String.Empty
                SSID = String.Empty
                If Not String.IsNullOrEmpty(ItemCode) Then
                    GetAccountNameFromSid(ItemCode, strUserparamSID, SSID)
                    If Not String.IsNullOrEmpty(SSID) Then
                        If AdvancedPermissions.Count > 0 Then
                            SearchAllItemsForAuditPrincipalPermissions(DenyAllDict, DenyAllNIDict, AuditReportInfoSelection.IsSuccess, AuditReportInfoSelection.IsFailure, ItemCode, SSID, ACEToMap, MapdisplayAccntName, ObjectPath, strUserparamSID, ObjectType, AuditReportInfoSelection.IsAll)
                        Else
                            SearchAllItemsForAuditAllPrincipalPermissions(DenyAllDict, DenyAllNIDict, AuditReportInfoSelection.IsSuccess, AuditReportInfoSelection.IsFailure, ItemCode, SSID, ACEToMap, MapdisplayAccntName, ObjectPath, strUserparamSID, ObjectType, AuditReportInfoSelection.IsAll)
                        End If
                    End If
                End If
            Next


        Catch ex As Exception
            ' Any exception ends the remaining keys and loops for this call. It is only logged and
            ' not rethrown, so keys handled before it keep whatever rows their searches stored,
            ' and later keys are never searched.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAllItemsPermissionFromDictionary")
        Finally
            strCurrentParentFolder = Nothing
            strCurrentDirectoryName = Nothing
            shareName = Nothing
            shareFolderName = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Enumerate all the items searching for the  advanced principal permissions.
    ''' </summary>
    Public Function SearchAllItemsForAuditPrincipalPermissions(ByRef ExistingBasicPermDict As Dictionary(Of String, String), ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String), ByVal IsSuccess As Boolean, ByVal IsFailure As Boolean, ByVal SearchObjectSID As String, ByVal strUserName As String, ByVal strFolderpath As String, strShareName As String, strShareFolderName As String, ByVal strServerName As String, ByVal objectType As String, ByVal IsAll As Boolean) As Boolean
        Dim allowAdvancePermsMergedList As New List(Of String)
        ' Four pairs of lists collect the split strings. For the inherited and not-inherited
        ' string of each pass, entries listed in BasicPermissions go to a merged list and all
        ' other entries go to an extra list. Each list is kept free of repeats by the Contains
        ' check, in first-seen order.
        Dim allowLevelInheritedMergedDict As New List(Of String)
        Dim allowNILevelInheritedMergedDict As New List(Of String)
        Dim newextraAllowList As New List(Of String)
        Dim newExtraNIAllowDenyList As New List(Of String)
        Dim denyLevelPermsMergedList As New List(Of String)
        Dim denyNILevelPermsMergeList As New List(Of String)
        Dim ExtraDenyperms As New List(Of String)
        Dim DenyExtraPerms As New List(Of String)
        Dim DenyExtraAllowedPermissions As String = String.Empty
        Try
            Dim existingBasicPermission As String = String.Empty
            existingBasicPermission = String.Empty

            ' An empty SID skips every pass without logging. The function never assigns its return
            ' value, so the result is the Boolean default False, and its only effect is the rows
            ' stored by the advanced search calls.
            If Not String.IsNullOrEmpty(SearchObjectSID) Then

                ' Success pass. The inherited string is read from the key made of the SID plus
                ' SUCCESS, and the not-inherited string from the SID plus "$SuccessNI". A missing
                ' key or an empty string leaves the matching pair of lists empty.
                If IsSuccess Then
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & SUCCESS) Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & SUCCESS, existingBasicPermission)
                        If Not String.IsNullOrEmpty(existingBasicPermission) Then
                            Dim basicDictPerms As New List(Of String)
                            basicDictPerms = GetSeperatedBasicPermissions(existingBasicPermission)
                            ' Entries are sorted only when IsBasicPermission accepts the whole
                            ' split list; otherwise this string contributes nothing. For example,
                            ' if BasicPermissions holds P1 but not P2 and the split list {P1, P2,
                            ' P1} is accepted, allowLevelInheritedMergedDict becomes {P1} and
                            ' newextraAllowList becomes {P2}. The second P1 is dropped by the
                            ' Contains check.
                            If IsBasicPermission(basicDictPerms) Then
                                For Each basicPerm As String In basicDictPerms
                                    If BasicPermissions.Contains(basicPerm) Then
                                        If Not allowLevelInheritedMergedDict.Contains(basicPerm) Then
                                            allowLevelInheritedMergedDict.Add(basicPerm)
                                        End If
                                    ElseIf Not BasicPermissions.Contains(basicPerm) Then
                                        If Not newextraAllowList.Contains(basicPerm) Then
                                            newextraAllowList.Add(basicPerm)
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                    existingBasicPermission = String.Empty
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$SuccessNI") Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$SuccessNI", existingBasicPermission)
                        If Not String.IsNullOrEmpty(existingBasicPermission) Then
                            Dim basicDictionaryNIPerms As New List(Of String)
                            basicDictionaryNIPerms = GetSeperatedBasicPermissions(existingBasicPermission)
                            ' The not-inherited string is sorted the same way into
                            ' allowNILevelInheritedMergedDict and newExtraNIAllowDenyList.
                            If IsBasicPermission(basicDictionaryNIPerms) Then
                                For Each basicPerm As String In basicDictionaryNIPerms
                                    If BasicPermissions.Contains(basicPerm) Then
                                        If Not allowNILevelInheritedMergedDict.Contains(basicPerm) Then
                                            allowNILevelInheritedMergedDict.Add(basicPerm)
                                        End If
                                    ElseIf Not BasicPermissions.Contains(basicPerm) Then
                                        If Not newExtraNIAllowDenyList.Contains(basicPerm) Then
                                            newExtraNIAllowDenyList.Add(basicPerm)
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' The call is made even when all four allow lists are empty. The callee can
                    ' still store a row from advanced matches alone, because it stores whenever
                    ' the matched advanced list is non-empty.
                    SearchAllItemsForAuditAdvancedPermissions(allowLevelInheritedMergedDict, allowNILevelInheritedMergedDict, ExistingAdvancedPermsDict, strUserName, strFolderpath,
                                                              SearchObjectSID, SUCCESS, strShareName, strShareFolderName, strServerName, objectType, newextraAllowList, newExtraNIAllowDenyList)

                End If

                ' Failure pass. It mirrors the success pass, using the SID plus FAILURE for the
                ' inherited string and the SID plus "$FailureNI" for the not-inherited one.
                If IsFailure Then
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & FAILURE) Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & FAILURE, existingBasicPermission)
                        Dim DenyFailureInherited As New List(Of String)
                        DenyFailureInherited = GetSeperatedBasicPermissions(existingBasicPermission)
                        ' With P1 in BasicPermissions and P3 not, an accepted list {P3, P1} gives
                        ' denyLevelPermsMergedList {P1} and ExtraDenyperms {P3}.
                        If IsBasicPermission(DenyFailureInherited) Then
                            For Each DenyPermission As String In DenyFailureInherited
                                If BasicPermissions.Contains(DenyPermission) Then
                                    If Not denyLevelPermsMergedList.Contains(DenyPermission) Then
                                        denyLevelPermsMergedList.Add(DenyPermission)
                                    End If
                                ElseIf Not BasicPermissions.Contains(DenyPermission) Then
                                    If Not ExtraDenyperms.Contains(DenyPermission) Then
                                        ExtraDenyperms.Add(DenyPermission)
                                    End If
                                End If
                            Next
                        End If
                    End If
                    existingBasicPermission = String.Empty
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$FailureNI") Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$FailureNI", existingBasicPermission)
                        If Not String.IsNullOrEmpty(existingBasicPermission) Then
                            Dim DenyFailureNI As New List(Of String)
                            DenyFailureNI = GetSeperatedBasicPermissions(existingBasicPermission)
                            If IsBasicPermission(DenyFailureNI) Then
                                For Each DenyPermission As String In DenyFailureNI
                                    If BasicPermissions.Contains(DenyPermission) Then
                                        If Not denyNILevelPermsMergeList.Contains(DenyPermission) Then
                                            denyNILevelPermsMergeList.Add(DenyPermission)
                                        End If
                                    ElseIf Not BasicPermissions.Contains(DenyPermission) Then
                                        If Not DenyExtraPerms.Contains(DenyPermission) Then
                                            DenyExtraPerms.Add(DenyPermission)
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' These four lists are the ones the all pass reuses. After this call they
                    ' still hold the failure entries until the clears below.
                    SearchAllItemsForAuditAdvancedPermissions(denyLevelPermsMergedList, denyNILevelPermsMergeList, ExistingAdvancedPermsDict, strUserName, strFolderpath,
                                                                  SearchObjectSID, FAILURE, strShareName, strShareFolderName, strServerName, objectType, ExtraDenyperms, DenyExtraPerms)
                End If
                ' The all pass shares the failure lists, so they are cleared before the all pass
                ' fills them.
                If IsAll Then
                    denyLevelPermsMergedList.Clear()
                    denyNILevelPermsMergeList.Clear()
                    ExtraDenyperms.Clear()
                    DenyExtraPerms.Clear()
                    ' All pass. It reads the SID plus ALL and the SID plus "$ALLNI" into the
                    ' emptied failure lists. IsAll is tested on its own, apart from IsSuccess and
                    ' IsFailure, so any mix of the three passes can run for one SID, always in the
                    ' order success, failure, all.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & ALL) Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & ALL, existingBasicPermission)
                        Dim FailureAllInherited As New List(Of String)
                        FailureAllInherited = GetSeperatedBasicPermissions(existingBasicPermission)
                        If IsBasicPermission(FailureAllInherited) Then
                            For Each DenyPermission As String In FailureAllInherited
                                If BasicPermissions.Contains(DenyPermission) Then
                                    If Not denyLevelPermsMergedList.Contains(DenyPermission) Then
                                        denyLevelPermsMergedList.Add(DenyPermission)
                                    End If
                                ElseIf Not BasicPermissions.Contains(DenyPermission) Then
                                    If Not ExtraDenyperms.Contains(DenyPermission) Then
                                        ExtraDenyperms.Add(DenyPermission)
                                    End If
                                End If
                            Next
                        End If
                    End If
                    existingBasicPermission = String.Empty
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$ALLNI") Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$ALLNI", existingBasicPermission)
                        If Not String.IsNullOrEmpty(existingBasicPermission) Then
                            Dim FailureAllNIPermissions As New List(Of String)
                            FailureAllNIPermissions = GetSeperatedBasicPermissions(existingBasicPermission)
                            If IsBasicPermission(FailureAllNIPermissions) Then
                                For Each DenyPermission As String In FailureAllNIPermissions
                                    If BasicPermissions.Contains(DenyPermission) Then
                                        If Not denyNILevelPermsMergeList.Contains(DenyPermission) Then
                                            denyNILevelPermsMergeList.Add(DenyPermission)
                                        End If
                                    ElseIf Not BasicPermissions.Contains(DenyPermission) Then
                                        If Not DenyExtraPerms.Contains(DenyPermission) Then
                                            DenyExtraPerms.Add(DenyPermission)
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' Passing ALL makes the callee take its ALL case, which stores rows tagged
                    ' ALL_ONLY.
                    SearchAllItemsForAuditAdvancedPermissions(denyLevelPermsMergedList, denyNILevelPermsMergeList, ExistingAdvancedPermsDict, strUserName, strFolderpath,
                                                                  SearchObjectSID, ALL, strShareName, strShareFolderName, strServerName, objectType, ExtraDenyperms, DenyExtraPerms)
                End If

            End If

        Catch ex As Exception
            ' Errors from any pass are logged and swallowed. Rows stored by earlier passes for
            ' this SID remain, and later passes do not run.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAllItemsForPrincipalPermissions")
        End Try
    End Function

    ''' <summary>
    ''' Stores report rows for one SID and one pass type. The mode value 0 enables both halves of
    ''' each case, 1 only the inherited half and 2 only the not-inherited half; any other value
    ''' stores nothing. Each case runs an inherited half keyed by the SID plus the pass type and
    ''' tagged YES and "I". It then runs a not-inherited half keyed by the "NI" suffix and tagged NO
    ''' and NOTINHERITED. An InheritanceType matching no case stores nothing, and no return value is
    ''' assigned, so the result is False.
    ''' </summary>
    Public Function SearchAllItemsForAuditAdvancedPermissions(ByVal PresentBaseInheritedPermissions As List(Of String), ByVal PresentBaseNotInheritedPermissions As List(Of String),
                                                ByRef HoldingAdvancePerms As Dictionary(Of String, String), ByVal Username As String, ByVal strFolderPath As String,
                                                ByVal strCurrentSID As String, ByVal InheritanceType As String, strShareName As String,
                                                 strShareFolderName As String, strServerName As String, ByVal ObjectType As String,
                                                ByVal PresentBaseInheritedExtraPermisions As List(Of String), ByVal PresentBaseNotInheritedExtraPermisions As List(Of String)) As Boolean
        ' SearchForEqualityPermissions fills CurrentAdvancedPerms and DifferenceOfPerms. Both are
        ' cleared between the halves of a case, so the not-inherited half never sees the inherited
        ' half's matches.
        Dim CurrentAdvancedPerms As New List(Of String)
        Dim DifferenceOfPerms As New List(Of String)
        Dim ExplicitDenyPerm As String = String.Empty
        ' Each flag records that its half already stored a row in the advanced-match branch. The
        ' fallback store for the same half then skips, so each half stores at most one row per
        ' call.
        Dim PrintedInheritedDeny As Boolean = False, PrintedNotInheritedDeny As Boolean = False
        Dim isinheritedMode As Boolean = False
        Dim isExplicitMode As Boolean = False
        Dim ispropogateMode As Boolean = False
        Try
            ' The three mode flags are mutually exclusive because they come from a single ElseIf
            ' chain on one shared value.
            If AuditReportInfoSelection.InheritanceMode = 0 Then
                isinheritedMode = True
            ElseIf AuditReportInfoSelection.InheritanceMode = 1 Then
                ispropogateMode = True
            ElseIf AuditReportInfoSelection.InheritanceMode = 2 Then
                isExplicitMode = True
            End If
            Select Case InheritanceType
                Case SUCCESS
                    ' Advanced matching runs only when AdvancedPermissions has entries and the SID
                    ' plus SUCCESS key holds a non-empty string. ExplicitDenyPerm carries that
                    ' held string in every case, whatever the pass type.
                    If Not AdvancedPermissions.Count = 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & SUCCESS) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & SUCCESS, ExplicitDenyPerm)
                            If Not String.IsNullOrEmpty(ExplicitDenyPerm) Then
                                ' SearchForEqualityPermissions gets the whole AdvancedPermissions
                                ' collection, the SID and the held string. Whatever it leaves in
                                ' CurrentAdvancedPerms and DifferenceOfPerms is what the store
                                ' receives.
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, ExplicitDenyPerm, CurrentAdvancedPerms, DifferenceOfPerms)
                                If isinheritedMode = True Or ispropogateMode = True Then
                                    ' A row is stored when either the basic inherited list or the
                                    ' matched advanced list is non-empty. For example, with mode
                                    ' 0, an empty basic list and one advanced match, the row is
                                    ' stored here and the flag is set. With no match and an empty
                                    ' basic list, nothing is stored for this half.
                                    If PresentBaseInheritedPermissions.Count > 0 Or CurrentAdvancedPerms.Count > 0 Then
                                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, CurrentAdvancedPerms, _
                                                                DifferenceOfPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions,
                                                                strCurrentSID, SUCCESS_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        PrintedInheritedDeny = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Fallback for the inherited half. When the advanced branch was skipped
                    ' because AdvancedPermissions is empty, the key is absent or the held string
                    ' is empty, a non-empty basic inherited list is still stored. The match lists
                    ' it passes are then still empty.
                    If isinheritedMode = True Or ispropogateMode = True Then
                        If PresentBaseInheritedPermissions.Count > 0 Then
                            If PrintedInheritedDeny = False Then
                                If PrintedInheritedDeny = False Then
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, CurrentAdvancedPerms, _
                                                            DifferenceOfPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions,
                                                            strCurrentSID, SUCCESS_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                End If
                            End If
                        End If
                    End If
                    ' Cleared so the not-inherited half starts from empty match lists and an empty
                    ' held string, even if the key it looks up is absent.
                    CurrentAdvancedPerms.Clear()
                    DifferenceOfPerms.Clear()
                    ExplicitDenyPerm = String.Empty

                    ' Not-inherited half. It takes the same steps against the SID plus
                    ' "$SuccessNI", but only mode 0 or 2 lets it store, and its rows carry NO and
                    ' NOTINHERITED.
                    If Not AdvancedPermissions.Count = 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$SuccessNI") Then

                            HoldingAdvancePerms.TryGetValue(strCurrentSID & "$SuccessNI", ExplicitDenyPerm)
                            If Not String.IsNullOrEmpty(ExplicitDenyPerm) Then
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, ExplicitDenyPerm, CurrentAdvancedPerms, DifferenceOfPerms)
                                ' For example, with mode 1 and a not-inherited list {P1}, neither
                                ' this branch nor the fallback below stores anything, because both
                                ' require mode 0 or 2.
                                If isinheritedMode = True Or isExplicitMode = True Then
                                    If PresentBaseNotInheritedPermissions.Count > 0 Or CurrentAdvancedPerms.Count > 0 Then
                                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, CurrentAdvancedPerms, _
                                                               DifferenceOfPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions,
                                                               strCurrentSID, SUCCESS_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        PrintedNotInheritedDeny = True
                                    End If
                                End If
                            End If

                        End If
                    End If

                    ' Fallback for the not-inherited half. It stores a non-empty basic
                    ' not-inherited list when the advanced branch did not.
                    If isinheritedMode = True Or isExplicitMode = True Then
                        If PresentBaseNotInheritedPermissions.Count > 0 Then
                            If PrintedNotInheritedDeny = False Then
                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, CurrentAdvancedPerms, _
                                                            DifferenceOfPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions,
                                                            strCurrentSID, SUCCESS_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                            End If

                        End If
                    End If

                ' Failure case. It repeats the success logic with the FAILURE and "$FailureNI"
                ' keys, and its rows are tagged FAILURE_ONLY.
                Case FAILURE

                    If Not AdvancedPermissions.Count = 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & FAILURE) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & FAILURE, ExplicitDenyPerm)
                            If Not String.IsNullOrEmpty(ExplicitDenyPerm) Then
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, ExplicitDenyPerm, CurrentAdvancedPerms, DifferenceOfPerms)
                                If isinheritedMode = True Or ispropogateMode = True Then
                                    If PresentBaseInheritedPermissions.Count > 0 Or CurrentAdvancedPerms.Count > 0 Then
                                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, CurrentAdvancedPerms, _
                                                           DifferenceOfPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions,
                                                           strCurrentSID, FAILURE_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        PrintedInheritedDeny = True

                                    End If

                                End If
                            End If

                        End If
                    End If

                    ' Inherited fallback for failure, stored with FAILURE_ONLY, YES and "I".
                    If isinheritedMode = True Or ispropogateMode = True Then
                        If PresentBaseInheritedPermissions.Count > 0 Then
                            If PrintedInheritedDeny = False Then
                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, CurrentAdvancedPerms, _
                                                       DifferenceOfPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions,
                                                       strCurrentSID, FAILURE_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)

                            End If
                        End If
                    End If


                    CurrentAdvancedPerms.Clear()
                    DifferenceOfPerms.Clear()
                    ExplicitDenyPerm = String.Empty

                    ' Not-inherited failure half. It is keyed by "$FailureNI" and gated by mode 0
                    ' or 2.
                    If Not AdvancedPermissions.Count = 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$FailureNI") Then

                            HoldingAdvancePerms.TryGetValue(strCurrentSID & "$FailureNI", ExplicitDenyPerm)
                            If Not String.IsNullOrEmpty(ExplicitDenyPerm) Then
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, ExplicitDenyPerm, CurrentAdvancedPerms, DifferenceOfPerms)
                                If isinheritedMode = True Or isExplicitMode = True Then
                                    If PresentBaseNotInheritedPermissions.Count > 0 Or CurrentAdvancedPerms.Count > 0 Then
                                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, CurrentAdvancedPerms, _
                                                               DifferenceOfPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions,
                                                               strCurrentSID, FAILURE_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)

                                        PrintedNotInheritedDeny = True
                                    End If

                                End If
                            End If
                        End If
                    End If
                    If isinheritedMode = True Or isExplicitMode = True Then
                        If PresentBaseNotInheritedPermissions.Count > 0 Then
                            If PrintedNotInheritedDeny = False Then

                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, CurrentAdvancedPerms, _
                                                             DifferenceOfPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions,
                                                            strCurrentSID, FAILURE_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                            End If

                        End If
                    End If


                ' All case. It repeats the same two halves with the ALL and "$ALLNI" keys, and its
                ' rows are tagged ALL_ONLY.
                Case ALL

                    If Not AdvancedPermissions.Count = 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALL) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & ALL, ExplicitDenyPerm)
                            If Not String.IsNullOrEmpty(ExplicitDenyPerm) Then
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, ExplicitDenyPerm, CurrentAdvancedPerms, DifferenceOfPerms)
                                If isinheritedMode = True Or ispropogateMode = True Then
                                    If PresentBaseInheritedPermissions.Count > 0 Or CurrentAdvancedPerms.Count > 0 Then
                                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, CurrentAdvancedPerms, _
                                                           DifferenceOfPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions,
                                                           strCurrentSID, ALL_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        PrintedInheritedDeny = True

                                    End If
                                End If
                            End If

                        End If
                    End If

                    ' Inherited fallback for the all case. It fires only when the basic inherited
                    ' list is non-empty and no advanced row was stored.
                    If isinheritedMode = True Or ispropogateMode = True Then
                        If PresentBaseInheritedPermissions.Count > 0 Then
                            If PrintedInheritedDeny = False Then
                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, CurrentAdvancedPerms,
                                                             DifferenceOfPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions,
                                                             strCurrentSID, ALL_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                            End If
                        End If
                    End If


                    CurrentAdvancedPerms.Clear()
                    DifferenceOfPerms.Clear()
                    ExplicitDenyPerm = String.Empty

                    ' Not-inherited all half. It is keyed by "$ALLNI" and stores when the basic
                    ' not-inherited list or the matched advanced list is non-empty.
                    If Not AdvancedPermissions.Count = 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & "$ALLNI") Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & "$ALLNI", ExplicitDenyPerm)
                            If Not String.IsNullOrEmpty(ExplicitDenyPerm) Then
                                SearchForEqualityPermissions(AdvancedPermissions, strCurrentSID, ExplicitDenyPerm, CurrentAdvancedPerms, DifferenceOfPerms)
                                If isinheritedMode = True Or isExplicitMode = True Then
                                    If PresentBaseNotInheritedPermissions.Count > 0 Or CurrentAdvancedPerms.Count > 0 Then
                                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, CurrentAdvancedPerms, _
                                                                DifferenceOfPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions,
                                                                strCurrentSID, ALL_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                        PrintedNotInheritedDeny = True
                                    End If
                                End If
                            End If


                        End If
                    End If

                    ' Not-inherited fallback for the all case, stored with NO and NOTINHERITED.
                    If isinheritedMode = True Or isExplicitMode = True Then
                        If PresentBaseNotInheritedPermissions.Count > 0 Then
                            If PrintedNotInheritedDeny = False Then
                                StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, CurrentAdvancedPerms,
                                                             DifferenceOfPerms, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions,
                                                            strCurrentSID, ALL_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                            End If
                        End If
                    End If

            End Select
        Catch ex As Exception
            ' An exception in matching or storing is logged and swallowed. Rows already stored by
            ' this call remain.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAlItemsForAdvancedPermissions")
        End Try
    End Function

    ''' <summary>
    ''' Reads the allow and deny strings for one SID and passes them to
    ''' SearchForAuditAllAdvancedPermissions. Allow strings come from the SID plus ALLOW and
    ''' "$AllowNI" and go with SUCCESS. Deny strings come from the SID plus DENY and "$DenyNI" and
    ''' go with FAILURE. There is no all pass, and the return value is never assigned, so callers
    ''' get False.
    ''' </summary>
    Public Function SearchAuditEntriesForAllPrincipalPermissions(ByRef ExistingBasicPermDict As Dictionary(Of String, String), ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String), ByVal IsSuccess As Boolean, ByVal IsFailure As Boolean, ByVal SearchObjectSID As String, ByVal strUserName As String, ByVal strFolderpath As String, ByVal PrincipalobjectType As String, strFoldername As String, strShareFolderName As String, strServerName As String, ByVal ItemObjectType As String) As Boolean
        Dim allowAdvancePermsMergedList As New List(Of String)
        Dim allowLevelInheritedMergedDict As New List(Of String)
        Dim allowNILevelInheritedMergedDict As New List(Of String)
        Dim denyLevelPermsMergedList As New List(Of String)
        Dim denyNILevelPermsMergeList As New List(Of String)
        ' The four extra lists are never filled in this method, so the callee always receives them
        ' empty.
        Dim newExtraAllowList As New List(Of String)
        Dim newExtraNIAllowList As New List(Of String)
        Dim ExtraDenyList As New List(Of String)
        Dim ExtraNIDenyList As New List(Of String)
        Dim DenyExtraAllowedPermissions As String = String.Empty

        Try
            Dim existingBasicPermission As String = String.Empty
            existingBasicPermission = String.Empty

            If Not String.IsNullOrEmpty(SearchObjectSID) Then

                ' Success pass. Every entry of an accepted split list goes into the merged list
                ' without any BasicPermissions check.
                If IsSuccess Then
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & ALLOW) Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & ALLOW, existingBasicPermission)
                        If Not String.IsNullOrEmpty(existingBasicPermission) Then
                            Dim basicDictPerms As New List(Of String)
                            basicDictPerms = GetSeperatedBasicPermissions(existingBasicPermission)
                            ' For example, an accepted split list {P1, P2, P1} makes
                            ' allowLevelInheritedMergedDict {P1, P2}, whether or not
                            ' BasicPermissions contains either entry.
                            If IsBasicPermission(basicDictPerms) Then
                                For Each basicPerm As String In basicDictPerms
                                    If Not allowLevelInheritedMergedDict.Contains(basicPerm) Then
                                        allowLevelInheritedMergedDict.Add(basicPerm)
                                    End If
                                Next
                            End If
                        End If
                    End If
                    existingBasicPermission = String.Empty
                    allowNILevelInheritedMergedDict.Clear()
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$AllowNI") Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$AllowNI", existingBasicPermission)
                        If Not String.IsNullOrEmpty(existingBasicPermission) Then
                            Dim basicDictionaryNIPerms As New List(Of String)
                            basicDictionaryNIPerms = GetSeperatedBasicPermissions(existingBasicPermission)
                            If IsBasicPermission(basicDictionaryNIPerms) Then
                                For Each basicPerm As String In basicDictionaryNIPerms
                                    If Not allowNILevelInheritedMergedDict.Contains(basicPerm) Then
                                        allowNILevelInheritedMergedDict.Add(basicPerm)
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' Passed with SUCCESS even when both allow lists are empty, so advanced
                    ' entries for the SID can still be considered by the callee.
                    SearchForAuditAllAdvancedPermissions(allowLevelInheritedMergedDict, allowNILevelInheritedMergedDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, SUCCESS, strFoldername, strShareFolderName, strServerName, ItemObjectType, newExtraAllowList, newExtraNIAllowList)

                End If

                ' Failure pass. It fills the deny lists from the DENY and "$DenyNI" keys in the
                ' same way, deduplicating entries in first-seen order.
                If IsFailure Then
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & DENY) Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & DENY, existingBasicPermission)
                        If Not String.IsNullOrEmpty(existingBasicPermission) Then
                            Dim DenyInheritedPermissions As New List(Of String)
                            DenyInheritedPermissions = GetSeperatedBasicPermissions(existingBasicPermission)
                            If IsBasicPermission(DenyInheritedPermissions) Then
                                For Each DenyPermission As String In DenyInheritedPermissions
                                    If Not denyLevelPermsMergedList.Contains(DenyPermission) Then
                                        denyLevelPermsMergedList.Add(DenyPermission)
                                    End If
                                Next
                            End If
                        End If
                    End If
                    existingBasicPermission = String.Empty
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & "$DenyNI") Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & "$DenyNI", existingBasicPermission)
                        If Not String.IsNullOrEmpty(existingBasicPermission) Then
                            Dim DenyNIPermissions As New List(Of String)
                            DenyNIPermissions = GetSeperatedBasicPermissions(existingBasicPermission)
                            If IsBasicPermission(DenyNIPermissions) Then
                                For Each DenyPermission As String In DenyNIPermissions
                                    If Not denyNILevelPermsMergeList.Contains(DenyPermission) Then
                                        denyNILevelPermsMergeList.Add(DenyPermission)
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' Deny lists go with FAILURE, and the two empty extra deny lists go with them.
                    SearchForAuditAllAdvancedPermissions(denyLevelPermsMergedList, denyNILevelPermsMergeList, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, FAILURE, strFoldername, strShareFolderName, strServerName, ItemObjectType, ExtraDenyList, ExtraNIDenyList)
                End If
            Else
                ' An empty SID is logged as untranslatable instead of being searched, and neither
                ' pass runs.
                WriteToLog(Err.Number, "Unable to translate SID", "Built-in Reports", "SearchEntriesForPrincipalPermissions")
            End If
        Catch ex As Exception
            ' Other errors are logged and swallowed. A failure in the success pass also prevents
            ' the failure pass for this SID.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAuditEntriesForAllPrincipalPermissions")
        End Try

    End Function


#End Region
End Class
