' Builds effective-permission data for one folder or file by reading its access control list,
' sorting each rule by the kind of account that holds it, and handing the result to the per-user
' and per-group resolvers. SeperateUserAndGroupsFromAceList_UsingDictionary_FolderFile turns the
' ACL into paired dictionaries: a set of SIDs per account kind, plus a permission map keyed by SID
' with an allow/deny and inherited/non-inherited suffix. For Report225 it also adds the accounts
' listed in Dic_ReportLevel before calling the single-report resolver. For every other report it
' calls GetUsersEffectivePermissionFromDictionary_FileFolder, which looks up domain controller
' details in the shared domainCollection cache. That method then combines each user's own rights
' with the rights of matching groups and well-known SIDs.
Imports ntfsm = Pelvera.NTFSSecurityManagementSuite.Common
Imports System.Data.OleDb
Imports Pelvera.NTFSAuditor.DynamicAccessControl
Imports System.Threading.Tasks.Dataflow
Imports System.IO
Imports System.Data.SqlClient
Imports System.Text
Imports System.DirectoryServices
Imports DocumentFormat.OpenXml.Wordprocessing
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Threading
Imports BaseClasses

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Full path of the asset being processed; set at the start of each ACL scan so other members
    ''' of the class can read it.
    ''' </summary>
    Private currentAssetName As String
    ''' <summary>
    ''' Maps each account name to a list whose first entry, when not empty, is where that account's
    ''' SID is looked up first. Only the Report225 path reads it.
    ''' </summary>
    Private Dic_ReportLevel As Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' Cache of domain controller details shared across calls, keyed by the upper-cased domain
    ''' name. Every read and write here happens inside SyncLock on the dictionary itself.
    ''' </summary>
    Private domainCollection As Dictionary(Of String, DomainDCInfo)

    ''' <summary>
    ''' Reads the ACL of assetName and fills six local dictionaries, then passes them on to a
    ''' resolver chosen by ReportId. Any exception, such as an unreachable path, is logged and ends
    ''' processing for this asset only.
    ''' </summary>
    Private Sub SeperateUserAndGroupsFromAceList_UsingDictionary_FolderFile(ByRef assetID As String, ByRef assetType As String, ByRef assetName As String, ByVal serverName As String, ByVal domainName As String)
        Dim effectivePermission, aliasPermissions As Dictionary(Of String, String)
        Dim authorizationRuleCollection As AuthorizationRuleCollection
        Dim assetNameDirectorySecurity As DirectorySecurity = Nothing
        authorizationRuleCollection = Nothing
        ' These three act as sets: the key and the value are both the SID string, except where the
        ' Report225 path stores "NEXP" as the value.
        Dim aliases, assetSidUsers, wellKnownSids As Dictionary(Of String, String)
        Dim groupNames As String
        Dim assetServerName As String = String.Empty
        ' Permission maps are keyed by SID plus a suffix: ALLOW or DENY for inherited rules,
        ' "$AllowNI" or "$DenyNI" for non-inherited ones. Each value holds the rights text that
        ' GetAceRights returns.
        Dim userPermissions As New Dictionary(Of String, String)
        aliasPermissions = New Dictionary(Of String, String)
        Dim wellKnownSidPermissions As New Dictionary(Of String, String)
        assetSidUsers = New Dictionary(Of String, String)
        aliases = New Dictionary(Of String, String)
        wellKnownSids = New Dictionary(Of String, String)
        effectivePermission = New Dictionary(Of String, String)
        groupNames = ""

        Dim FileFolderDetails As FileSystemAccessRule
        Try
            ' The server part of the UNC path is stored in AssignedServerName and is also used
            ' when translating SIDs, so the names are resolved on the machine that holds the
            ' asset.
            assetServerName = GetServerNameFromUNCPath(assetName)
            AssignedServerName = assetServerName
            currentAssetName = assetName
            assetNameDirectorySecurity = Directory.GetAccessControl(assetName)
            ' With ExcludeInheritance set, only explicit rules are read. In that case the ALLOW
            ' and DENY suffixed keys are never created.
            If ExcludeInheritance Then
                authorizationRuleCollection = assetNameDirectorySecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
            Else
                authorizationRuleCollection = assetNameDirectorySecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))
            End If
            ' groupNames comes back from this call and is passed on to both resolvers below.
            GetUsersAndGroups_UsingDictionaryFromAuthRules(assetNameDirectorySecurity, serverName, groupNames)

            Dim WID As String = String.Empty
            Dim SID As String = String.Empty
            Dim atType As String = String.Empty
            Dim factype As String = String.Empty
            Dim Pat As String = String.Empty
            For Each FileFolderDetails In authorizationRuleCollection
                ' WID receives the account kind, which the If chain below compares against
                ' "Alias", "Group", "User" and "Well Known Sid". A rule whose kind matches none of
                ' these is skipped.
                TranslateAccountSid(CType(FileFolderDetails.IdentityReference, SecurityIdentifier), assetServerName, SID, WID, "")
                ' The rights text is computed once per rule and goes into whichever permission map
                ' the rule falls into.
                factype = GetAceRights(FileFolderDetails.FileSystemRights)
                atType = factype

                ' Any rule that is not Allow is handled in the Else branch, which uses the DENY
                ' and "$DenyNI" suffixes.
                If FileFolderDetails.AccessControlType = Security.AccessControl.AccessControlType.Allow Then
                    ' Aliases and groups share one set and one permission map, so the resolvers
                    ' treat them the same way.
                    If (WID = "Alias") Or (WID = "Group") Then
                        ' The SID is added to the set even when a permission entry for it already
                        ' exists, because the set is what drives the resolver loops.
                        If aliases.ContainsKey(FileFolderDetails.IdentityReference.Value) = False Then
                            aliases.Add(FileFolderDetails.IdentityReference.Value, FileFolderDetails.IdentityReference.Value)
                        End If
                        ' Inherited allow rules go under the ALLOW suffix. Keeping them apart from
                        ' "$AllowNI" lets the report tell inherited rights from explicit ones.
                        If FileFolderDetails.IsInherited = True Then
                            If aliasPermissions.ContainsKey(FileFolderDetails.IdentityReference.Value & ALLOW) = False Then
                                aliasPermissions.Add(FileFolderDetails.IdentityReference.Value & ALLOW, factype)
                            Else
                                Dim ExtractedAceValue As String = String.Empty
                                Dim SBAddAtceValue As New System.Text.StringBuilder
                                aliasPermissions.TryGetValue(FileFolderDetails.IdentityReference.Value & ALLOW, ExtractedAceValue)
                                ' When a SID has several rules of the same kind, the new text is
                                ' placed before the stored text. If the stored value is "B" and
                                ' this rule gives "A", the entry becomes "AB".
                                SBAddAtceValue.Append(factype).Append(ExtractedAceValue)
                                aliasPermissions(FileFolderDetails.IdentityReference.Value & ALLOW) = SBAddAtceValue.ToString
                                SBAddAtceValue = Nothing
                                ExtractedAceValue = Nothing
                            End If
                        Else
                            ' Non-inherited allow rules for a group are kept under "$AllowNI" and
                            ' are combined the same way when there are duplicates.
                            If aliasPermissions.ContainsKey(FileFolderDetails.IdentityReference.Value & "$AllowNI") = False Then
                                aliasPermissions.Add(FileFolderDetails.IdentityReference.Value & "$AllowNI", factype)
                            Else
                                Dim ExtractedAceValue As String = String.Empty
                                Dim SBAddAtceValue As New System.Text.StringBuilder
                                aliasPermissions.TryGetValue(FileFolderDetails.IdentityReference.Value & "$AllowNI", ExtractedAceValue)
                                SBAddAtceValue.Append(factype).Append(ExtractedAceValue)
                                aliasPermissions(FileFolderDetails.IdentityReference.Value & "$AllowNI") = SBAddAtceValue.ToString
                                SBAddAtceValue = Nothing
                                ExtractedAceValue = Nothing
                            End If
                        End If
                    ElseIf (WID = "User") Then
                        ' User SIDs go into assetSidUsers, which is the outer loop of the per-user
                        ' resolver.
                        If assetSidUsers.ContainsKey(FileFolderDetails.IdentityReference.Value) = False Then
                            assetSidUsers.Add(FileFolderDetails.IdentityReference.Value, FileFolderDetails.IdentityReference.Value)
                        End If
                        If (FileFolderDetails.IsInherited = True) Then
                            ' Same suffix scheme as for groups, applied to the user permission
                            ' map.
                            If userPermissions.ContainsKey(FileFolderDetails.IdentityReference.Value & ALLOW) = False Then
                                userPermissions.Add(FileFolderDetails.IdentityReference.Value & ALLOW, factype)
                            Else
                                Dim ExtractedAceValue As String = String.Empty
                                Dim SBAddAtceValue As New System.Text.StringBuilder
                                userPermissions.TryGetValue(FileFolderDetails.IdentityReference.Value & ALLOW, ExtractedAceValue)
                                SBAddAtceValue.Append(factype).Append(ExtractedAceValue)
                                userPermissions(FileFolderDetails.IdentityReference.Value & ALLOW) = SBAddAtceValue.ToString
                                SBAddAtceValue = Nothing
                                ExtractedAceValue = Nothing
                            End If
                        Else
                            If userPermissions.ContainsKey((FileFolderDetails.IdentityReference.Value & "$AllowNI")) = False Then
                                userPermissions.Add(FileFolderDetails.IdentityReference.Value & "$AllowNI", factype)
                            Else
                                Dim ExtractedAceValue As String = String.Empty
                                Dim SBAddAtceValue As New System.Text.StringBuilder
                                userPermissions.TryGetValue(FileFolderDetails.IdentityReference.Value & "$AllowNI", ExtractedAceValue)
                                SBAddAtceValue.Append(factype).Append(ExtractedAceValue)
                                userPermissions(FileFolderDetails.IdentityReference.Value & "$AllowNI") = SBAddAtceValue.ToString
                                SBAddAtceValue = Nothing
                                ExtractedAceValue = Nothing
                            End If
                        End If

                    ElseIf (WID = "Well Known Sid") Then

                        ' Well-known SIDs are kept apart because the resolver only merges the
                        ' Everyone and Authenticated Users SIDs into users.
                        If wellKnownSids.ContainsKey(FileFolderDetails.IdentityReference.Value) = False Then
                            wellKnownSids.Add(FileFolderDetails.IdentityReference.Value, FileFolderDetails.IdentityReference.Value)
                        End If
                        If FileFolderDetails.IsInherited = True Then
                            If wellKnownSidPermissions.ContainsKey(FileFolderDetails.IdentityReference.Value & ALLOW) = False Then
                                wellKnownSidPermissions.Add(FileFolderDetails.IdentityReference.Value & ALLOW, factype)
                            Else
                                Dim ExtractedAceValue As String = String.Empty
                                Dim SBAddAtceValue As New System.Text.StringBuilder
                                wellKnownSidPermissions.TryGetValue(FileFolderDetails.IdentityReference.Value & ALLOW, ExtractedAceValue)
                                SBAddAtceValue.Append(factype).Append(ExtractedAceValue)
                                wellKnownSidPermissions(FileFolderDetails.IdentityReference.Value & ALLOW) = SBAddAtceValue.ToString
                                SBAddAtceValue = Nothing
                                ExtractedAceValue = Nothing
                            End If
                        Else
                            If wellKnownSidPermissions.ContainsKey(FileFolderDetails.IdentityReference.Value & "$AllowNI") = False Then
                                wellKnownSidPermissions.Add(FileFolderDetails.IdentityReference.Value & "$AllowNI", factype)
                            Else
                                Dim ExtractedAceValue As String = String.Empty
                                Dim SBAddAtceValue As New System.Text.StringBuilder
                                wellKnownSidPermissions.TryGetValue(FileFolderDetails.IdentityReference.Value & "$AllowNI", ExtractedAceValue)
                                SBAddAtceValue.Append(factype).Append(ExtractedAceValue)
                                wellKnownSidPermissions(FileFolderDetails.IdentityReference.Value & "$AllowNI") = SBAddAtceValue.ToString
                                SBAddAtceValue = Nothing
                                ExtractedAceValue = Nothing
                            End If
                        End If
                    End If
                Else
                    ' Deny rules use the same classification as allow rules, so one SID can have
                    ' up to four suffixed entries in its map.
                    If (WID = "Alias") Or (WID = "Group") Then
                        If aliases.ContainsKey(FileFolderDetails.IdentityReference.Value) = False Then
                            aliases.Add(FileFolderDetails.IdentityReference.Value, FileFolderDetails.IdentityReference.Value)
                        End If
                        If FileFolderDetails.IsInherited = True Then
                            ' Inherited deny rules are keyed with the DENY constant.
                            If aliasPermissions.ContainsKey(FileFolderDetails.IdentityReference.Value & DENY) = False Then
                                aliasPermissions.Add(FileFolderDetails.IdentityReference.Value & DENY, factype)
                            Else
                                Dim ExtractedAceValue As String = String.Empty
                                Dim SBAddAtceValue As New System.Text.StringBuilder
                                aliasPermissions.TryGetValue(FileFolderDetails.IdentityReference.Value & DENY, ExtractedAceValue)
                                SBAddAtceValue.Append(factype).Append(ExtractedAceValue)
                                aliasPermissions(FileFolderDetails.IdentityReference.Value & DENY) = SBAddAtceValue.ToString
                                SBAddAtceValue = Nothing
                                ExtractedAceValue = Nothing
                            End If
                        Else
                            ' Explicit deny rules are keyed with "$DenyNI". Duplicates are
                            ' combined with the new text placed first, as for allow rules.
                            If aliasPermissions.ContainsKey(FileFolderDetails.IdentityReference.Value & "$DenyNI") = False Then
                                aliasPermissions.Add(FileFolderDetails.IdentityReference.Value & "$DenyNI", factype)
                            Else
                                Dim ExtractedAceValue As String = String.Empty
                                Dim SBAddAtceValue As New System.Text.StringBuilder
                                aliasPermissions.TryGetValue(FileFolderDetails.IdentityReference.Value & "$DenyNI", ExtractedAceValue)
                                SBAddAtceValue.Append(factype).Append(ExtractedAceValue)
                                aliasPermissions(FileFolderDetails.IdentityReference.Value & "$DenyNI") = SBAddAtceValue.ToString
                                SBAddAtceValue = Nothing
                                ExtractedAceValue = Nothing
                            End If
                        End If
                    ElseIf (WID = "User") Then
                        ' A user that appears only in deny rules is still added to assetSidUsers,
                        ' so it is still processed by the resolver.
                        If assetSidUsers.ContainsKey(FileFolderDetails.IdentityReference.Value) = False Then
                            assetSidUsers.Add(FileFolderDetails.IdentityReference.Value, FileFolderDetails.IdentityReference.Value)
                        End If
                        If FileFolderDetails.IsInherited = True Then
                            If userPermissions.ContainsKey(FileFolderDetails.IdentityReference.Value & DENY) = False Then
                                userPermissions.Add(FileFolderDetails.IdentityReference.Value & DENY, factype)
                            Else
                                Dim ExtractedAceValue As String = String.Empty
                                Dim SBAddAtceValue As New System.Text.StringBuilder
                                userPermissions.TryGetValue(FileFolderDetails.IdentityReference.Value & DENY, ExtractedAceValue)
                                SBAddAtceValue.Append(factype).Append(ExtractedAceValue)
                                userPermissions(FileFolderDetails.IdentityReference.Value & DENY) = SBAddAtceValue.ToString
                                SBAddAtceValue = Nothing
                                ExtractedAceValue = Nothing
                            End If
                        Else
                            If userPermissions.ContainsKey(FileFolderDetails.IdentityReference.Value & "$DenyNI") = False Then
                                userPermissions.Add(FileFolderDetails.IdentityReference.Value & "$DenyNI", factype)
                            Else
                                Dim ExtractedAceValue As String = String.Empty
                                Dim SBAddAtceValue As New System.Text.StringBuilder
                                userPermissions.TryGetValue(FileFolderDetails.IdentityReference.Value & "$DenyNI", ExtractedAceValue)
                                SBAddAtceValue.Append(factype).Append(ExtractedAceValue)
                                userPermissions(FileFolderDetails.IdentityReference.Value & "$DenyNI") = SBAddAtceValue.ToString
                                SBAddAtceValue = Nothing
                                ExtractedAceValue = Nothing
                            End If
                        End If
                    ElseIf (WID = "Well Known Sid") Then
                        ' Well-known SIDs from deny rules join the same set as those from allow
                        ' rules.
                        If wellKnownSids.ContainsKey(FileFolderDetails.IdentityReference.Value) = False Then
                            wellKnownSids.Add(FileFolderDetails.IdentityReference.Value, FileFolderDetails.IdentityReference.Value)
                        End If
                        If FileFolderDetails.IsInherited = True Then
                            If wellKnownSidPermissions.ContainsKey(FileFolderDetails.IdentityReference.Value & DENY) = False Then
                                wellKnownSidPermissions.Add(FileFolderDetails.IdentityReference.Value & DENY, factype)
                            Else
                                Dim ExtractedAceValue As String = String.Empty
                                Dim SBAddAtceValue As New System.Text.StringBuilder
                                wellKnownSidPermissions.TryGetValue(FileFolderDetails.IdentityReference.Value & DENY, ExtractedAceValue)
                                SBAddAtceValue.Append(factype).Append(ExtractedAceValue)
                                wellKnownSidPermissions(FileFolderDetails.IdentityReference.Value & DENY) = SBAddAtceValue.ToString
                                SBAddAtceValue = Nothing
                                ExtractedAceValue = Nothing
                            End If
                        Else
                            If wellKnownSidPermissions.ContainsKey(FileFolderDetails.IdentityReference.Value & "$DenyNI") = False Then
                                wellKnownSidPermissions.Add(FileFolderDetails.IdentityReference.Value & "$DenyNI", factype)
                            Else
                                Dim ExtractedAceValue As String = String.Empty
                                Dim SBAddAtceValue As New System.Text.StringBuilder
                                wellKnownSidPermissions.TryGetValue(FileFolderDetails.IdentityReference.Value & "$DenyNI", ExtractedAceValue)
                                SBAddAtceValue.Append(factype).Append(ExtractedAceValue)
                                wellKnownSidPermissions(FileFolderDetails.IdentityReference.Value & "$DenyNI") = SBAddAtceValue.ToString
                                SBAddAtceValue = Nothing
                                ExtractedAceValue = Nothing
                            End If
                        End If
                    End If
                End If
            Next

            ' Every report except Report225 goes to the general resolver. Report225 first adds the
            ' accounts from Dic_ReportLevel that are not already on the ACL.
            If ReportId <> "Report225" Then
                ' The alias permission map is passed as assetOtherAccounts, and the well-known
                ' permission map as assetWellknownAllowNoninherited. Both hold every suffix, not
                ' only non-inherited entries.
                GetUsersEffectivePermissionFromDictionary_FileFolder(serverName, assetSidUsers, userPermissions, aliases, aliasPermissions, wellKnownSids, wellKnownSidPermissions, assetID, assetType, assetName, domainName, groupNames)
            Else
                Dim Tempresult As String
                Dim sec_group As String
                Dim ActType As String
                Dim StrIdentifier As String
                Dim SecurityGroupUsers As List(Of String)
                Dim ReportLevel1 As String
                ' Each account name is turned into a SID and translated back. The account is added
                ' only when the translated name matches the configured name.
                For Each AccountName As String In Dic_ReportLevel.Keys
                    Tempresult = String.Empty
                    sec_group = String.Empty
                    ActType = String.Empty
                    StrIdentifier = String.Empty
                    SecurityGroupUsers = New List(Of String)
                    ReportLevel1 = String.Empty
                    ReportLevel1 = AccountName
                    Dic_ReportLevel.TryGetValue(AccountName, SecurityGroupUsers)
                    ' The lookup is the same whether or not IsInteractive is "Y": first at the
                    ' location in the list's first entry, then at serverName.
                    If IsInteractive <> "Y" Then
                        ' With an empty list no lookup is made. Tempresult stays empty and the
                        ' failure is logged below.
                        If SecurityGroupUsers.Count > 0 Then
                            If Not String.IsNullOrEmpty(SecurityGroupUsers(0).ToString()) Then
                                Tempresult = GetAccountSid(AccountName, SecurityGroupUsers(0).ToString())
                            End If
                            ' Fallback: if the lookup at the listed location gives nothing, the
                            ' account is looked up at the server passed in.
                            If String.IsNullOrEmpty(Tempresult) Then
                                Tempresult = GetAccountSid(AccountName, serverName)
                            End If
                        End If
                    Else
                        If SecurityGroupUsers.Count > 0 Then
                            If Not String.IsNullOrEmpty(SecurityGroupUsers(0).ToString()) Then
                                Tempresult = GetAccountSid(AccountName, SecurityGroupUsers(0).ToString())
                            End If
                            If String.IsNullOrEmpty(Tempresult) Then
                                Tempresult = GetAccountSid(AccountName, serverName)
                            End If
                        End If
                    End If
                    ' Only a non-empty SID string is parsed. This keeps the SecurityIdentifier
                    ' constructor from receiving an empty value.
                    If Not String.IsNullOrEmpty(Tempresult) Then
                        Dim secID As SecurityIdentifier = New SecurityIdentifier(Tempresult)
                        TranslateAccountSid(secID, serverName, sec_group, ActType, "")

                        ' The translation succeeded but the account is unknown on serverName. This
                        ' is logged, and the name comparison below will then not match.
                        If String.Equals(sec_group, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then
                            WriteToLog(Err.Number, "Unable to translate the account" & Space(1) & ReportLevel1 & Space(1) & "on" & Space(1) & serverName, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionaryFolderFile")
                        End If
                    Else
                        WriteToLog(Err.Number, "Unable to translate the account" & Space(1) & ReportLevel1 & Space(1) & "on" & Space(1) & serverName, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionaryFolderFile")
                    End If


                    ' The comparison ignores case. For example, "DOMAIN\Sales" matches
                    ' "domain\sales", but an unresolved account leaves sec_group empty and is
                    ' skipped.
                    If (String.Compare(ReportLevel1, sec_group, True) = 0) Then
                        Select Case ActType
                            Case "User"
                                ' effectivePermission collects every matched SID, whether or not
                                ' it is on the ACL, and is passed to the Report225 resolver.
                                If effectivePermission.ContainsKey(Tempresult) = False Then
                                    effectivePermission.Add(Tempresult, Tempresult)
                                End If
                                If assetSidUsers.ContainsKey(Tempresult) = False Then
                                    ' An account not found on the ACL is added with the value
                                    ' "NEXP" and an empty "$AllowNI" permission entry. That key
                                    ' cannot already exist, because permission keys are only
                                    ' created together with their SID in the set.
                                    assetSidUsers.Add(Tempresult, "NEXP")
                                    userPermissions.Add(Tempresult & "$AllowNI", "")
                                End If
                            Case "Group", "Alias"
                                If Not effectivePermission.ContainsKey(Tempresult) Then
                                    effectivePermission.Add(Tempresult, Tempresult)
                                End If
                                If aliases.ContainsKey(Tempresult) = False Then
                                    aliases.Add(Tempresult, "NEXP")
                                    aliasPermissions.Add(Tempresult & "$AllowNI", "")
                                End If
                            Case "Well Known Sid"
                                If Not effectivePermission.ContainsKey(Tempresult) Then
                                    effectivePermission.Add(Tempresult, Tempresult)
                                End If
                                If wellKnownSids.ContainsKey(Tempresult) = False Then
                                    wellKnownSids.Add(Tempresult, "NEXP")
                                    wellKnownSidPermissions.Add(Tempresult & "$AllowNI", "")
                                End If
                        End Select
                    End If
                Next

                ' This resolver receives both the ACL-derived maps and the added accounts,
                ' together with effectivePermission.
                GetEffectivePermissionSingleReportType225(assetSidUsers, userPermissions, aliases, aliasPermissions, wellKnownSids, wellKnownSidPermissions, assetID, assetType, assetName, domainName, effectivePermission, groupNames, serverName)

            End If


        Catch ex As Exception
            ' This catch covers both the ACL read and the resolvers, so a failure anywhere skips
            ' the rest of this asset.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionaryFOLDERFILEAsync")

        End Try
    End Sub

    ''' <summary>
    ''' For each user SID, merges in the permissions of the groups it belongs to and of the Everyone
    ''' and Authenticated Users SIDs. It then builds a remarks text naming where the rights came
    ''' from and sends it with the user's permissions for output. After that, group and well-known
    ''' entries are resolved for their members.
    ''' </summary>
    Private Sub GetUsersEffectivePermissionFromDictionary_FileFolder(ByVal serverName As String, ByRef assetSIDUsers As Dictionary(Of String, String), ByRef assetAllowInheritedPermissionsUser As Dictionary(Of String, String), ByRef assetAliases As Dictionary(Of String, String), ByRef assetOtherAccounts As Dictionary(Of String, String), ByRef assetWellKnownSIDs As Dictionary(Of String, String), ByRef assetWellknownAllowNoninherited As Dictionary(Of String, String), ByRef assetID As String, ByRef assetType As String, ByVal assetName As String, ByVal domainName As String, ByVal groupNames As String)
        Dim aceValueList, remarksExtractedFromAssetPlaceHolder As String
        Dim readFromAssetPlaceHolder As String = String.Empty
        Dim readFromAssetPlaceHolderSecId As String = String.Empty
        remarksExtractedFromAssetPlaceHolder = String.Empty
        aceValueList = String.Empty

        Dim IsHasRights As Boolean
        Dim arrOfAliases As List(Of String)
        Dim domainControllerinfo As DomainDCInfo
        Dim SBPlaceHolder As StringBuilder
        Dim domainDCName As String
        Dim aceDetailsFilefolder As String = String.Empty
        arrOfAliases = New List(Of String)
        SBPlaceHolder = New StringBuilder
        domainControllerinfo = Nothing
        domainDCName = String.Empty
        Dim Password As String
        Dim UserName As String = String.Empty
        Password = String.Empty
        IsHasRights = False
        Dim domainObject As Object = Nothing

        Try
            ' Domain controller details are needed only when a domain name is given. Otherwise
            ' domainControllerinfo stays Nothing for the membership checks.
            If Not String.IsNullOrEmpty(domainName) Then
                SyncLock domainCollection
                    For Each domainEntry As KeyValuePair(Of String, DomainDCInfo) In domainCollection
                        If String.Equals(domainEntry.Key, domainName, StringComparison.InvariantCultureIgnoreCase) Then
                            ' A new object is built from the cached entry so that setting
                            ' ServerName for this call does not change the shared entry.
                            domainControllerinfo = New DomainDCInfo With {.DomainName = domainEntry.Value.DomainName, .DCName = domainEntry.Value.DCName, .UserName = domainEntry.Value.UserName, .Password = domainEntry.Value.Password, .IsHasRights = domainEntry.Value.IsHasRights}
                            domainControllerinfo.ServerName = serverName
                            Exit For
                        End If
                    Next
                End SyncLock
                ' On a cache hit the credentials and rights flag are taken from the copy. On a
                ' miss the domain is resolved and the cache is filled.
                If Not IsNothing(domainControllerinfo) Then
                    domainDCName = domainControllerinfo.DCName
                    UserName = domainControllerinfo.UserName
                    Password = domainControllerinfo.Password
                    IsHasRights = domainControllerinfo.IsHasRights
                Else
                    ' The lookup and the insert happen under one lock, so two threads cannot both
                    ' add the same domain key.
                    SyncLock domainCollection
                        GetDomainControllerInfo(domainName, domainObject, domainDCName, UserName, Password, IsHasRights)
                        ' When no controller is found, domainControllerinfo stays Nothing and the
                        ' domain is not cached, so the next call tries again.
                        If domainDCName = String.Empty Then
                            WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "ProcessUserAndGroupsFromAceList")
                        ElseIf Not domainCollection.ContainsKey(domainName.ToUpper()) Then
                            domainControllerinfo = New DomainDCInfo With {.DomainName = domainName, .DCName = domainDCName, .UserName = UserName, .Password = Password, .IsHasRights = IsHasRights, .ServerName = serverName}
                            domainCollection.Add(domainName.ToUpper(), domainControllerinfo)
                        Else
                            ' If the key already exists, a local object is built from the new
                            ' values and the cached entry is left as it is.
                            domainControllerinfo = New DomainDCInfo With {.DomainName = domainName, .DCName = domainDCName, .UserName = UserName, .Password = Password, .IsHasRights = IsHasRights, .ServerName = serverName}
                        End If
                    End SyncLock
                End If
            End If

            ' Each user is resolved on its own; the list and the StringBuilder are cleared at the
            ' end of each pass.
            If assetSIDUsers.Count > 0 Then
                For Each FileFolder_Usersid As String In assetSIDUsers.Keys
                    If assetAliases.Count > 0 Then
                        For Each filefol_groups As String In assetAliases.Keys
                            aceDetailsFilefolder = String.Empty
                            ' aceDetailsFilefolder receives the text recorded for a group the user
                            ' belongs to. That text becomes one "inherited from" line in the
                            ' remarks.
                            If IsUserMemberOfGroup(FileFolder_Usersid, filefol_groups, domainControllerinfo, aceDetailsFilefolder) Then
                                arrOfAliases.Add(aceDetailsFilefolder)
                                ' The group's permission map and the user's permission map are
                                ' both passed, keyed by the group and user SIDs.
                                MergeGroupPermissionToUser(filefol_groups, FileFolder_Usersid, assetOtherAccounts, assetAllowInheritedPermissionsUser)
                            End If
                        Next

                        ' Well-known SIDs are checked for every user, whether or not there are
                        ' groups on the asset.
                        For Each wellknownSids As String In assetWellKnownSIDs.Keys
                            If Not IsGuestAccount(FileFolder_Usersid) Then
                                ' S-1-5-11 (Authenticated Users) is merged only into users that
                                ' are not guest accounts, and it is the only well-known SID named
                                ' in the remarks.
                                If wellknownSids = "S-1-5-11" Then
                                    arrOfAliases.Add("Authenticated Users")
                                    MergeGroupPermissionToUser(wellknownSids, FileFolder_Usersid, assetWellknownAllowNoninherited, assetAllowInheritedPermissionsUser)
                                End If
                            End If
                            ' S-1-1-0 (Everyone) is merged into every user, guest or not, but it
                            ' adds no remarks line.
                            If wellknownSids = "S-1-1-0" Then
                                MergeGroupPermissionToUser(wellknownSids, FileFolder_Usersid, assetWellknownAllowNoninherited, assetAllowInheritedPermissionsUser)
                            End If
                        Next
                    Else
                        ' Same well-known handling as above, used when the ACL has no group or
                        ' alias entries.
                        For Each wellknownSids As String In assetWellKnownSIDs.Keys
                            If Not IsGuestAccount(FileFolder_Usersid) Then
                                If wellknownSids = "S-1-5-11" Then
                                    arrOfAliases.Add("Authenticated Users")
                                    MergeGroupPermissionToUser(wellknownSids, FileFolder_Usersid, assetWellknownAllowNoninherited, assetAllowInheritedPermissionsUser)
                                End If
                            End If
                            If wellknownSids = "S-1-1-0" Then
                                MergeGroupPermissionToUser(wellknownSids, FileFolder_Usersid, assetWellknownAllowNoninherited, assetAllowInheritedPermissionsUser)
                            End If
                        Next
                    End If

                    ' Every gathered source adds one line. For a user matched only through
                    ' Authenticated Users, the text is INHERITEDFRO, a space, "Authenticated
                    ' Users", CRLF, then "Explicitly assigned".
                    For Each group_data As String In arrOfAliases
                        If SBPlaceHolder.ToString <> "" Then
                            SBPlaceHolder.Append(INHERITEDFRO).Append(Space(1)).Append(group_data).Append(vbCrLf)
                        Else
                            SBPlaceHolder.Append(INHERITEDFRO).Append(Space(1)).Append(group_data).Append(vbCrLf)
                        End If
                    Next
                    ' "Explicitly assigned" always closes the remarks, even when no group matched.
                    SBPlaceHolder.Append("Explicitly assigned")

                    ' The user's merged permission map and the remarks text are passed on together
                    ' for this user SID.
                    GetAcevaluesFom_PlaceHolder_FileFolder(serverName, assetAllowInheritedPermissionsUser, FileFolder_Usersid, domainName, assetID, assetType, assetName, SBPlaceHolder.ToString, groupNames)
                    ' Both are reset so that one user's group sources do not appear in the next
                    ' user's remarks.
                    arrOfAliases.Clear()
                    SBPlaceHolder.Length = 0
                Next
            End If

            ' Runs after all users, so the group and well-known entries are resolved once per
            ' asset, each with its own permission map.
            GetEffectivePermissionForGroupMember(serverName, assetOtherAccounts, assetAliases, assetID, assetType, assetName)
            GetEffectivePermissionForGroupMember(serverName, assetWellknownAllowNoninherited, assetWellKnownSIDs, assetID, assetType, assetName)

        Catch ex As Exception
            ' A failure while resolving one user stops the remaining users and group members for
            ' this asset, and is logged.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetUsersEffectivePermissionFromDictionary_FileAsync")
        Finally
            readFromAssetPlaceHolder = Nothing
            readFromAssetPlaceHolderSecId = Nothing
            aceValueList = Nothing
            remarksExtractedFromAssetPlaceHolder = Nothing
        End Try
    End Sub


End Class
