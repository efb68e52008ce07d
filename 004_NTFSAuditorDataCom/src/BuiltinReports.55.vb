Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Text


Partial Public Class BuiltinReports


    ''' <summary>
    ''' Reads the audit rules of one file and groups them by SID into user, group and well-known
    ''' lists. For each rule it stores the basic and special permission strings under a key made of
    ''' the SID and its audit kind, then builds the file's report. The ByRef arguments are not
    ''' reassigned here and only pass through to the report call.
    ''' </summary>
    Private Sub SeperateBasicandSpecialPermFromAceFileListForFile(ByRef sortCriteria As String, ByRef sortOrder As String, ByRef stFilePath As String, ByRef fromDateDT As String, ByRef toDateDT As String)

        Dim Ace As FileSecurity = Nothing
        Dim AceAuditC As AuthorizationRuleCollection = Nothing

        Dim UserAccount As String = String.Empty
        Dim IdentityRefernce As String = String.Empty
        Dim ServerName As String = String.Empty
        Dim ModifiedBasicPermStr As String = String.Empty
        Dim specialPermType As String = String.Empty
        Dim BasicperType As String = String.Empty
        Dim Exceptionvalue As String = String.Empty


        ' User basic permission strings for every audit kind, keyed by SID plus suffix.
        Dim SuccesstheUserBasicPermColl As New Dictionary(Of String, String)

        Dim SuccesstheAliasBasicPermColl As New Dictionary(Of String, String)

        Dim WellKnownSuccessBasicPermColl As New Dictionary(Of String, String)

        ' TheUserList, TheAliasList and TheWellknownList hold each SID once, as both key and
        ' value, and give the accounts the report lists.
        Dim TheUserList As New Dictionary(Of String, String)

        Dim TheAliasList As New Dictionary(Of String, String)

        Dim TheWellknownList As New Dictionary(Of String, String)

        Dim sallNotInheritedUserSpecialPermListDict As New Dictionary(Of String, String)

        Dim SuccesstheAliasSpecialPermColl As New Dictionary(Of String, String)

        Dim WellKnownSuccessSpecialPermColl As New Dictionary(Of String, String)

        Try

            ServerName = GetServerNameFromUNCPath(stFilePath)
            ' The member is set before the ACL is read, so it names this file's server even when
            ' the read below throws.
            AssignedServerName = ServerName
            ' Reading the Audit section needs SeSecurityPrivilege held and enabled by the process.
            ' Without it GetAccessControl throws PrivilegeNotHeldException, which lands in the
            ' catch below with nothing collected. Access rules are not requested, so only audit
            ' rules are available from this object.
            Ace = System.IO.File.GetAccessControl(stFilePath, AccessControlSections.Audit Or AccessControlSections.Owner)
            ' True, True returns both explicit and inherited audit rules. Asking for
            ' SecurityIdentifier makes each IdentityReference a SID, which keeps the CType below
            ' valid. It also makes every Value a SID string rather than an account name.
            AceAuditC = Ace.GetAuditRules(True, True, GetType(SecurityIdentifier))

            For Each acerules As FileSystemAuditRule In AceAuditC

                ' UserAccount is declared outside the loop and never cleared in it. Each rule
                ' therefore depends on GetAccountType to overwrite it. A value it leaves alone
                ' carries over from the previous rule.
                GetAccountType(CType(acerules.IdentityReference, SecurityIdentifier), ServerName, IdentityRefernce, UserAccount, "")
                Dim ModifiedspecialPermStr As String = String.Empty
                Dim IsSpecial As Boolean = False
                ' The basic string is stored exactly as returned; the special string stored with
                ' it comes from GetSpecialpermission on the next line.
                ModifiedBasicPermStr = GetBasicpermission(acerules.FileSystemRights, IsSpecial, ModifiedspecialPermStr)
                specialPermType = GetSpecialpermission(acerules.FileSystemRights)
                BasicperType = ModifiedBasicPermStr
                ModifiedspecialPermStr = specialPermType

                ' The flags are compared for exact equality. Success alone, Failure alone and both
                ' together each get their own branch. A rule with any other flag value adds
                ' nothing to any list or dictionary.
                If acerules.AuditFlags = AuditFlags.Success Then

                    ' Alias and Group accounts share the same list and dictionaries. An account
                    ' kind other than "Alias", "Group", "User" or "Well Known Sid" skips the rule
                    ' entirely and never appears in the report.
                    If UserAccount = "Alias" Or UserAccount = "Group" Then

                        ' Dictionary.Add throws on a duplicate key, and one SID can have several
                        ' audit rules. The check keeps the list to one entry per SID, with the SID
                        ' as both key and value. The SID is listed before the inheritance split,
                        ' so the list covers every SID of this kind seen in any branch.
                        If Not TheAliasList.ContainsKey(acerules.IdentityReference.Value) Then
                            TheAliasList.Add((acerules.IdentityReference.Value), (acerules.IdentityReference.Value))
                        End If

                        If acerules.IsInherited Then

                            ' Keys are the SID string plus a suffix, e.g. "S-1-5-32-545" +
                            ' "$Success" = "S-1-5-32-545$Success". Despite its name, this
                            ' dictionary also holds the $Failure, $ALL and NI keys for groups, so
                            ' one dictionary carries all six audit kinds of its category.
                            If Not SuccesstheAliasBasicPermColl.ContainsKey(acerules.IdentityReference.Value + SUCCESS) Then
                                SuccesstheAliasBasicPermColl.Add(acerules.IdentityReference.Value + SUCCESS, BasicperType)
                            Else
                                Dim tempExistingValue As String = String.Empty
                                Dim newValue As New StringBuilder
                                ' The ContainsKey check above has just found the key, so
                                ' TryGetValue always succeeds here and tempExistingValue receives
                                ' the stored string.
                                SuccesstheAliasBasicPermColl.TryGetValue(acerules.IdentityReference.Value + SUCCESS, tempExistingValue)
                                newValue.Append(BasicperType)
                                newValue.Append(tempExistingValue)
                                ' The new string is put in front of the stored one, so later rules
                                ' come first. With no separator added, a SID whose inherited
                                ' Success rules give "B1" and then "B2" ends up as "B2B1" under
                                ' one key. Any delimiter has to come from GetBasicpermission or
                                ' GetSpecialpermission.
                                SuccesstheAliasBasicPermColl(acerules.IdentityReference.Value + SUCCESS) = newValue.ToString()
                                ' This only drops the local reference. The string already stored
                                ' in the dictionary is unaffected.
                                newValue = Nothing
                                tempExistingValue = Nothing
                            End If

                            ' Every group rule that gets here writes both a basic and a special
                            ' entry under the same key, even when one of the strings is empty. The
                            ' basic and special dictionaries of a category therefore always hold
                            ' the same key set. Well-known SIDs keep this too, since both writes
                            ' sit behind the same check.
                            If Not SuccesstheAliasSpecialPermColl.ContainsKey(acerules.IdentityReference.Value + SUCCESS) Then
                                SuccesstheAliasSpecialPermColl.Add(acerules.IdentityReference.Value + SUCCESS, specialPermType)
                            Else
                                Dim tempExistingValue As String = String.Empty
                                Dim newValue As New StringBuilder
                                SuccesstheAliasSpecialPermColl.TryGetValue(acerules.IdentityReference.Value + SUCCESS, tempExistingValue)
                                newValue.Append(specialPermType)
                                newValue.Append(tempExistingValue)
                                SuccesstheAliasSpecialPermColl(acerules.IdentityReference.Value + SUCCESS) = newValue.ToString()
                                newValue = Nothing
                                tempExistingValue = Nothing
                            End If

                        Else

                            ' Rules set directly on the file get the NI form of the suffix, so
                            ' inherited and explicit entries of one SID never merge. "$SuccessNI"
                            ' begins with the text of SUCCESS, so a key must be split on its full
                            ' suffix. A SID string has no "$", so the part before the first "$" is
                            ' always the SID.
                            If Not SuccesstheAliasBasicPermColl.ContainsKey(acerules.IdentityReference.Value + "$SuccessNI") Then
                                SuccesstheAliasBasicPermColl.Add(acerules.IdentityReference.Value + "$SuccessNI", BasicperType)
                            Else
                                Dim tempExistingValue As String = String.Empty
                                Dim newValue As New StringBuilder
                                SuccesstheAliasBasicPermColl.TryGetValue(acerules.IdentityReference.Value + "$SuccessNI", tempExistingValue)
                                newValue.Append(BasicperType)
                                newValue.Append(tempExistingValue)
                                SuccesstheAliasBasicPermColl(acerules.IdentityReference.Value + "$SuccessNI") = newValue.ToString()
                                newValue = Nothing
                                tempExistingValue = Nothing
                            End If

                            If Not SuccesstheAliasSpecialPermColl.ContainsKey(acerules.IdentityReference.Value + "$SuccessNI") Then
                                SuccesstheAliasSpecialPermColl.Add(acerules.IdentityReference.Value + "$SuccessNI", specialPermType)
                            Else
                                Dim tempExistingValue As String = String.Empty
                                Dim newValue As New StringBuilder
                                SuccesstheAliasSpecialPermColl.TryGetValue(acerules.IdentityReference.Value + "$SuccessNI", tempExistingValue)
                                newValue.Append(specialPermType)
                                newValue.Append(tempExistingValue)
                                SuccesstheAliasSpecialPermColl(acerules.IdentityReference.Value + "$SuccessNI") = newValue.ToString()
                                newValue = Nothing
                                tempExistingValue = Nothing
                            End If

                        End If

                    ElseIf UserAccount = "User" Then

                        If Not TheUserList.ContainsKey(acerules.IdentityReference.Value) Then
                            TheUserList.Add((acerules.IdentityReference.Value), (acerules.IdentityReference.Value))
                        End If

                        If acerules.IsInherited Then

                            If Not SuccesstheUserBasicPermColl.ContainsKey(acerules.IdentityReference.Value + SUCCESS) Then
                                SuccesstheUserBasicPermColl.Add(acerules.IdentityReference.Value + SUCCESS, BasicperType)
                            Else
                                Dim tempExistingValue As String = String.Empty
                                Dim newValue As New StringBuilder
                                SuccesstheUserBasicPermColl.TryGetValue(acerules.IdentityReference.Value + SUCCESS, tempExistingValue)
                                newValue.Append(BasicperType)
                                newValue.Append(tempExistingValue)
                                SuccesstheUserBasicPermColl(acerules.IdentityReference.Value + SUCCESS) = newValue.ToString()
                                newValue = Nothing
                                tempExistingValue = Nothing
                            End If

                            ' Despite its name, this dictionary holds user special permissions for
                            ' inherited rules as well as explicit ones, under all six suffixes.
                            If Not sallNotInheritedUserSpecialPermListDict.ContainsKey(acerules.IdentityReference.Value + SUCCESS) Then
                                sallNotInheritedUserSpecialPermListDict.Add(acerules.IdentityReference.Value + SUCCESS, specialPermType)
                            Else
                                Dim tempExistingValue As String = String.Empty
                                Dim newValue As New StringBuilder
                                sallNotInheritedUserSpecialPermListDict.TryGetValue(acerules.IdentityReference.Value + SUCCESS, tempExistingValue)
                                newValue.Append(specialPermType)
                                newValue.Append(tempExistingValue)
                                sallNotInheritedUserSpecialPermListDict(acerules.IdentityReference.Value + SUCCESS) = newValue.ToString()
                                newValue = Nothing
                                tempExistingValue = Nothing
                            End If

                        Else

                            If Not SuccesstheUserBasicPermColl.ContainsKey(acerules.IdentityReference.Value + "$SuccessNI") Then
                                SuccesstheUserBasicPermColl.Add(acerules.IdentityReference.Value + "$SuccessNI", BasicperType)
                            Else
                                Dim tempExistingValue As String = String.Empty
                                Dim newValue As New StringBuilder
                                SuccesstheUserBasicPermColl.TryGetValue(acerules.IdentityReference.Value + "$SuccessNI", tempExistingValue)
                                newValue.Append(BasicperType)
                                newValue.Append(tempExistingValue)
                                SuccesstheUserBasicPermColl(acerules.IdentityReference.Value + "$SuccessNI") = newValue.ToString()
                                newValue = Nothing
                                tempExistingValue = Nothing
                            End If

                            If Not sallNotInheritedUserSpecialPermListDict.ContainsKey(acerules.IdentityReference.Value + "$SuccessNI") Then
                                sallNotInheritedUserSpecialPermListDict.Add(acerules.IdentityReference.Value + "$SuccessNI", specialPermType)
                            Else
                                Dim tempExistingValue As String = String.Empty
                                Dim newValue As New StringBuilder
                                sallNotInheritedUserSpecialPermListDict.TryGetValue(acerules.IdentityReference.Value + "$SuccessNI", tempExistingValue)
                                newValue.Append(specialPermType)
                                newValue.Append(tempExistingValue)
                                sallNotInheritedUserSpecialPermListDict(acerules.IdentityReference.Value + "$SuccessNI") = newValue.ToString()
                                newValue = Nothing
                                tempExistingValue = Nothing
                            End If

                        End If

                    ElseIf UserAccount = "Well Known Sid" Then

                        ' A well-known SID is listed whether or not the filter below admits any of
                        ' its rules.
                        If Not TheWellknownList.ContainsKey(acerules.IdentityReference.Value) Then
                            TheWellknownList.Add((acerules.IdentityReference.Value), (acerules.IdentityReference.Value))
                        End If

                        If acerules.IsInherited Then

                            ' Only well-known SIDs pass through IsPermissionAppllicableAudit.
                            ' Groups and users are stored with no such check. The SID was already
                            ' added to TheWellknownList above, so a well-known account can be
                            ' listed with no entry in either permission dictionary.
                            If IsPermissionAppllicableAudit(acerules) Then
                                If Not WellKnownSuccessBasicPermColl.ContainsKey(acerules.IdentityReference.Value + SUCCESS) Then
                                    WellKnownSuccessBasicPermColl.Add(acerules.IdentityReference.Value + SUCCESS, BasicperType)
                                Else
                                    Dim tempExistingValue As String = String.Empty
                                    Dim newValue As New StringBuilder
                                    WellKnownSuccessBasicPermColl.TryGetValue(acerules.IdentityReference.Value + SUCCESS, tempExistingValue)
                                    newValue.Append(BasicperType)
                                    newValue.Append(tempExistingValue)
                                    WellKnownSuccessBasicPermColl(acerules.IdentityReference.Value + SUCCESS) = newValue.ToString()
                                    newValue = Nothing
                                    tempExistingValue = Nothing
                                End If
                            End If

                            ' The same check is evaluated again with the same argument, so the
                            ' basic and special writes for a well-known SID are either both made
                            ' or both skipped.
                            If IsPermissionAppllicableAudit(acerules) Then
                                If Not WellKnownSuccessSpecialPermColl.ContainsKey(acerules.IdentityReference.Value + SUCCESS) Then
                                    WellKnownSuccessSpecialPermColl.Add(acerules.IdentityReference.Value + SUCCESS, specialPermType)
                                Else
                                    Dim tempExistingValue As String = String.Empty
                                    Dim newValue As New StringBuilder
                                    WellKnownSuccessSpecialPermColl.TryGetValue(acerules.IdentityReference.Value + SUCCESS, tempExistingValue)
                                    newValue.Append(specialPermType)
                                    newValue.Append(tempExistingValue)
                                    WellKnownSuccessSpecialPermColl(acerules.IdentityReference.Value + SUCCESS) = newValue.ToString()
                                    newValue = Nothing
                                    tempExistingValue = Nothing
                                End If
                            End If

                        Else

                            If IsPermissionAppllicableAudit(acerules) Then
                                If Not WellKnownSuccessBasicPermColl.ContainsKey(acerules.IdentityReference.Value + "$SuccessNI") Then
                                    WellKnownSuccessBasicPermColl.Add(acerules.IdentityReference.Value + "$SuccessNI", BasicperType)
                                Else
                                    Dim tempExistingValue As String = String.Empty
                                    Dim newValue As New StringBuilder
                                    WellKnownSuccessBasicPermColl.TryGetValue(acerules.IdentityReference.Value + "$SuccessNI", tempExistingValue)
                                    newValue.Append(BasicperType)
                                    newValue.Append(tempExistingValue)
                                    WellKnownSuccessBasicPermColl(acerules.IdentityReference.Value + "$SuccessNI") = newValue.ToString()
                                    newValue = Nothing
                                    tempExistingValue = Nothing
                                End If
                            End If

                            If IsPermissionAppllicableAudit(acerules) Then
                                If Not WellKnownSuccessSpecialPermColl.ContainsKey(acerules.IdentityReference.Value + "$SuccessNI") Then
                                    WellKnownSuccessSpecialPermColl.Add(acerules.IdentityReference.Value + "$SuccessNI", specialPermType)
                                Else
                                    Dim tempExistingValue As String = String.Empty
                                    Dim newValue As New StringBuilder
                                    WellKnownSuccessSpecialPermColl.TryGetValue(acerules.IdentityReference.Value + "$SuccessNI", tempExistingValue)
                                    newValue.Append(specialPermType)
                                    newValue.Append(tempExistingValue)
                                    WellKnownSuccessSpecialPermColl(acerules.IdentityReference.Value + "$SuccessNI") = newValue.ToString()
                                    newValue = Nothing
                                    tempExistingValue = Nothing
                                End If
                            End If

                        End If


                    End If

                ElseIf acerules.AuditFlags = AuditFlags.Failure Then

                    ' This branch repeats the Success layout for Failure-only rules, using the
                    ' same lists and dictionaries with FAILURE and "$FailureNI" as suffixes.
                    If UserAccount = "Alias" Or UserAccount = "Group" Then

                        If Not TheAliasList.ContainsKey(acerules.IdentityReference.Value) Then
                            TheAliasList.Add((acerules.IdentityReference.Value), (acerules.IdentityReference.Value))
                        End If

                        If acerules.IsInherited Then

                            ' Failure-only rules for groups also go into the dictionaries named
                            ' for Success. Only the key suffix tells them apart from Success
                            ' entries of the same SID.
                            If Not SuccesstheAliasBasicPermColl.ContainsKey(acerules.IdentityReference.Value + FAILURE) Then
                                SuccesstheAliasBasicPermColl.Add(acerules.IdentityReference.Value + FAILURE, BasicperType)
                            Else
                                Dim tempExistingValue As String = String.Empty
                                Dim newValue As New StringBuilder
                                SuccesstheAliasBasicPermColl.TryGetValue(acerules.IdentityReference.Value + FAILURE, tempExistingValue)
                                newValue.Append(BasicperType)
                                newValue.Append(tempExistingValue)
                                SuccesstheAliasBasicPermColl(acerules.IdentityReference.Value + FAILURE) = newValue.ToString()
                                newValue = Nothing
                                tempExistingValue = Nothing
                            End If

                            If Not SuccesstheAliasSpecialPermColl.ContainsKey(acerules.IdentityReference.Value + FAILURE) Then
                                SuccesstheAliasSpecialPermColl.Add(acerules.IdentityReference.Value + FAILURE, specialPermType)
                            Else
                                Dim tempExistingValue As String = String.Empty
                                Dim newValue As New StringBuilder
                                SuccesstheAliasSpecialPermColl.TryGetValue(acerules.IdentityReference.Value + FAILURE, tempExistingValue)
                                newValue.Append(specialPermType)
                                newValue.Append(tempExistingValue)
                                SuccesstheAliasSpecialPermColl(acerules.IdentityReference.Value + FAILURE) = newValue.ToString()
                                newValue = Nothing
                                tempExistingValue = Nothing
                            End If

                        Else

                            If Not SuccesstheAliasBasicPermColl.ContainsKey(acerules.IdentityReference.Value + "$FailureNI") Then
                                SuccesstheAliasBasicPermColl.Add(acerules.IdentityReference.Value + "$FailureNI", BasicperType)
                            Else
                                Dim tempExistingValue As String = String.Empty
                                Dim newValue As New StringBuilder
                                SuccesstheAliasBasicPermColl.TryGetValue(acerules.IdentityReference.Value + "$FailureNI", tempExistingValue)
                                newValue.Append(BasicperType)
                                newValue.Append(tempExistingValue)
                                SuccesstheAliasBasicPermColl(acerules.IdentityReference.Value + "$FailureNI") = newValue.ToString()
                                newValue = Nothing
                                tempExistingValue = Nothing
                            End If

                            If Not SuccesstheAliasSpecialPermColl.ContainsKey(acerules.IdentityReference.Value + "$FailureNI") Then
                                SuccesstheAliasSpecialPermColl.Add(acerules.IdentityReference.Value + "$FailureNI", specialPermType)
                            Else
                                Dim tempExistingValue As String = String.Empty
                                Dim newValue As New StringBuilder
                                SuccesstheAliasSpecialPermColl.TryGetValue(acerules.IdentityReference.Value + "$FailureNI", tempExistingValue)
                                newValue.Append(specialPermType)
                                newValue.Append(tempExistingValue)
                                SuccesstheAliasSpecialPermColl(acerules.IdentityReference.Value + "$FailureNI") = newValue.ToString()
                                newValue = Nothing
                                tempExistingValue = Nothing
                            End If

                        End If

                    ElseIf UserAccount = "User" Then

                        If Not TheUserList.ContainsKey(acerules.IdentityReference.Value) Then
                            TheUserList.Add((acerules.IdentityReference.Value), (acerules.IdentityReference.Value))
                        End If

                        If acerules.IsInherited Then

                            If Not SuccesstheUserBasicPermColl.ContainsKey(acerules.IdentityReference.Value + FAILURE) Then
                                SuccesstheUserBasicPermColl.Add(acerules.IdentityReference.Value + FAILURE, BasicperType)
                            Else
                                Dim tempExistingValue As String = String.Empty
                                Dim newValue As New StringBuilder
                                SuccesstheUserBasicPermColl.TryGetValue(acerules.IdentityReference.Value + FAILURE, tempExistingValue)
                                newValue.Append(BasicperType)
                                newValue.Append(tempExistingValue)
                                SuccesstheUserBasicPermColl(acerules.IdentityReference.Value + FAILURE) = newValue.ToString()
                                newValue = Nothing
                                tempExistingValue = Nothing
                            End If

                            If Not sallNotInheritedUserSpecialPermListDict.ContainsKey(acerules.IdentityReference.Value + FAILURE) Then
                                sallNotInheritedUserSpecialPermListDict.Add(acerules.IdentityReference.Value + FAILURE, specialPermType)
                            Else
                                Dim tempExistingValue As String = String.Empty
                                Dim newValue As New StringBuilder
                                sallNotInheritedUserSpecialPermListDict.TryGetValue(acerules.IdentityReference.Value + FAILURE, tempExistingValue)
                                newValue.Append(specialPermType)
                                newValue.Append(tempExistingValue)
                                sallNotInheritedUserSpecialPermListDict(acerules.IdentityReference.Value + FAILURE) = newValue.ToString()
                                newValue = Nothing
                                tempExistingValue = Nothing
                            End If

                        Else

                            If Not SuccesstheUserBasicPermColl.ContainsKey(acerules.IdentityReference.Value + "$FailureNI") Then
                                SuccesstheUserBasicPermColl.Add(acerules.IdentityReference.Value + "$FailureNI", BasicperType)
                            Else
                                Dim tempExistingValue As String = String.Empty
                                Dim newValue As New StringBuilder
                                SuccesstheUserBasicPermColl.TryGetValue(acerules.IdentityReference.Value + "$FailureNI", tempExistingValue)
                                newValue.Append(BasicperType)
                                newValue.Append(tempExistingValue)
                                SuccesstheUserBasicPermColl(acerules.IdentityReference.Value + "$FailureNI") = newValue.ToString()
                                newValue = Nothing
                                tempExistingValue = Nothing
                            End If

                            If Not sallNotInheritedUserSpecialPermListDict.ContainsKey(acerules.IdentityReference.Value + "$FailureNI") Then
                                sallNotInheritedUserSpecialPermListDict.Add(acerules.IdentityReference.Value + "$FailureNI", specialPermType)
                            Else
                                Dim tempExistingValue As String = String.Empty
                                Dim newValue As New StringBuilder
                                sallNotInheritedUserSpecialPermListDict.TryGetValue(acerules.IdentityReference.Value + "$FailureNI", tempExistingValue)
                                newValue.Append(specialPermType)
                                newValue.Append(tempExistingValue)
                                sallNotInheritedUserSpecialPermListDict(acerules.IdentityReference.Value + "$FailureNI") = newValue.ToString()
                                newValue = Nothing
                                tempExistingValue = Nothing
                            End If

                        End If

                    ElseIf UserAccount = "Well Known Sid" Then

                        If Not TheWellknownList.ContainsKey(acerules.IdentityReference.Value) Then
                            TheWellknownList.Add((acerules.IdentityReference.Value), (acerules.IdentityReference.Value))
                        End If

                        If acerules.IsInherited Then

                            If IsPermissionAppllicableAudit(acerules) Then
                                If Not WellKnownSuccessBasicPermColl.ContainsKey(acerules.IdentityReference.Value + FAILURE) Then
                                    WellKnownSuccessBasicPermColl.Add(acerules.IdentityReference.Value + FAILURE, BasicperType)
                                Else
                                    Dim tempExistingValue As String = String.Empty
                                    Dim newValue As New StringBuilder
                                    WellKnownSuccessBasicPermColl.TryGetValue(acerules.IdentityReference.Value + FAILURE, tempExistingValue)
                                    newValue.Append(BasicperType)
                                    newValue.Append(tempExistingValue)
                                    WellKnownSuccessBasicPermColl(acerules.IdentityReference.Value + FAILURE) = newValue.ToString()
                                    newValue = Nothing
                                    tempExistingValue = Nothing
                                End If
                            End If

                            If IsPermissionAppllicableAudit(acerules) Then
                                If Not WellKnownSuccessSpecialPermColl.ContainsKey(acerules.IdentityReference.Value + FAILURE) Then
                                    WellKnownSuccessSpecialPermColl.Add(acerules.IdentityReference.Value + FAILURE, specialPermType)
                                Else
                                    Dim tempExistingValue As String = String.Empty
                                    Dim newValue As New StringBuilder
                                    WellKnownSuccessSpecialPermColl.TryGetValue(acerules.IdentityReference.Value + FAILURE, tempExistingValue)
                                    newValue.Append(specialPermType)
                                    newValue.Append(tempExistingValue)
                                    WellKnownSuccessSpecialPermColl(acerules.IdentityReference.Value + FAILURE) = newValue.ToString()
                                    newValue = Nothing
                                    tempExistingValue = Nothing
                                End If
                            End If

                        Else

                            If IsPermissionAppllicableAudit(acerules) Then
                                If Not WellKnownSuccessBasicPermColl.ContainsKey(acerules.IdentityReference.Value + "$FailureNI") Then
                                    WellKnownSuccessBasicPermColl.Add(acerules.IdentityReference.Value + "$FailureNI", BasicperType)
                                Else
                                    Dim tempExistingValue As String = String.Empty
                                    Dim newValue As New StringBuilder
                                    WellKnownSuccessBasicPermColl.TryGetValue(acerules.IdentityReference.Value + "$FailureNI", tempExistingValue)
                                    newValue.Append(BasicperType)
                                    newValue.Append(tempExistingValue)
                                    WellKnownSuccessBasicPermColl(acerules.IdentityReference.Value + "$FailureNI") = newValue.ToString()
                                    newValue = Nothing
                                    tempExistingValue = Nothing
                                End If
                            End If

                            If IsPermissionAppllicableAudit(acerules) Then
                                If Not WellKnownSuccessSpecialPermColl.ContainsKey(acerules.IdentityReference.Value + "$FailureNI") Then
                                    WellKnownSuccessSpecialPermColl.Add(acerules.IdentityReference.Value + "$FailureNI", specialPermType)
                                Else
                                    Dim tempExistingValue As String = String.Empty
                                    Dim newValue As New StringBuilder
                                    WellKnownSuccessSpecialPermColl.TryGetValue(acerules.IdentityReference.Value + "$FailureNI", tempExistingValue)
                                    newValue.Append(specialPermType)
                                    newValue.Append(tempExistingValue)
                                    WellKnownSuccessSpecialPermColl(acerules.IdentityReference.Value + "$FailureNI") = newValue.ToString()
                                    newValue = Nothing
                                    tempExistingValue = Nothing
                                End If
                            End If

                        End If

                    End If

                ElseIf acerules.AuditFlags = (AuditFlags.Success Or AuditFlags.Failure) Then

                    ' This branch repeats the same layout for rules that carry both flags, using
                    ' ALL and "$ALLNI" as suffixes.
                    If UserAccount = "Alias" Or UserAccount = "Group" Then

                        If Not TheAliasList.ContainsKey(acerules.IdentityReference.Value) Then
                            TheAliasList.Add((acerules.IdentityReference.Value), (acerules.IdentityReference.Value))
                        End If

                        If acerules.IsInherited Then

                            ' A rule auditing both success and failure is stored once under $ALL
                            ' or $ALLNI. It is not split into a Success entry and a Failure entry,
                            ' so one SID can show all three kinds side by side.
                            If Not SuccesstheAliasBasicPermColl.ContainsKey(acerules.IdentityReference.Value + ALL) Then
                                SuccesstheAliasBasicPermColl.Add(acerules.IdentityReference.Value + ALL, BasicperType)
                            Else
                                Dim tempExistingValue As String = String.Empty
                                Dim newValue As New StringBuilder
                                SuccesstheAliasBasicPermColl.TryGetValue(acerules.IdentityReference.Value + ALL, tempExistingValue)
                                newValue.Append(BasicperType)
                                newValue.Append(tempExistingValue)
                                SuccesstheAliasBasicPermColl(acerules.IdentityReference.Value + ALL) = newValue.ToString()
                                newValue = Nothing
                                tempExistingValue = Nothing
                            End If

                            If Not SuccesstheAliasSpecialPermColl.ContainsKey(acerules.IdentityReference.Value + ALL) Then
                                SuccesstheAliasSpecialPermColl.Add(acerules.IdentityReference.Value + ALL, specialPermType)
                            Else
                                Dim tempExistingValue As String = String.Empty
                                Dim newValue As New StringBuilder
                                SuccesstheAliasSpecialPermColl.TryGetValue(acerules.IdentityReference.Value + ALL, tempExistingValue)
                                newValue.Append(specialPermType)
                                newValue.Append(tempExistingValue)
                                SuccesstheAliasSpecialPermColl(acerules.IdentityReference.Value + ALL) = newValue.ToString()
                                newValue = Nothing
                                tempExistingValue = Nothing
                            End If

                        Else

                            If Not SuccesstheAliasBasicPermColl.ContainsKey(acerules.IdentityReference.Value + "$ALLNI") Then
                                SuccesstheAliasBasicPermColl.Add(acerules.IdentityReference.Value + "$ALLNI", BasicperType)
                            Else
                                Dim tempExistingValue As String = String.Empty
                                Dim newValue As New StringBuilder
                                SuccesstheAliasBasicPermColl.TryGetValue(acerules.IdentityReference.Value + "$ALLNI", tempExistingValue)
                                newValue.Append(BasicperType)
                                newValue.Append(tempExistingValue)
                                SuccesstheAliasBasicPermColl(acerules.IdentityReference.Value + "$ALLNI") = newValue.ToString()
                                newValue = Nothing
                                tempExistingValue = Nothing
                            End If

                            If Not SuccesstheAliasSpecialPermColl.ContainsKey(acerules.IdentityReference.Value + "$ALLNI") Then
                                SuccesstheAliasSpecialPermColl.Add(acerules.IdentityReference.Value + "$ALLNI", specialPermType)
                            Else
                                Dim tempExistingValue As String = String.Empty
                                Dim newValue As New StringBuilder
                                SuccesstheAliasSpecialPermColl.TryGetValue(acerules.IdentityReference.Value + "$ALLNI", tempExistingValue)
                                newValue.Append(specialPermType)
                                newValue.Append(tempExistingValue)
                                SuccesstheAliasSpecialPermColl(acerules.IdentityReference.Value + "$ALLNI") = newValue.ToString()
                                newValue = Nothing
                                tempExistingValue = Nothing
                            End If

                        End If

                    ElseIf UserAccount = "User" Then

                        If Not TheUserList.ContainsKey(acerules.IdentityReference.Value) Then
                            TheUserList.Add((acerules.IdentityReference.Value), (acerules.IdentityReference.Value))
                        End If

                        If acerules.IsInherited Then

                            If Not SuccesstheUserBasicPermColl.ContainsKey(acerules.IdentityReference.Value + ALL) Then
                                SuccesstheUserBasicPermColl.Add(acerules.IdentityReference.Value + ALL, BasicperType)
                            Else
                                Dim tempExistingValue As String = String.Empty
                                Dim newValue As New StringBuilder
                                SuccesstheUserBasicPermColl.TryGetValue(acerules.IdentityReference.Value + ALL, tempExistingValue)
                                newValue.Append(BasicperType)
                                newValue.Append(tempExistingValue)
                                SuccesstheUserBasicPermColl(acerules.IdentityReference.Value + ALL) = newValue.ToString()
                                newValue = Nothing
                                tempExistingValue = Nothing
                            End If

                            If Not sallNotInheritedUserSpecialPermListDict.ContainsKey(acerules.IdentityReference.Value + ALL) Then
                                sallNotInheritedUserSpecialPermListDict.Add(acerules.IdentityReference.Value + ALL, specialPermType)
                            Else
                                Dim tempExistingValue As String = String.Empty
                                Dim newValue As New StringBuilder
                                sallNotInheritedUserSpecialPermListDict.TryGetValue(acerules.IdentityReference.Value + ALL, tempExistingValue)
                                newValue.Append(specialPermType)
                                newValue.Append(tempExistingValue)
                                sallNotInheritedUserSpecialPermListDict(acerules.IdentityReference.Value + ALL) = newValue.ToString()
                                newValue = Nothing
                                tempExistingValue = Nothing
                            End If

                        Else

                            If Not SuccesstheUserBasicPermColl.ContainsKey(acerules.IdentityReference.Value + "$ALLNI") Then
                                SuccesstheUserBasicPermColl.Add(acerules.IdentityReference.Value + "$ALLNI", BasicperType)
                            Else
                                Dim tempExistingValue As String = String.Empty
                                Dim newValue As New StringBuilder
                                SuccesstheUserBasicPermColl.TryGetValue(acerules.IdentityReference.Value + "$ALLNI", tempExistingValue)
                                newValue.Append(BasicperType)
                                newValue.Append(tempExistingValue)
                                SuccesstheUserBasicPermColl(acerules.IdentityReference.Value + "$ALLNI") = newValue.ToString()
                                newValue = Nothing
                                tempExistingValue = Nothing
                            End If

                            If Not sallNotInheritedUserSpecialPermListDict.ContainsKey(acerules.IdentityReference.Value + "$ALLNI") Then
                                sallNotInheritedUserSpecialPermListDict.Add(acerules.IdentityReference.Value + "$ALLNI", specialPermType)
                            Else
                                Dim tempExistingValue As String = String.Empty
                                Dim newValue As New StringBuilder
                                sallNotInheritedUserSpecialPermListDict.TryGetValue(acerules.IdentityReference.Value + "$ALLNI", tempExistingValue)
                                newValue.Append(specialPermType)
                                newValue.Append(tempExistingValue)
                                sallNotInheritedUserSpecialPermListDict(acerules.IdentityReference.Value + "$ALLNI") = newValue.ToString()
                                newValue = Nothing
                                tempExistingValue = Nothing
                            End If

                        End If

                    ElseIf UserAccount = "Well Known Sid" Then

                        If Not TheWellknownList.ContainsKey(acerules.IdentityReference.Value) Then
                            TheWellknownList.Add((acerules.IdentityReference.Value), (acerules.IdentityReference.Value))
                        End If

                        If acerules.IsInherited Then

                            If IsPermissionAppllicableAudit(acerules) Then
                                If Not WellKnownSuccessBasicPermColl.ContainsKey(acerules.IdentityReference.Value + ALL) Then
                                    WellKnownSuccessBasicPermColl.Add(acerules.IdentityReference.Value + ALL, BasicperType)
                                Else
                                    Dim tempExistingValue As String = String.Empty
                                    Dim newValue As New StringBuilder
                                    WellKnownSuccessBasicPermColl.TryGetValue(acerules.IdentityReference.Value + ALL, tempExistingValue)
                                    newValue.Append(BasicperType)
                                    newValue.Append(tempExistingValue)
                                    WellKnownSuccessBasicPermColl(acerules.IdentityReference.Value + ALL) = newValue.ToString()
                                    newValue = Nothing
                                    tempExistingValue = Nothing
                                End If
                            End If

                            If IsPermissionAppllicableAudit(acerules) Then
                                If Not WellKnownSuccessSpecialPermColl.ContainsKey(acerules.IdentityReference.Value + ALL) Then
                                    WellKnownSuccessSpecialPermColl.Add(acerules.IdentityReference.Value + ALL, specialPermType)
                                Else
                                    Dim tempExistingValue As String = String.Empty
                                    Dim newValue As New StringBuilder
                                    WellKnownSuccessSpecialPermColl.TryGetValue(acerules.IdentityReference.Value + ALL, tempExistingValue)
                                    newValue.Append(specialPermType)
                                    newValue.Append(tempExistingValue)
                                    WellKnownSuccessSpecialPermColl(acerules.IdentityReference.Value + ALL) = newValue.ToString()
                                    newValue = Nothing
                                    tempExistingValue = Nothing
                                End If
                            End If

                        Else

                            If IsPermissionAppllicableAudit(acerules) Then
                                If Not WellKnownSuccessBasicPermColl.ContainsKey(acerules.IdentityReference.Value + "$ALLNI") Then
                                    WellKnownSuccessBasicPermColl.Add(acerules.IdentityReference.Value + "$ALLNI", BasicperType)
                                Else
                                    Dim tempExistingValue As String = String.Empty
                                    Dim newValue As New StringBuilder
                                    WellKnownSuccessBasicPermColl.TryGetValue(acerules.IdentityReference.Value + "$ALLNI", tempExistingValue)
                                    newValue.Append(BasicperType)
                                    newValue.Append(tempExistingValue)
                                    WellKnownSuccessBasicPermColl(acerules.IdentityReference.Value + "$ALLNI") = newValue.ToString()
                                    newValue = Nothing
                                    tempExistingValue = Nothing
                                End If
                            End If

                            If IsPermissionAppllicableAudit(acerules) Then
                                If Not WellKnownSuccessSpecialPermColl.ContainsKey(acerules.IdentityReference.Value + "$ALLNI") Then
                                    WellKnownSuccessSpecialPermColl.Add(acerules.IdentityReference.Value + "$ALLNI", specialPermType)
                                Else
                                    Dim tempExistingValue As String = String.Empty
                                    Dim newValue As New StringBuilder
                                    WellKnownSuccessSpecialPermColl.TryGetValue(acerules.IdentityReference.Value + "$ALLNI", tempExistingValue)
                                    newValue.Append(specialPermType)
                                    newValue.Append(tempExistingValue)
                                    WellKnownSuccessSpecialPermColl(acerules.IdentityReference.Value + "$ALLNI") = newValue.ToString()
                                    newValue = Nothing
                                    tempExistingValue = Nothing
                                End If
                            End If

                        End If

                    End If

                End If

            Next
            ' fb is read here only for its Count. At least one entry selects the report with
            ' hyperlinks; zero selects the plain one. If fb has never been assigned, reading Count
            ' throws and the catch below logs it, so no report is built for this file.
            If fb.Count > 0 Then
                ' The arguments come in three groups of list, basic dictionary and special
                ' dictionary: users, then groups, then well-known SIDs. The sort settings, path
                ' and date strings pass through unchanged, and TYPE_FILE marks the target as a
                ' file.
                CreatePermissionAuditReportForFileFolder(TheUserList, SuccesstheUserBasicPermColl, sallNotInheritedUserSpecialPermListDict, TheAliasList, SuccesstheAliasBasicPermColl, SuccesstheAliasSpecialPermColl, TheWellknownList, WellKnownSuccessBasicPermColl, WellKnownSuccessSpecialPermColl, sortCriteria, sortOrder, stFilePath, fromDateDT, toDateDT, TYPE_FILE)
            Else
                CreatePermissionAuditReportForFileFolderWithoutHyperLink(TheUserList, SuccesstheUserBasicPermColl, sallNotInheritedUserSpecialPermListDict, TheAliasList, SuccesstheAliasBasicPermColl, SuccesstheAliasSpecialPermColl, TheWellknownList, WellKnownSuccessBasicPermColl, WellKnownSuccessSpecialPermColl, sortCriteria, sortOrder, stFilePath, fromDateDT, toDateDT, TYPE_FILE)
            End If
        Catch ex As Exception

            ' The exception is logged and not rethrown, so the caller returns normally with no
            ' report for this file. Failures raised inside either report call end up here as well.
            ' Err is filled from the caught exception, which lets its number and description be
            ' logged.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SeperateBasicandSpecialPermFromAceFileListForFile")
        Finally
            ' This runs after a logged failure as well as after a normal run. It drops only these
            ' local references; the dictionaries have already been handed to the report call, or
            ' were never used.
            WellKnownSuccessBasicPermColl = Nothing
            TheWellknownList = Nothing
            SuccesstheUserBasicPermColl = Nothing
            TheUserList = Nothing
            SuccesstheAliasBasicPermColl = Nothing
            TheAliasList = Nothing
            Ace = Nothing
            AceAuditC = Nothing
            UserAccount = Nothing
            IdentityRefernce = Nothing
            ServerName = Nothing
            ModifiedBasicPermStr = Nothing
            BasicperType = Nothing
            Exceptionvalue = Nothing
        End Try

    End Sub

End Class
