' Reads the audit (SACL) rules of one folder and sorts them into nine tables that a report method
' then turns into output. TranslateAccountSid resolves each rule's SID, and the account-type text
' it leaves in domac decides whether the rule counts as a group, a user or a well-known account.
' Each rule's rights mask is rendered twice, by InterpretAccessMaskBasicRights and by
' GetAceRights, and both texts are stored under the SID plus a suffix for the audit outcome and
' for whether the rule was inherited. Once every rule is sorted, the class field
' mdictFilterAccounts decides whether SearchAuditEntriesForPrincipalPermissions or MapPrincipals
' reads the tables. The folder's server name is left in the class field AssignedServerName.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Text

Partial Public Class BuiltinReports

    ''' <summary>
    ''' folderPath is the only parameter this method reads: it names the folder whose audit rules
    ''' are loaded and the path the server name is taken from. The other four ByRef strings are
    ''' passed unchanged, with TYPE_FOLDER, to whichever report method runs at the end, so they
    ''' describe the row being reported rather than steer the sorting.
    ''' </summary>
    Private Sub SeperatePermissionsForAuditFromFolder(ByRef itemKey As String, ByRef itemName As String, ByRef folderPath As String, ByRef itemPath As String, ByRef itemDetail As String)
        ' dicaf, dicpf and dictf are sets of the group/alias, user and well-known SIDs seen, with
        ' key and value both equal to the SID. dicdf/dict, dicff/disf and dicef/dirac hold the
        ' rights text for those same three kinds, keyed by SID plus suffix. The first of each pair
        ' gets the InterpretAccessMaskBasicRights text, the second the GetAceRights text.
        Dim dicaf As New Dictionary(Of String, String)
        Dim dicdf As New Dictionary(Of String, String)
        Dim dicef As New Dictionary(Of String, String)
        Dim dicff As New Dictionary(Of String, String)
        ' Declared before the Try so the Finally block can clear it whether or not the security
        ' read succeeds.
        Dim acc As DirectorySecurity = Nothing
        Dim colg As AuthorizationRuleCollection = Nothing
        Dim dicpf As New Dictionary(Of String, String)
        Dim disf As New Dictionary(Of String, String)
        Dim dictf As New Dictionary(Of String, String)
        Dim dict As New Dictionary(Of String, String)
        Dim dirac As New Dictionary(Of String, String)
        ' Loop variable for the For Each below; on each pass it holds one audit rule of the
        ' folder, and its IdentityReference carries that rule's SID.
        Dim acebrf As FileSystemAuditRule

        Dim Truste1 As String
        ' Holds the account-type text that selects a branch for each rule. Only the exact strings
        ' Alias, Group, User and Well Known Sid are acted on, and the comparison is
        ' case-sensitive. With any other value the rule is read but stored nowhere. It is not
        ' cleared between rules.
        Dim domac As String
        Dim dom As String
        ' First receives the server name taken from folderPath, then is passed to
        ' TranslateAccountSid together with each rule's SID.
        Dim Truste As String
        Dim af, ad As String
        Dim acs As String
        Dim conty As String
        ' Reset to False before every InterpretAccessMaskBasicRights call, so a value set for one
        ' rule cannot carry into the next.
        Dim permit As Boolean

        Truste1 = String.Empty
        domac = String.Empty
        dom = String.Empty
        Truste = String.Empty
        Try
            ' The server name is taken before the security descriptor is read. As a result,
            ' AssignedServerName is set for this folder even if GetAccessControl then throws.
            Truste = GetServerNameFromUNCPath(folderPath)
            AssignedServerName = Truste
            ' Only the Audit section is requested, so the descriptor carries the SACL and not
            ' owner or access rules. Reading it needs the privilege to manage auditing. If the
            ' process lacks that privilege, or the path cannot be opened, the call throws and
            ' control goes straight to the Catch, with no tables filled and no report method
            ' called.
            acc = Directory.GetAccessControl(folderPath, AccessControlSections.Audit)
            ' The two True arguments include both explicit and inherited rules, which is why every
            ' branch below tests IsInherited. Asking for SecurityIdentifier keeps raw SIDs, so no
            ' name lookup is done here and the CType in the loop matches the type of every rule
            ' returned.
            colg = acc.GetAuditRules(True, True, GetType(SecurityIdentifier))

            ' If the folder has no audit rules, the collection is empty and the loop body never
            ' runs. The chosen report method is still called, and it receives nine empty
            ' dictionaries.
            For Each acebrf In colg

                ' The SID string in IdentityReference.Value is the key for every table below. Any
                ' name TranslateAccountSid resolves is not used as a key; only the type text it
                ' leaves in domac affects the sorting.
                TranslateAccountSid(CType(acebrf.IdentityReference, SecurityIdentifier), Truste, dom, domac, "")

                ' acs is cleared before InterpretAccessMaskBasicRights, and whatever InterpretAccessMaskBasicRights leaves in it is
                ' replaced three lines down.
                acs = String.Empty
                permit = False
                af = InterpretAccessMaskBasicRights(acebrf.FileSystemRights, permit, acs)

                ' GetAceRights renders the same FileSystemRights mask a second way. Its text
                ' replaces acs, so within each pair of tables the first always gets the
                ' InterpretAccessMaskBasicRights text (af) and the second always gets the
                ' GetAceRights text (acs) for the same rule.
                conty = GetAceRights(acebrf.FileSystemRights)
                ad = af
                acs = conty


                ' AuditFlags is compared for equality, so this branch takes only rules that audit
                ' success and nothing else. A rule auditing both outcomes falls to the third
                ' branch, and a rule with no flags matches no branch and is dropped. Example:
                ' separate success and failure rules for SID S give keys S plus SUCCESS and S plus
                ' FAILURE, while one rule auditing both gives the single key S plus ALL.
                If acebrf.AuditFlags = AuditFlags.Success Then

                    ' Alias and Group are handled identically and share dicaf, dicdf and dict, so
                    ' the report methods receive no distinction between the two kinds.
                    If domac = "Alias" Or domac = "Group" Then
                        ' The SID enters the group set only once, however many rules name it. The
                        ' rights tables below are what record each rule.
                        If Not dicaf.ContainsKey(acebrf.IdentityReference.Value) Then
                            dicaf.Add(acebrf.IdentityReference.Value, acebrf.IdentityReference.Value)
                        End If
                        ' An inherited rule is keyed with the class constant SUCCESS as suffix, an
                        ' explicit one with the literal $SuccessNI. The same SID can therefore
                        ' hold both keys at once, and inherited and explicit texts are never
                        ' merged into one entry.
                        If acebrf.IsInherited = True Then

                            ' When a key repeats, the new text is put in front of the stored text
                            ' with no separator. For example, a first rule giving "R" and a second
                            ' giving "W" leave "WR". Any delimiter must already be part of the
                            ' text from InterpretAccessMaskBasicRights or GetAceRights.
                            If Not dicdf.ContainsKey(acebrf.IdentityReference.Value & SUCCESS) Then
                                dicdf.Add(acebrf.IdentityReference.Value & SUCCESS, af)
                            Else
                                ' Runs when an earlier rule already stored text for this exact
                                ' SID, outcome and inheritance combination.
                                Dim g As String = String.Empty
                                Dim sb As New StringBuilder


                                ' ContainsKey was just True for this key, so TryGetValue finds it
                                ' and g receives the stored text.
                                dicdf.TryGetValue(acebrf.IdentityReference.Value & SUCCESS, g)

                                sb.Append(af).Append(g)

                                dicdf.Item(acebrf.IdentityReference.Value & SUCCESS) = sb.ToString()
                                ' Clearing the builder and g only drops these local references;
                                ' the string already stored in dicdf is not affected.
                                sb = Nothing
                                g = Nothing
                            End If


                            ' dict is keyed exactly like dicdf in this branch, and both are
                            ' written for every group rule. The two tables therefore always hold
                            ' the same key set for groups, each with its own rendering of the same
                            ' rules.
                            If Not dict.ContainsKey(acebrf.IdentityReference.Value & SUCCESS) Then
                                dict.Add(acebrf.IdentityReference.Value & SUCCESS, acs)
                            Else
                                Dim gn As String = String.Empty
                                Dim sbn As New StringBuilder


                                ' Same prepend step as for dicdf, so the GetAceRights texts in
                                ' dict stay in the same rule order as the matching
                                ' InterpretAccessMaskBasicRights texts in dicdf.
                                dict.TryGetValue(acebrf.IdentityReference.Value & SUCCESS, gn)

                                sbn.Append(acs).Append(gn)

                                dict.Item(acebrf.IdentityReference.Value & SUCCESS) = sbn.ToString()
                                sbn = Nothing
                                gn = Nothing
                            End If
                        Else
                            ' This branch handles explicit group rules, which go under the
                            ' $SuccessNI suffix. A group with one inherited and one explicit
                            ' success rule ends with two keys in dicdf and two in dict.
                            If Not dicdf.ContainsKey(acebrf.IdentityReference.Value & "$SuccessNI") Then
                                dicdf.Add(acebrf.IdentityReference.Value & "$SuccessNI", af)
                            Else
                                Dim g As String = String.Empty
                                Dim sb As New StringBuilder

                                dicdf.TryGetValue(acebrf.IdentityReference.Value & "$SuccessNI", g)

                                sb.Append(af).Append(g)

                                dicdf.Item(acebrf.IdentityReference.Value & "$SuccessNI") = sb.ToString()
                                sb = Nothing
                                g = Nothing
                            End If
                            ' The GetAceRights text of an explicit group rule is written under the
                            ' same $SuccessNI key used in dicdf just above, which keeps dict
                            ' aligned with dicdf.
                            If Not dict.ContainsKey(acebrf.IdentityReference.Value & "$SuccessNI") Then
                                dict.Add(acebrf.IdentityReference.Value & "$SuccessNI", acs)
                            Else
                                Dim g As String = String.Empty
                                Dim sb As New StringBuilder


                                dict.TryGetValue(acebrf.IdentityReference.Value & "$SuccessNI", g)

                                sb.Append(acs).Append(g)

                                dict.Item(acebrf.IdentityReference.Value & "$SuccessNI") = sb.ToString()
                                sb = Nothing
                                g = Nothing
                            End If
                        End If

                    ElseIf domac = "User" Then
                        ' User rules follow the group layout but write only to dicpf, dicff and
                        ' disf, so users and groups are reported from separate tables.
                        If Not dicpf.ContainsKey(acebrf.IdentityReference.Value) Then
                            dicpf.Add(acebrf.IdentityReference.Value, acebrf.IdentityReference.Value)
                        End If

                        ' Same layout as for groups, with dicff taking the InterpretAccessMaskBasicRights text and
                        ' disf the GetAceRights text.
                        If acebrf.IsInherited = True Then


                            ' Worked case: a user with two inherited success rules whose af texts
                            ' are A and then B ends with BA in dicff. disf holds the two
                            ' GetAceRights texts in the same newest-first order.
                            If Not dicff.ContainsKey(acebrf.IdentityReference.Value & SUCCESS) Then
                                dicff.Add(acebrf.IdentityReference.Value & SUCCESS, af)
                            Else
                                Dim g As String = String.Empty
                                Dim sb As New StringBuilder


                                dicff.TryGetValue(acebrf.IdentityReference.Value & SUCCESS, g)

                                sb.Append(af).Append(g)

                                dicff.Item(acebrf.IdentityReference.Value & SUCCESS) = sb.ToString()
                                sb = Nothing
                                g = Nothing
                            End If

                            ' Written under the same key as dicff just above, so every user key
                            ' present in dicff is also present in disf.
                            If Not disf.ContainsKey(acebrf.IdentityReference.Value & SUCCESS) Then
                                disf.Add(acebrf.IdentityReference.Value & SUCCESS, acs)
                            Else
                                Dim g As String = String.Empty
                                Dim sb As New StringBuilder


                                disf.TryGetValue(acebrf.IdentityReference.Value & SUCCESS, g)

                                sb.Append(acs).Append(g)

                                disf.Item(acebrf.IdentityReference.Value & SUCCESS) = sb.ToString()
                                sb = Nothing
                                g = Nothing
                            End If

                        Else
                            ' Explicit user rules use the $SuccessNI suffix, matching the suffix
                            ' used for explicit group rules. That lets the report methods build
                            ' the same key shapes from any of the three SID sets.
                            If Not dicff.ContainsKey(acebrf.IdentityReference.Value & "$SuccessNI") Then
                                dicff.Add(acebrf.IdentityReference.Value & "$SuccessNI", af)
                            Else
                                Dim g As String = String.Empty
                                Dim sb As New StringBuilder


                                dicff.TryGetValue(acebrf.IdentityReference.Value & "$SuccessNI", g)

                                sb.Append(af).Append(g)

                                dicff.Item(acebrf.IdentityReference.Value & "$SuccessNI") = sb.ToString()
                                sb = Nothing
                                g = Nothing
                            End If

                            ' The GetAceRights text for an explicit user rule, kept under the same
                            ' $SuccessNI key as its dicff entry.
                            If Not disf.ContainsKey(acebrf.IdentityReference.Value & "$SuccessNI") Then
                                disf.Add(acebrf.IdentityReference.Value & "$SuccessNI", acs)
                            Else
                                Dim g As String = String.Empty
                                Dim sb As New StringBuilder


                                disf.TryGetValue(acebrf.IdentityReference.Value & "$SuccessNI", g)

                                sb.Append(acs).Append(g)

                                disf.Item(acebrf.IdentityReference.Value & "$SuccessNI") = sb.ToString()
                                sb = Nothing
                                g = Nothing
                            End If

                        End If
                    ElseIf domac = "Well Known Sid" Then
                        ' The SID enters dictf before IsPermissionAppllicableAudit is consulted.
                        ' dictf can therefore list a well-known SID that has no key at all in
                        ' dicef or dirac, and anything reading these tables must cope with a
                        ' missing key.
                        If Not dictf.ContainsKey(acebrf.IdentityReference.Value) Then
                            dictf.Add(acebrf.IdentityReference.Value, acebrf.IdentityReference.Value)
                        End If

                        ' Well-known accounts add a filter that users and groups do not have: a
                        ' rule's text is stored only when IsPermissionAppllicableAudit returns
                        ' True for the whole rule.
                        If acebrf.IsInherited = True Then

                            ' The whole rule is passed, not just its mask, so the check can depend
                            ' on any property of the rule. When it returns False, this rule
                            ' contributes nothing to dicef.
                            If IsPermissionAppllicableAudit(acebrf) = True Then
                                If Not dicef.ContainsKey(acebrf.IdentityReference.Value & SUCCESS) Then
                                    dicef.Add(acebrf.IdentityReference.Value & SUCCESS, af)
                                Else
                                    Dim g As String = String.Empty
                                    Dim sb As New StringBuilder

                                    dicef.TryGetValue(acebrf.IdentityReference.Value & SUCCESS, g)

                                    sb.Append(af).Append(g)

                                    dicef.Item(acebrf.IdentityReference.Value & SUCCESS) = sb.ToString()
                                    sb = Nothing
                                    g = Nothing
                                End If
                            End If

                            ' Second check on the same rule, this time for the GetAceRights
                            ' text in dirac.
                            If IsPermissionAppllicableAudit(acebrf) = True Then
                                ' When both calls to IsPermissionAppllicableAudit return True,
                                ' dicef and dirac gain or extend the same key from one rule,
                                ' matching the pairing used for users and groups.
                                If Not dirac.ContainsKey(acebrf.IdentityReference.Value & SUCCESS) Then
                                    dirac.Add(acebrf.IdentityReference.Value & SUCCESS, acs)
                                Else
                                    Dim g As String = String.Empty
                                    Dim sb As New StringBuilder
                                    dirac.TryGetValue(acebrf.IdentityReference.Value & SUCCESS, g)

                                    sb.Append(acs).Append(g)

                                    dirac.Item(acebrf.IdentityReference.Value & SUCCESS) = sb.ToString()
                                    sb = Nothing
                                    g = Nothing
                                End If
                            End If
                        Else
                            ' This is the explicit counterpart for well-known SIDs, keyed with
                            ' $SuccessNI and filtered by the same IsPermissionAppllicableAudit
                            ' check as the inherited case.
                            If IsPermissionAppllicableAudit(acebrf) = True Then
                                If Not dicef.ContainsKey(acebrf.IdentityReference.Value & "$SuccessNI") Then
                                    dicef.Add(acebrf.IdentityReference.Value & "$SuccessNI", af)
                                Else
                                    Dim g As String = String.Empty
                                    Dim sb As New StringBuilder

                                    dicef.TryGetValue(acebrf.IdentityReference.Value & "$SuccessNI", g)

                                    sb.Append(af).Append(g)

                                    dicef.Item(acebrf.IdentityReference.Value & "$SuccessNI") = sb.ToString()
                                    sb = Nothing
                                    g = Nothing
                                End If
                            End If

                            ' The filter is called again for dirac. Its result decides whether the
                            ' GetAceRights text of an explicit well-known rule is kept.
                            If IsPermissionAppllicableAudit(acebrf) = True Then
                                If Not dirac.ContainsKey(acebrf.IdentityReference.Value & "$SuccessNI") Then
                                    dirac.Add(acebrf.IdentityReference.Value & "$SuccessNI", acs)
                                Else
                                    Dim g As String = String.Empty
                                    Dim sb As New StringBuilder
                                    dirac.TryGetValue(acebrf.IdentityReference.Value & "$SuccessNI", g)

                                    sb.Append(acs).Append(g)

                                    dirac.Item(acebrf.IdentityReference.Value & "$SuccessNI") = sb.ToString()
                                    sb = Nothing
                                    g = Nothing
                                End If
                            End If
                        End If
                    End If


                ElseIf acebrf.AuditFlags = AuditFlags.Failure Then

                    ' Failure-only rules repeat the three-way split by account type. The FAILURE
                    ' and $FailureNI suffixes keep them in keys separate from the success entries
                    ' of the same SID, in the same dictionaries.
                    If domac = "Alias" Or domac = "Group" Then
                        If Not dicaf.ContainsKey(acebrf.IdentityReference.Value) Then
                            dicaf.Add(acebrf.IdentityReference.Value, acebrf.IdentityReference.Value)
                        End If
                        ' As in the success branch, inherited and explicit failure rules of one
                        ' group are kept under different keys and are never combined.
                        If acebrf.IsInherited = True Then

                            ' The first failure rule for a group SID stores its af text as is; any
                            ' later one for the same key is prepended to it.
                            If Not dicdf.ContainsKey(acebrf.IdentityReference.Value & FAILURE) Then
                                dicdf.Add(acebrf.IdentityReference.Value & FAILURE, af)
                            Else
                                Dim g As String = String.Empty
                                Dim sb As New StringBuilder


                                dicdf.TryGetValue(acebrf.IdentityReference.Value & FAILURE, g)

                                sb.Append(af).Append(g)

                                dicdf.Item(acebrf.IdentityReference.Value & FAILURE) = sb.ToString()
                                sb = Nothing
                                g = Nothing
                            End If


                            ' dict receives the GetAceRights text under the same FAILURE key, so
                            ' dicdf and dict stay in step for group failure entries.
                            If Not dict.ContainsKey(acebrf.IdentityReference.Value & FAILURE) Then
                                dict.Add(acebrf.IdentityReference.Value & FAILURE, acs)
                            Else
                                Dim g As String = String.Empty
                                Dim sb As New StringBuilder


                                dict.TryGetValue(acebrf.IdentityReference.Value & FAILURE, g)

                                sb.Append(acs).Append(g)

                                dict.Item(acebrf.IdentityReference.Value & FAILURE) = sb.ToString()
                                sb = Nothing
                                g = Nothing
                            End If


                        Else
                            ' Explicit failure rule for a group, keyed with the literal
                            ' $FailureNI.
                            If Not dicdf.ContainsKey(acebrf.IdentityReference.Value & "$FailureNI") Then
                                dicdf.Add(acebrf.IdentityReference.Value & "$FailureNI", af)
                            Else
                                Dim g As String = String.Empty
                                Dim sb As New StringBuilder


                                dicdf.TryGetValue(acebrf.IdentityReference.Value & "$FailureNI", g)

                                sb.Append(af).Append(g)

                                dicdf.Item(acebrf.IdentityReference.Value & "$FailureNI") = sb.ToString()
                                sb = Nothing
                                g = Nothing
                            End If

                            ' Paired entry in dict for the explicit group failure key written just
                            ' above.
                            If Not dict.ContainsKey(acebrf.IdentityReference.Value & "$FailureNI") Then
                                dict.Add(acebrf.IdentityReference.Value & "$FailureNI", acs)
                            Else
                                Dim g As String = String.Empty
                                Dim sb As New StringBuilder


                                dict.TryGetValue(acebrf.IdentityReference.Value & "$FailureNI", g)

                                sb.Append(acs).Append(g)

                                dict.Item(acebrf.IdentityReference.Value & "$FailureNI") = sb.ToString()
                                sb = Nothing
                                g = Nothing
                            End If
                        End If

                    ElseIf domac = "User" Then
                        ' A user SID enters dicpf on its first rule of any outcome. The same SID
                        ' can then appear with success, failure and ALL keys in dicff and disf.
                        If Not dicpf.ContainsKey(acebrf.IdentityReference.Value) Then
                            dicpf.Add(acebrf.IdentityReference.Value, acebrf.IdentityReference.Value)
                        End If

                        ' Inherited user failure rules go under FAILURE; explicit ones go to the
                        ' Else part under $FailureNI.
                        If acebrf.IsInherited = True Then

                            ' Prepending means the newest failure rule for this user appears first
                            ' in the combined text.
                            If Not dicff.ContainsKey(acebrf.IdentityReference.Value & FAILURE) Then
                                dicff.Add(acebrf.IdentityReference.Value & FAILURE, af)
                            Else
                                Dim g As String = String.Empty
                                Dim sb As New StringBuilder


                                dicff.TryGetValue(acebrf.IdentityReference.Value & FAILURE, g)

                                sb.Append(af).Append(g)

                                dicff.Item(acebrf.IdentityReference.Value & FAILURE) = sb.ToString()
                                sb = Nothing
                                g = Nothing
                            End If


                            ' Mirrors the dicff update for the GetAceRights rendering of the same
                            ' inherited failure rule.
                            If Not disf.ContainsKey(acebrf.IdentityReference.Value & FAILURE) Then
                                disf.Add(acebrf.IdentityReference.Value & FAILURE, acs)
                            Else
                                Dim g As String = String.Empty
                                Dim sb As New StringBuilder


                                disf.TryGetValue(acebrf.IdentityReference.Value & FAILURE, g)

                                sb.Append(acs).Append(g)

                                disf.Item(acebrf.IdentityReference.Value & FAILURE) = sb.ToString()
                                sb = Nothing
                                g = Nothing
                            End If


                        Else

                            ' Explicit user failure rule, merged into dicff under $FailureNI.
                            If Not dicff.ContainsKey(acebrf.IdentityReference.Value & "$FailureNI") Then
                                dicff.Add(acebrf.IdentityReference.Value & "$FailureNI", af)
                            Else
                                Dim g As String = String.Empty
                                Dim sb As New StringBuilder


                                dicff.TryGetValue(acebrf.IdentityReference.Value & "$FailureNI", g)

                                sb.Append(af).Append(g)

                                dicff.Item(acebrf.IdentityReference.Value & "$FailureNI") = sb.ToString()
                                sb = Nothing
                                g = Nothing
                            End If


                            ' Keeps disf aligned with dicff for the explicit user failure key.
                            If Not disf.ContainsKey(acebrf.IdentityReference.Value & "$FailureNI") Then
                                disf.Add(acebrf.IdentityReference.Value & "$FailureNI", acs)
                            Else
                                Dim g As String = String.Empty
                                Dim sb As New StringBuilder


                                disf.TryGetValue(acebrf.IdentityReference.Value & "$FailureNI", g)

                                sb.Append(acs).Append(g)

                                disf.Item(acebrf.IdentityReference.Value & "$FailureNI") = sb.ToString()
                                sb = Nothing
                                g = Nothing
                            End If

                        End If
                    ElseIf domac = "Well Known Sid" Then
                        ' As in the success branch, dictf records the SID before
                        ' IsPermissionAppllicableAudit is checked, so a well-known SID whose
                        ' failure rules are all filtered out still appears in dictf.
                        If Not dictf.ContainsKey(acebrf.IdentityReference.Value) Then
                            dictf.Add(acebrf.IdentityReference.Value, acebrf.IdentityReference.Value)
                        End If

                        ' Inherited and explicit well-known failure rules go through the same
                        ' filter but are keyed with different suffixes.
                        If acebrf.IsInherited = True Then

                            ' Only rules that pass the filter add their af text under the FAILURE
                            ' key of dicef.
                            If IsPermissionAppllicableAudit(acebrf) = True Then
                                If Not dicef.ContainsKey(acebrf.IdentityReference.Value & FAILURE) Then
                                    dicef.Add(acebrf.IdentityReference.Value & FAILURE, af)
                                Else
                                    Dim g As String = String.Empty
                                    Dim sb As New StringBuilder

                                    dicef.TryGetValue(acebrf.IdentityReference.Value & FAILURE, g)

                                    sb.Append(af).Append(g)

                                    dicef.Item(acebrf.IdentityReference.Value & FAILURE) = sb.ToString()
                                    sb = Nothing
                                    g = Nothing
                                End If
                            End If

                            ' The second call filters the GetAceRights text for dirac under the
                            ' same FAILURE key.
                            If IsPermissionAppllicableAudit(acebrf) = True Then
                                If Not dirac.ContainsKey(acebrf.IdentityReference.Value & FAILURE) Then
                                    dirac.Add(acebrf.IdentityReference.Value & FAILURE, acs)
                                Else
                                    Dim g As String = String.Empty
                                    Dim sb As New StringBuilder
                                    dirac.TryGetValue(acebrf.IdentityReference.Value & FAILURE, g)

                                    sb.Append(acs).Append(g)

                                    dirac.Item(acebrf.IdentityReference.Value & FAILURE) = sb.ToString()
                                    sb = Nothing
                                    g = Nothing
                                End If
                            End If

                        Else

                            ' Explicit well-known failure rule: filtered, then merged into dicef
                            ' under $FailureNI.
                            If IsPermissionAppllicableAudit(acebrf) = True Then
                                If Not dicef.ContainsKey(acebrf.IdentityReference.Value & "$FailureNI") Then
                                    dicef.Add(acebrf.IdentityReference.Value & "$FailureNI", af)
                                Else
                                    Dim g As String = String.Empty
                                    Dim sb As New StringBuilder

                                    dicef.TryGetValue(acebrf.IdentityReference.Value & "$FailureNI", g)

                                    sb.Append(af).Append(g)

                                    dicef.Item(acebrf.IdentityReference.Value & "$FailureNI") = sb.ToString()
                                    sb = Nothing
                                    g = Nothing
                                End If
                            End If

                            ' Matching dirac entry for the explicit well-known failure key.
                            If IsPermissionAppllicableAudit(acebrf) = True Then
                                If Not dirac.ContainsKey(acebrf.IdentityReference.Value & "$FailureNI") Then
                                    dirac.Add(acebrf.IdentityReference.Value & "$FailureNI", acs)
                                Else
                                    Dim g As String = String.Empty
                                    Dim sb As New StringBuilder
                                    dirac.TryGetValue(acebrf.IdentityReference.Value & "$FailureNI", g)

                                    sb.Append(acs).Append(g)

                                    dirac.Item(acebrf.IdentityReference.Value & "$FailureNI") = sb.ToString()
                                    sb = Nothing
                                    g = Nothing
                                End If
                            End If
                        End If
                    End If


                ElseIf acebrf.AuditFlags = (AuditFlags.Success Or AuditFlags.Failure) Then

                    ' A rule that audits both outcomes is kept whole under ALL or $ALLNI and is
                    ' not split into a success entry and a failure entry. A report must therefore
                    ' read the ALL keys as well to see every audited outcome for a SID.
                    If domac = "Alias" Or domac = "Group" Then
                        If Not dicaf.ContainsKey(acebrf.IdentityReference.Value) Then
                            dicaf.Add(acebrf.IdentityReference.Value, acebrf.IdentityReference.Value)
                        End If
                        ' As in the other two branches, inheritance picks between the class
                        ' constant ALL and the literal $ALLNI.
                        If acebrf.IsInherited = True Then
                            ' The first combined-outcome rule for a group stores its af text;
                            ' later ones for the same key are prepended.
                            If Not dicdf.ContainsKey(acebrf.IdentityReference.Value & ALL) Then
                                dicdf.Add(acebrf.IdentityReference.Value & ALL, af)
                            Else
                                Dim g As String = String.Empty
                                Dim sb As New StringBuilder

                                dicdf.TryGetValue(acebrf.IdentityReference.Value & ALL, g)

                                sb.Append(af).Append(g)

                                dicdf.Item(acebrf.IdentityReference.Value & ALL) = sb.ToString()
                                sb = Nothing
                                g = Nothing
                            End If

                            ' dict takes the GetAceRights text under the same ALL key, so the pair
                            ' stays aligned for groups.
                            If Not dict.ContainsKey(acebrf.IdentityReference.Value & ALL) Then
                                dict.Add(acebrf.IdentityReference.Value & ALL, acs)
                            Else
                                Dim g As String = String.Empty
                                Dim sb As New StringBuilder


                                dict.TryGetValue(acebrf.IdentityReference.Value & ALL, g)

                                sb.Append(acs).Append(g)

                                dict.Item(acebrf.IdentityReference.Value & ALL) = sb.ToString()
                                sb = Nothing
                                g = Nothing
                            End If
                        Else
                            ' Explicit group rule that audits both outcomes, keyed with $ALLNI.
                            If Not dicdf.ContainsKey(acebrf.IdentityReference.Value & "$ALLNI") Then
                                dicdf.Add(acebrf.IdentityReference.Value & "$ALLNI", af)
                            Else
                                Dim g As String = String.Empty
                                Dim sb As New StringBuilder


                                dicdf.TryGetValue(acebrf.IdentityReference.Value & "$ALLNI", g)

                                sb.Append(af).Append(g)

                                dicdf.Item(acebrf.IdentityReference.Value & "$ALLNI") = sb.ToString()
                                sb = Nothing
                                g = Nothing
                            End If

                            ' The dict entry paired with the explicit $ALLNI key in dicdf.
                            If Not dict.ContainsKey(acebrf.IdentityReference.Value & "$ALLNI") Then
                                dict.Add(acebrf.IdentityReference.Value & "$ALLNI", acs)
                            Else
                                Dim g As String = String.Empty
                                Dim sb As New StringBuilder


                                dict.TryGetValue(acebrf.IdentityReference.Value & "$ALLNI", g)

                                sb.Append(acs).Append(g)

                                dict.Item(acebrf.IdentityReference.Value & "$ALLNI") = sb.ToString()
                                sb = Nothing
                                g = Nothing
                            End If
                        End If

                    ElseIf domac = "User" Then
                        ' The user SID is recorded once in dicpf whichever outcome branch meets it
                        ' first.
                        If Not dicpf.ContainsKey(acebrf.IdentityReference.Value) Then
                            dicpf.Add(acebrf.IdentityReference.Value, acebrf.IdentityReference.Value)
                        End If

                        If acebrf.IsInherited = True Then

                            ' Inherited user rule auditing both outcomes, merged into dicff under
                            ' ALL.
                            If Not dicff.ContainsKey(acebrf.IdentityReference.Value & ALL) Then
                                dicff.Add(acebrf.IdentityReference.Value & ALL, af)
                            Else
                                Dim g As String = String.Empty
                                Dim sb As New StringBuilder


                                dicff.TryGetValue(acebrf.IdentityReference.Value & ALL, g)

                                sb.Append(af).Append(g)

                                dicff.Item(acebrf.IdentityReference.Value & ALL) = sb.ToString()
                                sb = Nothing
                                g = Nothing
                            End If

                            ' Keeps disf in step with dicff for the inherited ALL key.
                            If Not disf.ContainsKey(acebrf.IdentityReference.Value & ALL) Then
                                disf.Add(acebrf.IdentityReference.Value & ALL, acs)
                            Else
                                Dim g As String = String.Empty
                                Dim sb As New StringBuilder


                                disf.TryGetValue(acebrf.IdentityReference.Value & ALL, g)

                                sb.Append(acs).Append(g)

                                disf.Item(acebrf.IdentityReference.Value & ALL) = sb.ToString()
                                sb = Nothing
                                g = Nothing
                            End If
                        Else

                            ' Explicit user rule auditing both outcomes, merged into dicff under
                            ' $ALLNI.
                            If Not dicff.ContainsKey(acebrf.IdentityReference.Value & "$ALLNI") Then
                                dicff.Add(acebrf.IdentityReference.Value & "$ALLNI", af)
                            Else
                                Dim g As String = String.Empty
                                Dim sb As New StringBuilder


                                dicff.TryGetValue(acebrf.IdentityReference.Value & "$ALLNI", g)

                                sb.Append(af).Append(g)

                                dicff.Item(acebrf.IdentityReference.Value & "$ALLNI") = sb.ToString()
                                sb = Nothing
                                g = Nothing
                            End If

                            ' GetAceRights counterpart of the explicit $ALLNI entry, kept in disf.
                            If Not disf.ContainsKey(acebrf.IdentityReference.Value & "$ALLNI") Then
                                disf.Add(acebrf.IdentityReference.Value & "$ALLNI", acs)
                            Else
                                Dim g As String = String.Empty
                                Dim sb As New StringBuilder


                                disf.TryGetValue(acebrf.IdentityReference.Value & "$ALLNI", g)

                                sb.Append(acs).Append(g)

                                disf.Item(acebrf.IdentityReference.Value & "$ALLNI") = sb.ToString()
                                sb = Nothing
                                g = Nothing
                            End If
                        End If
                    ElseIf domac = "Well Known Sid" Then
                        ' The well-known SID joins dictf even when every one of its rules that
                        ' audits both outcomes is then rejected by the filter.
                        If Not dictf.ContainsKey(acebrf.IdentityReference.Value) Then
                            dictf.Add(acebrf.IdentityReference.Value, acebrf.IdentityReference.Value)
                        End If

                        ' Inherited and explicit well-known rules that audit both outcomes still
                        ' pass through IsPermissionAppllicableAudit before anything is stored.
                        If acebrf.IsInherited = True Then

                            ' Stores the af text under ALL only for rules that pass the filter.
                            If IsPermissionAppllicableAudit(acebrf) = True Then
                                If Not dicef.ContainsKey(acebrf.IdentityReference.Value & ALL) Then
                                    dicef.Add(acebrf.IdentityReference.Value & ALL, af)
                                Else
                                    Dim g As String = String.Empty
                                    Dim sb As New StringBuilder

                                    dicef.TryGetValue(acebrf.IdentityReference.Value & ALL, g)

                                    sb.Append(af).Append(g)

                                    dicef.Item(acebrf.IdentityReference.Value & ALL) = sb.ToString()
                                    sb = Nothing
                                    g = Nothing
                                End If
                            End If

                            ' dirac gets the GetAceRights text under the same ALL key when the
                            ' second check also passes.
                            If IsPermissionAppllicableAudit(acebrf) = True Then
                                If Not dirac.ContainsKey(acebrf.IdentityReference.Value & ALL) Then
                                    dirac.Add(acebrf.IdentityReference.Value & ALL, acs)
                                Else
                                    Dim g As String = String.Empty
                                    Dim sb As New StringBuilder
                                    dirac.TryGetValue(acebrf.IdentityReference.Value & ALL, g)

                                    sb.Append(acs).Append(g)

                                    dirac.Item(acebrf.IdentityReference.Value & ALL) = sb.ToString()
                                    sb = Nothing
                                    g = Nothing
                                End If
                            End If
                        Else

                            ' Explicit well-known rule auditing both outcomes, filtered and then
                            ' merged into dicef under $ALLNI.
                            If IsPermissionAppllicableAudit(acebrf) = True Then
                                If Not dicef.ContainsKey(acebrf.IdentityReference.Value & "$ALLNI") Then
                                    dicef.Add(acebrf.IdentityReference.Value & "$ALLNI", af)
                                Else
                                    Dim g As String = String.Empty
                                    Dim sb As New StringBuilder

                                    dicef.TryGetValue(acebrf.IdentityReference.Value & "$ALLNI", g)

                                    sb.Append(af).Append(g)

                                    dicef.Item(acebrf.IdentityReference.Value & "$ALLNI") = sb.ToString()
                                    sb = Nothing
                                    g = Nothing
                                End If
                            End If

                            ' Last of the paired writes: the dirac entry for the explicit
                            ' well-known $ALLNI key.
                            If IsPermissionAppllicableAudit(acebrf) = True Then
                                If Not dirac.ContainsKey(acebrf.IdentityReference.Value & "$ALLNI") Then
                                    dirac.Add(acebrf.IdentityReference.Value & "$ALLNI", acs)
                                Else
                                    Dim g As String = String.Empty
                                    Dim sb As New StringBuilder
                                    dirac.TryGetValue(acebrf.IdentityReference.Value & "$ALLNI", g)

                                    sb.Append(acs).Append(g)

                                    dirac.Item(acebrf.IdentityReference.Value & "$ALLNI") = sb.ToString()
                                    sb = Nothing
                                    g = Nothing
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            ' Output happens only after every rule has been read, so a rule that throws partway
            ' through the loop leaves no report for this folder. A non-empty mdictFilterAccounts selects the
            ' per-principal-class report; otherwise the per-column report is used.
            If mdictFilterAccounts.Count > 0 Then
                ' Both report methods take the nine dictionaries by position in the same order:
                ' users, groups, then well-known accounts, each as set, InterpretAccessMaskBasicRights text, then
                ' GetAceRights text.
                SearchAuditEntriesForPrincipalPermissions(dicpf, dicff, disf, dicaf, dicdf, dict, dictf, dicef, dirac, itemKey, itemName, folderPath, itemPath, itemDetail, TYPE_FOLDER)
            Else
                ' MapPrincipals takes the same arguments in the same order as
                ' SearchAuditEntriesForPrincipalPermissions, so any change to the number or order
                ' of the tables must be made in both calls.
                MapPrincipals(dicpf, dicff, disf, dicaf, dicdf, dict, dictf, dicef, dirac, itemKey, itemName, folderPath, itemPath, itemDetail, TYPE_FOLDER)
            End If
        Catch ex As Exception
            ' Err.Number and Err.Description are filled in from the exception caught here. The
            ' error is written to the log and not rethrown, so the method returns normally and its
            ' caller receives no sign that this folder was not reported.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SeperatePermissionsForAuditFromFolder")
        Finally
            ' Runs whether the Try finished or failed. Setting these locals to Nothing only drops
            ' this method's references; it does not empty the dictionaries that were already
            ' passed to a report method.
            dicef = Nothing
            dictf = Nothing
            dicff = Nothing
            dicpf = Nothing
            dicdf = Nothing
            dicaf = Nothing
            acc = Nothing
            colg = Nothing
            domac = Nothing
            dom = Nothing
            Truste = Nothing
            af = Nothing
            ad = Nothing
            Truste1 = Nothing
        End Try

    End Sub

End Class
