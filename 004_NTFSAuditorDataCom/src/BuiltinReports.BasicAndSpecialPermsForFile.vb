' Reads one file's access rules by SID and resolves each account with TranslateAccountSid. It then
' files each rule's basic-rights text and advanced-rights text into nine per-call dictionaries,
' grouped by account kind and keyed by SID plus an allow/deny and inherited/explicit suffix.
' Several later passes walk the same rule collection again, chosen by InheritanceMode, NotExact,
' NotExactAccount and related class-level settings. They set SpecialMatch, ExplicitMatch, exact
' and ExactAccountMatch, and those flags decide whether the dictionaries go to
' SearchAllItemsPermissionFromDictionary, to SearchForSpecificUsersPermissionFromDictionary or
' nowhere. The method also writes AssignedServerName and may clear mdictFilterAccounts, so state
' shared with the rest of the class changes for later calls.
Imports System.Text
Imports System.Data.SqlClient
Imports System.IO

Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.DirectoryServices
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Partial Public Class BuiltinReports


    ''' <summary>
    ''' Sorts the rules of one file by account kind (group or alias, user, well-known SID), by allow
    ''' or deny, and by inherited or explicit origin. It then applies the report's permission and
    ''' account filters and passes the result to SearchAllItemsPermissionFromDictionary or SearchForSpecificUsersPermissionFromDictionary. Any
    ''' exception is logged and swallowed, so a failing file reports nothing and the caller is not
    ''' told.
    ''' </summary>
    Private Sub SeperateBasicandSpecialPermFromAceFileListForFile(ByRef UN As String, ByRef DN As String, ByRef FilePath As String, ByRef FolderPermission As String, ByRef ComputerName As String)
        ' acl holds the file's security data and ace the rule collection read from it once. The
        ' sorting loop and every filter pass below iterate this same collection, so they all judge
        ' the same set of rules.
        Dim acl As FileSecurity = Nothing
        Dim ace As AuthorizationRuleCollection = Nothing
        ' Domain and AccountType are handed to every TranslateAccountSid call and read right after
        ' it. They are never reset between rules, so each rule is judged by whatever the latest
        ' call left in them.
        Dim Domain As String = String.Empty
        Dim AccountType As String = String.Empty
        ' ServerName comes from the UNC form of FilePath and is passed to every
        ' TranslateAccountSid call in this method.
        Dim ServerName As String = String.Empty
        ' NTFSPerm carries the current rule's basic-rights text. Each pass recomputes it before
        ' use. The common-permission checks in the account-filter passes replace an empty value
        ' with "Full Control" before comparing.
        Dim NTFSPerm As String = String.Empty
        ' AccessMask is the advanced-rights text from GetAceRights. The advanced filters split it
        ' on "#" into individual right names.
        Dim AccessMask As String = String.Empty
        Dim FullString As String = String.Empty
        Dim AccessPermission As String = String.Empty

        'ACE Variables

        Dim UserList As New Dictionary(Of String, String)
        ' Naming rule for the dictionaries: UserList, GroupList and SpecialList hold each SID
        ' string once, as both key and value. The "InclusionList" dictionaries hold the
        ' basic-rights text from InterpretAccessMaskBasicRights. UserAllowExclusionList, GroupAllow and
        ' SpecialAllow hold the advanced-rights text from GetAceRights. In all
        ' six, the key is the SID string plus a suffix: ALLOW, "$AllowNI", DENY or "$DenyNI". Deny
        ' entries go into these same "Allow" dictionaries and differ only by that suffix.
        Dim UserAllowInclusionList As New Dictionary(Of String, String)
        Dim UserAllowExclusionList As New Dictionary(Of String, String)
        ' The three name lists keep each SID only once, however many rules name it. Their Count is
        ' therefore the number of distinct accounts of that kind that have at least one filed
        ' rule.
        Dim GroupList As New Dictionary(Of String, String)
        ' A well-known SID is added to SpecialList before IsPermissionAppllicable is asked. Such a
        ' SID can therefore appear in SpecialList with no key in SpecialAllowInclusionList or
        ' SpecialAllow.
        Dim SpecialList As New Dictionary(Of String, String)
        Dim GroupAllowInclusionList As New Dictionary(Of String, String)
        Dim SpecialAllowInclusionList As New Dictionary(Of String, String)
        Dim GroupAllow As New Dictionary(Of String, String)
        Dim SpecialAllow As New Dictionary(Of String, String)


        ' SpecialMatch is raised by inherited rules and ExplicitMatch by explicit rules, mainly in
        ' the InheritanceMode 3 passes. Both are passed unchanged to whichever Search method is
        ' called.
        Dim SpecialMatch As Boolean = False
        Dim ExplicitMatch As Boolean = False
        ' exact is set by the permission-filter passes. When NotExact is True and exact ends up
        ' True, the dispatch at the end reports nothing for this file.
        Dim exact As Boolean = False
        ' ExactAccountMatch is set by the account-filter passes. With a non-empty
        ' mdictFilterAccounts and this flag True, the dispatch reports nothing for this file.
        Dim ExactAccountMatch As Boolean = False

        ' An exception at any step before the dispatch means no Search method runs for this file.
        ' Dictionaries that were already partly filled are simply dropped.
        Try
            ' AssignedServerName is class-level and is updated before the ACL is read. It
            ' therefore changes even when reading the ACL then fails.
            ServerName = GetServerNameFromUNCPath(FilePath)
            AssignedServerName = ServerName
            ' If the file is missing or its security data cannot be read, this throws. The Catch
            ' then logs the error and the file produces no output.
            acl = System.IO.File.GetAccessControl(FilePath)

            ' GetAccessRules takes (includeExplicit, includeInherited, targetType). With
            ' ExcludeInheritance set, only explicit rules come back, so every IsInherited branch
            ' below sees False and no ALLOW or DENY key is ever filled. Asking for
            ' SecurityIdentifier means IdentityReference.Value is the SID string form (S-1-...),
            ' not an account name; TranslateAccountSid does the resolving.
            If ExcludeInheritance = True Then
                ace = acl.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))
            Else
                ace = acl.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            End If

            ' Each rule is filed by three tests: allow or not, then "Alias"/"Group", "User" or
            ' "Well Known Sid", then IsInherited. That gives 2 × 3 × 2 = 12 branches. A rule whose
            ' AccountType matches none of the four strings still goes through the filter passes
            ' below but is stored in no dictionary.
            For Each ar As FileSystemAccessRule In ace
                ' The resolved name and kind come back through Domain and AccountType. The account
                ' kind chosen next depends entirely on what this call leaves in AccountType.
                TranslateAccountSid(ar.IdentityReference, ServerName, Domain, AccountType, "")

                Dim NTFSPermission As String = String.Empty
                Dim isTrue As Boolean = False
                ' After this, NTFSPerm holds the basic-rights text and NTFSPermission is replaced
                ' by the advanced-rights text. Whatever InterpretAccessMaskBasicRights wrote into
                ' NTFSPermission is therefore discarded.
                NTFSPerm = InterpretAccessMaskBasicRights(ar.FileSystemRights, isTrue, NTFSPermission)
                ' GetAceRights is computed from the same FileSystemRights value as the basic text.
                ' Both strings therefore describe one rule, and they are stored under identical
                ' keys in the paired dictionaries.
                AccessMask = GetAceRights(ar.FileSystemRights)
                FullString = NTFSPerm
                NTFSPermission = AccessMask

                ' For a FileSystemAccessRule, AccessControlType is either Allow or Deny. The Else
                ' branch below therefore handles exactly the deny rules.
                If ar.AccessControlType = System.Security.AccessControl.AccessControlType.Allow Then
                    ' "Alias" and "Group" share one set of dictionaries, so aliases and groups are
                    ' indistinguishable downstream.
                    If AccountType = "Alias" Or AccountType = "Group" Then
                        If Not (GroupList.ContainsKey(ar.IdentityReference.Value)) Then
                            GroupList.Add(ar.IdentityReference.Value, ar.IdentityReference.Value)
                        End If

                        ' Inherited allow rules use the ALLOW constant as suffix, while explicit
                        ' ones use the literal "$AllowNI". One SID can thus hold up to four keys
                        ' per dictionary: inherited allow, explicit allow, inherited deny and
                        ' explicit deny.
                        If ar.IsInherited = True Then


                            ' The first rule for a key adds it; every later rule for the same key
                            ' merges into the stored value instead of throwing on a duplicate Add.
                            If Not (GroupAllowInclusionList.ContainsKey(ar.IdentityReference.Value + ALLOW)) Then
                                GroupAllowInclusionList.Add(ar.IdentityReference.Value + ALLOW, NTFSPerm)
                            Else
                                ' Merging puts the new rule's text in front of the stored text,
                                ' with no separator. For example, if an earlier inherited allow
                                ' rule for this group stored "X" and this rule yields "Y", the
                                ' value becomes "YX". Every merge block below follows this same
                                ' order.
                                Dim stralw As String = String.Empty
                                Dim stgbl As New StringBuilder
                                GroupAllowInclusionList.TryGetValue(ar.IdentityReference.Value + ALLOW, stralw)
                                stgbl.Append(NTFSPerm).Append(stralw)
                                GroupAllowInclusionList(ar.IdentityReference.Value + ALLOW) = stgbl.ToString
                                stgbl = Nothing
                                stralw = Nothing
                            End If
                            ' GroupAllow receives the advanced-rights text under exactly the same
                            ' key as the basic text above. A reader can therefore pair the two
                            ' dictionaries entry for entry.
                            If Not (GroupAllow.ContainsKey(ar.IdentityReference.Value + ALLOW)) Then
                                GroupAllow.Add(ar.IdentityReference.Value + ALLOW, NTFSPermission)
                            Else
                                Dim stralw As String = String.Empty
                                Dim stgbl As New StringBuilder
                                GroupAllow.TryGetValue(ar.IdentityReference.Value + ALLOW, stralw)
                                stgbl.Append(NTFSPermission).Append(stralw)
                                GroupAllow(ar.IdentityReference.Value + ALLOW) = stgbl.ToString
                                stgbl = Nothing
                                stralw = Nothing
                            End If

                        Else
                            ' Explicit allow rules of groups land under SID plus "$AllowNI". With
                            ' ExcludeInheritance set, this is the only group-allow key that can
                            ' exist.
                            If Not (GroupAllowInclusionList.ContainsKey(ar.IdentityReference.Value + "$AllowNI")) Then
                                GroupAllowInclusionList.Add(ar.IdentityReference.Value + "$AllowNI", NTFSPerm)
                            Else
                                Dim stralw As String = String.Empty
                                Dim stgbl As New StringBuilder
                                GroupAllowInclusionList.TryGetValue(ar.IdentityReference.Value + "$AllowNI", stralw)
                                stgbl.Append(NTFSPerm).Append(stralw)
                                GroupAllowInclusionList(ar.IdentityReference.Value + "$AllowNI") = stgbl.ToString
                                stgbl = Nothing
                                stralw = Nothing
                            End If
                            If Not (GroupAllow.ContainsKey(ar.IdentityReference.Value + "$AllowNI")) Then
                                GroupAllow.Add(ar.IdentityReference.Value + "$AllowNI", NTFSPermission)
                            Else
                                Dim stralw As String = String.Empty
                                Dim stgbl As New StringBuilder
                                GroupAllow.TryGetValue(ar.IdentityReference.Value + "$AllowNI", stralw)
                                stgbl.Append(NTFSPermission).Append(stralw)
                                GroupAllow(ar.IdentityReference.Value + "$AllowNI") = stgbl.ToString
                                stgbl = Nothing
                                stralw = Nothing
                            End If

                        End If
                    ElseIf AccountType = "User" Then

                        ' Users are kept apart from groups so that the Search methods receive them
                        ' as a separate list and separate dictionaries.
                        If Not (UserList.ContainsKey(ar.IdentityReference.Value)) Then
                            UserList.Add(ar.IdentityReference.Value, ar.IdentityReference.Value)
                        End If


                        If ar.IsInherited = True Then
                            If Not (UserAllowInclusionList.ContainsKey(ar.IdentityReference.Value + ALLOW)) Then
                                UserAllowInclusionList.Add(ar.IdentityReference.Value + ALLOW, NTFSPerm)
                            Else
                                Dim stralw As String = String.Empty
                                Dim stgbl As New StringBuilder
                                UserAllowInclusionList.TryGetValue(ar.IdentityReference.Value + ALLOW, stralw)
                                stgbl.Append(NTFSPerm).Append(stralw)
                                UserAllowInclusionList(ar.IdentityReference.Value + ALLOW) = stgbl.ToString
                                stgbl = Nothing
                                stralw = Nothing
                            End If
                            ' Same key as the basic-text entry above, filled with the
                            ' advanced-rights text and merged newest-first.
                            If Not (UserAllowExclusionList.ContainsKey(ar.IdentityReference.Value + ALLOW)) Then
                                UserAllowExclusionList.Add(ar.IdentityReference.Value + ALLOW, NTFSPermission)
                            Else
                                Dim stralw As String = String.Empty
                                Dim stgbl As New StringBuilder
                                UserAllowExclusionList.TryGetValue(ar.IdentityReference.Value + ALLOW, stralw)
                                stgbl.Append(NTFSPermission).Append(stralw)
                                UserAllowExclusionList(ar.IdentityReference.Value + ALLOW) = stgbl.ToString
                                stgbl = Nothing
                                stralw = Nothing
                            End If
                        Else

                            ' Explicit user allow rules take the "$AllowNI" suffix, mirroring the
                            ' group branch.
                            If Not (UserAllowInclusionList.ContainsKey(ar.IdentityReference.Value + "$AllowNI")) Then
                                UserAllowInclusionList.Add(ar.IdentityReference.Value + "$AllowNI", NTFSPerm)
                            Else
                                Dim stralw As String = String.Empty
                                Dim stgbl As New StringBuilder
                                UserAllowInclusionList.TryGetValue(ar.IdentityReference.Value + "$AllowNI", stralw)
                                stgbl.Append(NTFSPerm).Append(stralw)
                                UserAllowInclusionList(ar.IdentityReference.Value + "$AllowNI") = stgbl.ToString
                                stgbl = Nothing
                                stralw = Nothing
                            End If
                            If Not (UserAllowExclusionList.ContainsKey(ar.IdentityReference.Value + "$AllowNI")) Then
                                UserAllowExclusionList.Add(ar.IdentityReference.Value + "$AllowNI", NTFSPermission)
                            Else
                                Dim stralw As String = String.Empty
                                Dim stgbl As New StringBuilder
                                UserAllowExclusionList.TryGetValue(ar.IdentityReference.Value + "$AllowNI", stralw)
                                stgbl.Append(NTFSPermission).Append(stralw)
                                UserAllowExclusionList(ar.IdentityReference.Value + "$AllowNI") = stgbl.ToString
                                stgbl = Nothing
                                stralw = Nothing
                            End If

                        End If
                    ElseIf AccountType = "Well Known Sid" Then
                        ' Well-known SIDs are listed whatever IsPermissionAppllicable returns;
                        ' only the rights dictionaries below are gated by it.
                        If Not (SpecialList.ContainsKey(ar.IdentityReference.Value)) Then
                            SpecialList.Add(ar.IdentityReference.Value, ar.IdentityReference.Value)
                        End If

                        If ar.IsInherited = True Then
                            ' IsPermissionAppllicable is asked once for each dictionary, and the
                            ' rule's text is stored only where it returns True. Rules it rejects
                            ' leave no rights entry for this SID.
                            If IsPermissionAppllicable(ar) Then
                                If Not (SpecialAllowInclusionList.ContainsKey(ar.IdentityReference.Value + ALLOW)) Then
                                    SpecialAllowInclusionList.Add(ar.IdentityReference.Value + ALLOW, NTFSPerm)
                                Else
                                    Dim stralw As String = String.Empty
                                    Dim stgbl As New StringBuilder
                                    SpecialAllowInclusionList.TryGetValue(ar.IdentityReference.Value + ALLOW, stralw)
                                    stgbl.Append(NTFSPerm).Append(stralw)
                                    SpecialAllowInclusionList(ar.IdentityReference.Value + ALLOW) = stgbl.ToString
                                    stgbl = Nothing
                                    stralw = Nothing
                                End If
                            End If
                            If IsPermissionAppllicable(ar) Then
                                If Not (SpecialAllow.ContainsKey(ar.IdentityReference.Value + ALLOW)) Then
                                    SpecialAllow.Add(ar.IdentityReference.Value + ALLOW, NTFSPermission)
                                Else
                                    Dim stralw As String = String.Empty
                                    Dim stgbl As New StringBuilder
                                    SpecialAllow.TryGetValue(ar.IdentityReference.Value + ALLOW, stralw)
                                    stgbl.Append(NTFSPermission).Append(stralw)
                                    SpecialAllow(ar.IdentityReference.Value + ALLOW) = stgbl.ToString
                                    stgbl = Nothing
                                    stralw = Nothing
                                End If
                            End If
                        Else

                            ' Explicit well-known-SID allow rules follow the same gating, under
                            ' the "$AllowNI" suffix.
                            If IsPermissionAppllicable(ar) Then
                                If Not (SpecialAllowInclusionList.ContainsKey(ar.IdentityReference.Value + "$AllowNI")) Then
                                    SpecialAllowInclusionList.Add(ar.IdentityReference.Value + "$AllowNI", NTFSPerm)
                                Else
                                    Dim stralw As String = String.Empty
                                    Dim stgbl As New StringBuilder
                                    SpecialAllowInclusionList.TryGetValue(ar.IdentityReference.Value + "$AllowNI", stralw)
                                    stgbl.Append(NTFSPerm).Append(stralw)
                                    SpecialAllowInclusionList(ar.IdentityReference.Value + "$AllowNI") = stgbl.ToString
                                    stgbl = Nothing
                                    stralw = Nothing
                                End If
                            End If
                            If IsPermissionAppllicable(ar) Then
                                If Not (SpecialAllow.ContainsKey(ar.IdentityReference.Value + "$AllowNI")) Then
                                    SpecialAllow.Add(ar.IdentityReference.Value + "$AllowNI", NTFSPermission)
                                Else
                                    Dim stralw As String = String.Empty
                                    Dim stgbl As New StringBuilder
                                    SpecialAllow.TryGetValue(ar.IdentityReference.Value + "$AllowNI", stralw)
                                    stgbl.Append(NTFSPermission).Append(stralw)
                                    SpecialAllow(ar.IdentityReference.Value + "$AllowNI") = stgbl.ToString
                                    stgbl = Nothing
                                    stralw = Nothing
                                End If
                            End If

                        End If

                    End If

                Else

                    ' Deny rules mirror the allow branch but use DENY for inherited rules and
                    ' "$DenyNI" for explicit ones. They are stored in the same dictionaries as
                    ' allow rules, so only the suffix tells them apart.
                    If AccountType = "Alias" Or AccountType = "Group" Then
                        If Not (GroupList.ContainsKey(ar.IdentityReference.Value)) Then
                            GroupList.Add(ar.IdentityReference.Value, ar.IdentityReference.Value)
                        End If

                        ' Inherited group deny: basic text under SID plus DENY, merged
                        ' newest-first like the allow keys.
                        If ar.IsInherited = True Then
                            If Not (GroupAllowInclusionList.ContainsKey(ar.IdentityReference.Value + DENY)) Then
                                GroupAllowInclusionList.Add(ar.IdentityReference.Value + DENY, NTFSPerm)
                            Else
                                Dim stralw As String = String.Empty
                                Dim stgbl As New StringBuilder
                                GroupAllowInclusionList.TryGetValue(ar.IdentityReference.Value + DENY, stralw)
                                stgbl.Append(NTFSPerm).Append(stralw)
                                GroupAllowInclusionList(ar.IdentityReference.Value + DENY) = stgbl.ToString
                                stgbl = Nothing
                                stralw = Nothing
                            End If
                            If Not (GroupAllow.ContainsKey(ar.IdentityReference.Value + DENY)) Then
                                GroupAllow.Add(ar.IdentityReference.Value + DENY, NTFSPermission)
                            Else
                                Dim stralw As String = String.Empty
                                Dim stgbl As New StringBuilder
                                GroupAllow.TryGetValue(ar.IdentityReference.Value + DENY, stralw)
                                stgbl.Append(NTFSPermission).Append(stralw)
                                GroupAllow(ar.IdentityReference.Value + DENY) = stgbl.ToString
                                stgbl = Nothing
                                stralw = Nothing
                            End If
                        Else
                            ' Explicit group deny goes under SID plus "$DenyNI" in both group
                            ' dictionaries.
                            If Not (GroupAllowInclusionList.ContainsKey(ar.IdentityReference.Value + "$DenyNI")) Then
                                GroupAllowInclusionList.Add(ar.IdentityReference.Value + "$DenyNI", NTFSPerm)
                            Else
                                Dim stralw As String = String.Empty
                                Dim stgbl As New StringBuilder
                                GroupAllowInclusionList.TryGetValue(ar.IdentityReference.Value + "$DenyNI", stralw)
                                stgbl.Append(NTFSPerm).Append(stralw)
                                GroupAllowInclusionList(ar.IdentityReference.Value + "$DenyNI") = stgbl.ToString
                                stgbl = Nothing
                                stralw = Nothing
                            End If
                            If Not (GroupAllow.ContainsKey(ar.IdentityReference.Value + "$DenyNI")) Then
                                GroupAllow.Add(ar.IdentityReference.Value + "$DenyNI", NTFSPermission)
                            Else
                                Dim stralw As String = String.Empty
                                Dim stgbl As New StringBuilder
                                GroupAllow.TryGetValue(ar.IdentityReference.Value + "$DenyNI", stralw)
                                stgbl.Append(NTFSPermission).Append(stralw)
                                GroupAllow(ar.IdentityReference.Value + "$DenyNI") = stgbl.ToString
                                stgbl = Nothing
                                stralw = Nothing
                            End If

                        End If
                    ElseIf AccountType = "User" Then
                        ' A user with both allow and deny rules is still listed once.
                        If Not (UserList.ContainsKey(ar.IdentityReference.Value)) Then
                            UserList.Add(ar.IdentityReference.Value, ar.IdentityReference.Value)
                        End If

                        If ar.IsInherited = True Then

                            ' Inherited user deny uses the DENY suffix in both user dictionaries.
                            If Not (UserAllowInclusionList.ContainsKey(ar.IdentityReference.Value + DENY)) Then
                                UserAllowInclusionList.Add(ar.IdentityReference.Value + DENY, NTFSPerm)
                            Else
                                Dim stralw As String = String.Empty
                                Dim stgbl As New StringBuilder
                                UserAllowInclusionList.TryGetValue(ar.IdentityReference.Value + DENY, stralw)
                                stgbl.Append(NTFSPerm).Append(stralw)
                                UserAllowInclusionList(ar.IdentityReference.Value + DENY) = stgbl.ToString
                                stgbl = Nothing
                                stralw = Nothing
                            End If

                            If Not (UserAllowExclusionList.ContainsKey(ar.IdentityReference.Value + DENY)) Then
                                UserAllowExclusionList.Add(ar.IdentityReference.Value + DENY, NTFSPermission)
                            Else
                                Dim stralw As String = String.Empty
                                Dim stgbl As New StringBuilder
                                UserAllowExclusionList.TryGetValue(ar.IdentityReference.Value + DENY, stralw)
                                stgbl.Append(NTFSPermission).Append(stralw)
                                UserAllowExclusionList(ar.IdentityReference.Value + DENY) = stgbl.ToString
                                stgbl = Nothing
                                stralw = Nothing
                            End If
                        Else
                            ' Explicit user deny uses "$DenyNI".
                            If Not (UserAllowInclusionList.ContainsKey(ar.IdentityReference.Value + "$DenyNI")) Then
                                UserAllowInclusionList.Add(ar.IdentityReference.Value + "$DenyNI", NTFSPerm)
                            Else
                                Dim stralw As String = String.Empty
                                Dim stgbl As New StringBuilder
                                UserAllowInclusionList.TryGetValue(ar.IdentityReference.Value + "$DenyNI", stralw)
                                stgbl.Append(NTFSPerm).Append(stralw)
                                UserAllowInclusionList(ar.IdentityReference.Value + "$DenyNI") = stgbl.ToString
                                stgbl = Nothing
                                stralw = Nothing
                            End If

                            If Not (UserAllowExclusionList.ContainsKey(ar.IdentityReference.Value + "$DenyNI")) Then
                                UserAllowExclusionList.Add(ar.IdentityReference.Value + "$DenyNI", NTFSPermission)
                            Else
                                Dim stralw As String = String.Empty
                                Dim stgbl As New StringBuilder
                                UserAllowExclusionList.TryGetValue(ar.IdentityReference.Value + "$DenyNI", stralw)
                                stgbl.Append(NTFSPermission).Append(stralw)
                                UserAllowExclusionList(ar.IdentityReference.Value + "$DenyNI") = stgbl.ToString
                                stgbl = Nothing
                                stralw = Nothing
                            End If

                        End If

                    ElseIf AccountType = "Well Known Sid" Then
                        ' As on the allow side, the SID is listed before IsPermissionAppllicable
                        ' filters its rights.
                        If Not (SpecialList.ContainsKey(ar.IdentityReference.Value)) Then
                            SpecialList.Add(ar.IdentityReference.Value, ar.IdentityReference.Value)
                        End If

                        If ar.IsInherited = True Then

                            ' Inherited well-known-SID deny rules are stored only when
                            ' IsPermissionAppllicable returns True for them.
                            If IsPermissionAppllicable(ar) Then
                                If Not (SpecialAllowInclusionList.ContainsKey(ar.IdentityReference.Value + DENY)) Then
                                    SpecialAllowInclusionList.Add(ar.IdentityReference.Value + DENY, NTFSPerm)
                                Else
                                    Dim stralw As String = String.Empty
                                    Dim stgbl As New StringBuilder
                                    SpecialAllowInclusionList.TryGetValue(ar.IdentityReference.Value + DENY, stralw)
                                    stgbl.Append(NTFSPerm).Append(stralw)
                                    SpecialAllowInclusionList(ar.IdentityReference.Value + DENY) = stgbl.ToString
                                    stgbl = Nothing
                                    stralw = Nothing
                                End If
                            End If
                            If IsPermissionAppllicable(ar) Then
                                If Not (SpecialAllow.ContainsKey(ar.IdentityReference.Value + DENY)) Then
                                    SpecialAllow.Add(ar.IdentityReference.Value + DENY, NTFSPermission)
                                Else
                                    Dim stralw As String = String.Empty
                                    Dim stgbl As New StringBuilder
                                    SpecialAllow.TryGetValue(ar.IdentityReference.Value + DENY, stralw)
                                    stgbl.Append(NTFSPermission).Append(stralw)
                                    SpecialAllow(ar.IdentityReference.Value + DENY) = stgbl.ToString
                                    stgbl = Nothing
                                    stralw = Nothing
                                End If
                            End If
                        Else

                            ' Explicit well-known-SID deny rules go under "$DenyNI", with the same
                            ' gating.
                            If IsPermissionAppllicable(ar) Then
                                If Not (SpecialAllowInclusionList.ContainsKey(ar.IdentityReference.Value + "$DenyNI")) Then
                                    SpecialAllowInclusionList.Add(ar.IdentityReference.Value + "$DenyNI", NTFSPerm)
                                Else
                                    Dim stralw As String = String.Empty
                                    Dim stgbl As New StringBuilder
                                    SpecialAllowInclusionList.TryGetValue(ar.IdentityReference.Value + "$DenyNI", stralw)
                                    stgbl.Append(NTFSPerm).Append(stralw)
                                    SpecialAllowInclusionList(ar.IdentityReference.Value + "$DenyNI") = stgbl.ToString
                                    stgbl = Nothing
                                    stralw = Nothing
                                End If
                            End If
                            If IsPermissionAppllicable(ar) Then
                                If Not (SpecialAllow.ContainsKey(ar.IdentityReference.Value + "$DenyNI")) Then
                                    SpecialAllow.Add(ar.IdentityReference.Value + "$DenyNI", NTFSPermission)
                                Else
                                    Dim stralw As String = String.Empty
                                    Dim stgbl As New StringBuilder
                                    SpecialAllow.TryGetValue(ar.IdentityReference.Value + "$DenyNI", stralw)
                                    stgbl.Append(NTFSPermission).Append(stralw)
                                    SpecialAllow(ar.IdentityReference.Value + "$DenyNI") = stgbl.ToString
                                    stgbl = Nothing
                                    stralw = Nothing
                                End If
                            End If

                        End If
                    End If

                End If

            Next ar

            ' Permission filter when InheritanceMode is 3. The flags are raised by rules
            ' whose rights are NOT among the requested ones: inherited rules raise SpecialMatch
            ' and explicit ones raise ExplicitMatch. Both flags are cleared first, so nothing from
            ' the first pass carries over.
            If NotExact = True And InheritanceMode = 3 Then
                SpecialMatch = False
                ExplicitMatch = False
                ' This pass runs only if some basic or common permission was requested. It
                ' recomputes each rule's texts, because NTFSPerm still holds the last rule's value
                ' from the sorting loop.
                If BasicPermissions.Count > 0 Or CommonPermissions.Count > 0 Then

                    Dim DirAllowAppliedPermissions As New List(Of String)
                    Dim CommonPerm As New List(Of String)
                    For Each ar As FileSystemAccessRule In ace

                        Dim NTFSPermission As String = String.Empty
                        Dim isTrue As Boolean = False
                        NTFSPerm = InterpretAccessMaskBasicRights(ar.FileSystemRights, isTrue, NTFSPermission)
                        AccessMask = GetAceRights(ar.FileSystemRights)
                        FullString = NTFSPerm
                        NTFSPermission = AccessMask
                        If BasicPermissions.Count > 0 Then
                            Dim ReceivedBasicPermissions As New List(Of String)
                            ' Only the first value returned by GetSeperatedBasicPermissions is
                            ' compared with the request. A rule whose first value is not requested
                            ' raises the flag of its origin, even if a later value would match.
                            ReceivedBasicPermissions = GetSeperatedBasicPermissions(NTFSPerm)
                            If ReceivedBasicPermissions.Count > 0 AndAlso NotExact Then
                                If BasicPermissions.Contains(ReceivedBasicPermissions(0)) = False And ar.IsInherited = True Then
                                    SpecialMatch = True
                                End If
                                If BasicPermissions.Contains(ReceivedBasicPermissions(0)) = False And ar.IsInherited = False Then
                                    ExplicitMatch = True
                                End If
                            End If
                        End If
                        If CommonPermissions.Count > 0 And NotExact = True Then
                            ' A rule with empty basic-rights text is counted as "Full Control".
                            ' The first such rule raises SpecialMatch whether it is inherited or
                            ' not. Later ones change nothing, because CommonPerm already holds the
                            ' entry.
                            If String.IsNullOrEmpty(NTFSPerm) = True Then
                                If CommonPerm.Contains("Full Control") = False Then
                                    CommonPerm.Add("Full Control")
                                    SpecialMatch = True
                                End If
                                If CommonPerm.Contains("Full Control") = False Then
                                    CommonPerm.Add("Full Control")
                                    ExplicitMatch = True
                                End If
                            End If
                        End If
                    Next ar

                End If

                ' Advanced rights are compared as a whole set per rule. Any rule whose set does
                ' not satisfy IsListMatchesExactly against AdvancedPermissions raises SpecialMatch
                ' if inherited, or ExplicitMatch if explicit.
                If AdvancedPermissions.Count > 0 Then
                    For Each ad As FileSystemAccessRule In ace
                        Dim Separator() As String = {"#"}
                        Dim ReceivedAdvancedPermissions As New List(Of String)
                        Dim exactMatch As Boolean = False
                        Dim NotReceivedAdvancedPermissions As New List(Of String)
                        ' GetAceRights text is split on "#" with empty pieces dropped, and
                        ' duplicates are skipped when copying. For example, "X#Y##X" gives the
                        ' list X, Y.
                        Dim AdvancedAttributes() As String = GetAceRights(ad.FileSystemRights).Split(Separator, StringSplitOptions.RemoveEmptyEntries)

                        If IsArrayEmpty(AdvancedAttributes) = False Then
                            For Each AdvancedAttribute As String In AdvancedAttributes
                                If String.IsNullOrEmpty(AdvancedAttribute) = False Then
                                    If ReceivedAdvancedPermissions.Contains(AdvancedAttribute) = False Then
                                        ReceivedAdvancedPermissions.Add(AdvancedAttribute)
                                    End If
                                End If

                            Next AdvancedAttribute
                        End If


                        If NotExact = True Then
                            ' IsListMatchesExactly runs once for each origin test, each time with
                            ' the same arguments. The result of the call paired with the rule's
                            ' IsInherited value decides which flag is raised.
                            If IsListMatchesExactly(ReceivedAdvancedPermissions, AdvancedPermissions, exactMatch, NotReceivedAdvancedPermissions) = False And ad.IsInherited = True Then
                                SpecialMatch = True
                            End If
                            If IsListMatchesExactly(ReceivedAdvancedPermissions, AdvancedPermissions, exactMatch, NotReceivedAdvancedPermissions) = False And ad.IsInherited = False Then
                                ExplicitMatch = True
                            End If


                        End If
                    Next ad
                End If
            End If

            ' Outside InheritanceMode 3, the permission filter looks for requested rights that are
            ' present, not absent, and records them in exact rather than in the two origin flags.
            If NotExact = True And InheritanceMode <> 3 Then
                If BasicPermissions.Count > 0 Or CommonPermissions.Count > 0 Then
                    Dim alBSP As New List(Of String)
                    Dim alCSP As New List(Of String)
                    For Each ar As FileSystemAccessRule In ace

                        Dim NTFSPermission As String = String.Empty
                        Dim isTrue As Boolean = False
                        NTFSPerm = InterpretAccessMaskBasicRights(ar.FileSystemRights, isTrue, NTFSPermission)
                        AccessMask = GetAceRights(ar.FileSystemRights)
                        FullString = NTFSPerm
                        NTFSPermission = AccessMask
                        If BasicPermissions.Count > 0 Then
                            Dim ReceivedBasicPermissions As New List(Of String)
                            ReceivedBasicPermissions = GetSeperatedBasicPermissions(NTFSPerm)
                            ' When a rule's first basic value is requested, that value and also
                            ' its second value, if any, are recorded in alBSP. The second value is
                            ' added without its own check against BasicPermissions.
                            If ReceivedBasicPermissions.Count > 0 Then
                                If BasicPermissions.Contains(ReceivedBasicPermissions(0)) = True Then
                                    If alBSP.Contains(ReceivedBasicPermissions(0)) = False Then
                                        alBSP.Add(ReceivedBasicPermissions(0))
                                    End If
                                    If ReceivedBasicPermissions.Count > 1 Then
                                        If alBSP.Contains(ReceivedBasicPermissions(1)) = False Then
                                            alBSP.Add(ReceivedBasicPermissions(1))
                                        End If
                                    End If
                                End If
                            End If

                        End If
                        If CommonPermissions.Count > 0 Then
                            ' As in the mode 3 pass, empty basic text means "Full Control". alCSP
                            ' can only ever hold that one entry, so at most one common match is
                            ' counted.
                            If String.IsNullOrEmpty(NTFSPerm) = True Then
                                If alCSP.Contains("Full Control") = False Then
                                    alCSP.Add("Full Control")
                                End If
                            End If
                        End If
                    Next ar

                    ' With ExactPermissions set, every requested basic and common permission must
                    ' have been seen, judged only by counts. For example, if BasicPermissions is
                    ' {"Read", "Write"} and the rules yield first values "Read" and "Write",
                    ' alBSP.Count = 2 matches. With no common permissions requested and alCSP
                    ' empty, 0 = 0 also holds, so exact becomes True.
                    If NotExact = True And ExactPermissions = True Then
                        If BasicPermissions.Count = alBSP.Count AndAlso CommonPermissions.Count = alCSP.Count Then
                            exact = True
                        End If
                    End If

                    ' Without ExactPermissions, one found basic or common permission is enough to
                    ' set exact.
                    If NotExact = True And ExactPermissions = False Then
                        If alBSP.Count > 0 Or alCSP.Count > 0 Then
                            exact = True

                        End If
                    End If
                End If

                ' This advanced check can set exact on its own, even when the basic and common
                ' checks above left it False.
                If AdvancedPermissions.Count > 0 Then
                    For Each ap As FileSystemAccessRule In ace
                        Dim AdvancedMatch As Boolean = False
                        Dim Separator() As String = {"#"}
                        Dim ReceivedAdvancedPermissions As New List(Of String)
                        Dim exactMatch As Boolean = False
                        Dim NotReceivedAdvancedPermissions As New List(Of String)
                        Dim AdvancedAttributes() As String = GetAceRights(ap.FileSystemRights).Split(Separator, StringSplitOptions.RemoveEmptyEntries)

                        If IsArrayEmpty(AdvancedAttributes) = False Then
                            For Each AdvancedAttribute As String In AdvancedAttributes
                                If String.IsNullOrEmpty(AdvancedAttribute) = False Then
                                    If ReceivedAdvancedPermissions.Contains(AdvancedAttribute) = False Then
                                        ReceivedAdvancedPermissions.Add(AdvancedAttribute)
                                    End If
                                End If

                            Next AdvancedAttribute
                        End If

                        ' Without ExactPermissions, one right name shared by the rule and the
                        ' request, compared ignoring case, sets exact. The check that follows then
                        ' stops the scan over rules.
                        If ExactPermissions = False Then
                            For Each RecAdvPerm In ReceivedAdvancedPermissions
                                For Each AdvPerm In AdvancedPermissions
                                    If String.Equals(RecAdvPerm, AdvPerm, StringComparison.InvariantCultureIgnoreCase) Then
                                        exact = True
                                        AdvancedMatch = True
                                        Exit For
                                    End If
                                Next AdvPerm

                                If AdvancedMatch = True Then Exit For
                            Next RecAdvPerm
                        Else
                            ' With ExactPermissions, IsListMatchesExactly must accept the rule's
                            ' whole set. The Exit For here leaves the loop over rules at the first
                            ' rule that passes.
                            If IsListMatchesExactly(ReceivedAdvancedPermissions, AdvancedPermissions, exactMatch, NotReceivedAdvancedPermissions) = True Then
                                exact = True
                                Exit For
                            End If
                        End If

                        ' AdvancedMatch is True only when a shared name was found, so the loop
                        ' over rules ends at the first partial match.
                        If AdvancedMatch = True Then Exit For
                    Next ap
                End If
            End If

            ' This account-only filter runs outside InheritanceMode 3, and only when an account
            ' list is given and no basic, common or advanced permission is requested.
            If InheritanceMode <> 3 Then
                If NotExactAccount AndAlso mdictFilterAccounts.Count > 0 AndAlso BasicPermissions.Count <= 0 AndAlso CommonPermissions.Count <= 0 AndAlso AdvancedPermissions.Count <= 0 Then
                    Dim lsserial As New Dictionary(Of String, List(Of String))
                    For Each acr As FileSystemAccessRule In ace
                        Dim serialadvperm As New List(Of String)
                        TranslateAccountSid(acr.IdentityReference, ServerName, Domain, AccountType, "")
                        ' A lookup tries the lower-case, upper-case and unchanged forms of Domain.
                        ' Unless mdictFilterAccounts itself ignores case, a key stored in mixed case
                        ' that differs from Domain only by case is not found.
                        If mdictFilterAccounts.ContainsKey(Domain.ToLower) Or mdictFilterAccounts.ContainsKey(Domain.ToUpper) Or mdictFilterAccounts.ContainsKey(Domain) Then
                            ' lsserial stores each matched Domain once, in lower case, and checks
                            ' all three case forms first. Its Count is therefore the number of
                            ' distinct filter accounts found among the rules. Its list values are
                            ' empty and never read here.
                            If lsserial.ContainsKey(Domain.ToLower) = False And lsserial.ContainsKey(Domain.ToUpper) = False And lsserial.ContainsKey(Domain) = False Then
                                lsserial.Add(Domain.ToLower, serialadvperm)
                            End If
                        End If
                    Next
                    ' With ShowExactAccount set, an equal count matches. A partial hit also
                    ' matches when the filter has more than one account. For example, three filter
                    ' accounts with one found gives True (3 > 1 and 1 > 0), while one filter
                    ' account with none found gives False.
                    If ShowExactAccount Then
                        If mdictFilterAccounts.Count = lsserial.Count Then
                            ExactAccountMatch = True
                        ElseIf mdictFilterAccounts.Count > 1 And lsserial.Count > 0 Then
                            ExactAccountMatch = True
                        Else
                            ExactAccountMatch = False
                        End If
                    Else
                        ' Without ShowExactAccount, every filter account must be found. For
                        ' example, two filter accounts with one found gives False.
                        If lsserial.Count > 0 Then
                            If mdictFilterAccounts.Count >= 1 And mdictFilterAccounts.Count = lsserial.Count Then
                                ExactAccountMatch = True
                            Else
                                ExactAccountMatch = False
                            End If
                        Else
                            ExactAccountMatch = False
                        End If
                    End If

                End If
            End If

            ' This is the InheritanceMode 3 account-only filter. It clears both origin flags first
            ' and then rebuilds them from the rules that touch the filter accounts.
            If InheritanceMode = 3 Then
                If NotExactAccount AndAlso mdictFilterAccounts.Count > 0 AndAlso BasicPermissions.Count <= 0 AndAlso CommonPermissions.Count <= 0 AndAlso AdvancedPermissions.Count <= 0 Then
                    Dim serialaccount As New Dictionary(Of String, List(Of String))
                    Dim mismatchfolderboolean As Boolean = False
                    Dim matchfolder As Boolean = False
                    SpecialMatch = False
                    ExplicitMatch = False
                    For Each acr As FileSystemAccessRule In ace
                        Dim serialadvperm As New List(Of String)
                        TranslateAccountSid(acr.IdentityReference, ServerName, Domain, AccountType, "")
                        If mdictFilterAccounts.Count > 0 Then
                            If mdictFilterAccounts.ContainsKey(Domain.ToLower) Or mdictFilterAccounts.ContainsKey(Domain.ToUpper) Or mdictFilterAccounts.ContainsKey(Domain) Then
                                If serialaccount.ContainsKey(Domain.ToLower) = False And serialaccount.ContainsKey(Domain.ToUpper) = False And serialaccount.ContainsKey(Domain) = False Then
                                    ' Unlike the pass above, the key is stored with Domain's own
                                    ' casing. The ContainsKey checks still try all three case
                                    ' forms before adding.
                                    serialaccount.Add(Domain, serialadvperm)
                                End If

                                ' When accounts are selected and ExactAccount is set, a matched
                                ' account's rule marks its origin: inherited rules set
                                ' mismatchfolderboolean and explicit ones set matchfolder.
                                If ACLSelectAccount = True And ExactAccount = True Then
                                    If acr.IsInherited Then
                                        mismatchfolderboolean = True
                                    Else
                                        matchfolder = True
                                    End If
                                End If
                            ElseIf ACLSelectAccount = True AndAlso NotExactAccount = True Then
                                ' This branch handles rules whose account is not in the list. The
                                ' loop body never reads the key, so for any non-empty list it
                                ' marks the rule's origin once per key, with the same outcome each
                                ' time.
                                For Each lst As String In mdictFilterAccounts.Keys
                                    If acr.IsInherited Then
                                        mismatchfolderboolean = True
                                    Else
                                        matchfolder = True
                                    End If
                                Next
                            End If
                        End If
                    Next
                    ' With both ShowExactAccount and NotExactAccount set, finding every filter
                    ' account clears both flags; otherwise the recorded origins are kept. For
                    ' example, with two filter accounts both present among the rules, both flags
                    ' end up False.
                    If ShowExactAccount = True And NotExactAccount = True Then
                        If serialaccount.Count = mdictFilterAccounts.Count Then
                            SpecialMatch = False
                            ExplicitMatch = False
                        Else
                            SpecialMatch = mismatchfolderboolean
                            ExplicitMatch = matchfolder
                        End If
                    ElseIf NotExactAccount = True Then
                        If serialaccount.Count = 0 Then
                            SpecialMatch = mismatchfolderboolean
                            ExplicitMatch = matchfolder
                        Else
                            ExplicitMatch = False
                            SpecialMatch = False
                        End If
                    Else
                        If serialaccount.Count > 0 Then
                            SpecialMatch = mismatchfolderboolean
                            ExplicitMatch = matchfolder
                        Else
                            ExplicitMatch = False
                            SpecialMatch = False
                        End If
                    End If
                End If
            End If

            ' This combined filter runs in InheritanceMode 3 with an account list and at least one
            ' requested permission. It clears both flags and then judges each rule on its
            ' permission and its account together.
            If InheritanceMode = 3 And NotExactAccount = True And NotExact = True Then
                If mdictFilterAccounts.Count > 0 Then
                    If BasicPermissions.Count > 0 Or CommonPermissions.Count > 0 Or AdvancedPermissions.Count > 0 Then
                        ExplicitMatch = False
                        SpecialMatch = False
                        For Each acr As FileSystemAccessRule In ace
                            Dim NTFSPermission As String = String.Empty
                            Dim isTrue As Boolean = False
                            NTFSPerm = InterpretAccessMaskBasicRights(acr.FileSystemRights, isTrue, NTFSPermission)
                            AccessMask = GetAceRights(acr.FileSystemRights)
                            FullString = NTFSPerm
                            NTFSPermission = AccessMask
                            ' The account must be resolved again for every rule, because Domain
                            ' still holds the last value left by an earlier pass.
                            TranslateAccountSid(acr.IdentityReference, ServerName, Domain, AccountType, "")
                            Dim alBasicSpecialPerm As New List(Of String)
                            alBasicSpecialPerm = GetSeperatedBasicPermissions(NTFSPerm)
                            If BasicPermissions.Count > 0 Or CommonPermissions.Count > 0 Then
                                If BasicPermissions.Count > 0 Then
                                    If alBasicSpecialPerm.Count > 0 Then
                                        For Each arg As String In BasicPermissions
                                            ' A rule whose first basic value is requested and
                                            ' whose account matches a filter key sets exact,
                                            ' whether inherited or explicit. Names are compared
                                            ' ignoring case.
                                            If String.Equals(arg, alBasicSpecialPerm(0), StringComparison.InvariantCultureIgnoreCase) Then
                                                For Each fa As String In mdictFilterAccounts.Keys
                                                    If String.Equals(fa, Domain, StringComparison.InvariantCultureIgnoreCase) AndAlso acr.IsInherited Then
                                                        exact = True
                                                    End If
                                                    If String.Equals(fa, Domain, StringComparison.InvariantCultureIgnoreCase) AndAlso acr.IsInherited = False Then
                                                        exact = True
                                                    End If
                                                Next
                                            End If
                                            ' When the first basic value differs from a requested
                                            ' one, each filter key is checked against the rule: a
                                            ' rule that is inherited and whose account differs
                                            ' raises SpecialMatch, and any other rule raises
                                            ' ExplicitMatch.
                                            If String.Equals(arg, alBasicSpecialPerm(0), StringComparison.InvariantCultureIgnoreCase) = False Then
                                                For Each fa As String In mdictFilterAccounts.Keys
                                                    If String.Equals(fa, Domain, StringComparison.InvariantCultureIgnoreCase) = False AndAlso acr.IsInherited Then
                                                        SpecialMatch = True
                                                    Else
                                                        ExplicitMatch = True
                                                    End If
                                                Next
                                            End If
                                        Next
                                    End If
                                End If

                                If CommonPermissions.Count > 0 Then
                                    ' NTFSPerm is replaced after alBasicSpecialPerm was built from
                                    ' the original text. Common permissions are therefore tested
                                    ' only for rules with no separated basic value, and an empty
                                    ' text there compares as "Full Control".
                                    If String.IsNullOrEmpty(NTFSPerm) Then NTFSPerm = "Full Control"
                                    If alBasicSpecialPerm.Count <= 0 Then
                                        For Each com As String In CommonPermissions
                                            If String.Equals(com, NTFSPerm, StringComparison.InvariantCultureIgnoreCase) Then
                                                For Each fa As String In mdictFilterAccounts.Keys
                                                    If String.Equals(fa, Domain, StringComparison.InvariantCultureIgnoreCase) AndAlso acr.IsInherited Then
                                                        exact = True
                                                    End If
                                                    If String.Equals(fa, Domain, StringComparison.InvariantCultureIgnoreCase) AndAlso acr.IsInherited = False Then
                                                        exact = True
                                                    End If
                                                Next
                                            End If
                                            If String.Equals(com, NTFSPerm, StringComparison.InvariantCultureIgnoreCase) = False Then
                                                For Each fa As String In mdictFilterAccounts.Keys
                                                    If String.Equals(fa, Domain, StringComparison.InvariantCultureIgnoreCase) = False AndAlso acr.IsInherited Then
                                                        SpecialMatch = True
                                                    Else
                                                        ExplicitMatch = True
                                                    End If
                                                Next
                                            End If
                                        Next
                                    End If
                                End If

                                ' This block sits inside the basic-or-common test above, so it
                                ' runs only when a basic or common permission is requested as
                                ' well.
                                If AdvancedPermissions.Count > 0 Then
                                    Dim Separator() As String = {"#"}
                                    Dim ReceivedAdvancedPermissions As New List(Of String)
                                    Dim exactMatch As Boolean = False
                                    Dim NotReceivedAdvancedPermissions As New List(Of String)
                                    ' The advanced names come from AccessMask, which was
                                    ' recomputed for this rule at the top of the loop.
                                    Dim AdvancedAttributes() As String = AccessMask.Split(Separator, StringSplitOptions.RemoveEmptyEntries)

                                    If IsArrayEmpty(AdvancedAttributes) = False Then
                                        For Each AdvancedAttribute As String In AdvancedAttributes
                                            If String.IsNullOrEmpty(AdvancedAttribute) = False Then
                                                If ReceivedAdvancedPermissions.Contains(AdvancedAttribute) = False Then
                                                    ReceivedAdvancedPermissions.Add(AdvancedAttribute)
                                                End If
                                            End If

                                        Next AdvancedAttribute
                                    End If

                                    For Each adv As String In mdictFilterAccounts.Keys
                                        ' Per filter key, an account match together with an
                                        ' accepted advanced set sets exact. The Not test below
                                        ' raises SpecialMatch for an inherited rule that fails
                                        ' either condition and ExplicitMatch in every other case.
                                        If String.Equals(adv, Domain, StringComparison.InvariantCultureIgnoreCase) And IsListMatchesExactly(ReceivedAdvancedPermissions, AdvancedPermissions, exactMatch, NotReceivedAdvancedPermissions) AndAlso acr.IsInherited Then
                                            exact = True
                                        End If
                                        If String.Equals(adv, Domain, StringComparison.InvariantCultureIgnoreCase) And IsListMatchesExactly(ReceivedAdvancedPermissions, AdvancedPermissions, exactMatch, NotReceivedAdvancedPermissions) AndAlso acr.IsInherited = False Then
                                            exact = True
                                        End If
                                        If Not (String.Equals(adv, Domain, StringComparison.InvariantCultureIgnoreCase) And IsListMatchesExactly(ReceivedAdvancedPermissions, AdvancedPermissions, exactMatch, NotReceivedAdvancedPermissions)) AndAlso acr.IsInherited Then
                                            SpecialMatch = True
                                        Else
                                            ExplicitMatch = True
                                        End If
                                    Next adv

                                End If
                            End If
                        Next acr
                    End If
                End If
            End If

            ' This is the combined filter outside InheritanceMode 3. It resets exact, so any
            ' result from the permission-only pass above is discarded here.
            If InheritanceMode <> 3 And NotExactAccount = True And NotExact = True Then
                If mdictFilterAccounts.Count > 0 Then
                    If BasicPermissions.Count > 0 Or CommonPermissions.Count > 0 Or AdvancedPermissions.Count > 0 Then
                        exact = False
                        ' bof collects the filter keys, in their stored form, whose rules carry a
                        ' requested basic or common permission. cof is not filled in this pass.
                        Dim bof As New List(Of String)
                        Dim cof As New List(Of String)

                        For Each acr As FileSystemAccessRule In ace
                            Dim NTFSPermission As String = String.Empty
                            Dim isTrue As Boolean = False
                            NTFSPerm = InterpretAccessMaskBasicRights(acr.FileSystemRights, isTrue, NTFSPermission)
                            AccessMask = GetAceRights(acr.FileSystemRights)
                            FullString = NTFSPerm
                            NTFSPermission = AccessMask
                            TranslateAccountSid(acr.IdentityReference, ServerName, Domain, AccountType, "")
                            Dim alBasicSpecialPerm As New List(Of String)
                            alBasicSpecialPerm = GetSeperatedBasicPermissions(NTFSPerm)
                            If BasicPermissions.Count > 0 Or CommonPermissions.Count > 0 Then
                                If BasicPermissions.Count > 0 Then
                                    If alBasicSpecialPerm.Count > 0 Then

                                        For Each argument As String In BasicPermissions
                                            If String.Equals(argument, alBasicSpecialPerm(0), StringComparison.InvariantCultureIgnoreCase) Then

                                                For Each basicfolder As String In mdictFilterAccounts.Keys
                                                    ' A key is added once, whatever the rule's origin.
                                                    ' bof.Count is therefore the number of distinct
                                                    ' filter accounts that hold a requested permission.
                                                    If String.Equals(basicfolder, Domain, StringComparison.InvariantCultureIgnoreCase) AndAlso acr.IsInherited AndAlso bof.Contains(basicfolder) = False Then
                                                        bof.Add(basicfolder)
                                                    End If
                                                    If String.Equals(basicfolder, Domain, StringComparison.InvariantCultureIgnoreCase) AndAlso acr.IsInherited = False AndAlso bof.Contains(basicfolder) = False Then
                                                        bof.Add(basicfolder)
                                                    End If
                                                Next
                                            End If


                                        Next
                                    End If
                                End If
                                If CommonPermissions.Count > 0 Then
                                    ' Empty basic text is treated as "Full Control" here too, and
                                    ' only for rules with no separated basic value.
                                    If String.IsNullOrEmpty(NTFSPerm) Then NTFSPerm = "Full Control"
                                    If alBasicSpecialPerm.Count <= 0 Then

                                        For Each comm As String In CommonPermissions
                                            If String.Equals(comm, NTFSPerm, StringComparison.InvariantCultureIgnoreCase) Then
                                                For Each c As String In mdictFilterAccounts.Keys
                                                    If String.Equals(c, Domain, StringComparison.InvariantCultureIgnoreCase) AndAlso acr.IsInherited AndAlso bof.Contains(c) = False Then
                                                        bof.Add(c)
                                                    End If
                                                    If String.Equals(c, Domain, StringComparison.InvariantCultureIgnoreCase) AndAlso acr.IsInherited = False AndAlso bof.Contains(c) = False Then
                                                        bof.Add(c)
                                                    End If
                                                Next
                                            End If
                                        Next
                                    End If
                                End If

                                ' Advanced checks here affect exact only, never bof. Like the mode
                                ' 3 pass, they run only when a basic or common permission is also
                                ' requested.
                                If AdvancedPermissions.Count > 0 Then
                                    Dim AdvancedMatch As Boolean = False
                                    Dim Separator() As String = {"#"}
                                    Dim ReceivedAdvancedPermissions As New List(Of String)
                                    Dim exactMatch As Boolean = False
                                    Dim NotReceivedAdvancedPermissions As New List(Of String)
                                    Dim AdvancedAttributes() As String = AccessMask.Split(Separator, StringSplitOptions.RemoveEmptyEntries)

                                    If IsArrayEmpty(AdvancedAttributes) = False Then
                                        For Each AdvancedAttribute As String In AdvancedAttributes
                                            If String.IsNullOrEmpty(AdvancedAttribute) = False Then
                                                If ReceivedAdvancedPermissions.Contains(AdvancedAttribute) = False Then
                                                    ReceivedAdvancedPermissions.Add(AdvancedAttribute)
                                                End If
                                            End If

                                        Next AdvancedAttribute
                                    End If

                                    ' An account match together with an accepted advanced set sets
                                    ' exact, for inherited and explicit rules alike.
                                    For Each adv As String In mdictFilterAccounts.Keys
                                        If String.Equals(adv, Domain, StringComparison.InvariantCultureIgnoreCase) And IsListMatchesExactly(ReceivedAdvancedPermissions, AdvancedPermissions, exactMatch, NotReceivedAdvancedPermissions) AndAlso acr.IsInherited Then
                                            exact = True
                                        End If
                                        If String.Equals(adv, Domain, StringComparison.InvariantCultureIgnoreCase) And IsListMatchesExactly(ReceivedAdvancedPermissions, AdvancedPermissions, exactMatch, NotReceivedAdvancedPermissions) AndAlso acr.IsInherited = False Then
                                            exact = True
                                        End If
                                    Next adv

                                    ' Without ExactPermissions, one shared right name sets exact,
                                    ' even if the rule's account is not a filter account.
                                    If ExactPermissions = False Then

                                        For Each reqperm In ReceivedAdvancedPermissions
                                            For Each advperm In AdvancedPermissions
                                                If String.Equals(reqperm, advperm, StringComparison.InvariantCultureIgnoreCase) Then
                                                    exact = True
                                                    AdvancedMatch = True
                                                    Exit For
                                                End If
                                            Next advperm

                                            If AdvancedMatch = True Then Exit For
                                        Next reqperm

                                    Else
                                        ' This Exit For leaves the loop over rules, so rules after
                                        ' the first exact match are not looked at and cannot add
                                        ' keys to bof.
                                        If IsListMatchesExactly(ReceivedAdvancedPermissions, AdvancedPermissions, exactMatch, NotReceivedAdvancedPermissions) = True Then
                                            exact = True
                                            Exit For
                                        End If

                                    End If
                                    ' A partial advanced match also ends the loop over rules, with
                                    ' the same effect on bof.
                                    If AdvancedMatch = True Then Exit For
                                End If
                            End If
                        Next acr

                        ' ExactAccountMatch is computed only when basic or common permissions are
                        ' requested. With only advanced permissions, it keeps its starting value
                        ' False.
                        If BasicPermissions.Count > 0 Or CommonPermissions.Count > 0 Then
                            ' With ShowExactAccount set, every filter account must hold a
                            ' requested permission. For example, two filter accounts with only one
                            ' in bof gives False. Without it, one account is enough.
                            If ShowExactAccount Then
                                If mdictFilterAccounts.Count = bof.Count Then
                                    ExactAccountMatch = True
                                Else
                                    ExactAccountMatch = False
                                End If
                            Else
                                If bof.Count > 0 Then
                                    ExactAccountMatch = True
                                Else
                                    ExactAccountMatch = False
                                End If
                            End If
                        End If


                    End If
                End If
            End If


            ' This clears a class-level list. The account filter has already been applied for this
            ' file, but the clear changes the dispatch below (no mdictFilterAccounts path) and every
            ' later call that reads the list.
            If OnlyUsers = True Or OnlyGroup = True Then
                mdictFilterAccounts.Clear()
            End If

            ' When no account and no permission filter remains in InheritanceMode 3, the flags
            ' simply report which origins exist. For example, one inherited rule plus one explicit
            ' rule sets both to True. This path is also taken after OnlyUsers or OnlyGroup has
            ' cleared the account list.
            If InheritanceMode = 3 Then
                If mdictFilterAccounts.Count <= 0 Then
                    If BasicPermissions.Count <= 0 AndAlso CommonPermissions.Count <= 0 AndAlso AdvancedPermissions.Count <= 0 Then
                        ExplicitMatch = False
                        SpecialMatch = False

                        For Each arr As FileSystemAccessRule In ace
                            If arr.IsInherited Then
                                SpecialMatch = True
                            Else
                                ExplicitMatch = True
                            End If
                        Next arr
                    End If
                End If
            End If

            ' In VB, And binds tighter than Or, so this reads as (ACLSelectAccount And
            ' NotExactAccount) Or NotExact. Both operands are always evaluated, because these are
            ' And and Or, not AndAlso and OrElse.
            If ACLSelectAccount = True And NotExactAccount = True Or NotExact Then
                ' When the outer test passed only through ACLSelectAccount while NotExactAccount
                ' and NotExact are both False, this inner test fails and no Search method is
                ' called.
                If NotExactAccount Or NotExact Then
                    ' When the account filter matched (with a non-empty account list) or the
                    ' permission filter set exact, nothing is passed on for this file.
                    ' SearchAllItemsPermissionFromDictionary is called only when neither holds.
                    If (mdictFilterAccounts.Count > 0 And ExactAccountMatch) Or (NotExact = True And exact = True) Then

                    Else
                        SearchAllItemsPermissionFromDictionary(UserList, UserAllowInclusionList, UserAllowExclusionList, GroupList, GroupAllowInclusionList, GroupAllow, SpecialList, SpecialAllowInclusionList, SpecialAllow, UN, DN, FilePath, FolderPermission, ComputerName, TYPE_FILE, SpecialMatch, ExplicitMatch, exact)

                    End If
                End If

            Else

                ' A non-empty account list selects SearchForSpecificUsersPermissionFromDictionary,
                ' which, unlike the other Search method, is not passed exact.
                If mdictFilterAccounts.Count > 0 Then
                    SearchForSpecificUsersPermissionFromDictionary(UserList, UserAllowInclusionList, UserAllowExclusionList, GroupList, GroupAllowInclusionList, GroupAllow, SpecialList, SpecialAllowInclusionList, SpecialAllow, UN, DN, FilePath, FolderPermission, ComputerName, TYPE_FILE, SpecialMatch, ExplicitMatch)
                Else
                    ' With no account list, every account's dictionaries are passed on, together
                    ' with the three flags.
                    SearchAllItemsPermissionFromDictionary(UserList, UserAllowInclusionList, UserAllowExclusionList, GroupList, GroupAllowInclusionList, GroupAllow, SpecialList, SpecialAllowInclusionList, SpecialAllow, UN, DN, FilePath, FolderPermission, ComputerName, TYPE_FILE, SpecialMatch, ExplicitMatch, exact)
                End If
            End If

        Catch ex As Exception
            ' Inside a Catch block, the VB Err object reflects the caught exception, so Err.Number
            ' and Err.Description describe ex. The method name is logged as a fixed string.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SeperateBasicandSpecialPermFromAceFileListForFile")
        Finally
            ' These assignments only drop local references. Objects already passed to SearchAllItemsPermissionFromDictionary
            ' are not affected, and Boolean locals set to Nothing become False.
            SpecialAllowInclusionList = Nothing
            SpecialList = Nothing
            UserAllowInclusionList = Nothing
            UserList = Nothing
            GroupAllowInclusionList = Nothing
            GroupList = Nothing
            acl = Nothing
            ace = Nothing
            AccountType = Nothing
            Domain = Nothing
            ServerName = Nothing
            NTFSPerm = Nothing
            FullString = Nothing
            AccessPermission = Nothing
            SpecialMatch = Nothing
            ExplicitMatch = Nothing
            ExactAccountMatch = Nothing
            exact = Nothing
        End Try
    End Sub

End Class
