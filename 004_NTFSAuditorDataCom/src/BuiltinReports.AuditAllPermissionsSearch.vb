' Builds the audit-all report rows for one security principal on one item. It does this by
' combining basic and advanced audit permissions held in dictionaries keyed by SID.
' SearchAllItemsForAuditAllPrincipalPermissions reads the basic entries for the requested success,
' failure and all kinds, splits them into de-duplicated inherited and not-inherited lists, and
' passes each pair to SearchAllItemsForAuditAllAdvancedPermissions. That method, like
' SearchForAuditAllAdvancedPermissions (which handles only success and failure), looks up the
' matching advanced entries, expands them through SearchForAllEqualityPermissions, and sends basic
' and advanced lists together to StoreSearchCompactedPermissions. The shared
' AuditReportInfoSelection.InheritanceMode decides which inherited and not-inherited passes may
' store; every dictionary key is the SID, then the kind constant, then NOTINHERITED for
' not-inherited entries.
Partial Public Class BuiltinReports

    ''' <summary>
    ''' Stores the advanced audit rows of one SID for one audit kind, SUCCESS or FAILURE; any other
    ''' InheritanceType matches no case and nothing is stored. For the kind it runs an inherited
    ''' pass, then a not-inherited pass, and each pass calls StoreSearchCompactedPermissions at most
    ''' once. The base lists are only read here, and the two Extra lists are forwarded unchanged to
    ''' every store.
    ''' </summary>
    Public Function SearchForAuditAllAdvancedPermissions(ByVal PresentBaseInheritedPermissions As List(Of String), ByVal PresentBaseNotInheritedPermissions As List(Of String), ByRef HoldingAdvancePerms As Dictionary(Of String, String), ByVal Username As String, ByVal strFolderPath As String, ByVal strCurrentSID As String, ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ItemObejectType As String, ByVal PresentBaseInheritedExtraPermisions As List(Of String), ByVal PresentBaseNotInheritedExtraPermisions As List(Of String)) As Boolean
        ' These two lists receive whatever SearchForAllEqualityPermissions adds for the advanced
        ' entry being processed. They are shared by both passes and cleared between them.
        Dim thisFilepresentSuccess As New List(Of String)
        Dim thisFilepresentSuccessNotInherited As New List(Of String)
        Dim PresentHoldingAdvancedPermission As String = String.Empty
        ' SetOneTime and SetOneTimeNI record that the inherited or the not-inherited pass has
        ' already stored a row, so the fallback store after each pass does not write a second one.
        Dim SetOneTime As Boolean = False
        Dim SetOneTimeNI As Boolean = False
        ' Despite their names, SetOneTimeConstant, SetOneTimeNIConstant and SetOneTimeALL are mode
        ' flags: they are set once from InheritanceMode below, never change afterwards, and decide
        ' which passes may store at all.
        Dim SetOneTimeConstant As Boolean = False
        Dim SetOneTimeNIConstant As Boolean = False
        Dim SetOneTimeALL As Boolean = False
        Try
            ' Mode 0 enables both passes, 1 enables only the inherited pass and 2 only the
            ' not-inherited pass. Any other value leaves all three flags False, so the lookups
            ' still run but nothing is stored. Example: with mode 2 and SUCCESS, only the stores
            ' after the SID & SUCCESS & NOTINHERITED lookup can fire.
            If AuditReportInfoSelection.InheritanceMode = 0 Then
                SetOneTimeALL = True
            ElseIf AuditReportInfoSelection.InheritanceMode = 1 Then
                SetOneTimeConstant = True
            ElseIf AuditReportInfoSelection.InheritanceMode = 2 Then
                SetOneTimeNIConstant = True
            End If
            ' InheritanceType is compared with the class constants, so callers must pass those
            ' exact values.
            Select Case InheritanceType
                Case BuiltinReports.SUCCESS
                    ' Inherited advanced entries are keyed by the SID followed directly by the
                    ' kind constant, with no suffix.
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.SUCCESS) = True Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.SUCCESS, PresentHoldingAdvancedPermission)
                        ' An empty or Nothing entry counts as absent: the advanced expansion is
                        ' skipped, and only the fallback store below can write a row for this
                        ' pass.
                        If String.IsNullOrEmpty(PresentHoldingAdvancedPermission) = False Then

                            ' Expands the stored advanced permission string for this SID against
                            ' the AdvancedPermissions collection. What it adds to the first list,
                            ' together with the base inherited list, decides whether a row is
                            ' stored.
                            SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, PresentHoldingAdvancedPermission, thisFilepresentSuccess, thisFilepresentSuccessNotInherited)
                            If SetOneTimeConstant = True Or SetOneTimeALL = True Then
                                ' A row is written when either basic inherited permissions or
                                ' matched advanced ones exist; if both lists are empty, this
                                ' branch stores nothing.
                                If PresentBaseInheritedPermissions.Count > 0 OrElse thisFilepresentSuccess.Count > 0 Then
                                    ' The kind is passed as SUCCESS_ONLY with the inherited marker
                                    ' YES and the code "I"; the not-inherited pass uses NO and
                                    ' NOTINHERITED in those positions.
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, thisFilepresentSuccess, thisFilepresentSuccessNotInherited, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, BuiltinReports.YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                    SetOneTime = True
                                End If
                            End If
                        End If
                    End If
                    ' Fallback for the inherited pass. When the advanced entry exists, a non-empty
                    ' base list already triggers the store above, so this fires only when the
                    ' advanced key is missing or its value is empty. Example: two basic inherited
                    ' items and no SID & SUCCESS key give exactly one store here, with empty
                    ' advanced lists.
                    If SetOneTimeConstant = True Or SetOneTimeALL = True Then
                        ' VB evaluates comparison operators left to right, so this reads as (Count
                        ' > 0) = True.
                        If PresentBaseInheritedPermissions.Count > 0 = True AndAlso SetOneTime = False Then
                            StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, thisFilepresentSuccess, thisFilepresentSuccessNotInherited, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, BuiltinReports.YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                        End If
                    End If
                    ' Clearing the lists and the held string keeps inherited matches out of the
                    ' not-inherited pass. Without it, a missing NOTINHERITED key would let the
                    ' fallback store carry the inherited advanced results.
                    thisFilepresentSuccess.Clear()
                    thisFilepresentSuccessNotInherited.Clear()
                    PresentHoldingAdvancedPermission = String.Empty
                    ' The not-inherited entry uses the same key with NOTINHERITED appended: the
                    ' SID, then SUCCESS, then NOTINHERITED.
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.SUCCESS & NOTINHERITED) = True Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.SUCCESS & NOTINHERITED, PresentHoldingAdvancedPermission)
                        If String.IsNullOrEmpty(PresentHoldingAdvancedPermission) = False Then

                            ' The matched advanced permissions again go into
                            ' thisFilepresentSuccess, which the condition below tests together
                            ' with the base not-inherited list.
                            SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, PresentHoldingAdvancedPermission, thisFilepresentSuccess, thisFilepresentSuccessNotInherited)

                            ' Only modes 0 and 2 may store not-inherited rows.
                            If SetOneTimeNIConstant = True Or SetOneTimeALL = True Then
                                If PresentBaseNotInheritedPermissions.Count > 0 OrElse thisFilepresentSuccess.Count > 0 Then

                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, thisFilepresentSuccess, thisFilepresentSuccessNotInherited, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, BuiltinReports.NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)

                                    SetOneTimeNI = True
                                End If
                            End If
                        End If
                    End If
                    ' Fallback for the not-inherited pass, mirroring the inherited one: it fires
                    ' only when the base not-inherited list has items and no row was stored just
                    ' above.
                    If SetOneTimeNIConstant = True Or SetOneTimeALL = True Then
                        If PresentBaseNotInheritedPermissions.Count > 0 AndAlso SetOneTimeNI = False Then

                            StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, thisFilepresentSuccess, thisFilepresentSuccessNotInherited, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, BuiltinReports.NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                        End If
                    End If
                ' Same two passes as the success case, with FAILURE keys and the FAILURE_ONLY
                ' kind. Only one case runs per call, so the success-named lists start empty here
                ' and hold only failure matches.
                Case BuiltinReports.FAILURE
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.FAILURE) = True Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.FAILURE, PresentHoldingAdvancedPermission)
                        If String.IsNullOrEmpty(PresentHoldingAdvancedPermission) = False Then
                            SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, PresentHoldingAdvancedPermission, thisFilepresentSuccess, thisFilepresentSuccessNotInherited)
                            If SetOneTimeConstant = True Or SetOneTimeALL = True Then
                                If PresentBaseInheritedPermissions.Count > 0 OrElse thisFilepresentSuccess.Count > 0 Then

                                    ' Same store shape as the success inherited row, differing
                                    ' only in the kind argument.
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, thisFilepresentSuccess, thisFilepresentSuccessNotInherited, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, BuiltinReports.YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                    SetOneTime = True
                                End If
                            End If
                        End If
                    End If
                    ' Inherited fallback for failures; as before, it fires only when no SID &
                    ' FAILURE advanced value was available and the basic inherited list is
                    ' non-empty.
                    If SetOneTimeConstant = True Or SetOneTimeALL = True Then
                        If PresentBaseInheritedPermissions.Count > 0 AndAlso SetOneTime = False Then

                            StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, thisFilepresentSuccess, thisFilepresentSuccessNotInherited, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, BuiltinReports.YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                        End If
                    End If
                    ' Reset between passes, for the same reason as in the success case.
                    thisFilepresentSuccess.Clear()
                    thisFilepresentSuccessNotInherited.Clear()
                    PresentHoldingAdvancedPermission = String.Empty
                    ' The not-inherited failure key is the SID, then FAILURE, then NOTINHERITED.
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.FAILURE & NOTINHERITED) = True Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.FAILURE & NOTINHERITED, PresentHoldingAdvancedPermission)
                        If String.IsNullOrEmpty(PresentHoldingAdvancedPermission) = False Then
                            SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, PresentHoldingAdvancedPermission, thisFilepresentSuccess, thisFilepresentSuccessNotInherited)
                            If SetOneTimeNIConstant = True Or SetOneTimeALL = True Then
                                If PresentBaseNotInheritedPermissions.Count > 0 OrElse thisFilepresentSuccess.Count > 0 Then
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, thisFilepresentSuccess, thisFilepresentSuccessNotInherited, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, BuiltinReports.NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                    SetOneTimeNI = True
                                End If
                            End If
                        End If
                    End If
                    ' Not-inherited fallback for failures, allowed only in modes 0 and 2.
                    If SetOneTimeNIConstant = True Or SetOneTimeALL = True Then
                        If PresentBaseNotInheritedPermissions.Count > 0 = True AndAlso SetOneTimeNI = False Then
                            StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, thisFilepresentSuccess, thisFilepresentSuccessNotInherited, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, BuiltinReports.NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                        End If
                    End If
            End Select

        Catch ex As Exception
            ' The VB Err object reflects the caught exception. Logging ends the call without
            ' rethrowing, so any passes not yet reached are skipped, while rows already stored
            ' stay stored.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAuditallAdvancedPermissions")
        End Try
    End Function

    ''' <summary>
    ''' Entry point for one SID on one item. For each requested kind it gathers the basic audit
    ''' permissions from ExistingBasicPermDict into inherited and not-inherited lists, then passes
    ''' them with ExistingAdvancedPermsDict to SearchAllItemsForAuditAllAdvancedPermissions. The
    ''' three flags are independent, so one call can produce rows for success, failure and all, in
    ''' that order.
    ''' </summary>
    Public Function SearchAllItemsForAuditAllPrincipalPermissions(ByRef ExistingBasicPermDict As Dictionary(Of String, String), ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String), ByVal IsSuccess As Boolean, ByVal IsFailure As Boolean, ByVal SearchObjectSID As String, ByVal strUserName As String, ByVal strFolderpath As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal objectType As String, ByVal IsAll As Boolean) As Boolean
        Dim ExistingPermission As String = String.Empty
        ' BasicPermissionsList holds the split form of whichever dictionary value is being read;
        ' it is replaced on every lookup.
        Dim BasicPermissionsList As New List(Of String)
        Dim ThisFilepresentSuccess As New List(Of String)
        Dim ThisFilepresentSuccessNotInherited As New List(Of String)
        ' None of the four Extra lists is filled in this method, so each reaches the advanced
        ' search empty.
        Dim ThisFilepresentSuccessExtra As New List(Of String)
        Dim ThisFilepresentSuccessNotInheritedExtra As New List(Of String)
        ' The failure pair is also reused for the ALL kind after being cleared.
        Dim ThisFilepresentFailure As New List(Of String)
        Dim ThisFilepresentFailureNotInherited As New List(Of String)
        Dim ThisFilepresentFailureExtra As New List(Of String)
        Dim ThisFilepresentFailureNotInheritedExtra As New List(Of String)
        Try
            ExistingPermission = String.Empty
            ' Without a SID no key can be formed, so an empty or Nothing SID makes the whole
            ' method do nothing.
            If String.IsNullOrEmpty(SearchObjectSID) = False Then
                If IsSuccess = True Then
                    ' Basic entries use the same key scheme as the advanced dictionary: the SID
                    ' followed by the kind and, for not-inherited entries, NOTINHERITED.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & BuiltinReports.SUCCESS) = True Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & BuiltinReports.SUCCESS, ExistingPermission)
                        If String.IsNullOrEmpty(ExistingPermission) = False Then
                            BasicPermissionsList = New List(Of String)
                            ' The stored string is split into individual permissions.
                            ' IsBasicPermission then accepts or rejects the whole split list, so a
                            ' rejected list adds nothing rather than a partial set.
                            BasicPermissionsList = GetSeperatedBasicPermissions(ExistingPermission)
                            If IsBasicPermission(BasicPermissionsList) = True Then
                                For Each sItem In BasicPermissionsList
                                    ' The Contains check keeps each permission once, even if the
                                    ' stored string repeats it, and order follows first
                                    ' occurrence. Example: a split of A, B, A yields A, B.
                                    If Not ThisFilepresentSuccess.Contains(sItem) Then
                                        ThisFilepresentSuccess.Add(sItem)
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' Reset so that a value read for the inherited key is not reused when the
                    ' not-inherited key turns out to be empty.
                    ExistingPermission = String.Empty
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & BuiltinReports.SUCCESS & NOTINHERITED) = True Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & BuiltinReports.SUCCESS & NOTINHERITED, ExistingPermission)
                        If String.IsNullOrEmpty(ExistingPermission) = False Then
                            BasicPermissionsList = New List(Of String)
                            BasicPermissionsList = GetSeperatedBasicPermissions(ExistingPermission)
                            If IsBasicPermission(BasicPermissionsList) = True Then
                                For Each sItem In BasicPermissionsList
                                    If Not ThisFilepresentSuccessNotInherited.Contains(sItem) Then
                                        ThisFilepresentSuccessNotInherited.Add(sItem)
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' Called even when both lists are empty, so the advanced dictionary alone can
                    ' still produce success rows; the advanced search decides whether anything is
                    ' stored.
                    SearchAllItemsForAuditAllAdvancedPermissions(ThisFilepresentSuccess, ThisFilepresentSuccessNotInherited, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, BuiltinReports.SUCCESS, strShareName, strShareFolderName, strServerName, objectType, ThisFilepresentSuccessExtra, ThisFilepresentSuccessNotInheritedExtra)
                End If
                If IsFailure = True Then
                    ' Clearing keeps the failure lists limited to this kind, because the same pair
                    ' is refilled for ALL below.
                    ThisFilepresentFailure.Clear()
                    ThisFilepresentFailureNotInherited.Clear()
                    ' The failure keys mirror the success ones: the SID followed by FAILURE, and
                    ' the same with NOTINHERITED appended.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & BuiltinReports.FAILURE) = True Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & BuiltinReports.FAILURE, ExistingPermission)
                        BasicPermissionsList = New List(Of String)
                        BasicPermissionsList = GetSeperatedBasicPermissions(ExistingPermission)
                        If IsBasicPermission(BasicPermissionsList) = True Then
                            For Each sItem In BasicPermissionsList
                                If Not ThisFilepresentFailure.Contains(sItem) Then
                                    ThisFilepresentFailure.Add(sItem)
                                End If
                            Next
                        End If
                    End If
                    ' Reset before the not-inherited lookup, as in the success block.
                    ExistingPermission = String.Empty
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & BuiltinReports.FAILURE & NOTINHERITED) = True Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & BuiltinReports.FAILURE & NOTINHERITED, ExistingPermission)
                        If String.IsNullOrEmpty(ExistingPermission) = False Then
                            BasicPermissionsList = New List(Of String)
                            BasicPermissionsList = GetSeperatedBasicPermissions(ExistingPermission)
                            If IsBasicPermission(BasicPermissionsList) = True Then
                                For Each sItem In BasicPermissionsList
                                    If Not ThisFilepresentFailureNotInherited.Contains(sItem) Then
                                        ThisFilepresentFailureNotInherited.Add(sItem)
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' Passing FAILURE makes the advanced search read the failure keys and store
                    ' FAILURE_ONLY rows.
                    SearchAllItemsForAuditAllAdvancedPermissions(ThisFilepresentFailure, ThisFilepresentFailureNotInherited, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, BuiltinReports.FAILURE, strShareName, strShareFolderName, strServerName, objectType, ThisFilepresentFailureExtra, ThisFilepresentFailureNotInheritedExtra)
                End If
                ' The ALL kind reuses the failure lists and the failure Extra lists. The clears
                ' below drop any failure results first, so when IsFailure and IsAll are both set,
                ' each advanced call sees only its own kind's basic permissions.
                If IsAll = True Then
                    ThisFilepresentFailure.Clear()
                    ThisFilepresentFailureNotInherited.Clear()
                    ' ALL keys are the SID followed by ALL, and below, the SID followed by ALL and
                    ' NOTINHERITED.
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & BuiltinReports.ALL) = True Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & BuiltinReports.ALL, ExistingPermission)
                        BasicPermissionsList = New List(Of String)
                        BasicPermissionsList = GetSeperatedBasicPermissions(ExistingPermission)
                        If IsBasicPermission(BasicPermissionsList) = True Then
                            For Each sItem In BasicPermissionsList
                                If Not ThisFilepresentFailure.Contains(sItem) Then
                                    ThisFilepresentFailure.Add(sItem)
                                End If
                            Next
                        End If
                    End If
                    ' Reset so an ALL inherited value cannot carry over into the not-inherited
                    ' lookup.
                    ExistingPermission = String.Empty
                    If ExistingBasicPermDict.ContainsKey(SearchObjectSID & BuiltinReports.ALL & NOTINHERITED) = True Then
                        ExistingBasicPermDict.TryGetValue(SearchObjectSID & BuiltinReports.ALL & NOTINHERITED, ExistingPermission)
                        If String.IsNullOrEmpty(ExistingPermission) = False Then
                            BasicPermissionsList = New List(Of String)
                            BasicPermissionsList = GetSeperatedBasicPermissions(ExistingPermission)
                            If IsBasicPermission(BasicPermissionsList) = True Then
                                For Each sItem In BasicPermissionsList
                                    If Not ThisFilepresentFailureNotInherited.Contains(sItem) Then
                                        ThisFilepresentFailureNotInherited.Add(sItem)
                                    End If
                                Next
                            End If
                        End If
                    End If
                    ' Only SearchAllItemsForAuditAllAdvancedPermissions has a case for ALL; it
                    ' stores these rows with the ALL_ONLY kind.
                    SearchAllItemsForAuditAllAdvancedPermissions(ThisFilepresentFailure, ThisFilepresentFailureNotInherited, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, BuiltinReports.ALL, strShareName, strShareFolderName, strServerName, objectType, ThisFilepresentFailureExtra, ThisFilepresentFailureNotInheritedExtra)
                End If
            End If
        Catch ex As Exception
            ' The exception is logged and swallowed, so if a kind fails, the kinds after it in
            ' this call are not processed.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAllItemsForPrincipalPermissions")
        End Try
    End Function

    ''' <summary>
    ''' Follows the same flow as SearchForAuditAllAdvancedPermissions, plus a third case for ALL
    ''' that stores ALL_ONLY rows. SearchAllItemsForAuditAllPrincipalPermissions calls it once per
    ''' requested kind. The base lists are only read, and the Extra lists go unchanged to every
    ''' store.
    ''' </summary>
    Public Function SearchAllItemsForAuditAllAdvancedPermissions(ByVal PresentBaseInheritedPermissions As List(Of String), ByVal PresentBaseNotInheritedPermissions As List(Of String), ByRef HoldingAdvancePerms As Dictionary(Of String, String), ByVal Username As String, ByVal strFolderPath As String, ByVal strCurrentSID As String, ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ObjectType As String, ByVal PresentBaseInheritedExtraPermisions As List(Of String), ByVal PresentBaseNotInheritedExtraPermisions As List(Of String)) As Boolean

        ' Collect the advanced matches for the current pass; they are cleared between the
        ' inherited and not-inherited passes of the selected kind.
        Dim thisFilepresentSuccess As New List(Of String)
        Dim thisFilepresentSuccessNotInherited As New List(Of String)
        Dim PresentHoldingAdvancedPermission As String = String.Empty
        ' SetOneTime and SetOneTimeNI keep each pass from storing twice. The three flags after
        ' them only record which inheritance mode is active.
        Dim SetOneTime As Boolean = False
        Dim SetOneTimeNI As Boolean = False
        Dim SetOneTimeConstant As Boolean = False
        Dim SetOneTimeNIConstant As Boolean = False
        Dim SetOneTimeALL As Boolean = False
        Try

            ' The mapping is the same as in the success and failure search: 0 for both passes, 1
            ' for inherited only, 2 for not-inherited only, and any other value for no stores.
            If AuditReportInfoSelection.InheritanceMode = 0 Then
                SetOneTimeALL = True
            ElseIf AuditReportInfoSelection.InheritanceMode = 1 Then
                SetOneTimeConstant = True
            ElseIf AuditReportInfoSelection.InheritanceMode = 2 Then
                SetOneTimeNIConstant = True
            End If

            ' Exactly one of the SUCCESS, FAILURE and ALL branches runs; an unrecognised kind
            ' stores nothing.
            Select Case InheritanceType
                Case BuiltinReports.SUCCESS
                    ' The inherited success entry is keyed by the SID followed directly by
                    ' SUCCESS.
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.SUCCESS) = True Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.SUCCESS, PresentHoldingAdvancedPermission)
                        If String.IsNullOrEmpty(PresentHoldingAdvancedPermission) = False Then
                            ' Expands the held advanced string for this SID; the resulting count
                            ' in thisFilepresentSuccess feeds the store condition below.
                            SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, PresentHoldingAdvancedPermission, thisFilepresentSuccess, thisFilepresentSuccessNotInherited)
                            If SetOneTimeConstant = True Or SetOneTimeALL = True Then
                                ' Storing needs either basic inherited items or advanced matches;
                                ' with both empty this branch writes nothing.
                                If PresentBaseInheritedPermissions.Count > 0 OrElse thisFilepresentSuccess.Count > 0 Then
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, thisFilepresentSuccess, thisFilepresentSuccessNotInherited, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, BuiltinReports.YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                    SetOneTime = True
                                End If
                            End If
                        End If
                    End If
                    ' Inherited fallback: it can fire only when the advanced value was missing or
                    ' empty, because otherwise a non-empty base list would already have stored
                    ' above. Example: mode 1, one basic inherited item and no SID & SUCCESS key
                    ' give one SUCCESS_ONLY row from here.
                    If SetOneTimeConstant = True Or SetOneTimeALL = True Then
                        If PresentBaseInheritedPermissions.Count > 0 AndAlso SetOneTime = False Then
                            StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, thisFilepresentSuccess, thisFilepresentSuccessNotInherited, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, BuiltinReports.YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)

                        End If
                    End If
                    ' Without this reset, the inherited matches would be stored again by the
                    ' not-inherited fallback when the NOTINHERITED key is absent.
                    thisFilepresentSuccess.Clear()
                    thisFilepresentSuccessNotInherited.Clear()
                    PresentHoldingAdvancedPermission = String.Empty
                    ' The not-inherited success key is the SID, then SUCCESS, then NOTINHERITED.
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.SUCCESS & NOTINHERITED) = True Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.SUCCESS & NOTINHERITED, PresentHoldingAdvancedPermission)
                        If String.IsNullOrEmpty(PresentHoldingAdvancedPermission) = False Then
                            SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, PresentHoldingAdvancedPermission, thisFilepresentSuccess, thisFilepresentSuccessNotInherited)
                            ' Not-inherited rows are stored only in modes 0 and 2.
                            If SetOneTimeNIConstant = True Or SetOneTimeALL = True Then
                                If PresentBaseNotInheritedPermissions.Count > 0 OrElse thisFilepresentSuccess.Count > 0 Then

                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, thisFilepresentSuccess, thisFilepresentSuccessNotInherited, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, BuiltinReports.NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)

                                    SetOneTimeNI = True
                                End If
                            End If
                        End If
                    End If
                    ' Not-inherited fallback, firing only for a non-empty base not-inherited list
                    ' when nothing was stored just above.
                    If SetOneTimeNIConstant = True Or SetOneTimeALL = True Then
                        If PresentBaseNotInheritedPermissions.Count > 0 AndAlso SetOneTimeNI = False Then
                            StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, thisFilepresentSuccess, thisFilepresentSuccessNotInherited, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.SUCCESS_ONLY, BuiltinReports.NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                        End If
                    End If
                ' Failure uses the same two-pass structure with FAILURE keys and the FAILURE_ONLY
                ' kind; the success-named lists start empty because only this case runs.
                Case BuiltinReports.FAILURE
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.FAILURE) = True Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.FAILURE, PresentHoldingAdvancedPermission)
                        If String.IsNullOrEmpty(PresentHoldingAdvancedPermission) = False Then
                            SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, PresentHoldingAdvancedPermission, thisFilepresentSuccess, thisFilepresentSuccessNotInherited)
                            If SetOneTimeConstant = True Or SetOneTimeALL = True Then
                                If PresentBaseInheritedPermissions.Count > 0 OrElse thisFilepresentSuccess.Count > 0 Then
                                    ' The inherited failure row takes YES and "I"; the
                                    ' not-inherited one further down takes NO and NOTINHERITED.
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, thisFilepresentSuccess, thisFilepresentSuccessNotInherited, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, BuiltinReports.YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)

                                    SetOneTime = True
                                End If
                            End If
                        End If
                    End If
                    ' Inherited failure fallback, limited to modes 0 and 1.
                    If SetOneTimeConstant = True Or SetOneTimeALL = True Then
                        If PresentBaseInheritedPermissions.Count > 0 AndAlso SetOneTime = False Then
                            StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, thisFilepresentSuccess, thisFilepresentSuccessNotInherited, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, BuiltinReports.YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)

                        End If
                    End If
                    ' Reset between the failure passes.
                    thisFilepresentSuccess.Clear()
                    thisFilepresentSuccessNotInherited.Clear()
                    PresentHoldingAdvancedPermission = String.Empty
                    ' The not-inherited failure key is the SID, then FAILURE, then NOTINHERITED.
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.FAILURE & NOTINHERITED) = True Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.FAILURE & NOTINHERITED, PresentHoldingAdvancedPermission)
                        If String.IsNullOrEmpty(PresentHoldingAdvancedPermission) = False Then
                            SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, PresentHoldingAdvancedPermission, thisFilepresentSuccess, thisFilepresentSuccessNotInherited)
                            If SetOneTimeNIConstant = True Or SetOneTimeALL = True Then
                                If PresentBaseNotInheritedPermissions.Count > 0 OrElse thisFilepresentSuccess.Count > 0 Then
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, thisFilepresentSuccess, thisFilepresentSuccessNotInherited, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, BuiltinReports.NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                    SetOneTimeNI = True
                                End If
                            End If
                        End If
                    End If
                    ' Not-inherited failure fallback, limited to modes 0 and 2.
                    If SetOneTimeNIConstant = True Or SetOneTimeALL = True Then
                        If PresentBaseNotInheritedPermissions.Count > 0 AndAlso SetOneTimeNI = False Then
                            StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, thisFilepresentSuccess, thisFilepresentSuccessNotInherited, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.FAILURE_ONLY, BuiltinReports.NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                        End If
                    End If
                ' The ALL kind has keys of the SID followed by ALL, with and without NOTINHERITED,
                ' and stores rows with the ALL_ONLY kind. In other respects it follows the success
                ' and failure passes.
                Case BuiltinReports.ALL
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.ALL) = True Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.ALL, PresentHoldingAdvancedPermission)
                        If String.IsNullOrEmpty(PresentHoldingAdvancedPermission) = False Then
                            SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, PresentHoldingAdvancedPermission, thisFilepresentSuccess, thisFilepresentSuccessNotInherited)
                            If SetOneTimeConstant = True Or SetOneTimeALL = True Then
                                If PresentBaseInheritedPermissions.Count > 0 OrElse thisFilepresentSuccess.Count > 0 Then
                                    ' Inherited ALL row with YES and "I"; it suppresses the
                                    ' fallback below by setting SetOneTime.
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, thisFilepresentSuccess, thisFilepresentSuccessNotInherited, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.ALL_ONLY, BuiltinReports.YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                    SetOneTime = True
                                End If
                            End If
                        End If
                    End If
                    ' Inherited ALL fallback, firing only for a non-empty base list when the
                    ' advanced ALL value was missing or empty.
                    If SetOneTimeConstant = True Or SetOneTimeALL = True Then
                        If PresentBaseInheritedPermissions.Count > 0 AndAlso SetOneTime = False Then
                            StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, thisFilepresentSuccess, thisFilepresentSuccessNotInherited, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.ALL_ONLY, BuiltinReports.YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                        End If
                    End If
                    ' Reset so that the not-inherited ALL pass starts from empty lists.
                    thisFilepresentSuccess.Clear()
                    thisFilepresentSuccessNotInherited.Clear()
                    PresentHoldingAdvancedPermission = String.Empty
                    ' The not-inherited ALL key is the SID, then ALL, then NOTINHERITED.
                    If HoldingAdvancePerms.ContainsKey(strCurrentSID & BuiltinReports.ALL & NOTINHERITED) = True Then
                        HoldingAdvancePerms.TryGetValue(strCurrentSID & BuiltinReports.ALL & NOTINHERITED, PresentHoldingAdvancedPermission)
                        If String.IsNullOrEmpty(PresentHoldingAdvancedPermission) = False Then
                            SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, PresentHoldingAdvancedPermission, thisFilepresentSuccess, thisFilepresentSuccessNotInherited)
                            If SetOneTimeNIConstant = True Or SetOneTimeALL = True Then
                                If PresentBaseNotInheritedPermissions.Count > 0 OrElse thisFilepresentSuccess.Count > 0 Then
                                    ' Not-inherited ALL row with NO and NOTINHERITED; setting
                                    ' SetOneTimeNI suppresses the fallback that follows.
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, thisFilepresentSuccess, thisFilepresentSuccessNotInherited, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.ALL_ONLY, BuiltinReports.NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                                    SetOneTimeNI = True
                                End If
                            End If
                        End If
                    End If
                    ' Not-inherited ALL fallback, allowed only in modes 0 and 2.
                    If SetOneTimeNIConstant = True Or SetOneTimeALL = True Then
                        If PresentBaseNotInheritedPermissions.Count > 0 AndAlso SetOneTimeNI = False Then
                            StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, thisFilepresentSuccess, thisFilepresentSuccessNotInherited, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, BuiltinReports.ALL_ONLY, BuiltinReports.NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, True)
                        End If
                    End If

            End Select

        Catch ex As Exception
            ' The exception is logged through the VB Err object and not rethrown, so rows stored
            ' before the failure remain.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAlItemsForAlAdvancedPermissions")
        End Try
    End Function
End Class
