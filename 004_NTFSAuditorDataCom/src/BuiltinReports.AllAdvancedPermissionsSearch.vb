' Turns per-account permission data into stored report rows, and checks file and folder audit
' settings through a parallel dataflow pipeline. The two search functions take the basic inherited
' and not-inherited permission lists for one SID. They look up advanced permission strings in
' HoldingAdvancePerms under keys built from the SID plus the ALLOW or DENY constant, with
' NOTINHERITED appended for explicit entries. They then call StoreSearchCompactedPermissions for
' each combination that the class-level InheritanceMode, ExcInherited and ExcExplicit settings let
' through. The audit path needs LinkToPowerSearchFileAuditDetails to run first; each DmDetails
' posted to the buffer then flows to TraverseFileAuditDetailsForPowerSearch and on to
' GetFileListedAuditPermission, which writes rows to MainTable using the shared strShareUNCPath.
Imports System.IO
Imports System.Threading
Imports System.DirectoryServices
Imports System.DirectoryServices.AccountManagement
Imports Pelvera.Common.Logger
Imports Pelvera.Common.SQLLite
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports Pelvera.Common.Win32ApiAccess
Imports System.Threading.Tasks.Dataflow



Partial Public Class BuiltinReports

    'Builders Start
#Region "Globals And Builders"

    'Data Flow Blocks
    Dim buffer_PowerFileAudit As BufferBlock(Of DmDetails)
    ''' <summary>
    ''' Pipeline pair built by LinkToPowerSearchFileAuditDetails: items posted to
    ''' buffer_PowerFileAudit are passed on to action_PowerFileAudit. Both stay Nothing until that
    ''' method runs, so posting before it raises a NullReferenceException in the caller. Each later
    ''' call replaces both blocks with new ones.
    ''' </summary>
    Dim action_PowerFileAudit As ActionBlock(Of DmDetails)



#End Region


    ''' <summary>
    ''' Writes report rows for one SID and one InheritanceType; ALLOW_ONLY and DENY_ONLY are
    ''' handled, and any other value writes nothing. Each type runs two passes, inherited then not
    ''' inherited. When IsBasic is False and a non-empty advanced string is held for the pass's key,
    ''' SearchForAllEqualityPermissions gets it together with the two search lists and a row may be
    ''' stored; otherwise the basic lists alone can still produce a row. Inherited passes store rows
    ''' flagged YES with "I", and not-inherited passes store rows flagged NO with NOTINHERITED.
    ''' </summary>
    Public Function SearchForAllAdvancedPermissions1(ByVal PresentBaseInheritedPermissions As List(Of String), ByVal PresentBaseNotInheritedPermissions As List(Of String), _
                                                     ByRef HoldingAdvancePerms As Dictionary(Of String, String), ByVal strUsername As String, ByVal strFolderPath As String, ByVal strCurrentSID As String, _
                                                     ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, _
                                                     ByVal ItemObejectType As String, ByVal PresentBaseInheritedExtraPermisions As List(Of String), _
                                                     ByVal PresentBaseNotInheritedExtraPermisions As List(Of String), ByVal IsBasic As Boolean) As Boolean

        ' Search lists are reused by both passes of a case and are cleared between them, so
        ' results from the inherited key cannot reach the not-inherited row.
        Dim SerachListAdvancedBaseInheritedPerm As New List(Of String)
        Dim SerachListAdvancedBaseNotInheritedPerm As New List(Of String)
        Dim strAdvancedPermissions As String = String.Empty
        ' Set once the advanced branch of a pass has stored its row, so the basic-only fallback
        ' for that pass does not store a second one. The DENY_ONLY case uses the same two flags
        ' despite their names.
        Dim AllowAdvanceDone As Boolean = False
        Dim AllowNIAdvanceDone As Boolean = False
        Dim ShowAllow As Boolean = False
        Dim ShowAllowNI As Boolean = False
        Dim ShowAllowSubFolder As Boolean = False

        Try

            ' InheritanceMode decides which passes may write: 0 allows both, 1 only inherited
            ' passes, and 2 only not-inherited passes. Mode 3 sets no flag, so it writes both
            ' passes only when ExcInherited and ExcExplicit are both True. Any other mode writes
            ' nothing.
            If (InheritanceMode = 0) Then
                ShowAllow = True
            ElseIf (InheritanceMode = 1) Then
                ShowAllowSubFolder = True
            ElseIf (InheritanceMode = 2) Then
                ShowAllowNI = True

            ElseIf (InheritanceMode = 3) Then
            End If

            Select Case InheritanceType

                Case ALLOW_ONLY

                    ' The key for the inherited allow pass is the SID followed by ALLOW, and
                    ' IsBasic True skips the advanced lookup entirely. ContainsKey guards
                    ' TryGetValue, and the IsNullOrEmpty check below also skips keys held with an
                    ' empty string.
                    If (IsBasic = False AndAlso HoldingAdvancePerms.ContainsKey(strCurrentSID & ALLOW)) Then

                        HoldingAdvancePerms.TryGetValue(strCurrentSID & ALLOW, strAdvancedPermissions)

                        If Not String.IsNullOrEmpty(strAdvancedPermissions) Then

                            SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, strAdvancedPermissions, SerachListAdvancedBaseInheritedPerm, SerachListAdvancedBaseNotInheritedPerm)

                            If (ShowAllow Or ShowAllowSubFolder Or (InheritanceMode = 3 And ExcInherited And ExcExplicit)) Then

                                ' A row is stored when either the caller's basic inherited list or
                                ' the search list has entries. A SID whose search list comes back
                                ' empty and which has no basic inherited permissions therefore
                                ' gets no row.
                                If (PresentBaseInheritedPermissions.Count > 0 OrElse SerachListAdvancedBaseInheritedPerm.Count > 0) Then
                                    StoreSearchCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, SerachListAdvancedBaseInheritedPerm, SerachListAdvancedBaseNotInheritedPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                    AllowAdvanceDone = True
                                End If
                            End If
                        End If
                    End If

                    ' This fallback for the inherited pass only stores when
                    ' SearchForAllEqualityPermissions did not run for this pass. If the advanced
                    ' call ran with the flags open and a non-empty basic list, it already stored
                    ' the row and set AllowAdvanceDone. So the search lists are still empty
                    ' whenever this line stores.
                    If ((ShowAllow Or ShowAllowSubFolder Or (InheritanceMode = 3 And ExcInherited And ExcExplicit)) AndAlso PresentBaseInheritedPermissions.Count > 0 AndAlso (AllowAdvanceDone = False)) Then
                        StoreSearchCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, SerachListAdvancedBaseInheritedPerm, SerachListAdvancedBaseNotInheritedPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                    End If

                    ' Clearing the lists before the not-inherited pass keeps entries from the
                    ' first SearchForAllEqualityPermissions call out of the next stored row.
                    SerachListAdvancedBaseInheritedPerm.Clear()
                    SerachListAdvancedBaseNotInheritedPerm.Clear()
                    strAdvancedPermissions = String.Empty

                    ' The not-inherited pass uses the SID followed by ALLOW and NOTINHERITED as
                    ' its key.
                    If (IsBasic = False AndAlso HoldingAdvancePerms.ContainsKey(strCurrentSID & ALLOW & NOTINHERITED)) Then

                        HoldingAdvancePerms.TryGetValue(strCurrentSID & ALLOW & NOTINHERITED, strAdvancedPermissions)

                        If Not String.IsNullOrEmpty(strAdvancedPermissions) Then

                            SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, strAdvancedPermissions, SerachListAdvancedBaseInheritedPerm, SerachListAdvancedBaseNotInheritedPerm)

                            ' Mode 2, through ShowAllowNI, opens the not-inherited passes, while
                            ' mode 1 does not.
                            If (ShowAllow Or ShowAllowNI Or (InheritanceMode = 3 And ExcInherited And ExcExplicit)) Then

                                If (PresentBaseNotInheritedPermissions.Count > 0 OrElse SerachListAdvancedBaseInheritedPerm.Count > 0) Then
                                    StoreSearchCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, SerachListAdvancedBaseInheritedPerm, SerachListAdvancedBaseNotInheritedPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                    AllowNIAdvanceDone = True
                                End If
                            End If
                        End If
                    End If

                    ' Example with InheritanceMode 2, IsBasic False, only the SID-plus-ALLOW key
                    ' held and one basic not-inherited entry. The inherited pass searches but
                    ' stores nothing, because ShowAllow and ShowAllowSubFolder are False. The
                    ' not-inherited key is missing, so AllowNIAdvanceDone stays False, and this
                    ' line stores one row flagged NO with NOTINHERITED.
                    If ((ShowAllow Or ShowAllowNI Or (InheritanceMode = 3 And ExcInherited And ExcExplicit)) AndAlso PresentBaseNotInheritedPermissions.Count > 0 AndAlso (AllowNIAdvanceDone = False)) Then
                        StoreSearchCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, SerachListAdvancedBaseInheritedPerm, SerachListAdvancedBaseNotInheritedPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                    End If

                ' DENY_ONLY mirrors the allow case, using the DENY keys and storing DENY_ONLY
                ' rows. The difference is that its basic-only fallbacks run only when IsBasic is
                ' True.
                Case DENY_ONLY

                    If (IsBasic = False AndAlso HoldingAdvancePerms.ContainsKey(strCurrentSID & DENY)) Then

                        HoldingAdvancePerms.TryGetValue(strCurrentSID & DENY, strAdvancedPermissions)

                        If Not String.IsNullOrEmpty(strAdvancedPermissions) Then

                            SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, strAdvancedPermissions, SerachListAdvancedBaseInheritedPerm, SerachListAdvancedBaseNotInheritedPerm)

                            If (ShowAllow Or ShowAllowSubFolder Or (InheritanceMode = 3 And ExcInherited And ExcExplicit)) Then

                                If (PresentBaseInheritedPermissions.Count > 0 OrElse SerachListAdvancedBaseInheritedPerm.Count > 0) Then
                                    StoreSearchCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, SerachListAdvancedBaseInheritedPerm, SerachListAdvancedBaseNotInheritedPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                    AllowAdvanceDone = True
                                End If
                            End If
                        End If
                    End If

                    ' With IsBasic False and no advanced entry for the key, the deny inherited
                    ' pass stores nothing even when basic deny entries exist. With IsBasic True
                    ' the advanced branch is skipped, so AllowAdvanceDone is always False when
                    ' this check runs.
                    If (IsBasic) Then
                        If ((ShowAllow Or ShowAllowSubFolder Or (InheritanceMode = 3 And ExcInherited And ExcExplicit)) AndAlso PresentBaseInheritedPermissions.Count > 0 AndAlso (AllowAdvanceDone = False)) Then
                            StoreSearchCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, SerachListAdvancedBaseInheritedPerm, SerachListAdvancedBaseNotInheritedPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                        End If
                    End If

                    SerachListAdvancedBaseInheritedPerm.Clear()
                    SerachListAdvancedBaseNotInheritedPerm.Clear()
                    strAdvancedPermissions = String.Empty

                    If (IsBasic = False AndAlso HoldingAdvancePerms.ContainsKey(strCurrentSID & DENY & NOTINHERITED)) Then

                        HoldingAdvancePerms.TryGetValue(strCurrentSID & DENY & NOTINHERITED, strAdvancedPermissions)

                        If Not String.IsNullOrEmpty(strAdvancedPermissions) Then

                            SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, strAdvancedPermissions, SerachListAdvancedBaseInheritedPerm, SerachListAdvancedBaseNotInheritedPerm)

                            If (ShowAllow Or ShowAllowNI Or (InheritanceMode = 3 And ExcInherited And ExcExplicit)) Then

                                If (PresentBaseNotInheritedPermissions.Count > 0 OrElse SerachListAdvancedBaseInheritedPerm.Count > 0) Then
                                    StoreSearchCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, SerachListAdvancedBaseInheritedPerm, SerachListAdvancedBaseNotInheritedPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                    AllowNIAdvanceDone = True
                                End If
                            End If
                        End If
                    End If

                    ' The same IsBasic rule applies to the not-inherited deny fallback: basic
                    ' not-inherited deny entries are written only for basic searches.
                    If (IsBasic) Then
                        If ((ShowAllow Or ShowAllowNI Or (InheritanceMode = 3 And ExcInherited And ExcExplicit)) AndAlso PresentBaseNotInheritedPermissions.Count > 0 AndAlso (AllowNIAdvanceDone = False)) Then
                            StoreSearchCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, SerachListAdvancedBaseInheritedPerm, SerachListAdvancedBaseNotInheritedPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                        End If
                    End If

            End Select

        Catch ex As Exception
            ' Any exception is logged and swallowed. Rows stored before the failure stay stored,
            ' and the remaining passes are skipped.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchForEmptyAdvancedPermissions")
        End Try

    End Function


    ''' <summary>
    ''' Runs the same allow and deny passes as SearchForAllAdvancedPermissions1 for one SID, with
    ''' the same keys, row flags and arguments to StoreSearchCompactedPermissions. It reads
    ''' InheritanceMode, ExcInherited and ExcExplicit from the class. It differs only in the
    ''' DENY_ONLY case, where the basic-only fallbacks run whatever IsBasic is, so basic deny
    ''' entries produce rows even when no advanced deny entry is held.
    ''' </summary>
    Public Function SearchAllItemsForAllAdvancedPermissions(ByVal PresentBaseInheritedPermissions As List(Of String), ByVal PresentBaseNotInheritedPermissions As List(Of String), _
                                                     ByRef HoldingAdvancePerms As Dictionary(Of String, String), ByVal Username As String, ByVal strFolderPath As String, ByVal strCurrentSID As String, _
                                                     ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, _
                                                     ByVal ObjectType As String, ByVal PresentBaseInheritedExtraPermisions As List(Of String), _
                                                     ByVal PresentBaseNotInheritedExtraPermisions As List(Of String), ByVal IsBasic As Boolean, ByVal IsExcInherited As Boolean, _
                                                     ByVal IsExcExplicit As Boolean) As Boolean

        Dim SerachListAdvancedBaseInheritedPerm As New List(Of String)
        Dim SerachListAdvancedBaseNotInheritedPerm As New List(Of String)
        Dim strAdvancedPermissions As String = String.Empty
        Dim AllowAdvanceDone As Boolean = False
        Dim AllowNIAdvanceDone As Boolean = False
        Dim ShowAllow As Boolean = False
        Dim ShowAllowNI As Boolean = False
        Dim ShowAllowSubFolder As Boolean = False

        Try

            ' The mode mapping is the same as in the first search function: 0 opens both passes, 1
            ' inherited, 2 not inherited, and 3 both only when ExcInherited and ExcExplicit are
            ' set.
            If (InheritanceMode = 0) Then
                ShowAllow = True
            ElseIf (InheritanceMode = 1) Then
                ShowAllowSubFolder = True
            ElseIf (InheritanceMode = 2) Then
                ShowAllowNI = True

            ElseIf (InheritanceMode = 3) Then
            End If

            Select Case InheritanceType

                Case ALLOW_ONLY

                    ' The advanced lookup key is the SID followed by ALLOW, and it is consulted
                    ' only for non-basic searches.
                    If (IsBasic = False AndAlso HoldingAdvancePerms.ContainsKey(strCurrentSID & ALLOW)) Then

                        HoldingAdvancePerms.TryGetValue(strCurrentSID & ALLOW, strAdvancedPermissions)

                        If Not String.IsNullOrEmpty(strAdvancedPermissions) Then

                            SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, strAdvancedPermissions, SerachListAdvancedBaseInheritedPerm, SerachListAdvancedBaseNotInheritedPerm)
                            If (ShowAllow Or ShowAllowSubFolder Or (InheritanceMode = 3 And ExcInherited And ExcExplicit)) Then

                                If (PresentBaseInheritedPermissions.Count > 0 OrElse SerachListAdvancedBaseInheritedPerm.Count > 0) Then
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, SerachListAdvancedBaseInheritedPerm, SerachListAdvancedBaseNotInheritedPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                    AllowAdvanceDone = True
                                End If
                            End If
                        End If
                    End If

                    ' The fallback stores only when the advanced branch did not, so at most one
                    ' inherited allow row is written per call.
                    If ((ShowAllow Or ShowAllowSubFolder Or (InheritanceMode = 3 And ExcInherited And ExcExplicit)) AndAlso PresentBaseInheritedPermissions.Count > 0 AndAlso (AllowAdvanceDone = False AndAlso AllowAdvanceDone = False)) Then
                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, SerachListAdvancedBaseInheritedPerm, SerachListAdvancedBaseNotInheritedPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                    End If

                    ' The search lists and the advanced string are reset so the not-inherited pass
                    ' starts from nothing.
                    SerachListAdvancedBaseInheritedPerm.Clear()
                    SerachListAdvancedBaseNotInheritedPerm.Clear()
                    strAdvancedPermissions = String.Empty

                    If (IsBasic = False AndAlso HoldingAdvancePerms.ContainsKey(strCurrentSID & ALLOW & NOTINHERITED)) Then

                        HoldingAdvancePerms.TryGetValue(strCurrentSID & ALLOW & NOTINHERITED, strAdvancedPermissions)

                        If Not String.IsNullOrEmpty(strAdvancedPermissions) Then

                            SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, strAdvancedPermissions, SerachListAdvancedBaseInheritedPerm, SerachListAdvancedBaseNotInheritedPerm)

                            If (ShowAllow Or ShowAllowNI Or (InheritanceMode = 3 And ExcInherited And ExcExplicit)) Then

                                If (PresentBaseNotInheritedPermissions.Count > 0 OrElse SerachListAdvancedBaseInheritedPerm.Count > 0) Then
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, SerachListAdvancedBaseInheritedPerm, SerachListAdvancedBaseNotInheritedPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                    AllowNIAdvanceDone = True
                                End If
                            End If
                        End If
                    End If

                    ' At most one not-inherited allow row is written per call: either the advanced
                    ' row above or this basic-only one.
                    If ((ShowAllow Or ShowAllowNI Or (InheritanceMode = 3 And ExcInherited And ExcExplicit)) AndAlso PresentBaseNotInheritedPermissions.Count > 0 AndAlso (AllowNIAdvanceDone = False)) Then
                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, SerachListAdvancedBaseInheritedPerm, SerachListAdvancedBaseNotInheritedPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                    End If

                ' Unlike SearchForAllAdvancedPermissions1, the deny fallbacks here are not wrapped
                ' in an IsBasic check.
                Case DENY_ONLY

                    If (IsBasic = False AndAlso HoldingAdvancePerms.ContainsKey(strCurrentSID & DENY)) Then

                        HoldingAdvancePerms.TryGetValue(strCurrentSID & DENY, strAdvancedPermissions)

                        If Not String.IsNullOrEmpty(strAdvancedPermissions) Then

                            SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, strAdvancedPermissions, SerachListAdvancedBaseInheritedPerm, SerachListAdvancedBaseNotInheritedPerm)
                            If (ShowAllow Or ShowAllowSubFolder Or (InheritanceMode = 3 And ExcInherited And ExcExplicit)) Then
                                If (PresentBaseInheritedPermissions.Count > 0 OrElse SerachListAdvancedBaseInheritedPerm.Count > 0) Then
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, SerachListAdvancedBaseInheritedPerm, SerachListAdvancedBaseNotInheritedPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                    AllowAdvanceDone = True
                                End If
                            End If
                        End If
                    End If

                    ' Example with IsBasic False, mode 0, no SID-plus-DENY key and two basic
                    ' inherited deny entries. The advanced branch is skipped, and this line stores
                    ' one DENY_ONLY row flagged YES, where the first search function would store
                    ' none.
                    If ((ShowAllow Or ShowAllowSubFolder Or (InheritanceMode = 3 And ExcInherited And ExcExplicit)) AndAlso PresentBaseInheritedPermissions.Count > 0 AndAlso (AllowAdvanceDone = False)) Then
                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, SerachListAdvancedBaseInheritedPerm, SerachListAdvancedBaseNotInheritedPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                    End If

                    ' Clearing the lists here keeps inherited deny search results out of the
                    ' not-inherited deny row.
                    SerachListAdvancedBaseInheritedPerm.Clear()
                    SerachListAdvancedBaseNotInheritedPerm.Clear()
                    strAdvancedPermissions = String.Empty

                    If (IsBasic = False AndAlso HoldingAdvancePerms.ContainsKey(strCurrentSID & DENY & NOTINHERITED)) Then

                        HoldingAdvancePerms.TryGetValue(strCurrentSID & DENY & NOTINHERITED, strAdvancedPermissions)

                        If Not String.IsNullOrEmpty(strAdvancedPermissions) Then

                            SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, strAdvancedPermissions, SerachListAdvancedBaseInheritedPerm, SerachListAdvancedBaseNotInheritedPerm)

                            If (ShowAllow Or ShowAllowNI Or (InheritanceMode = 3 And ExcInherited And ExcExplicit)) Then
                                If (PresentBaseNotInheritedPermissions.Count > 0 OrElse SerachListAdvancedBaseInheritedPerm.Count > 0) Then
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, SerachListAdvancedBaseInheritedPerm, SerachListAdvancedBaseNotInheritedPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                    AllowNIAdvanceDone = True
                                End If
                            End If
                        End If
                    End If

                    ' This fallback runs for basic and advanced searches alike whenever the
                    ' not-inherited deny pass stored nothing above.
                    If ((ShowAllow Or ShowAllowNI Or (InheritanceMode = 3 And ExcInherited And ExcExplicit)) AndAlso PresentBaseNotInheritedPermissions.Count > 0 AndAlso (AllowNIAdvanceDone = False)) Then
                        StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, SerachListAdvancedBaseInheritedPerm, SerachListAdvancedBaseNotInheritedPerm, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                    End If

            End Select

        Catch ex As Exception
            ' Failures are logged and swallowed, so the caller learns nothing from the returned
            ' value about whether rows were stored.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAlItemsForAdvancedPermissions")
        End Try

    End Function


    ''' <summary>
    ''' Builds the audit pipeline and must run before any item is posted. The action block's
    ''' BoundedCapacity counts items being processed as well as queued ones. On an 8-core machine at
    ''' most 8 items wait in the buffer and 8 sit in the action block, all 8 running at once. Once
    ''' both are full, Post returns False and SendAsync waits, which throttles whoever feeds the
    ''' buffer.
    ''' </summary>
    Private Sub LinkToPowerSearchFileAuditDetails()
        Try

            Dim Buffersettings As New DataflowBlockOptions()
            Buffersettings.BoundedCapacity = Environment.ProcessorCount


            buffer_PowerFileAudit = New BufferBlock(Of DmDetails)(Buffersettings)


            Dim transfomasettings As New ExecutionDataflowBlockOptions()
            transfomasettings.BoundedCapacity = Environment.ProcessorCount
            ' Up to ProcessorCount items are audited at once. GetFileListedAuditPermission and the
            ' insert helpers therefore run on several threads and read strShareUNCPath and MainTable
            ' concurrently.
            transfomasettings.MaxDegreeOfParallelism = Environment.ProcessorCount

            ' A Function lambda binds the Task-returning constructor overload, so each DmDetails
            ' is handed to TraverseFileAuditDetailsForPowerSearch.
            action_PowerFileAudit = New ActionBlock(Of DmDetails)(Function(DMdetails) TraverseFileAuditDetailsForPowerSearch(DMdetails), transfomasettings)

            Dim linkingSettiings As New DataflowLinkOptions()
            ' PropagateCompletion lets Complete on the buffer finish the action block after the
            ' buffer drains, so callers can wait on action_PowerFileAudit.Completion for the end
            ' of all audits. A fault in the buffer is passed on the same way.
            linkingSettiings.PropagateCompletion = True

            buffer_PowerFileAudit.LinkTo(action_PowerFileAudit, linkingSettiings)

        Catch ex As Exception
            ' Setup failures are only logged, so a caller cannot tell from here whether both
            ' blocks were created.
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "LinkToPowerSearchFileAuditDetails")
        End Try

    End Sub

    ''' <summary>
    ''' Runs for each item the action block takes, and a Nothing item is skipped. Exceptions are
    ''' logged here rather than thrown, because a faulted ActionBlock would stop accepting the
    ''' remaining items.
    ''' </summary>
    Private Function TraverseFileAuditDetailsForPowerSearch(ByVal DMdetails As DmDetails) As Task
        Try
            If Not IsNothing(DMdetails) Then

                ' FolderName is the full path of the file or folder to audit, and blnHidePerm
                ' decides whether same-as-parent items are written at all.
                GetFileListedAuditPermission(DMdetails.ServerName, DMdetails.FolderName, DMdetails.blnHidePerm)

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "TraverseFileAuditDetailsForPowerSearch")
        End Try
    End Function

    ''' <summary>
    ''' Audits one file or folder and writes the result to MainTable. It reads the item's audit
    ''' rules and owner, and works out the share name, item name and parent path. It then writes
    ''' either the item's own audit entries or a single same-as-parent entry. strShareUNCPath must
    ''' point at the share being audited before the pipeline runs, because the share name and the
    ''' share-root check come from it rather than from strItemPath.
    ''' </summary>
    Private Sub GetFileListedAuditPermission(ByVal strServerName As String, ByVal strItemPath As String, ByVal blnHidePerm As Boolean)
        Dim objFileSecurity As FileSecurity = Nothing
        Dim objAuditRules As AuthorizationRuleCollection = Nothing
        Dim strAuditAccess As String = String.Empty
        Dim strAuditFlags As String = String.Empty
        Dim strOwner As String = String.Empty
        Dim strIsInherited As String = String.Empty
        Dim strParentPath As String = String.Empty
        Dim strShareName As String = String.Empty
        Dim strItemName As String = String.Empty
        Dim strItemType As String = String.Empty
        Dim strAccountName As String = String.Empty

        Try
            ' Only the Audit and Owner sections are requested. Reading the audit section needs the
            ' process to hold the security privilege; without it a PrivilegeNotHeldException is
            ' thrown. That is an UnauthorizedAccessException, so it is logged below as Access is
            ' denied.
            objFileSecurity = File.GetAccessControl(strItemPath, AccessControlSections.Audit Or AccessControlSections.Owner)
            objAuditRules = objFileSecurity.GetAuditRules(True, True, GetType(SecurityIdentifier))
            ' strOwner, strItemType and strParentPath are handed to helpers and read after they
            ' return.
            GetFolderOwner(objFileSecurity, strServerName, strOwner)
            GetInitialPath(strItemPath, strItemType)
            ' The share name is the last segment of the shared strShareUNCPath, so every item
            ' audited in one run gets the same share name.
            strShareName = GetShareFolderNameFromUNCPath(strShareUNCPath)
            strShareName = Path.GetFileName(strShareName)

            ' Files take their name from the parent path produced by
            ' GetShareFolderNameFromUNCPathForFile, while folders derive both values from
            ' strItemPath. An item type that is neither leaves the name and parent path empty.
            If strItemType = TYPE_FILE Then
                GetShareFolderNameFromUNCPathForFile(strItemPath, strParentPath)
                strItemName = Path.GetFileName(strParentPath)
            ElseIf strItemType = TYPE_FOLDER Then
                ' The share root is recorded as its own parent, with the share's last segment as
                ' its name.
                If String.Equals(strShareUNCPath, strItemPath) Then
                    strParentPath = strShareUNCPath
                    strItemName = GetShareFolderNameFromUNCPath(strItemPath)
                    strItemName = Path.GetFileName(strItemName)
                Else
                    ' For a subfolder the last segment is dropped to get the parent, and "\\" is
                    ' put back in front. If GetShareFolderNameFromUNCPath returned srv\share\a\b,
                    ' the parent becomes \\srv\share\a and the item name b.
                    strParentPath = GetShareFolderNameFromUNCPath(strItemPath)
                    strParentPath = Path.GetDirectoryName(strParentPath)
                    strParentPath = "\\" & strParentPath
                    strItemName = GetShareFolderNameFromUNCPath(strItemPath)
                    strItemName = Path.GetFileName(strItemName)
                End If
            End If

            ' An item whose audit settings differ from its parent gets an item row. Only if
            ' InsertAuditItem reports success are its entries written through
            ' ListFileAuditEntries, which both item types call with the same arguments.
            If Not IsAuditSameAsParent(strItemPath) Then
                If InsertAuditItem(MainTable, strServerName, strShareName, strItemName, strItemPath, strOwner, strItemType, "") Then
                    If strItemType = TYPE_FILE Then
                        ListFileAuditEntries(strShareName, strItemName, strItemPath, strServerName, strOwner)
                    Else
                        ListFileAuditEntries(strShareName, strItemName, strItemPath, strServerName, strOwner)
                    End If
                End If
            ElseIf Not blnHidePerm Then
                ' An item that matches its parent is written as one item row plus one entry, with
                ' account and access both set to SAME_AS_PARENT and inherited set to YES. When
                ' blnHidePerm is True nothing is written for it.
                strAuditAccess = SAME_AS_PARENT
                strAccountName = SAME_AS_PARENT
                strIsInherited = YES
                ' In this branch the entry is written whatever InsertAuditItem returns.
                InsertAuditItem(MainTable, strServerName, strShareName, strItemName, strItemPath, strOwner, strItemType, "")
                InsertAuditEntry(strAccountName, strShareName, strItemName, strItemPath, strServerName, strAuditAccess, "", "", strIsInherited, strItemType)
            End If

        Catch ex As Exception
            ' Access failures get a fixed message, and all other errors are logged with their
            ' description; in both cases the item is skipped and the pipeline continues.
            If TypeOf ex Is UnauthorizedAccessException Then
                WriteToLog(Err.Number, "Access is denied", "Built-in Reports", "GetFileListedPermission")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", " GetFileListedPermission")
            End If
        Finally
            ' All of these are locals, so clearing them has no effect outside the method.
            objFileSecurity = Nothing
            objAuditRules = Nothing
            strParentPath = Nothing
            strItemName = Nothing
            strAuditAccess = Nothing
            strAuditFlags = Nothing
            strIsInherited = Nothing
            strAccountName = Nothing
        End Try
    End Sub

End Class
