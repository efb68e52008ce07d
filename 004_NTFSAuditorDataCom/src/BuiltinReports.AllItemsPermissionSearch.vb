' Searches a trustee's stored basic and advanced NTFS permission strings for the permission sets
' the report has selected, and hands each matching row to StoreSearchCompactedPermissions.
' SearchAllItemsForPrincipalPermissions is the entry point. For each requested allow or deny ACE
' type, it reads the trustee's entries from the basic-permission dictionary under the SID with
' ALLOW or DENY, and under the same key with NOTINHERITED added. It sorts the permissions into
' known basic and extra lists, then runs the advanced search and the full-control search. The
' advanced search uses SearchForEqualityPermissions and IsListMatchesExactly to test whether the
' "#"-separated stored string holds every selected advanced permission. The class-level
' InheritanceMode, ExcInherited, ExcExplicit, BasicPermissions and AdvancedPermissions must be set
' before these calls, and every method logs its own exceptions instead of rethrowing.
Imports System.ComponentModel
Imports System.Data.OleDb
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Wordprocessing
Imports Pelvera.NTFSSecurityManagementSuite.Common
Imports ListBox = System.Windows.Forms.ListBox
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl


Partial Public Class BuiltinReports

#Region "***General constants***"

#End Region

#Region "***Generic functions that are used by the other functions in the Built-in Reports **!!"

#Region "Function responsible for searching permissions of trustee"
    ''' <summary>
    ''' Walks each ACE type in Acetypes and, when SearchObjectSID is not empty, reads the trustee's
    ''' basic permissions for the this-folder key and the NOTINHERITED key. After both lookups, the
    ''' collected basic and extra lists go to SearchAllItemsForAdvancedPermissions, and then
    ''' SearchAllItemsForFullControlPermissions reads the dictionaries itself. ACE types other than
    ''' ALLOW_ONLY and DENY_ONLY match no Case and are passed over.
    ''' </summary>
    Public Function SearchAllItemsForPrincipalPermissions(ByRef ExistingBasicPermDict As Dictionary(Of String, String),
                                                          ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String),
                                                          Acetypes As List(Of String), SearchObjectSID As String,
                                                          strUserName As String, strFolderpath As String, strShareName As String,
                                                          strShareFolderName As String, strServerName As String,
                                                          objectType As String, IsExcInherited As Boolean, IsExcExplicit As Boolean) As Boolean

        Dim BasepermString As String = String.Empty
        ' The extra lists hold permissions that are not in BasicPermissions. Allow and deny keep
        ' separate lists, so entries from one never reach the other's searches.
        Dim ExtrapermlistAllowInherited, ExtrapermlistAllowNotinherited, ExtrapermlistDenyInherited,
            ExtrapermlistDenyNotinherited As New List(Of String)
        ' These lists gather recognised basic permissions: the first of each pair is filled from
        ' the this-folder key (SID & ALLOW or SID & DENY) and the second from the NOTINHERITED
        ' key. All eight lists are created once, outside the ACE loop, so a repeated ACE type adds
        ' nothing new thanks to the Contains checks, but its advanced and full-control searches
        ' run again.
        Dim ListValueAllowInherited_Ex, ListValueAllowNotinherited_Ex, ListValueDenyInherited_Ex,
            ListValueDenyNotinherited_Ex As New List(Of String)
        Try
            'This function compares the stored permissions with currently available principal's permission information and retrieve the equal permissions
            For Each ace In Acetypes
                ' StoredPerms starts empty for each ACE type so nothing read for allow carries
                ' into deny.
                Dim StoredPerms As String = String.Empty
                'Search permissions of the principal
                If Not String.IsNullOrEmpty(SearchObjectSID) Then
                    '1) Code for treating principals allowed permissions
                    Select Case ace
                        ' Because + binds tighter than & in VB, ALLOW + NOTINHERITED below is
                        ' joined first, which yields the same key text as plain left-to-right
                        ' joining.
                        Case ALLOW_ONLY
                            '*********************Basic permissions applied to this folder only********************
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & ALLOW) Then
                                ' TryGetValue runs only after ContainsKey, so StoredPerms always
                                ' comes from an existing entry; an entry holding an empty string
                                ' is skipped by the next check.
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & ALLOW, StoredPerms)
                                If Not String.IsNullOrEmpty(StoredPerms) Then
                                    Dim SeperatedBasicPerms As New List(Of String)
                                    ' GetSeperatedBasicPermissions splits the stored text, and
                                    ' nothing from this key is recorded unless IsBasicPermission
                                    ' returns True for the split list.
                                    SeperatedBasicPerms = GetSeperatedBasicPermissions(StoredPerms)
                                    If IsBasicPermission(SeperatedBasicPerms) Then
                                        For Each perm In SeperatedBasicPerms
                                            ' Each permission lands in exactly one list: names in
                                            ' BasicPermissions go to the basic list, everything
                                            ' else goes to the extra list that the advanced search
                                            ' passes on to StoreSearchCompactedPermissions. The
                                            ' ElseIf is the negation of the If, so it behaves as a
                                            ' plain Else.
                                            If BasicPermissions.Contains(perm) Then
                                                'To Avoid the duplicate rows
                                                If Not ListValueAllowInherited_Ex.Contains(perm) Then ListValueAllowInherited_Ex.Add(perm)
                                            ElseIf Not BasicPermissions.Contains(perm) Then
                                                If Not ExtrapermlistAllowInherited.Contains(perm) Then ExtrapermlistAllowInherited.Add(perm)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                            ' Reset between the two lookups so each key's handling starts from an
                            ' empty value.
                            StoredPerms = String.Empty
                            '*********************Basic permissions applied to subfolders and files only********************
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & ALLOW + NOTINHERITED) Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & ALLOW + NOTINHERITED, StoredPerms)
                                If Not String.IsNullOrEmpty(StoredPerms) Then
                                    Dim SeperatedBasicPerms As New List(Of String)
                                    SeperatedBasicPerms = GetSeperatedBasicPermissions(StoredPerms)
                                    If IsBasicPermission(SeperatedBasicPerms) Then
                                        For Each perm In SeperatedBasicPerms
                                            If BasicPermissions.Contains(perm) Then
                                                'To Avoid the duplicate rows
                                                If Not ListValueAllowNotinherited_Ex.Contains(perm) Then ListValueAllowNotinherited_Ex.Add(perm)
                                            ElseIf Not BasicPermissions.Contains(perm) Then
                                                If Not ExtrapermlistAllowNotinherited.Contains(perm) Then ExtrapermlistAllowNotinherited.Add(perm)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                            '*********************Advanced permissions applied to this folder and subfolders and files of principals********************
                            SearchAllItemsForAdvancedPermissions(ListValueAllowInherited_Ex, ListValueAllowNotinherited_Ex,
                                                                 ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strShareName, strShareFolderName, strServerName, objectType, ExtrapermlistAllowInherited, ExtrapermlistAllowNotinherited)

                            '*********************Full Control permission applied to this folder and subfolders and files********************
                            SearchAllItemsForFullControlPermissions(ExistingBasicPermDict,
                                                                    ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strShareName, strShareFolderName, strServerName, objectType, IsExcInherited, IsExcExplicit)
                        ' Deny handling follows the allow branch with the DENY keys and the deny
                        ' lists, and passes DENY_ONLY so both later searches take their deny
                        ' paths.
                        Case DENY_ONLY

                            '*********************Basic permissions applied to this folder only********************
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & DENY) Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & DENY, StoredPerms)
                                Dim SeperatedBasicPerms As New List(Of String)
                                SeperatedBasicPerms = GetSeperatedBasicPermissions(StoredPerms)
                                If IsBasicPermission(SeperatedBasicPerms) Then
                                    For Each perm In SeperatedBasicPerms
                                        If BasicPermissions.Contains(perm) Then
                                            'To Avoid the duplicate rows
                                            If Not ListValueDenyInherited_Ex.Contains(perm) Then ListValueDenyInherited_Ex.Add(perm)
                                        ElseIf Not BasicPermissions.Contains(perm) Then
                                            If Not ExtrapermlistDenyInherited.Contains(perm) Then ExtrapermlistDenyInherited.Add(perm)
                                        End If
                                    Next
                                End If
                            End If
                            ' Reset between the two deny lookups, as in the allow branch.
                            StoredPerms = String.Empty
                            '*********************Basic permissions applied to subfolders and files only********************
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & DENY + NOTINHERITED) Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & DENY + NOTINHERITED, StoredPerms)
                                If Not String.IsNullOrEmpty(StoredPerms) Then
                                    Dim SeperatedBasicPerms As New List(Of String)
                                    SeperatedBasicPerms = GetSeperatedBasicPermissions(StoredPerms)
                                    If IsBasicPermission(SeperatedBasicPerms) Then
                                        For Each perm In SeperatedBasicPerms
                                            If BasicPermissions.Contains(perm) Then
                                                'To Avoid the duplicate rows
                                                If Not ListValueDenyNotinherited_Ex.Contains(perm) Then ListValueDenyNotinherited_Ex.Add(perm)
                                            ElseIf Not BasicPermissions.Contains(perm) Then
                                                If Not ExtrapermlistDenyNotinherited.Contains(perm) Then ExtrapermlistDenyNotinherited.Add(perm)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                            '*********************Advanced permissions applied to this folder and subfolders and files of principals********************
                            SearchAllItemsForAdvancedPermissions(ListValueDenyInherited_Ex, ListValueDenyNotinherited_Ex,
                                                                 ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, strShareName, strShareFolderName, strServerName, objectType, ExtrapermlistDenyInherited, ExtrapermlistDenyNotinherited)

                            ' The full-control search receives the dictionaries rather than the
                            ' collected lists, and is the only callee given IsExcInherited and
                            ' IsExcExplicit; the advanced search reads the class-level
                            ' ExcInherited and ExcExplicit instead.
                            SearchAllItemsForFullControlPermissions(ExistingBasicPermDict,
                                                                             ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, strShareName, strShareFolderName, strServerName, objectType, IsExcInherited, IsExcExplicit)
                    End Select

                End If
            Next
        Catch ex As Exception
            ' Any exception ends the whole ACE loop, so ACE types after the failing one are not
            ' searched; details come from Err, not from ex.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAllItemsForPrincipalPermissions")
        End Try
    End Function

#End Region

#Region "Functions responsible for searching advanced permissions of trustees."
    ''' <summary>
    ''' Decides, for one trustee and one ACE type, whether to store a report row for the this-folder
    ''' entry and for the NOTINHERITED entry. Each half matches the stored advanced permissions
    ''' against AdvancedPermissions and stores a row if that half's basic list or the matched
    ''' advanced list is non-empty. A second check then stores a basic-only row when the first step
    ''' stored none. Whether either half may store at all depends on InheritanceMode, ExcInherited
    ''' and ExcExplicit.
    ''' </summary>
    Public Function SearchAllItemsForAdvancedPermissions(PresentBaseInheritedPermissions As List(Of String),
                                                         PresentBaseNotInheritedPermissions As List(Of String),
                                                         ByRef HoldingAdvancePerms As Dictionary(Of String, String),
                                                         Username As String, strFolderPath As String,
                                                         strCurrentSID As String, InheritanceType As String,
                                                         strShareName As String, strShareFolderName As String, strServerName As String,
                                                         ObjectType As String, PresentBaseInheritedExtraPermisions As List(Of String), PresentBaseNotInheritedExtraPermisions As List(Of String)) As Boolean

        Dim EqualList As New List(Of String) 'To store permissions which are matching
        Dim ExtraList As New List(Of String) 'To store permissions which are not matching 
        Dim StoredPerms As String = String.Empty
        ' These flags record that a row was already stored for a half, so the basic-only step
        ' below does not store a second row for it.
        Dim InhReportitemvisible As Boolean = False
        Dim NotInhReportitemvisible As Boolean = False
        Dim advpermsAll As Boolean = False
        Dim advpermsThisFolder As Boolean = False
        Dim advpermsSubfoldersandfiles As Boolean = False
        Try
            ' Only three of the four modes set a flag; ThisFolderSubfoldersandfiles sets none and
            ' is tested inline, where it allows storing only when ExcInherited and ExcExplicit are
            ' both True. Example: ThisFolderOnly sets advpermsThisFolder, so the this-folder half
            ' can store rows while every condition of the NOTINHERITED half is False and it stores
            ' nothing.
            If InheritanceMode = InheritanceModeValues.ThisFolderAndSubfoldersandfiles Then
                advpermsAll = True
            ElseIf InheritanceMode = InheritanceModeValues.ThisFolderOnly Then
                advpermsThisFolder = True
            ElseIf InheritanceMode = InheritanceModeValues.SubfoldersandfilesOnly Then
                advpermsSubfoldersandfiles = True
            ElseIf InheritanceMode = InheritanceModeValues.ThisFolderSubfoldersandfiles Then

            End If
            ' InheritanceType values other than ALLOW_ONLY and DENY_ONLY store nothing.
            Select Case InheritanceType
                Case ALLOW_ONLY
                    'Search permissions of the principal
                    '*********************Advanced permissions applied to this folder only********************
                    If AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALLOW) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & ALLOW, StoredPerms)
                            If Not String.IsNullOrEmpty(StoredPerms) Then
                                ' EqualList receives the selected advanced permissions only when
                                ' all of them are in the stored string, and ExtraList may be
                                ' replaced with the stored permissions outside the selection.
                                SearchForEqualityPermissions(AdvancedPermissions,
                                strCurrentSID, StoredPerms, EqualList, ExtraList)

                                ' And binds tighter than Or, so this reads advpermsAll Or
                                ' advpermsThisFolder Or (mode is ThisFolderSubfoldersandfiles And
                                ' ExcInherited And ExcExplicit).
                                If (advpermsAll Or advpermsThisFolder Or InheritanceMode = InheritanceModeValues.ThisFolderSubfoldersandfiles And ExcInherited And ExcExplicit) Then
                                    If PresentBaseInheritedPermissions.Count > 0 OrElse EqualList.Count > 0 Then
                                        ' The this-folder row is stored with YES and the "I" tag;
                                        ' every store call in this function passes False as the
                                        ' last argument.
                                        Call StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath,
                                                            strServerName, EqualList, ExtraList, PresentBaseInheritedPermissions,
                                                                    PresentBaseNotInheritedPermissions,
                                                               strCurrentSID, ALLOW_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        InhReportitemvisible = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Basic-only step for the this-folder half: under the same mode condition, it
                    ' stores a row when basic permissions matched but no row was stored above. In
                    ' that case EqualList and ExtraList are still empty, because
                    ' SearchForEqualityPermissions changes them only on a match.
                    If advpermsAll Or advpermsThisFolder Or InheritanceMode = InheritanceModeValues.ThisFolderSubfoldersandfiles And ExcInherited And ExcExplicit Then
                        If PresentBaseInheritedPermissions.Count > 0 Then
                            If Not InhReportitemvisible Then
                                Call StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath,
                                                                          strServerName, EqualList, ExtraList, PresentBaseInheritedPermissions,
                                                                          PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                            End If
                        End If
                    End If
                    ' Both lists are emptied before the NOTINHERITED half so its match starts
                    ' fresh. SearchForEqualityPermissions may have rebound ExtraList through
                    ' ByRef, so Clear acts on whatever list ExtraList now refers to.
                    EqualList.Clear()
                    ExtraList.Clear()
                    StoredPerms = String.Empty
                    '*********************Advanced permissions applied to subfolders and files only********************
                    If AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALLOW + NOTINHERITED) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & ALLOW + NOTINHERITED, StoredPerms)

                            If Not String.IsNullOrEmpty(StoredPerms) Then
                                SearchForEqualityPermissions(AdvancedPermissions,
                                strCurrentSID, StoredPerms, EqualList, ExtraList)
                                ' The NOTINHERITED half is enabled by advpermsAll or
                                ' advpermsSubfoldersandfiles rather than advpermsThisFolder, and
                                ' its row is stored with NO and the NOTINHERITED tag.
                                If advpermsAll Or advpermsSubfoldersandfiles Or InheritanceMode = InheritanceModeValues.ThisFolderSubfoldersandfiles And ExcInherited And ExcExplicit Then
                                    If PresentBaseNotInheritedPermissions.Count > 0 OrElse EqualList.Count > 0 Then
                                        Call StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath,
                                                                strServerName, EqualList, ExtraList, PresentBaseInheritedPermissions,
                                                                PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        NotInhReportitemvisible = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Basic-only step for the NOTINHERITED half, guarded by
                    ' NotInhReportitemvisible in the same way.
                    If advpermsAll Or advpermsSubfoldersandfiles Or InheritanceMode = InheritanceModeValues.ThisFolderSubfoldersandfiles And ExcInherited And ExcExplicit Then
                        If PresentBaseNotInheritedPermissions.Count > 0 Then
                            If Not NotInhReportitemvisible Then
                                Call StoreSearchCompactedPermissions(Username, strShareName,
                                                            strShareFolderName, strFolderPath, strServerName, EqualList, ExtraList,
                                                            PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                            End If
                        End If
                    End If
                ' The deny branch repeats the allow logic step for step with DENY keys and
                ' DENY_ONLY. The two are separate copies, so a change to one does not reach the
                ' other.
                Case DENY_ONLY
                    '*********************Advanced permissions applied to this folder only********************
                    If AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & DENY) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & DENY, StoredPerms)
                            If Not String.IsNullOrEmpty(StoredPerms) Then
                                SearchForEqualityPermissions(AdvancedPermissions,
                                                strCurrentSID, StoredPerms, EqualList, ExtraList)
                                If advpermsAll Or advpermsThisFolder Or InheritanceMode = InheritanceModeValues.ThisFolderSubfoldersandfiles And ExcInherited And ExcExplicit Then
                                    If PresentBaseInheritedPermissions.Count > 0 OrElse EqualList.Count > 0 Then
                                        Call StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath,
                                                            strServerName, EqualList, ExtraList, PresentBaseInheritedPermissions,
                                                            PresentBaseNotInheritedPermissions,
                                                               strCurrentSID, DENY_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        InhReportitemvisible = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If advpermsAll Or advpermsThisFolder Or InheritanceMode = InheritanceModeValues.ThisFolderSubfoldersandfiles And ExcInherited And ExcExplicit Then
                        If PresentBaseInheritedPermissions.Count > 0 Then
                            If Not InhReportitemvisible Then
                                Call StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath,
                                                                          strServerName, EqualList, ExtraList, PresentBaseInheritedPermissions,
                                                                          PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, YES, ObjectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                            End If
                        End If
                    End If
                    ' Emptied between the deny halves for the same reason as in the allow branch.
                    EqualList.Clear()
                    ExtraList.Clear()
                    StoredPerms = String.Empty
                    '*********************Advanced permissions applied to subfolders and files only********************
                    If AdvancedPermissions.Count > 0 Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & DENY + NOTINHERITED) Then
                            HoldingAdvancePerms.TryGetValue(strCurrentSID & DENY + NOTINHERITED, StoredPerms)
                            If Not String.IsNullOrEmpty(StoredPerms) Then
                                SearchForEqualityPermissions(AdvancedPermissions,
                                                strCurrentSID, StoredPerms, EqualList, ExtraList)
                                If advpermsAll Or advpermsSubfoldersandfiles Or InheritanceMode = InheritanceModeValues.ThisFolderSubfoldersandfiles And ExcInherited And ExcExplicit Then
                                    If PresentBaseNotInheritedPermissions.Count > 0 OrElse EqualList.Count > 0 Then
                                        Call StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath,
                                                               strServerName, EqualList, ExtraList, PresentBaseInheritedPermissions,
                                                               PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        NotInhReportitemvisible = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If advpermsAll Or advpermsSubfoldersandfiles Or InheritanceMode = InheritanceModeValues.ThisFolderSubfoldersandfiles And ExcInherited And ExcExplicit Then
                        If PresentBaseNotInheritedPermissions.Count > 0 Then
                            If Not NotInhReportitemvisible Then
                                Call StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath,
                                                            strServerName, EqualList, ExtraList, PresentBaseInheritedPermissions,
                                                                PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, NO, ObjectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                            End If
                        End If
                    End If
            End Select
        Catch ex As Exception
            ' Errors are logged with the label text written here, which is the text a log search
            ' must match.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAlItemsForAdvancedPermissions")
        End Try


    End Function


    ''' <summary>
    ''' Splits StoredPermissions on "#", dropping empty pieces, and checks whether it holds every
    ''' entry of SelectedPermissions. On a match, PresentPermissions is replaced with a copy of
    ''' SelectedPermissions, and Extrapermissions is pointed at the stored names outside the
    ''' selection; with no match, both outputs stay as passed in. Example: stored
    ''' "Read#Write#Delete" with selection [Read, Write] yields [Read, Write] and extras [Delete];
    ''' selection [Read, Execute] changes nothing.
    ''' </summary>
    Public Function SearchForEqualityPermissions(ByRef SelectedPermissions As List(Of String),
                                                 ObjectSID As String,
                                                 StoredPermissions As String,
                                                 ByRef PresentPermissions As List(Of String),
                                                 ByRef Extrapermissions As List(Of String)) As Boolean

        Dim PresentpermList As New List(Of String)
        Dim SeperatedPerms As New List(Of String)
        Dim ExtrapermList As New List(Of String)
        ' A one-element separator array lets Split take a string separator together with
        ' StringSplitOptions.
        Dim splPerm(0) As String
        splPerm(0) = "#"
        Dim SeperatedPermsArray As String()
        Dim ispresent As Boolean = False
        'This function compares the stored permissions with currently available principal's permission information and retrieve the equal permissions
        Try
            SeperatedPermsArray = StoredPermissions.Split(splPerm, StringSplitOptions.RemoveEmptyEntries)
            ' When IsFullControlPermission returns True, the pieces are not compared one by one.
            If IsFullControlPermission(SeperatedPermsArray) = False Then
                For Each perm In SeperatedPermsArray
                    If Not String.IsNullOrEmpty(perm) Then
                        ' Duplicates are dropped so a permission stored twice counts once among
                        ' the extras.
                        If Not PresentpermList.Contains(perm) Then
                            PresentpermList.Add(perm)
                        End If
                    End If
                Next

                ' An empty SelectedPermissions never matches, because IsListMatchesExactly sets
                ' its result only inside its loop.
                If IsListMatchesExactly(PresentpermList, SelectedPermissions, ispresent, ExtrapermList) = True Then
                    ' Both outputs are cleared only on a match, so results from an earlier call
                    ' survive a failed match.
                    PresentPermissions.Clear()
                    Extrapermissions.Clear()

                    For Each itm In SelectedPermissions
                        PresentPermissions.Add(itm)
                    Next

                    If ispresent = True Then
                        ' Assigning to the ByRef parameter rebinds the caller's variable to
                        ' ExtrapermList rather than copying into the caller's list; other
                        ' references to the old list keep its old contents.
                        Extrapermissions = ExtrapermList
                    End If
                End If
            Else
                ' The full-control case appends without clearing PresentPermissions, and adds
                ' "Full Control" only when it is among the selected permissions.
                If SelectedPermissions.Contains("Full Control") Then
                    PresentPermissions.Add("Full Control")
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchForEqualityPermissions")
        End Try

    End Function


    ''' <summary>
    ''' Collects every distinct stored permission of the trustee, with no comparison against
    ''' SelectedPermissions. The "#"-separated pieces are deduplicated in stored order, or the
    ''' result becomes just "Full Control" when IsFullControlPermission returns True.
    ''' </summary>
    Public Function SearchForAllEqualityPermissions1(ByRef SelectedPermissions As List(Of String),
                                                     ObjectSID As String,
                                                     StoredPermissions As String,
                                                     ByRef PresentPermissions As List(Of String),
                                                     ByRef Extrapermissions As List(Of String)) As Boolean

        Dim PresentpermList As New List(Of String)
        Dim SeperatedPerms As New List(Of String)
        Dim ExtrapermList As New List(Of String)
        Dim splPerm(0) As String
        splPerm(0) = "#"
        Dim SeperatedPermsArray As String()
        Dim ispresent As Boolean = False
        'This function collects all the stored permissions of the principal
        Try
            SeperatedPermsArray = StoredPermissions.Split(splPerm, StringSplitOptions.RemoveEmptyEntries)
            If IsFullControlPermission(SeperatedPermsArray) = False Then
                For Each perm In SeperatedPermsArray
                    If Not String.IsNullOrEmpty(perm) Then
                        If Not PresentpermList.Contains(perm) Then
                            PresentpermList.Add(perm)
                        End If
                    End If
                Next
            Else
                If Not PresentpermList.Contains("Full Control") Then
                    PresentpermList.Add("Full Control")
                End If
            End If
            ' PresentPermissions is cleared and then rebound to the new list, so the caller's
            ' original list object ends up empty and the caller's variable points at the new one.
            PresentPermissions.Clear()
            PresentPermissions = PresentpermList
        Catch ex As Exception
            ' Errors here are logged under the SearchForEqualityPermissions label, so entries from
            ' both functions look alike in the log.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchForEqualityPermissions")
        End Try

    End Function
    ''' <summary>
    ''' Tests that every entry of SelectedPermissionsList appears in PresentPermissionList; order
    ''' and extra present entries do not matter, so this checks containment rather than equality. On
    ''' a match, each non-empty present entry missing from the selection is appended once to
    ''' ExtraPermissionsList. Example: present [Read, Write, Delete] with selected [Read, Write]
    ''' gives True and extras [Delete]; an empty selection gives False.
    ''' </summary>
    Public Function IsListMatchesExactly(PresentPermissionList As List(Of String),
                                         SelectedPermissionsList As List(Of String),
                                         ByRef IsExtraPermissionsPresent As Boolean, ByRef ExtraPermissionsList As List(Of String)) As Boolean

        Dim IsListMatched As Boolean = False
        Try
            'This function compares the given permission strings also used to find the extra permission
            IsExtraPermissionsPresent = False
            For Each itm In SelectedPermissionsList
                If PresentPermissionList.Contains(itm) Then
                    IsListMatched = True
                Else
                    IsListMatched = False
                    ' The first selected entry missing from the present list ends the check with
                    ' False.
                    Exit For
                End If
            Next
            If IsListMatched = True Then
                For Each extra In PresentPermissionList
                    If Not String.IsNullOrEmpty(extra) Then
                        If Not SelectedPermissionsList.Contains(extra) Then
                            ' ExtraPermissionsList is appended to, not cleared, so entries the
                            ' caller already put in it stay there and also make
                            ' IsExtraPermissionsPresent True.
                            If (ExtraPermissionsList.Contains(extra)) = False Then
                                ExtraPermissionsList.Add(extra)
                            End If
                        End If
                    End If
                Next
                If ExtraPermissionsList.Count > 0 Then
                    IsExtraPermissionsPresent = True
                End If

            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsListMatchesExactly")
        End Try
        ' After an exception, the result reached so far is returned.
        Return IsListMatched
    End Function
    ''' <summary>
    ''' Same containment test with the roles named differently: every ReferenceList entry must be in
    ''' ToCompareList, and extras are ToCompareList entries outside ReferenceList. Calling it with
    ''' (selected, present) matches IsListMatchesExactly(present, selected), including the
    ''' empty-selection False result and the append-only extras list.
    ''' </summary>
    Public Function IsListMatchesExactly_BACK(ReferenceList As List(Of String),
                                         ToCompareList As List(Of String),
                                         ByRef IsExtraPermissionsPresent As Boolean, ByRef ExtraPermissionsList As List(Of String)) As Boolean

        Dim IsListMatched As Boolean = False
        Try
            'This function compares the given permission strings also used to find the extra permission
            IsExtraPermissionsPresent = False
            For Each itm In ReferenceList
                If ToCompareList.Contains(itm) Then
                    IsListMatched = True
                Else
                    IsListMatched = False
                    Exit For
                End If
            Next
            If IsListMatched = True Then
                For Each extra In ToCompareList
                    If Not String.IsNullOrEmpty(extra) Then
                        If Not ReferenceList.Contains(extra) Then
                            If (ExtraPermissionsList.Contains(extra)) = False Then
                                ExtraPermissionsList.Add(extra)
                            End If
                        End If
                    End If
                Next
                If ExtraPermissionsList.Count > 0 Then
                    IsExtraPermissionsPresent = True
                End If

            End If
        Catch ex As Exception
            ' Errors here are logged under the IsListMatchesExactly label, shared with the
            ' function above.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsListMatchesExactly")
        End Try
        Return IsListMatched
    End Function

#End Region

#End Region

End Class
