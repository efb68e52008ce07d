' Searches per-SID permission strings held in two dictionaries, one of basic and one of advanced
' permissions, and passes each match to StoreSearchCompactedPermissions for a built-in report.
' SearchEntriesForAllPrincipalPermissions is the entry point. For each ACE type it collects the
' basic permissions of one SID, then calls SearchForAllAdvancedPermissions, and also calls
' SearchAllItemsForAllFullControlPermissions when IsBasic is True. Both callees read the class
' member InheritanceMode to choose whether inherited keys, not-inherited keys or both may be
' reported. Dictionary keys are the SID joined to ALLOW or DENY, with NOTINHERITED appended for
' explicit entries, so whoever fills the dictionaries must use exactly that key shape. Every
' function catches its own exceptions and sends them to WriteToLog, so none of them throws to its
' caller.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient
Imports System.DirectoryServices
Imports System.Collections.Generic
Imports System.Security.AccessControl
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Runtime.Serialization.Formatters.Binary
Imports NTFSAuditorDataCom.SharedConstants
Imports NTFSAuditorDataCom.BuiltinChartController
Imports NTFSSecurityManagementSuite.Utilities
Imports NTFSSecurityManagementSuite.Processing
Imports NTFSSecurityManagementSuite.Common


Partial Public Class BuiltinReports

#Region "Class Members"


#End Region

#Region "Search All Items For All Full Control Permissions"

    ''' <summary>
    ''' For one SID and one ACE type, looks in the basic and the advanced dictionary under the
    ''' inherited key (SID &amp; ALLOW or SID &amp; DENY) and the not-inherited key (same plus
    ''' NOTINHERITED), four lookups in all. It reports a "Full Control" entry through the
    ''' single-permission overload of StoreSearchCompactedPermissions. Which of the four lookups may
    ''' report depends on InheritanceMode, and in mode 3 on IsExcInherited and IsExcExplicit.
    ''' IsBasic is accepted but not read here.
    ''' </summary>
    Public Function SearchAllItemsForAllFullControlPermissions(ByRef HoldingBasicPermssions As Dictionary(Of String, String),
                                                               ByRef HoldingAdvancedPermissions As Dictionary(Of String, String),
                                                               ByVal Username As String,
                                                               ByVal strFolderPath As String,
                                                               ByVal strCurrentSID As String,
                                                               ByVal InheritanceType As String,
                                                               ByVal strShareName As String,
                                                               ByVal strShareFolderName As String,
                                                               ByVal strServerName As String,
                                                               ByVal ObjectType As String, ByVal IsBasic As Boolean,
                                                               ByVal IsExcInherited As Boolean, ByVal IsExcExplicit As Boolean) As Boolean

        Dim Buffer As New List(Of String)
        Dim BufferAdvance As New List(Of String)

        Dim BoolAllowAll As Boolean
        ' Stored permission lists are "#"-separated, and RemoveEmptyEntries drops the gaps that
        ' leading or trailing separators leave. For example, "Read#Full Control#" splits into
        ' {"Read", "Full Control"}.
        Dim ExistingPermissions As String() = New String() {"#"}

        Dim TemP As String = String.Empty
        Dim ExistingAdvanPerms As String = String.Empty
        Dim ExistingBasicPerms As String()
        Dim ExistingAdvanPermsArray As String()
        Dim BasicPerm As String
        Dim AdvancedPerm As String
        Dim Allevx1 As String
        Dim Allevx2 As String
        Dim Allevx3 As String
        Dim Allevx4 As String
        Dim Denyvx1 As String
        Dim Denyvx2 As String
        Dim Denyvx3 As String
        Dim Denyvx4 As String
        ' Only one of these three flags can be set, chosen from InheritanceMode just below. They
        ' gate the inherited and not-inherited sections separately.
        Dim BoolfullcontrolInherited As Boolean = False
        Dim BoolFullControlTInherited As Boolean = False
        Dim BoolfullControlNotInherited As Boolean = False

        Try
            ' Mode 0 enables both the inherited and the not-inherited sections. Mode 1 enables
            ' only the inherited ones and mode 2 only the not-inherited ones. Mode 3 sets no flag,
            ' because its test appears directly in each condition. Any other value sets nothing,
            ' so only a mode-3 term could then pass.
            If InheritanceMode = 0 Then
                BoolfullcontrolInherited = True      'bool folder inherited
            ElseIf InheritanceMode = 1 Then
                BoolFullControlTInherited = True     'bool this folder inherited
            ElseIf InheritanceMode = 2 Then
                BoolfullControlNotInherited = True   'bool folder not inherited
            ElseIf InheritanceMode = 3 Then

            End If


            ' Only ALLOW_ONLY and DENY_ONLY are handled. Any other InheritanceType falls through
            ' and nothing is stored.
            Select Case InheritanceType
                Case ALLOW_ONLY
                    '#########Basic permissions ALLOW##########

                    If HoldingBasicPermssions.ContainsKey(strCurrentSID & ALLOW) Then

                        ' ContainsKey has already confirmed the key. If the stored value were
                        ' Nothing, TemP.Split would throw, and the Catch below would end the
                        ' search for the remaining keys.
                        HoldingBasicPermssions.TryGetValue(strCurrentSID & ALLOW, TemP)

                        ExistingBasicPerms = TemP.Split(ExistingPermissions, StringSplitOptions.RemoveEmptyEntries)

                        For Each BasicPerm In ExistingBasicPerms
                            'Folder & ThisFolder inherited
                            If BasicPerm = "Full Control" Then
                                ' VB evaluates And before Or, so this reads as inheritedFlag Or
                                ' thisFolderFlag Or (mode 3 And IsExcInherited And IsExcExplicit).
                                ' Mode 0 or 1 passes on its own. Mode 2 never passes here. Mode 3
                                ' passes only when both exclusion flags are True.
                                If BoolfullcontrolInherited = True Or BoolFullControlTInherited = True Or (InheritanceMode = 3) And IsExcInherited = True And IsExcExplicit = True Then

                                    ' YES marks the match as coming from the inherited key. The
                                    ' not-inherited sections pass NO in the same position.
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, BasicPerm, strCurrentSID, ALLOW_ONLY, YES, ObjectType)
                                    ' Leaving the loop on the first match means a key is reported
                                    ' at most once, even if "Full Control" appears in its list
                                    ' twice.
                                    Exit For
                                End If
                            End If
                        Next
                    End If

                    '##########################################
                    '##########Advanced permissions ALLOW##########

                    TemP = String.Empty

                    ' The advanced dictionary is checked separately from the basic one, so the
                    ' same SID can be reported twice for one key: once from each dictionary.
                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & ALLOW) Then

                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & ALLOW, TemP)

                        ExistingAdvanPermsArray = TemP.Split(ExistingPermissions, StringSplitOptions.RemoveEmptyEntries)

                        For Each AdvancedPerm In ExistingAdvanPermsArray
                            'Folder & ThisFolder inherited
                            If AdvancedPerm = "Full Control" Then
                                If BoolfullcontrolInherited = True Or BoolFullControlTInherited = True Or (InheritanceMode = 3) And IsExcInherited = True And IsExcExplicit = True Then

                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, AdvancedPerm, strCurrentSID, ALLOW_ONLY, YES, ObjectType)

                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    '####################################################

                    ExistingBasicPerms = Nothing
                    ' From here the NOTINHERITED keys are read. Their condition uses the
                    ' not-inherited flag instead of the this-folder flag, so mode 1 skips them.
                    ExistingAdvanPermsArray = Nothing
                    '##########Basic permissions ALLOW$NI##########

                    If HoldingBasicPermssions.ContainsKey(strCurrentSID & ALLOW & NOTINHERITED) Then

                        HoldingBasicPermssions.TryGetValue(strCurrentSID & ALLOW & NOTINHERITED, TemP)

                        ExistingBasicPerms = TemP.Split(ExistingPermissions, StringSplitOptions.RemoveEmptyEntries)

                        For Each Allevx As String In ExistingBasicPerms
                            If Allevx = "Full Control" Then
                                ' Worked case: InheritanceMode 2 sets only
                                ' BoolfullControlNotInherited, so this passes, while the inherited
                                ' sections above were skipped. With mode 1 all three terms are
                                ' False and nothing is stored.
                                If BoolfullcontrolInherited = True Or BoolfullControlNotInherited = True Or (InheritanceMode = 3) And IsExcInherited = True And IsExcExplicit = True Then

                                    ' NO records the entry as explicit (not inherited) in the
                                    ' stored result.
                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, Allevx, strCurrentSID, ALLOW_ONLY, NO, ObjectType)

                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    '###########################################

                    '##########Advanced permissions ALLOW$NI##########

                    TemP = String.Empty

                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & ALLOW & NOTINHERITED) Then

                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & ALLOW & NOTINHERITED, TemP)

                        ExistingAdvanPermsArray = TemP.Split(ExistingPermissions, StringSplitOptions.RemoveEmptyEntries)

                        For Each Allevx1 In ExistingAdvanPermsArray
                            If Allevx1 = "Full Control" Then
                                If BoolfullcontrolInherited = True Or BoolfullControlNotInherited = True Or (InheritanceMode = 3) And IsExcInherited = True And IsExcExplicit = True Then

                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, Allevx1, strCurrentSID, ALLOW_ONLY, NO, ObjectType)

                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    '############################################

                Case DENY_ONLY
                    '##########Basic permissions DENY##########
                    If HoldingBasicPermssions.ContainsKey(strCurrentSID & DENY) Then

                        ' The DENY_ONLY branch mirrors the allow branch key for key. It passes
                        ' DENY_ONLY to the store so the report can tell deny entries from allow
                        ' entries.
                        HoldingBasicPermssions.TryGetValue(strCurrentSID & DENY, TemP)

                        ExistingBasicPerms = TemP.Split(ExistingPermissions, StringSplitOptions.RemoveEmptyEntries)

                        For Each BasicPerm In ExistingBasicPerms
                            If BasicPerm = "Full Control" Then
                                If BoolfullcontrolInherited = True Or BoolFullControlTInherited = True Or (InheritanceMode = 3) And IsExcInherited = True And IsExcExplicit = True Then

                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, BasicPerm, strCurrentSID, DENY_ONLY, YES, ObjectType)

                                    Exit For
                                End If

                            End If
                        Next
                    End If
                    '###########################################

                    '##########Advanced permissions DENY##########
                    TemP = String.Empty

                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & DENY) Then

                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & DENY, TemP)

                        ExistingAdvanPermsArray = TemP.Split(ExistingPermissions, StringSplitOptions.RemoveEmptyEntries)

                        For Each AdvancedPerm In ExistingAdvanPermsArray
                            If AdvancedPerm = "Full Control" Then
                                If BoolfullcontrolInherited = True Or BoolFullControlTInherited = True Or (InheritanceMode = 3) And IsExcInherited = True And IsExcExplicit = True Then

                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, AdvancedPerm, strCurrentSID, DENY_ONLY, YES, ObjectType)

                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    '#############################################

                    '##########Basic permissions DENY$NI##########
                    ExistingBasicPerms = Nothing
                    ExistingAdvanPermsArray = Nothing

                    ' The not-inherited deny key is SID & DENY & NOTINHERITED and is gated by the
                    ' not-inherited flag, exactly like the allow case.
                    If HoldingBasicPermssions.ContainsKey(strCurrentSID & DENY & NOTINHERITED) Then

                        HoldingBasicPermssions.TryGetValue(strCurrentSID & DENY & NOTINHERITED, TemP)

                        ExistingBasicPerms = TemP.Split(ExistingPermissions, StringSplitOptions.RemoveEmptyEntries)

                        For Each Denyvx3 In ExistingBasicPerms
                            If Denyvx3 = "Full Control" Then
                                If BoolfullcontrolInherited = True Or BoolfullControlNotInherited = True Or (InheritanceMode = 3) And IsExcInherited = True And IsExcExplicit = True Then

                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, Denyvx3, strCurrentSID, DENY_ONLY, NO, ObjectType)

                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    '############################################

                    '##########Advanced permissions DENY$NI##########
                    TemP = String.Empty
                    If HoldingAdvancedPermissions.ContainsKey(strCurrentSID & DENY & NOTINHERITED) Then

                        HoldingAdvancedPermissions.TryGetValue(strCurrentSID & DENY & NOTINHERITED, TemP)

                        ExistingAdvanPermsArray = TemP.Split(ExistingPermissions, StringSplitOptions.RemoveEmptyEntries)

                        For Each Denyvx4 In ExistingAdvanPermsArray
                            If Denyvx4 = "Full Control" Then
                                If BoolfullcontrolInherited = True Or BoolfullControlNotInherited = True Or (InheritanceMode = 3) And IsExcInherited = True And IsExcExplicit = True Then

                                    StoreSearchCompactedPermissions(Username, strShareName, strShareFolderName, strFolderPath, strServerName, Denyvx4, strCurrentSID, DENY_ONLY, NO, ObjectType)

                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    '############################################
            End Select


        Catch ex As Exception
            ' Err still holds the number and description of the exception caught here. Any failure
            ' skips whatever lookups were left for this call.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAllItemsForAllFullControlPermissions")
        End Try

        ' The calls in this file make no use of the value returned here.
        Return BoolAllowAll
    End Function

#End Region

#Region "Search Entries For All Principal Permissions"

    ''' <summary>
    ''' Entry point for one SID. For each ACE type in Acetypes, it collects that SID's basic
    ''' permissions from ExistingBasicPermDict, split into inherited and not-inherited lists. It
    ''' passes both lists to SearchForAllAdvancedPermissions, which decides what to store. When
    ''' IsBasic is True, it also runs the Full Control search. ACE types other than ALLOW_ONLY and
    ''' DENY_ONLY are ignored.
    ''' </summary>
    Public Function SearchEntriesForAllPrincipalPermissions(ByRef ExistingBasicPermDict As Dictionary(Of String, String),
                                                                 ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String),
                                                                 ByVal Acetypes As List(Of String),
                                                                 ByVal SearchObjectSID As String,
                                                                 ByVal strUserName As String,
                                                                 ByVal strFolderpath As String,
                                                                 ByVal PrincipalobjectType As String,
                                                                 ByVal strFoldername As String,
                                                                 ByVal strShareFolderName As String,
                                                                 ByVal strServerName As String, ByVal ItemObjectType As String, ByVal IsBasic As Boolean, ByVal IsExcInherited As Boolean, ByVal IsExcExplicit As Boolean) As Boolean

        Dim TempStr As String = String.Empty
        Dim Stemp2 As New List(Of String)
        ' These base lists collect distinct basic permissions per allow/deny and
        ' inherited/not-inherited. They are declared outside the loop, so a repeated ACE type in
        ' Acetypes builds on what earlier passes collected.
        Dim ExistingAlloPermsBaseInherited As New List(Of String)

        Dim ExistingAlloPermsBaseNotInherited As New List(Of String)
        Dim ExistingDenyPermsBaseInherited As New List(Of String)

        Dim ExistingDenyPermsBaseNotInherited As New List(Of String)

        ' These Present* lists are created here and passed on as the extra-permission lists that
        ' every StoreSearchCompactedPermissions call in SearchForAllAdvancedPermissions receives.
        Dim PresentAllowBaseInherited As New List(Of String)
        Dim PresentAllowBaseNotInherited As New List(Of String)

        Dim PresentDenyBaseInherited As New List(Of String)

        Dim PresentDenyBaseNotInherited As New List(Of String)

        Try
            For Each Acetype As String In Acetypes

                Dim ExistingAllowPerms As String = String.Empty

                ' An empty or Nothing SID skips the search for this ACE type and logs instead. The
                ' loop then moves on to the next type.
                If Not String.IsNullOrEmpty(SearchObjectSID) Then
                    Select Case Acetype
                        Case ALLOW_ONLY
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & ALLOW) Then
                                ' ExistingAllowPerms is reused as the value buffer for every
                                ' lookup, deny ones included. It is reset to String.Empty between
                                ' lookups, so an earlier value cannot leak into the next check.
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & ALLOW, ExistingAllowPerms)

                                If Not String.IsNullOrEmpty(ExistingAllowPerms) Then

                                    Dim aa As New List(Of String)
                                    ' GetSeperatedBasicPermissions turns the stored permission
                                    ' string into a list of single permissions.
                                    aa = GetSeperatedBasicPermissions(ExistingAllowPerms)

                                    ' The whole list is accepted or dropped at once. If
                                    ' IsBasicPermission rejects it, no entry from this key reaches
                                    ' the base list.
                                    If IsBasicPermission(aa) Then
                                        For Each z As String In aa
                                            ' Contains keeps the list free of duplicates. For
                                            ' example, {"Read", "Read", "Write"} adds just "Read"
                                            ' and "Write".
                                            If ExistingAlloPermsBaseInherited.Contains(z) = False Then
                                                ExistingAlloPermsBaseInherited.Add(z)
                                            End If
                                        Next
                                    End If

                                End If
                                '#############################################

                            End If

                            ExistingAllowPerms = String.Empty
                            ' Only the allow not-inherited list is emptied before refilling, so it
                            ' always reflects this pass alone.
                            ExistingAlloPermsBaseNotInherited.Clear()
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & ALLOW & NOTINHERITED) Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & ALLOW & NOTINHERITED, ExistingAllowPerms)

                                If Not String.IsNullOrEmpty(ExistingAllowPerms) Then

                                    Dim bb As New List(Of String)
                                    bb = GetSeperatedBasicPermissions(ExistingAllowPerms)

                                    If IsBasicPermission(bb) Then

                                        For Each v As String In bb
                                            If ExistingAlloPermsBaseNotInherited.Contains(v) = False Then
                                                ExistingAlloPermsBaseNotInherited.Add(v)
                                            End If
                                        Next

                                    End If

                                End If
                            End If


                            ' The allow lists go to the advanced search. That method stores base
                            ' permissions in basic mode, or advanced matches otherwise.
                            SearchForAllAdvancedPermissions(ExistingAlloPermsBaseInherited, ExistingAlloPermsBaseNotInherited, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strFoldername, strShareFolderName, strServerName, ItemObjectType, PresentAllowBaseInherited, PresentAllowBaseNotInherited, IsBasic, IsExcInherited, IsExcExplicit)

                            '##########################################################
                            If IsBasic = True Then
                                ' Basic mode also reports explicit "Full Control" entries from
                                ' both dictionaries. SID and folder arguments are passed in the
                                ' order that the Full Control search declares them.
                                SearchAllItemsForAllFullControlPermissions(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, ALLOW_ONLY, strFoldername, strShareFolderName, strServerName, ItemObjectType, IsBasic, IsExcInherited, IsExcExplicit)
                            End If

                        ' Deny handling gathers into the two deny lists in the same way. Neither
                        ' deny list is cleared first.
                        Case DENY_ONLY

                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & DENY) Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & DENY, ExistingAllowPerms)
                                If Not String.IsNullOrEmpty(ExistingAllowPerms) Then

                                    Dim dd As New List(Of String)
                                    dd = GetSeperatedBasicPermissions(ExistingAllowPerms)

                                    If IsBasicPermission(dd) Then
                                        For Each x As String In dd
                                            If ExistingDenyPermsBaseInherited.Contains(x) = False Then
                                                ExistingDenyPermsBaseInherited.Add(x)
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                            ExistingAllowPerms = String.Empty
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & DENY & NOTINHERITED) Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & DENY & NOTINHERITED, ExistingAllowPerms)
                                If Not String.IsNullOrEmpty(ExistingAllowPerms) Then

                                    Dim ff As New List(Of String)
                                    ff = GetSeperatedBasicPermissions(ExistingAllowPerms)

                                    If IsBasicPermission(ff) Then
                                        For Each y As String In ff
                                            If ExistingDenyPermsBaseNotInherited.Contains(y) = False Then
                                                ExistingDenyPermsBaseNotInherited.Add(y)
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                            ' Same hand-off as the allow case, with the deny lists and DENY_ONLY.
                            SearchForAllAdvancedPermissions(ExistingDenyPermsBaseInherited, ExistingDenyPermsBaseNotInherited, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, strFoldername, strShareFolderName, strServerName, ItemObjectType, PresentDenyBaseInherited, PresentDenyBaseNotInherited, IsBasic, IsExcInherited, IsExcExplicit)

                            '###########################################################
                            If IsBasic = True Then
                                SearchAllItemsForAllFullControlPermissions(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, DENY_ONLY, strFoldername, strShareFolderName, strServerName, ItemObjectType, IsBasic, IsExcInherited, IsExcExplicit)
                            End If
                    End Select

                Else
                    ' This is the only path taken when the SID is empty. The message is logged
                    ' once for each ACE type in Acetypes.
                    WriteToLog(Err.Number, "Unable to translate SID", "Built-in Reports", "SearchEntriesForPrincipalPermissions")
                End If
            Next
        Catch ex As Exception
            ' Any exception stops the remaining ACE types and is logged under this method's name.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchEntriesForAllPrincipalPermissions")
        End Try

    End Function

#End Region

#Region "Search For Empty Advanced Permissions"

    ''' <summary>
    ''' Stores one report entry per inherited/not-inherited bucket of a SID for the given ACE type.
    ''' When IsBasic is False, the advanced string for each key goes through
    ''' SearchForAllEqualityPermissions, and the entry is stored if that yields view text or the
    ''' matching base list is non-empty. When IsBasic is True, the advanced lookup is skipped and
    ''' only non-empty base lists are stored. Bucket gating by InheritanceMode matches the Full
    ''' Control search.
    ''' </summary>
    Public Function SearchForAllAdvancedPermissions(ByVal PresentBaseInheritedPermissions As List(Of String), ByVal PresentBaseNotInheritedPermissions As List(Of String), ByRef HoldingAdvancePerms As Dictionary(Of String, String), ByVal strUsername As String, ByVal strFolderPath As String, ByVal strCurrentSID As String, ByVal InheritanceType As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal ItemObejectType As String, ByVal PresentBaseInheritedExtraPermisions As List(Of String), ByVal PresentBaseNotInheritedExtraPermisions As List(Of String), ByVal IsBasic As Boolean, ByVal IsExcInherited As Boolean, ByVal IsExcExplicit As Boolean) As Boolean

        Dim TempStr As String = String.Empty


        ' Output lists filled by SearchForAllEqualityPermissions and then passed to the store.
        ' They are cleared between the inherited and the not-inherited bucket.
        Dim GeneratedAdvPermForReport As New List(Of String)
        Dim GeneratedViewStr As New List(Of String)
        Dim BoolEqual As Boolean

        ' Set once an advanced-mode store has happened for a bucket. The basic-mode check tests it
        ' so a bucket is not stored twice within one call.
        Dim BoolNtNonExistingThanEqual_Inherited As Boolean = False
        Dim BoolNtNonExistingThanEqual_NotInherited As Boolean = False

        Dim BoolfullcontrolInherited As Boolean = False
        Dim BoolFullControlTInherited As Boolean = False
        Dim BoolfullControlNotInherited As Boolean = False

        '=================================================================================================================================
        Try
            If InheritanceMode = 0 Then
                BoolfullcontrolInherited = True      'bool folder inherited
            ElseIf InheritanceMode = 1 Then
                BoolFullControlTInherited = True     'bool this folder inherited
            ElseIf InheritanceMode = 2 Then
                BoolfullControlNotInherited = True   'bool folder not inherited
            ElseIf InheritanceMode = 3 Then

            End If


            Select Case InheritanceType         'the var Inheritancetype can be 'Allow' or 'Deny' type of permissions
                Case ALLOW_ONLY
                    ' The advanced lookup runs only outside basic mode. In basic mode the advanced
                    ' dictionary is never read by this method.
                    If Not IsBasic Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALLOW) Then

                            HoldingAdvancePerms.TryGetValue(strCurrentSID & ALLOW, TempStr)

                            If Not String.IsNullOrEmpty(TempStr) Then

                                ' SearchForAllEqualityPermissions compares the advanced string
                                ' against AdvancedPermissions and fills GeneratedViewStr and
                                ' GeneratedAdvPermForReport. Those two lists are read immediately
                                ' afterwards.
                                SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, TempStr, GeneratedViewStr, GeneratedAdvPermForReport)

                                If BoolfullcontrolInherited = True Or BoolFullControlTInherited = True Or (InheritanceMode = 3) And IsExcInherited = True And IsExcExplicit = True Then
                                    ' A bucket is stored if it has any base permission or any
                                    ' generated view text. For example, with no base permissions
                                    ' and one generated view entry, the store still runs.
                                    If PresentBaseInheritedPermissions.Count > 0 OrElse GeneratedViewStr.Count > 0 Then

                                        ' This is the list overload of the store. "I" and YES mark
                                        ' the inherited bucket, and both base lists are always
                                        ' passed whichever bucket is being stored.
                                        StoreSearchCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, GeneratedViewStr, GeneratedAdvPermForReport, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        BoolNtNonExistingThanEqual_Inherited = True
                                    End If
                                End If
                            End If

                        End If
                    End If

                    ' When IsBasic is True the advanced block above was skipped. The flag is
                    ' therefore still False and the generated lists are still empty, so only the
                    ' base permissions are stored.
                    If IsBasic Then
                        If BoolfullcontrolInherited = True Or BoolFullControlTInherited = True Or (InheritanceMode = 3) And IsExcInherited = True And IsExcExplicit = True Then


                            If PresentBaseInheritedPermissions.Count > 0 AndAlso BoolNtNonExistingThanEqual_Inherited = False Then
                                StoreSearchCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, GeneratedViewStr, GeneratedAdvPermForReport, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                            End If
                        End If
                    End If

                    '===========================================================================================
                    'remove entries
                    GeneratedAdvPermForReport.Clear()
                    ' Clearing here stops the not-inherited store from carrying the inherited
                    ' bucket's generated view and report entries.
                    GeneratedViewStr.Clear()

                    TempStr = String.Empty

                    If Not IsBasic Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & ALLOW & NOTINHERITED) Then

                            HoldingAdvancePerms.TryGetValue(strCurrentSID & ALLOW & NOTINHERITED, TempStr)

                            If Not String.IsNullOrEmpty(TempStr) Then

                                SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, TempStr, GeneratedViewStr, GeneratedAdvPermForReport)

                                ' The not-inherited bucket uses the not-inherited flag. Mode 1
                                ' therefore reports only the inherited bucket and mode 2 only this
                                ' one.
                                If BoolfullcontrolInherited = True Or BoolfullControlNotInherited = True Or (InheritanceMode = 3) And IsExcInherited = True And IsExcExplicit = True Then
                                    If PresentBaseNotInheritedPermissions.Count > 0 OrElse GeneratedViewStr.Count > 0 Then

                                        ' NOTINHERITED and NO mark the explicit bucket, in place
                                        ' of "I" and YES.
                                        StoreSearchCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, GeneratedViewStr, GeneratedAdvPermForReport, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        BoolNtNonExistingThanEqual_NotInherited = True

                                    End If
                                End If
                            End If

                        End If
                    End If

                    If IsBasic Then
                        If BoolfullcontrolInherited = True Or BoolfullControlNotInherited = True Or (InheritanceMode = 3) And IsExcInherited = True And IsExcExplicit = True Then


                            ' Stores the not-inherited base permissions in basic mode when at
                            ' least one was collected.
                            If PresentBaseNotInheritedPermissions.Count > 0 AndAlso BoolNtNonExistingThanEqual_NotInherited = False Then
                                StoreSearchCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, GeneratedViewStr, GeneratedAdvPermForReport, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, ALLOW_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                            End If
                        End If
                    End If

                ' The deny buckets follow the same two-step pattern as allow: an advanced lookup
                ' with equality search, then a basic-mode fallback. Each store carries DENY_ONLY.
                Case DENY_ONLY
                    '##########Deny inherited##########
                    If Not IsBasic Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & DENY) Then

                            HoldingAdvancePerms.TryGetValue(strCurrentSID & DENY, TempStr)

                            If Not String.IsNullOrEmpty(TempStr) Then


                                SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, TempStr, GeneratedViewStr, GeneratedAdvPermForReport)

                                If BoolfullcontrolInherited = True Or BoolFullControlTInherited = True Or (InheritanceMode = 3) And IsExcInherited = True And IsExcExplicit = True Then

                                    If PresentBaseInheritedPermissions.Count > 0 OrElse GeneratedViewStr.Count > 0 Then


                                        StoreSearchCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, GeneratedViewStr, GeneratedAdvPermForReport, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        BoolNtNonExistingThanEqual_Inherited = True

                                    End If
                                End If
                            End If

                        End If
                    End If

                    If IsBasic Then
                        If BoolfullcontrolInherited = True Or BoolFullControlTInherited = True Or (InheritanceMode = 3) And IsExcInherited = True And IsExcExplicit = True Then


                            If PresentBaseInheritedPermissions.Count > 0 AndAlso BoolNtNonExistingThanEqual_Inherited = False Then
                                StoreSearchCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, GeneratedViewStr, GeneratedAdvPermForReport, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, YES, ItemObejectType, "I", PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                            End If
                        End If
                    End If


                    'remove entries
                    GeneratedAdvPermForReport.Clear()
                    ' Emptied for the same reason as in the allow branch, so the not-inherited
                    ' deny store starts with no generated entries.
                    GeneratedViewStr.Clear()

                    TempStr = String.Empty
                    '##########Deny_notinherited##########
                    If Not IsBasic Then
                        If HoldingAdvancePerms.ContainsKey(strCurrentSID & DENY & NOTINHERITED) Then

                            HoldingAdvancePerms.TryGetValue(strCurrentSID & DENY & NOTINHERITED, TempStr)

                            If Not String.IsNullOrEmpty(TempStr) Then

                                SearchForAllEqualityPermissions(AdvancedPermissions, strCurrentSID, TempStr, GeneratedViewStr, GeneratedAdvPermForReport)

                                If BoolfullcontrolInherited = True Or BoolfullControlNotInherited = True Or (InheritanceMode = 3) And IsExcInherited = True And IsExcExplicit = True Then
                                    If PresentBaseNotInheritedPermissions.Count > 0 OrElse GeneratedViewStr.Count > 0 Then


                                        StoreSearchCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, GeneratedViewStr, GeneratedAdvPermForReport, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                                        BoolNtNonExistingThanEqual_NotInherited = True
                                    End If
                                End If
                            End If

                        End If
                    End If

                    If IsBasic Then
                        If BoolfullcontrolInherited = True Or BoolfullControlNotInherited = True Or (InheritanceMode = 3) And IsExcInherited = True And IsExcExplicit = True Then


                            If PresentBaseNotInheritedPermissions.Count > 0 AndAlso BoolNtNonExistingThanEqual_Inherited = False Then
                                StoreSearchCompactedPermissions(strUsername, strShareName, strShareFolderName, strFolderPath, strServerName, GeneratedViewStr, GeneratedAdvPermForReport, PresentBaseInheritedPermissions, PresentBaseNotInheritedPermissions, strCurrentSID, DENY_ONLY, NO, ItemObejectType, NOTINHERITED, PresentBaseInheritedExtraPermisions, PresentBaseNotInheritedExtraPermisions, False)
                            End If
                        End If
                    End If
            End Select

        Catch ex As Exception
            ' This logs under the name SearchForEmptyAdvancedPermissions rather than this method's
            ' name, so look for that name when searching the log.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchForEmptyAdvancedPermissions")
        End Try
        '=====================================================================================

        Return BoolEqual
    End Function

#End Region


End Class
