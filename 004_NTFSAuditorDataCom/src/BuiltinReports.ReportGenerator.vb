' Builds the per-folder data behind the built-in permission reports.
' SeperateUserAndGroupsFromAceListUsingDictionary reads a folder's access rules as SIDs and files
' each one into six dictionaries. For users, groups and well-known accounts, one dictionary
' records the SIDs seen and one holds rights text keyed by SID plus a suffix for allow or deny and
' inherited or not. For Report224 it then adds the filter accounts and hands everything to
' ProcessUserAndGroupsFromAceListUsingDictionary. For every other report it calls
' GetUsersEffectivePermissionFromDictionary, which resolves a domain controller through the shared
' mdictDomainControllers cache, folds group and well-known rights into each user, and writes user,
' group and well-known rows. Each method logs the exception it catches and writes nothing more for
' the folder.
Imports System.IO
Imports System.Text
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports Pelvera.NTFSAuditor.DynamicAccessControl
Imports NativeMethods.ADS

Partial Public Class BuiltinReports


    ''' <summary>
    ''' Reads the folder's ACL and sorts each rule by identity class, by allow or deny, and by
    ''' inherited or explicit. For Report224 it also adds the accounts listed in mdictFilterAccounts that are not
    ''' already on the ACL, then hands everything to the matching report writer. Any exception
    ''' is logged in the Catch below, and nothing is written for this folder.
    ''' </summary>
    Private Sub SeperateUserAndGroupsFromAceListUsingDictionary(ByRef totalNoOfUsers As String, ByRef totalNoOfGroups As String, ByRef strPath As String, ByRef defaultDomainName As String, ByRef strInheritaedFrom As String, strDomainName As String)
        Dim objSecurity As DirectorySecurity = Nothing
        Dim objACL As AuthorizationRuleCollection = Nothing
        ' The three ...Local dictionaries map a SID plus one of "$Allow", "$AllowNI", "$Deny" or
        ' "$DenyNI" to a rights string. A plain suffix marks inherited rules and "NI" marks rules
        ' set on this folder itself. Deny rules go into these same dictionaries even though their
        ' names say Allow.
        Dim lstAllowUserExplicitLocal As Dictionary(Of String, String) = New Dictionary(Of String, String)
        Dim lstAllowGroupExplicitLocal As Dictionary(Of String, String) = New Dictionary(Of String, String)
        Dim lstAllowWellknownAccountExplicitLocal As Dictionary(Of String, String) = New Dictionary(Of String, String)
        ' The three ...Explicit dictionaries record each SID that has a rule of that class, keyed
        ' and valued by the SID string, whether the rule is allow or deny, inherited or not. Every
        ' SID that has a key in the matching ...Local dictionary is also a key here, and the
        ' Report224 step below relies on that.
        Dim lstAllowUserExplicit As Dictionary(Of String, String) = New Dictionary(Of String, String)
        Dim lstAllowGroupExplicit As Dictionary(Of String, String) = New Dictionary(Of String, String)
        Dim lstWellknownAccountExplicit As Dictionary(Of String, String) = New Dictionary(Of String, String)
        ' Filled only on the Report224 path below, with every filter account that resolves,
        ' whatever its class.
        Dim lstWellknownAccount As Dictionary(Of String, String) = New Dictionary(Of String, String)
        Dim servername As String = String.Empty
        Dim objMissingSID As Object = Nothing
        Try
            ' The server name taken from the UNC path is used to translate each SID and is also
            ' put in AssignedServerName. Both it and mstrCurrentFolder are set before the ACL is
            ' read.
            servername = GetServerNameFromUNCPath(strPath)
            AssignedServerName = servername
            mstrCurrentFolder = strPath
            objSecurity = Directory.GetAccessControl(strPath)
            ' With ExcludeInheritance set, only rules defined on this folder are read, so no
            ' "$Allow" or "$Deny" keys are created. Asking for SecurityIdentifier keeps each
            ' IdentityReference a SID, which the cast and the dictionary keys below depend on.
            If ExcludeInheritance Then
                objACL = objSecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
            Else
                objACL = objSecurity.GetAccessRules(True, True, GetType(SecurityIdentifier))
            End If
            Dim strIdentityClass As String = String.Empty
            Dim strName As String = String.Empty
            Dim strDomain As String = String.Empty
            Dim strAccessType As String = String.Empty
            Dim strIdentityName As String = String.Empty
            Dim strDomainSID As String = String.Empty
            For Each objRule As FileSystemAccessRule In objACL

                ' TranslateAccountSid runs against the UNC server name, and the class it leaves in
                ' strIdentityClass picks the branch below. A rule whose class is not Alias, Group,
                ' User or Well Known Sid is skipped.
                TranslateAccountSid(CType(objRule.IdentityReference, SecurityIdentifier), servername, strName, strIdentityClass, "")
                ' GetAceRights turns the rule's FileSystemRights into the text stored as its
                ' rights string.
                strAccessType = GetAceRights(objRule.FileSystemRights)
                strIdentityName = strAccessType

                If objRule.AccessControlType = AccessControlType.Allow Then
                    ' Alias and Group accounts share one pair of dictionaries and are treated
                    ' alike from here on.
                    If strIdentityClass = "Alias" Or strIdentityClass = "Group" Then
                        If Not lstAllowGroupExplicit.ContainsKey(objRule.IdentityReference.Value) Then
                            lstAllowGroupExplicit.Add(objRule.IdentityReference.Value, objRule.IdentityReference.Value)
                        End If
                        ' Inherited rules go under "$Allow" and explicit ones under "$AllowNI".
                        ' When several rules of one SID land on the same key, the newer rights
                        ' text is put in front of the older. If the first rule gives text A and
                        ' the second gives B, the key ends up holding B followed by A.
                        If objRule.IsInherited Then
                            If Not lstAllowGroupExplicitLocal.ContainsKey(objRule.IdentityReference.Value & "$Allow") Then
                                lstAllowGroupExplicitLocal.Add(objRule.IdentityReference.Value & "$Allow", strAccessType)
                            Else
                                Dim strTempIdentityName As String = String.Empty
                                Dim objStringBuilder As New StringBuilder
                                ' The key is known to exist here, so TryGetValue always finds the
                                ' earlier rights text.
                                lstAllowGroupExplicitLocal.TryGetValue(objRule.IdentityReference.Value & "$Allow", strTempIdentityName)
                                objStringBuilder.Append(strAccessType).Append(strTempIdentityName)
                                lstAllowGroupExplicitLocal(objRule.IdentityReference.Value & "$Allow") = objStringBuilder.ToString()
                                objStringBuilder = Nothing
                                strTempIdentityName = Nothing
                            End If
                        Else
                            If Not lstAllowGroupExplicitLocal.ContainsKey(objRule.IdentityReference.Value & "$AllowNI") Then
                                lstAllowGroupExplicitLocal.Add(objRule.IdentityReference.Value & "$AllowNI", strAccessType)
                            Else
                                Dim strTempIdentityName As String = String.Empty
                                Dim objStringBuilder As New StringBuilder
                                lstAllowGroupExplicitLocal.TryGetValue(objRule.IdentityReference.Value & "$AllowNI", strTempIdentityName)
                                objStringBuilder.Append(strAccessType).Append(strTempIdentityName)
                                lstAllowGroupExplicitLocal(objRule.IdentityReference.Value & "$AllowNI") = objStringBuilder.ToString()
                                objStringBuilder = Nothing
                                strTempIdentityName = Nothing
                            End If
                        End If

                    ElseIf strIdentityClass = "User" Then

                        ' Users follow the same layout as groups, in their own pair of
                        ' dictionaries.
                        If Not lstAllowUserExplicit.ContainsKey(objRule.IdentityReference.Value) Then
                            lstAllowUserExplicit.Add(objRule.IdentityReference.Value, objRule.IdentityReference.Value)
                        End If
                        If objRule.IsInherited Then
                            If Not lstAllowUserExplicitLocal.ContainsKey(objRule.IdentityReference.Value & "$Allow") Then
                                lstAllowUserExplicitLocal.Add(objRule.IdentityReference.Value & "$Allow", strAccessType)
                            Else
                                Dim strTempIdentityName As String = String.Empty
                                Dim objStringBuilder As New StringBuilder
                                lstAllowUserExplicitLocal.TryGetValue(objRule.IdentityReference.Value & "$Allow", strTempIdentityName)
                                objStringBuilder.Append(strAccessType).Append(strTempIdentityName)
                                lstAllowUserExplicitLocal(objRule.IdentityReference.Value & "$Allow") = objStringBuilder.ToString()
                                objStringBuilder = Nothing
                                strTempIdentityName = Nothing
                            End If
                        Else
                            If Not lstAllowUserExplicitLocal.ContainsKey(objRule.IdentityReference.Value & "$AllowNI") Then
                                lstAllowUserExplicitLocal.Add(objRule.IdentityReference.Value & "$AllowNI", strAccessType)
                            Else
                                Dim strTempIdentityName As String = String.Empty
                                Dim objStringBuilder As New StringBuilder
                                lstAllowUserExplicitLocal.TryGetValue(objRule.IdentityReference.Value & "$AllowNI", strTempIdentityName)
                                objStringBuilder.Append(strAccessType).Append(strTempIdentityName)
                                lstAllowUserExplicitLocal(objRule.IdentityReference.Value & "$AllowNI") = objStringBuilder.ToString()
                                objStringBuilder = Nothing
                                strTempIdentityName = Nothing
                            End If
                        End If

                    ElseIf strIdentityClass = "Well Known Sid" Then
                        ' A well-known SID is always recorded as present, but its rights are kept
                        ' only when IsPermissionAppllicable accepts the rule. So it can sit in
                        ' lstWellknownAccountExplicit with no rights key at all.
                        If Not lstWellknownAccountExplicit.ContainsKey(objRule.IdentityReference.Value) Then
                            lstWellknownAccountExplicit.Add(objRule.IdentityReference.Value, objRule.IdentityReference.Value)
                        End If
                        If objRule.IsInherited Then
                            If IsPermissionAppllicable(objRule) Then
                                If Not lstAllowWellknownAccountExplicitLocal.ContainsKey(objRule.IdentityReference.Value & "$Allow") Then
                                    lstAllowWellknownAccountExplicitLocal.Add(objRule.IdentityReference.Value & "$Allow", strAccessType)
                                Else
                                    Dim strTempIdentityName As String = String.Empty
                                    Dim objStringBuilder As New StringBuilder
                                    lstAllowWellknownAccountExplicitLocal.TryGetValue(objRule.IdentityReference.Value & "$Allow", strTempIdentityName)
                                    objStringBuilder.Append(strAccessType).Append(strTempIdentityName)
                                    lstAllowWellknownAccountExplicitLocal(objRule.IdentityReference.Value & "$Allow") = objStringBuilder.ToString()
                                    objStringBuilder = Nothing
                                    strTempIdentityName = Nothing
                                End If
                            End If

                        Else
                            If IsPermissionAppllicable(objRule) Then
                                If Not lstAllowWellknownAccountExplicitLocal.ContainsKey(objRule.IdentityReference.Value & "$AllowNI") Then
                                    lstAllowWellknownAccountExplicitLocal.Add(objRule.IdentityReference.Value & "$AllowNI", strAccessType)
                                Else
                                    Dim strTempIdentityName As String = String.Empty
                                    Dim objStringBuilder As New StringBuilder
                                    lstAllowWellknownAccountExplicitLocal.TryGetValue(objRule.IdentityReference.Value & "$AllowNI", strTempIdentityName)
                                    objStringBuilder.Append(strAccessType).Append(strTempIdentityName)
                                    lstAllowWellknownAccountExplicitLocal(objRule.IdentityReference.Value & "$AllowNI") = objStringBuilder.ToString()
                                    objStringBuilder = Nothing
                                    strTempIdentityName = Nothing
                                End If
                            End If

                        End If
                    End If

                Else
                    ' Deny rules reuse the allow dictionaries and differ only by the "$Deny" and
                    ' "$DenyNI" suffixes. One SID can therefore hold up to four keys in its
                    ' ...Local dictionary.
                    If strIdentityClass = "Alias" Or strIdentityClass = "Group" Then
                        If Not lstAllowGroupExplicit.ContainsKey(objRule.IdentityReference.Value) Then
                            lstAllowGroupExplicit.Add(objRule.IdentityReference.Value, objRule.IdentityReference.Value)
                        End If

                        If objRule.IsInherited Then
                            If Not lstAllowGroupExplicitLocal.ContainsKey(objRule.IdentityReference.Value & "$Deny") Then
                                lstAllowGroupExplicitLocal.Add(objRule.IdentityReference.Value & "$Deny", strAccessType)
                            Else
                                Dim strTempIdentityName As String = String.Empty
                                Dim objStringBuilder As New StringBuilder
                                lstAllowGroupExplicitLocal.TryGetValue(objRule.IdentityReference.Value & "$Deny", strTempIdentityName)
                                objStringBuilder.Append(strAccessType).Append(strTempIdentityName)
                                lstAllowGroupExplicitLocal(objRule.IdentityReference.Value & "$Deny") = objStringBuilder.ToString()
                                objStringBuilder = Nothing
                                strTempIdentityName = Nothing
                            End If
                        Else
                            If Not lstAllowGroupExplicitLocal.ContainsKey(objRule.IdentityReference.Value & "$DenyNI") Then
                                lstAllowGroupExplicitLocal.Add(objRule.IdentityReference.Value & "$DenyNI", strAccessType)
                            Else
                                Dim strTempIdentityName As String = String.Empty
                                Dim objStringBuilder As New StringBuilder
                                lstAllowGroupExplicitLocal.TryGetValue(objRule.IdentityReference.Value & "$DenyNI", strTempIdentityName)
                                objStringBuilder.Append(strAccessType).Append(strTempIdentityName)
                                lstAllowGroupExplicitLocal(objRule.IdentityReference.Value & "$DenyNI") = objStringBuilder.ToString()
                                objStringBuilder = Nothing
                                strTempIdentityName = Nothing
                            End If
                        End If



                    ElseIf strIdentityClass = "User" Then

                        ' Same as the user allow branch, with the deny suffixes.
                        If Not lstAllowUserExplicit.ContainsKey(objRule.IdentityReference.Value) Then
                            lstAllowUserExplicit.Add(objRule.IdentityReference.Value, objRule.IdentityReference.Value)
                        End If

                        If objRule.IsInherited Then
                            If Not lstAllowUserExplicitLocal.ContainsKey(objRule.IdentityReference.Value & "$Deny") Then
                                lstAllowUserExplicitLocal.Add(objRule.IdentityReference.Value & "$Deny", strAccessType)
                            Else
                                Dim strTempIdentityName As String = String.Empty
                                Dim objStringBuilder As New StringBuilder
                                lstAllowUserExplicitLocal.TryGetValue(objRule.IdentityReference.Value & "$Deny", strTempIdentityName)
                                objStringBuilder.Append(strAccessType).Append(strTempIdentityName)
                                lstAllowUserExplicitLocal(objRule.IdentityReference.Value & "$Deny") = objStringBuilder.ToString()
                                objStringBuilder = Nothing
                                strTempIdentityName = Nothing
                            End If
                        Else
                            If Not lstAllowUserExplicitLocal.ContainsKey(objRule.IdentityReference.Value & "$DenyNI") Then
                                lstAllowUserExplicitLocal.Add(objRule.IdentityReference.Value & "$DenyNI", strAccessType)
                            Else
                                Dim strTempIdentityName As String = String.Empty
                                Dim objStringBuilder As New StringBuilder
                                lstAllowUserExplicitLocal.TryGetValue(objRule.IdentityReference.Value & "$DenyNI", strTempIdentityName)
                                objStringBuilder.Append(strAccessType).Append(strTempIdentityName)
                                lstAllowUserExplicitLocal(objRule.IdentityReference.Value & "$DenyNI") = objStringBuilder.ToString()
                                objStringBuilder = Nothing
                                strTempIdentityName = Nothing
                            End If
                        End If


                    ElseIf strIdentityClass = "Well Known Sid" Then
                        ' As on the allow side, IsPermissionAppllicable gates only the rights
                        ' text, not the record of the SID.
                        If Not lstWellknownAccountExplicit.ContainsKey(objRule.IdentityReference.Value) Then
                            lstWellknownAccountExplicit.Add(objRule.IdentityReference.Value, objRule.IdentityReference.Value)
                        End If
                        If objRule.IsInherited Then
                            If IsPermissionAppllicable(objRule) Then
                                If Not lstAllowWellknownAccountExplicitLocal.ContainsKey(objRule.IdentityReference.Value & "$Deny") Then
                                    lstAllowWellknownAccountExplicitLocal.Add(objRule.IdentityReference.Value & "$Deny", strAccessType)
                                Else
                                    Dim strTempIdentityName As String = String.Empty
                                    Dim objStringBuilder As New StringBuilder
                                    lstAllowWellknownAccountExplicitLocal.TryGetValue(objRule.IdentityReference.Value & "$Deny", strTempIdentityName)
                                    objStringBuilder.Append(strAccessType).Append(strTempIdentityName)
                                    lstAllowWellknownAccountExplicitLocal(objRule.IdentityReference.Value & "$Deny") = objStringBuilder.ToString()
                                    objStringBuilder = Nothing
                                    strTempIdentityName = Nothing
                                End If
                            End If
                        Else
                            If IsPermissionAppllicable(objRule) Then
                                If Not lstAllowWellknownAccountExplicitLocal.ContainsKey(objRule.IdentityReference.Value & "$DenyNI") Then
                                    lstAllowWellknownAccountExplicitLocal.Add(objRule.IdentityReference.Value & "$DenyNI", strAccessType)
                                Else
                                    Dim strTempIdentityName As String = String.Empty
                                    Dim objStringBuilder As New StringBuilder
                                    lstAllowWellknownAccountExplicitLocal.TryGetValue(objRule.IdentityReference.Value & "$DenyNI", strTempIdentityName)
                                    objStringBuilder.Append(strAccessType).Append(strTempIdentityName)
                                    lstAllowWellknownAccountExplicitLocal(objRule.IdentityReference.Value & "$DenyNI") = objStringBuilder.ToString()
                                    objStringBuilder = Nothing
                                    strTempIdentityName = Nothing
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            ' Every report except Report224 goes straight to the effective-permission writer, with
            ' defaultDomainName passed in as its serverName parameter.
            If ReportId <> "Report224" Then
                GetUsersEffectivePermissionFromDictionary(lstAllowUserExplicit, lstAllowUserExplicitLocal, lstAllowGroupExplicit, lstAllowGroupExplicitLocal, lstWellknownAccountExplicit, lstAllowWellknownAccountExplicitLocal, totalNoOfUsers, totalNoOfGroups, strPath, defaultDomainName, strInheritaedFrom, strDomainName)
            Else
                ' For Report224, each account in mdictFilterAccounts is resolved to a SID and
                ' added to the dictionaries if the ACL does not already name it. The report can
                ' then list filter accounts that have no rule on this folder.
                Dim AceValue As String
                Dim strTempObjectSid As String
                Dim strObjectName As String
                Dim strObjectClass1 As String
                Dim strObjectDomainName As String
                Dim listTempValueCollection As List(Of String)
                Dim strTempInheritaedFrom As String
                ' mdictFilterAccounts must be set for this report. Enumerating Nothing throws, and the outer
                ' Catch then ends the whole folder.
                For Each AceValue In mdictFilterAccounts.Keys
                    ' Each filter account starts from blank values, so nothing resolved for the
                    ' previous key carries over.
                    strTempObjectSid = String.Empty
                    strObjectName = String.Empty
                    strObjectClass1 = String.Empty
                    strObjectDomainName = String.Empty
                    listTempValueCollection = New List(Of String)
                    strTempInheritaedFrom = String.Empty
                    ' The filter account's name is kept here for two uses: the log messages and
                    ' the comparison with the translated name below.
                    strTempInheritaedFrom = AceValue
                    mdictFilterAccounts.TryGetValue(AceValue, listTempValueCollection)
                    ' The SID is looked up first in the domain given by the account's first list
                    ' entry, then in defaultDomainName if that gives nothing. With an empty list
                    ' there is no lookup and strTempObjectSid stays empty. The order is the same
                    ' whether or not IsInteractive is "Y".
                    If IsInteractive <> "Y" Then
                        If listTempValueCollection.Count > 0 Then
                            If Not String.IsNullOrEmpty(listTempValueCollection(0).ToString()) Then
                                strTempObjectSid = GetAccountSid(AceValue, listTempValueCollection(0).ToString())
                            End If
                            If String.IsNullOrEmpty(strTempObjectSid) Then
                                strTempObjectSid = GetAccountSid(AceValue, defaultDomainName)
                            End If
                        End If

                    Else
                        If listTempValueCollection.Count > 0 Then
                            If Not String.IsNullOrEmpty(listTempValueCollection(0).ToString()) Then
                                strTempObjectSid = GetAccountSid(AceValue, listTempValueCollection(0).ToString())
                            End If
                            If String.IsNullOrEmpty(strTempObjectSid) Then
                                strTempObjectSid = GetAccountSid(AceValue, defaultDomainName)
                            End If
                        End If
                    End If

                    If Not String.IsNullOrEmpty(strTempObjectSid) Then
                        ' A malformed SID string throws here. That abandons the remaining mdictFilterAccounts
                        ' entries through the outer Catch.
                        Dim objSecurityIdentifier = New SecurityIdentifier(strTempObjectSid)
                        ' The filter account's SID is translated against defaultDomainName, not
                        ' the folder's server. That gives the name and class used by the checks
                        ' below.
                        TranslateAccountSid(objSecurityIdentifier, defaultDomainName, strObjectName, strObjectClass1, "")
                        ' An untranslated account is only logged. It is then dropped by the
                        ' name comparison below, because "Unknown Account" will not match the
                        ' mdictFilterAccounts key.
                        If String.Equals(strObjectName, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then
                            WriteToLog(Err.Number, "Unable to translate the account" & Space(1) & strTempInheritaedFrom & Space(1) & "on" & Space(1) & defaultDomainName, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionary")
                        End If

                    Else
                        WriteToLog(Err.Number, "Unable to translate the account" & Space(1) & strTempInheritaedFrom & Space(1) & "on" & Space(1) & defaultDomainName, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionary")
                    End If
                    ' Only an account whose resolved name equals the mdictFilterAccounts key, ignoring case, is
                    ' added. When no SID was found, strObjectName stays empty and the account
                    ' is skipped.
                    If String.Compare(strTempInheritaedFrom, strObjectName, True) = 0 Then
                        ' The class decides which pair of dictionaries receives the account. Any
                        ' other class leaves it out.
                        Select Case strObjectClass1
                            Case "User"
                                ' Holds every resolved mdictFilterAccounts account regardless of class, so the
                                ' Report224 writer can tell these accounts apart.
                                If Not lstWellknownAccount.ContainsKey(strTempObjectSid) Then
                                    lstWellknownAccount.Add(strTempObjectSid, strTempObjectSid)
                                End If
                                ' An account already on the ACL keeps its recorded rights. One not
                                ' on the ACL gets the value "NEXP" and an empty "$AllowNI" rights
                                ' string, so the Report224 writer can list it with no rights. This
                                ' Add cannot collide, because any SID with a ...Local key is
                                ' already a key of the matching ...Explicit dictionary.
                                If Not lstAllowUserExplicit.ContainsKey(strTempObjectSid) Then
                                    lstAllowUserExplicit.Add(strTempObjectSid, "NEXP")
                                    lstAllowUserExplicitLocal.Add(strTempObjectSid & "$AllowNI", "")
                                End If
                            ' Alias and Group again share the group dictionaries, as in the ACL
                            ' loop.
                            Case "Group", "Alias"
                                If Not lstWellknownAccount.ContainsKey(strTempObjectSid) Then
                                    lstWellknownAccount.Add(strTempObjectSid, strTempObjectSid)
                                End If
                                If Not lstAllowGroupExplicit.ContainsKey(strTempObjectSid) Then
                                    lstAllowGroupExplicit.Add(strTempObjectSid, "NEXP")
                                    lstAllowGroupExplicitLocal.Add(strTempObjectSid & "$AllowNI", "")
                                End If
                            ' Well-known accounts follow the same rule, in the well-known pair.
                            Case "Well Known Sid"
                                If Not lstWellknownAccount.ContainsKey(strTempObjectSid) Then
                                    lstWellknownAccount.Add(strTempObjectSid, strTempObjectSid)
                                End If
                                If Not lstWellknownAccountExplicit.ContainsKey(strTempObjectSid) Then
                                    lstWellknownAccountExplicit.Add(strTempObjectSid, "NEXP")
                                    lstAllowWellknownAccountExplicitLocal.Add(strTempObjectSid & "$AllowNI", "")
                                End If
                        End Select
                    End If
                Next

                ' Report224 also gets lstWellknownAccount, the set of filter SIDs that resolved to
                ' a matching name.
                ProcessUserAndGroupsFromAceListUsingDictionary(lstAllowUserExplicit, lstAllowUserExplicitLocal, lstAllowGroupExplicit, lstAllowGroupExplicitLocal, lstWellknownAccountExplicit, lstAllowWellknownAccountExplicitLocal, totalNoOfUsers, totalNoOfGroups, strPath, defaultDomainName, strInheritaedFrom, lstWellknownAccount, strDomainName)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionary")
        Finally
            ' These lines only drop local references, and they run after the report writers have
            ' returned.
            lstAllowWellknownAccountExplicitLocal = Nothing
            lstWellknownAccountExplicit = Nothing
            lstAllowUserExplicitLocal = Nothing
            lstAllowUserExplicit = Nothing
            lstAllowGroupExplicitLocal = Nothing
            lstAllowGroupExplicit = Nothing
            objSecurity = Nothing
            objACL = Nothing
            servername = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Finds the domain controller details for strDomainName, first from the mdictDomainControllers cache and
    ''' otherwise by querying and caching them. It then writes one effective-rights row per
    ''' user, adding rights from each group the user belongs to and from Authenticated Users and
    ''' Everyone. Group and well-known account rows follow.
    ''' </summary>
    Private Sub GetUsersEffectivePermissionFromDictionary(ByRef lstUserExplicit As Dictionary(Of String, String), ByRef lstUserPermissions As Dictionary(Of String, String), ByRef lstGroupExplicit As Dictionary(Of String, String), ByRef lstGroupPermissions As Dictionary(Of String, String), ByRef lstWellknownAccountExplicit As Dictionary(Of String, String), ByRef lstWellknownAccountPermissions As Dictionary(Of String, String), ByRef totalNoOfUsers As String, ByRef totalNoOfGroups As String, strPath As String, serverName As String, strInheritaedFrom As String, strDomainName As String)
        Dim strTempObjectSid As String = String.Empty
        Dim strTempObjectName As String = String.Empty
        Dim strTempObjectClass As String = String.Empty
        Dim strTempDomainName As String = String.Empty
        Dim strGroupName As String = String.Empty
        Dim listInheritedGroups As New List(Of String)
        Dim listTempGroups As New List(Of String)
        Dim objStringBuilder As New StringBuilder
        Dim objDomainInfo As DomainDCInfo = Nothing
        Dim strDCName As String = String.Empty
        Dim strUserName As String = String.Empty
        Dim strPassword As String = String.Empty
        Dim hasRights As Boolean = False
        ' objCredential is still Nothing when it is passed to GetDomainControllerInfo.
        Dim objCredential As Object = Nothing
        Try
            ' With no domain name, objDomainInfo stays Nothing, and IsUserMemberOfGroup below
            ' receives Nothing.
            If Not String.IsNullOrEmpty(strDomainName) Then
                ' The cache is locked while it is scanned. The key match ignores case, so an entry
                ' stored under the upper-cased name at the Add below is found for any spelling of
                ' strDomainName.
                SyncLock mdictDomainControllers
                    For Each objDomainEntry As KeyValuePair(Of String, DomainDCInfo) In mdictDomainControllers
                        If String.Equals(objDomainEntry.Key, strDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                            ' A copy, so the shared cached entry keeps its ServerName.
                            objDomainInfo = New DomainDCInfo With {.DomainName = objDomainEntry.Value.DomainName, .DCName = objDomainEntry.Value.DCName, .UserName = objDomainEntry.Value.UserName, .Password = objDomainEntry.Value.Password, .IsHasRights = objDomainEntry.Value.IsHasRights}
                            objDomainInfo.ServerName = serverName
                            Exit For
                        End If
                    Next
                End SyncLock
                ' A cache hit supplies the controller name, credentials and rights flag without a
                ' new query.
                If Not IsNothing(objDomainInfo) Then
                    strDCName = objDomainInfo.DCName
                    strUserName = objDomainInfo.UserName
                    strPassword = objDomainInfo.Password
                    hasRights = objDomainInfo.IsHasRights
                Else
                    ' The lock was released after the scan, so another thread may have cached this
                    ' domain in the meantime. The ContainsKey check below stops the Add from
                    ' throwing on a duplicate key. In that case the fresh details are used for
                    ' this folder and the cached entry is left as it was.
                    SyncLock mdictDomainControllers
                        GetDomainControllerInfo(strDomainName, objCredential, strDCName, strUserName, strPassword, hasRights)
                        ' An empty controller name is logged but not cached, so the next folder on
                        ' this domain queries again. objDomainInfo stays Nothing for this folder.
                        If strDCName = String.Empty Then
                            WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "ProcessUserAndGroupsFromAceList")
                        ElseIf Not mdictDomainControllers.ContainsKey(strDomainName.ToUpper()) Then
                            objDomainInfo = New DomainDCInfo With {
                                .DomainName = strDomainName,
                                .DCName = strDCName,
                                .UserName = strUserName,
                                .Password = strPassword,
                                .IsHasRights = hasRights,
                                .ServerName = serverName
                            }
                            ' Keys are stored upper-cased, so "corp" is cached as "CORP".
                            mdictDomainControllers.Add(strDomainName.ToUpper(), objDomainInfo)
                        Else
                            objDomainInfo = New DomainDCInfo With {.DomainName = strDomainName, .DCName = strDCName, .UserName = strUserName, .Password = strPassword, .IsHasRights = hasRights, .ServerName = serverName}
                        End If
                    End SyncLock
                End If
            End If

            ' Users are handled one at a time. For each user, the names of the groups it inherits
            ' from are gathered in listInheritedGroups, and those groups' rights are merged into
            ' its entries in lstUserPermissions before its row is written.
            If lstUserExplicit.Count > 0 Then
                For Each strUserSid As String In lstUserExplicit.Keys
                    If lstGroupExplicit.Count > 0 Then
                        For Each strGroupSid As String In lstGroupExplicit.Keys
                            strGroupName = String.Empty
                            ' strGroupName is reset first so a failed lookup leaves no stale name.
                            ' When IsUserMemberOfGroup reports membership, the name it leaves
                            ' there is what the row's text shows. objDomainInfo may be Nothing at
                            ' this point.
                            If IsUserMemberOfGroup(strUserSid, strGroupSid, objDomainInfo, strGroupName) Then
                                listInheritedGroups.Add(strGroupName)
                                MergeGroupPermissionToUser(strGroupSid, strUserSid, lstGroupPermissions, lstUserPermissions)
                            End If
                        Next
                        ' Only two well-known SIDs are folded into users. S-1-5-11 (Authenticated
                        ' Users) is merged for any user that IsGuestAccount does not flag. S-1-1-0
                        ' (Everyone) is merged for every user but is not named in the
                        ' inherited-from text. Other well-known SIDs appear only in the well-known
                        ' rows.
                        For Each strWellknownSid As String In lstWellknownAccountExplicit.Keys
                            If Not IsGuestAccount(strUserSid) AndAlso strWellknownSid = "S-1-5-11" Then
                                listInheritedGroups.Add("Authenticated Users")
                                MergeGroupPermissionToUser(strWellknownSid, strUserSid, lstWellknownAccountPermissions, lstUserPermissions)
                            End If
                            If strWellknownSid = "S-1-1-0" Then
                                MergeGroupPermissionToUser(strWellknownSid, strUserSid, lstWellknownAccountPermissions, lstUserPermissions)
                            End If
                        Next
                    Else
                        ' With no group on the ACL, the same two well-known SIDs are still merged.
                        For Each strWellknownSid As String In lstWellknownAccountExplicit.Keys
                            If Not IsGuestAccount(strUserSid) AndAlso strWellknownSid = "S-1-5-11" Then
                                listInheritedGroups.Add("Authenticated Users")
                                MergeGroupPermissionToUser(strWellknownSid, strUserSid, lstWellknownAccountPermissions, lstUserPermissions)
                            End If
                            If strWellknownSid = "S-1-1-0" Then
                                MergeGroupPermissionToUser(strWellknownSid, strUserSid, lstWellknownAccountPermissions, lstUserPermissions)
                            End If
                        Next
                    End If
                    ' Each inherited source becomes one line: INHERITEDFRO, a space, the name and
                    ' a CRLF. "Explicitly assigned" always comes last, so a user in groups A and B
                    ' gets two such lines followed by "Explicitly assigned".
                    For Each strInheritedGroup As String In listInheritedGroups
                        If objStringBuilder.ToString() <> "" Then
                            objStringBuilder.Append(INHERITEDFRO).Append(Space(1)).Append(strInheritedGroup).Append(vbCrLf)
                        Else
                            objStringBuilder.Append(INHERITEDFRO).Append(Space(1)).Append(strInheritedGroup).Append(vbCrLf)
                        End If
                    Next
                    objStringBuilder.Append("Explicitly assigned")
                    ' The assembled text goes to WriteUserEffectivePermission together with
                    ' lstUserPermissions, which by now holds the rights merged for this user.
                    WriteUserEffectivePermission(lstUserPermissions, strUserSid, strDomainName, serverName, totalNoOfUsers, totalNoOfGroups, strPath, objStringBuilder.ToString(), strInheritaedFrom)
                    ' Clearing both buffers after each user keeps one user's groups out of the
                    ' next user's text.
                    listInheritedGroups.Clear()
                    objStringBuilder.Length = 0
                Next
            End If
            ' Group rows, then well-known rows, are written after all users. Their ...Permissions
            ' dictionaries are the same ones that served as merge sources above.
            WriteAccountPermissions(lstGroupPermissions, lstGroupExplicit, totalNoOfUsers, totalNoOfGroups, strPath, strInheritaedFrom, serverName, strDomainName)
            WriteAccountPermissions(lstWellknownAccountPermissions, lstWellknownAccountExplicit, totalNoOfUsers, totalNoOfGroups, strPath, strInheritaedFrom, serverName, strDomainName)
        Catch ex As Exception
            ' The exception is logged and any rows not yet written for this folder are dropped.
            ' Nothing is rethrown, so the caller carries on.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetUsersEffectivePermissionFromDictionary")
        Finally
            strTempObjectSid = Nothing
            strTempObjectName = Nothing
            strTempDomainName = Nothing
            strTempObjectClass = Nothing
        End Try
    End Sub

End Class
