' Builds an effective-access report for NTFS shares, one share at a time and one path at a time.
' The per-share options are copied into instance fields, and the share root is reported first. A
' traversal routine then supplies further paths, and each path gets a main-table row. The path's
' ACL is then sorted into per-account permission dictionaries and passed to
' StoreNestedGroupMemberVulnerabilities. Control runs from
' VulnerabilitiesSharesForNestedGroupMembers to GetVulnerabilitiesSubFolderForNestedGroupMembers,
' then GetFolderObjectPermissionsForEffectiveAccess, then
' VulnerabilitiesACEListForEffectiveAccess. The methods share state through fields rather than
' return values: table names, mstrRootFolder, the domain and domain-controller fields, the
' Include* flags and mblnStopRequested, which a non-blank CancelTextBox sets and the share loop
' reads.
Imports NTFSSecurityManagementSuiteCommon

Imports System.IO
Imports System.Security.AccessControl
Imports System.Text


Partial Public Class BuiltinReports

#Region "Variables"

    'Variable for maintable name


#End Region


    ''' <summary>
    ''' Reports one folder: writes its main-table row and, when StoreFolderProperties returns True, its account
    ''' rights through VulnerabilitiesACEListForEffectiveAccess. A failure is logged. With IncludeErrorDetails on, rows carrying the
    ''' error text go to both tables instead.
    ''' </summary>
    Private Sub GetFolderObjectPermissionsForEffectiveAccess(strServerName As String, strFolderPath As String, blnHideIdenticalPermissions As Boolean, ByVal strDomainName As String)
        Dim ksecurity As DirectorySecurity = Nothing
        Dim aclList As AuthorizationRuleCollection = Nothing
        Dim strObjectPath As String = String.Empty
        Dim strServer As String = String.Empty
        Dim strAccount As String = String.Empty
        ' pstrRestrictCount, pstrAccessRight, FileGroup, pstrServerName and strAccount stay empty
        ' on the normal path. They only feed the error rows written in the Catch.
        Dim pstrRestrictCount As String = String.Empty
        Dim pstrAccessRight As String = String.Empty
        Dim FileGroup As String = String.Empty
        Dim pstrShareName As String
        Dim strFolderLevel As String
        Dim strPath As String
        pstrShareName = String.Empty
        strFolderLevel = String.Empty
        strPath = String.Empty
        Dim pstrServerName As String = String.Empty
        Try
            ' The share name comes from strShareUNCPath, so it does not change with strFolderPath.
            pstrShareName = GetShareFolderNameFromUNCPath(strShareUNCPath)
            ' GetFileName keeps only the last segment of what GetShareFolderNameFromUNCPath
            ' returned, so a value ending in \Data gives Data.
            pstrShareName = System.IO.Path.GetFileName(pstrShareName)
            ' strFolderLevel is handed to GetFolderPermissionText here, and its only later use is
            ' the error row written in the Catch.
            GetFolderPermissionText(strFolderPath, strFolderLevel)
            ' The share root keeps strShareUNCPath as its object path. A deeper folder uses the parent of what
            ' GetShareFolderNameFromUNCPath returns, with \\ in front.
            If String.Equals(strShareUNCPath, strFolderPath) Then
                strObjectPath = strShareUNCPath
                ' strServer ends up the same in both branches: the last segment of the folder path
                ' as returned by GetShareFolderNameFromUNCPath. Only strObjectPath differs between
                ' them.
                strServer = GetShareFolderNameFromUNCPath(strFolderPath)
                strServer = System.IO.Path.GetFileName(strServer)

            Else
                strObjectPath = GetShareFolderNameFromUNCPath(strFolderPath)
                ' GetDirectoryName drops the last segment and the next line puts the leading
                ' backslashes back. If the returned value is server\share\a\b, the result is
                ' \\server\share\a.
                strObjectPath = System.IO.Path.GetDirectoryName(strObjectPath)
                strObjectPath = "\\" & strObjectPath
                strServer = GetShareFolderNameFromUNCPath(strFolderPath)
                strServer = System.IO.Path.GetFileName(strServer)

            End If
            ' With error details on, listing the subfolders makes a folder that cannot be
            ' enumerated throw here, so it reaches the Catch and gets error rows; the returned
            ' array is discarded. File.Exists keeps a path that is a file out of this call, since
            ' GetDirectories throws for a file path.
            If IncludeErrorDetails AndAlso Not File.Exists(strFolderPath) Then
                Dim strDirArray() As String = System.IO.Directory.GetDirectories(strFolderPath)
            End If
            ' GetAccessControl throws for a missing path or one whose security cannot be read.
            ' That also ends in the Catch, and no main-table row is written by the normal path.
            ksecurity = System.IO.Directory.GetAccessControl(strFolderPath)

            ' ExcludeInheritance only drops inherited rules; explicit rules are always requested.
            ' Rules come back as SecurityIdentifier references rather than NT account names.
            If ExcludeInheritance Then
                aclList = ksecurity.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))
            Else
                aclList = ksecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            End If
            ' strPath starts empty and is handed to GetFolderOwner together with the security
            ' descriptor before StoreFolderProperties and VulnerabilitiesACEListForEffectiveAccess
            ' receive it.
            GetFolderOwner(ksecurity, strServerName, strPath)
            ' In non-interactive runs the path goes to the validator stream and the status file
            ' before any database write, so it is recorded even if storing it fails afterwards.
            If (Me.IsInteractive = "N") Then
                ValidatorInfo.OpenStream.WriteLine(strFolderPath)
                WriteToStatusFile(Me.ValidatorInfo, strFolderPath)
            End If
            ' VulnerabilitiesACEListForEffectiveAccess runs only when StoreFolderProperties returns True.
            If StoreFolderProperties(Me.MainTable, strServerName, pstrShareName, strServer, strFolderPath, strPath, "", "", False) Then
                VulnerabilitiesACEListForEffectiveAccess(pstrShareName, strServer, strFolderPath, strServerName, strPath, strDomainName)
            End If
        Catch Ex As Exception
            ' In a VB Catch the Err object is filled from the caught exception, so Err.Number is
            ' normally non-zero and vError takes its message. If it were zero, nothing is logged
            ' and no error rows are written.
            Dim vError As String = String.Empty
            If Microsoft.VisualBasic.Err.Number <> 0 Then
                vError = Err.Description
                Me.WriteToLog(Microsoft.VisualBasic.Err.Number, Err.Description, "Built-in Reports", "GetFolderObjectPermissionsForEffectiveAccess")
            End If
            If IncludeErrorDetails Then

                If Not String.IsNullOrEmpty(vError) Then
                    ' Only for an MS Access back end are the texts shortened before storing. Share
                    ' and server names of 200 or more characters are cut to exactly 200.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ' Only this exact wording of the path-too-long message is cut to its first
                        ' sentence; any other message text is stored in full.
                        If vError = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then
                            vError = "The specified path, file name, or both are too long."

                        End If
                        If pstrShareName.Length >= 200 Then
                            pstrShareName = pstrShareName.Substring(0, 200)

                        End If
                        If strServer.Length >= 200 Then
                            strServer = strServer.Substring(0, 200)

                        End If
                        ' A folder path of 170 or more characters is cut to 170, so a
                        ' 250-character path keeps its first 170. The error text is appended after
                        ' the cut, so the stored value is longer than 170. strFolderPath is ByVal,
                        ' so the caller's path is unchanged.
                        If strFolderPath.Length >= 170 Then
                            strFolderPath = strFolderPath.Substring(0, 170)
                        End If
                    End If


                    ' The last argument is True here and False on the normal path. Each name
                    ' carries the message in angle brackets, so a share Data denied access is
                    ' stored as Data <Access to the path is denied.> with a trailing space.
                    StoreFolderProperties(Me.MainTable, strServerName, pstrShareName & " <" & vError & "> ", strServer & " <" & vError & "> ", strFolderPath & " <" & vError & "> ", strPath, "", FileGroup, True)

                    ' mstrPermissionTable
                    ' holds strTableName2 from VulnerabilitiesSharesForNestedGroupMembers.
                    StoreFolderSecurityForEffectiveInVulnerabilities(Me.mstrPermissionTable, strServerName, pstrShareName & " <" & vError & "> ", strServer & " <" & vError & "> ", strFolderPath & " <" & vError & "> ", FileGroup, pstrRestrictCount, pstrAccessRight, pstrServerName, strAccount, "", "", "", False, strFolderLevel, "", "")

                End If
            End If
        Finally
            ksecurity = Nothing
            aclList = Nothing
            strObjectPath = Nothing
            strServer = Nothing
            pstrRestrictCount = Nothing
            pstrServerName = Nothing
            pstrAccessRight = Nothing
            FileGroup = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Reads the folder's ACL and groups the rights of each SID by account type. It then adds the
    ''' accounts listed in mdictExceptionalPermissions that resolve, and passes everything to StoreNestedGroupMemberVulnerabilities. Errors are only logged.
    ''' </summary>
    Private Sub VulnerabilitiesACEListForEffectiveAccess(ByRef strShareName As String, ByRef strServer As String, ByRef strFolderPath As String, ByRef strServerName As String, ByRef strPath As String, strDomainName As String)
        ' Six dictionaries carry the result. dictEnumUserSID, dictEnumGroupSID and
        ' dictEnumBuiltinSID list the SIDs seen per account type. strAccountAllow (users),
        ' dictGroupPermissions (groups and aliases) and strAccountAllowNI (well-known SIDs) map a
        ' SID plus a suffix to access text. The suffix ALLOW or DENY marks inherited rules, and
        ' $AllowNI or $DenyNI marks explicit ones.
        Dim dictGroupPermissions As Dictionary(Of String, String)
        Dim ksecurity As DirectorySecurity = Nothing
        Dim aclList As AuthorizationRuleCollection = Nothing


        Dim strAccountAllow As New Dictionary(Of String, String)
        dictGroupPermissions = New Dictionary(Of String, String)

        Dim strAccountAllowNI As New Dictionary(Of String, String)

        Dim pstrAccessRight As String = String.Empty
        Dim pstrServerName As String = String.Empty
        Dim strAccount As String = String.Empty
        Dim pstrDefaultDir As String = String.Empty

        ' In the three SID lists the value is the SID itself for an account found in the ACL, and
        ' NEXP for one added only from mdictExceptionalPermissions.
        Dim dictEnumUserSID As New Dictionary(Of String, String)

        Dim dictEnumGroupSID As New Dictionary(Of String, String)

        Dim dictEnumBuiltinSID As New Dictionary(Of String, String)
        ' dictExpandingGroups receives only SIDs from mdictExceptionalPermissions that translated
        ' back to their own name, whatever their account type.
        Dim dictExpandingGroups As New Dictionary(Of String, String)


        Dim access As FileSystemAccessRule
        Dim strFullAccess As String = String.Empty
        Dim fsValue As String = String.Empty
        Dim objGroupSID1 As System.Security.Principal.SecurityIdentifier
        Dim strAccountType As String = String.Empty
        Try
            ' A non-blank CancelTextBox is the stop request. Here it only sets mblnStopRequested; this folder is
            ' still processed, and the share loop stops before the next share.
            If Not String.IsNullOrEmpty(Me.CancelTextBox.Text.Trim) Then
                Me.mblnStopRequested = True
            End If
            ' The server is taken from this folder's own path. AssignedServerName and
            ' mstrCurrentFolder are instance fields, so once set they keep this folder's values
            ' after the method returns, also when a later step fails.
            pstrServerName = GetServerNameFromUNCPath(strFolderPath)
            Me.AssignedServerName = pstrServerName
            mstrCurrentFolder = strFolderPath
            ' The ACL is read again here rather than taken from the caller, under the same
            ' ExcludeInheritance rule. With that flag on no inherited rule is seen, so no ALLOW or
            ' DENY key is ever created.
            ksecurity = System.IO.Directory.GetAccessControl(strFolderPath)
            If Me.ExcludeInheritance Then
                aclList = ksecurity.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))
            Else
                aclList = ksecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))
            End If
            For Each access In aclList

                ' The cast holds because the rules were requested as SecurityIdentifier.
                ' strAccountType picks the bucket below; a type other than Alias, Group, User or
                ' Well Known Sid leaves the rule out of every dictionary.
                TranslateAccountSid(CType(access.IdentityReference, System.Security.Principal.SecurityIdentifier), pstrServerName, strAccount, strAccountType, "")
                ' InterpretAccessMask turns the rights mask into the text stored as the dictionary
                ' value; fsValue is only a copy of it.
                strFullAccess = InterpretAccessMask(access.FileSystemRights)
                fsValue = strFullAccess
                ' Any rule that is not Allow goes to the Deny branch, since AccessControlType has
                ' only Allow and Deny.
                If access.AccessControlType = AccessControlType.Allow Then
                    If strAccountType = "Alias" Or strAccountType = "Group" Then
                        ' A SID is listed once however many rules it has; the ContainsKey checks
                        ' keep Add from throwing on a repeat.
                        If Not dictEnumGroupSID.ContainsKey(access.IdentityReference.Value) Then
                            dictEnumGroupSID.Add(access.IdentityReference.Value, access.IdentityReference.Value)
                        End If

                        If access.IsInherited = True Then
                            If Not dictGroupPermissions.ContainsKey(access.IdentityReference.Value & ALLOW) Then
                                dictGroupPermissions.Add(access.IdentityReference.Value & ALLOW, strFullAccess)
                            Else


                                ' Two rules for the same key are merged by putting the newer text
                                ' in front of the older. If R is stored and a rule with W follows,
                                ' the value becomes WR, with nothing between the pieces unless
                                ' InterpretAccessMask supplies it.
                                Dim strBuilderAllow As StringBuilder
                                Dim strTempAllow As String
                                strBuilderAllow = New StringBuilder
                                strTempAllow = String.Empty
                                dictGroupPermissions.TryGetValue(access.IdentityReference.Value & ALLOW, strTempAllow)
                                strBuilderAllow.Append(strFullAccess).Append(strTempAllow)
                                dictGroupPermissions(access.IdentityReference.Value & ALLOW) = strBuilderAllow.ToString
                                strBuilderAllow = Nothing
                                strTempAllow = Nothing
                            End If

                        Else
                            If Not dictGroupPermissions.ContainsKey(access.IdentityReference.Value & "$AllowNI") Then
                                dictGroupPermissions.Add(access.IdentityReference.Value & "$AllowNI", strFullAccess)
                            Else


                                Dim strBuilderAllow As StringBuilder
                                Dim strTempAllow As String
                                strBuilderAllow = New StringBuilder
                                strTempAllow = String.Empty
                                dictGroupPermissions.TryGetValue(access.IdentityReference.Value & "$AllowNI", strTempAllow)
                                strBuilderAllow.Append(strFullAccess).Append(strTempAllow)
                                dictGroupPermissions(access.IdentityReference.Value & "$AllowNI") = strBuilderAllow.ToString
                                strBuilderAllow = Nothing
                                strTempAllow = Nothing

                            End If
                        End If

                    ElseIf strAccountType = "User" Then
                        If Not dictEnumUserSID.ContainsKey(access.IdentityReference.Value) Then
                            dictEnumUserSID.Add(access.IdentityReference.Value, access.IdentityReference.Value)
                        End If

                        If access.IsInherited = True Then
                            If Not strAccountAllow.ContainsKey(access.IdentityReference.Value & ALLOW) Then
                                strAccountAllow.Add(access.IdentityReference.Value & ALLOW, strFullAccess)

                            Else
                                Dim strBuilderAllow As StringBuilder
                                Dim strTempAllow As String
                                strBuilderAllow = New StringBuilder
                                strTempAllow = String.Empty
                                strAccountAllow.TryGetValue(access.IdentityReference.Value & ALLOW, strTempAllow)
                                strBuilderAllow.Append(strFullAccess).Append(strTempAllow)
                                strAccountAllow(access.IdentityReference.Value & ALLOW) = strBuilderAllow.ToString
                                strBuilderAllow = Nothing
                                strTempAllow = Nothing
                            End If
                        Else
                            If Not strAccountAllow.ContainsKey(access.IdentityReference.Value & "$AllowNI") Then
                                strAccountAllow.Add(access.IdentityReference.Value & "$AllowNI", strFullAccess)
                            Else
                                Dim strBuilderAllow As StringBuilder
                                Dim strTempAllow As String
                                strBuilderAllow = New StringBuilder
                                strTempAllow = String.Empty
                                strAccountAllow.TryGetValue(access.IdentityReference.Value & "$AllowNI", strTempAllow)
                                strBuilderAllow.Append(strFullAccess).Append(strTempAllow)
                                strAccountAllow(access.IdentityReference.Value & "$AllowNI") = strBuilderAllow.ToString
                                strBuilderAllow = Nothing
                                strTempAllow = Nothing
                            End If

                        End If

                    ElseIf strAccountType = "Well Known Sid" Then
                        If Not dictEnumBuiltinSID.ContainsKey(access.IdentityReference.Value) Then
                            dictEnumBuiltinSID.Add(access.IdentityReference.Value, access.IdentityReference.Value)
                        End If

                        If access.IsInherited = True Then

                            ' A well-known SID rule is stored only if IsPermissionAppllicable
                            ' accepts it. The SID is still listed in dictEnumBuiltinSID, so a
                            ' listed well-known SID may have no permission key at all.
                            If IsPermissionAppllicable(access) Then
                                If Not strAccountAllowNI.ContainsKey(access.IdentityReference.Value & ALLOW) Then
                                    strAccountAllowNI.Add(access.IdentityReference.Value & ALLOW, strFullAccess)
                                Else
                                    Dim strBuilderAllow As StringBuilder
                                    Dim strTempAllow As String
                                    strBuilderAllow = New StringBuilder
                                    strTempAllow = String.Empty
                                    strAccountAllowNI.TryGetValue(access.IdentityReference.Value & ALLOW, strTempAllow)
                                    strBuilderAllow.Append(strFullAccess).Append(strTempAllow)
                                    strAccountAllowNI(access.IdentityReference.Value & ALLOW) = strBuilderAllow.ToString
                                    strBuilderAllow = Nothing
                                    strTempAllow = Nothing
                                End If
                            End If
                        Else
                            If IsPermissionAppllicable(access) Then
                                If Not strAccountAllowNI.ContainsKey(access.IdentityReference.Value & "$AllowNI") Then
                                    strAccountAllowNI.Add(access.IdentityReference.Value & "$AllowNI", strFullAccess)
                                Else
                                    Dim strBuilderAllow As StringBuilder
                                    Dim strTempAllow As String
                                    strBuilderAllow = New StringBuilder
                                    strTempAllow = String.Empty
                                    strAccountAllowNI.TryGetValue(access.IdentityReference.Value & "$AllowNI", strTempAllow)
                                    strBuilderAllow.Append(strFullAccess).Append(strTempAllow)
                                    strAccountAllowNI(access.IdentityReference.Value & "$AllowNI") = strBuilderAllow.ToString
                                    strBuilderAllow = Nothing
                                    strTempAllow = Nothing
                                End If
                            End If


                        End If

                    End If
                Else
                    ' Deny rules use the same dictionaries as Allow rules, with DENY or $DenyNI
                    ' suffixes. One SID can therefore hold up to four keys: inherited and
                    ' explicit, allow and deny.
                    If strAccountType = "Alias" Or strAccountType = "Group" Then
                        If Not dictEnumGroupSID.ContainsKey(access.IdentityReference.Value) Then
                            dictEnumGroupSID.Add(access.IdentityReference.Value, access.IdentityReference.Value)

                        End If
                        If access.IsInherited = True Then
                            If Not dictGroupPermissions.ContainsKey(access.IdentityReference.Value & DENY) Then
                                dictGroupPermissions.Add(access.IdentityReference.Value & DENY, strFullAccess)

                            Else
                                Dim strBuilderDeny As New StringBuilder()
                                Dim strTempDeny As String = String.Empty
                                dictGroupPermissions.TryGetValue(access.IdentityReference.Value & DENY, strTempDeny)
                                strBuilderDeny.Append(strFullAccess).Append(strTempDeny)
                                dictGroupPermissions(access.IdentityReference.Value & DENY) = strBuilderDeny.ToString
                                strBuilderDeny = Nothing
                                strTempDeny = Nothing
                            End If

                        Else
                            If Not dictGroupPermissions.ContainsKey(access.IdentityReference.Value & "$DenyNI") Then
                                dictGroupPermissions.Add(access.IdentityReference.Value & "$DenyNI", strFullAccess)
                            Else
                                Dim strBuilderDeny As New StringBuilder()
                                Dim strTempDeny As String = String.Empty
                                dictGroupPermissions.TryGetValue(access.IdentityReference.Value & "$DenyNI", strTempDeny)
                                strBuilderDeny.Append(strFullAccess).Append(strTempDeny)
                                dictGroupPermissions(access.IdentityReference.Value & "$DenyNI") = strBuilderDeny.ToString
                                strBuilderDeny = Nothing
                                strTempDeny = Nothing

                            End If
                        End If

                    ElseIf strAccountType = "User" Then
                        If Not dictEnumUserSID.ContainsKey(access.IdentityReference.Value) Then
                            dictEnumUserSID.Add(access.IdentityReference.Value, access.IdentityReference.Value)
                        End If
                        If access.IsInherited = True Then
                            If Not strAccountAllow.ContainsKey(access.IdentityReference.Value & DENY) Then
                                strAccountAllow.Add(access.IdentityReference.Value & DENY, strFullAccess)

                            Else
                                Dim strBuilderDeny As New StringBuilder()
                                Dim strTempDeny As String = String.Empty
                                strAccountAllow.TryGetValue(access.IdentityReference.Value & DENY, strTempDeny)
                                strBuilderDeny.Append(strFullAccess).Append(strTempDeny)
                                strAccountAllow(access.IdentityReference.Value & DENY) = strBuilderDeny.ToString
                                strBuilderDeny = Nothing
                                strTempDeny = Nothing

                            End If
                        Else
                            If Not strAccountAllow.ContainsKey(access.IdentityReference.Value & "$DenyNI") Then
                                strAccountAllow.Add(access.IdentityReference.Value & "$DenyNI", strFullAccess)
                            Else
                                Dim strBuilderDeny As New StringBuilder()
                                Dim strTempDeny As String = String.Empty
                                strAccountAllow.TryGetValue(access.IdentityReference.Value & "$DenyNI", strTempDeny)
                                strBuilderDeny.Append(strFullAccess).Append(strTempDeny)
                                strAccountAllow(access.IdentityReference.Value & "$DenyNI") = strBuilderDeny.ToString
                                strBuilderDeny = Nothing
                                strTempDeny = Nothing

                            End If
                        End If

                    ElseIf strAccountType = "Well Known Sid" Then
                        If Not dictEnumBuiltinSID.ContainsKey(access.IdentityReference.Value) Then
                            dictEnumBuiltinSID.Add(access.IdentityReference.Value, access.IdentityReference.Value)
                        End If
                        ' As on the Allow side, a well-known deny rule is stored only when
                        ' IsPermissionAppllicable accepts it.
                        If access.IsInherited = True Then

                            If IsPermissionAppllicable(access) Then
                                If Not strAccountAllowNI.ContainsKey(access.IdentityReference.Value & DENY) Then
                                    strAccountAllowNI.Add(access.IdentityReference.Value & DENY, strFullAccess)
                                Else
                                    Dim strBuilderDeny As New StringBuilder()
                                    Dim strTempDeny As String = String.Empty
                                    strAccountAllowNI.TryGetValue(access.IdentityReference.Value & DENY, strTempDeny)
                                    strBuilderDeny.Append(strFullAccess).Append(strTempDeny)
                                    strAccountAllowNI(access.IdentityReference.Value & DENY) = strBuilderDeny.ToString
                                    strBuilderDeny = Nothing
                                    strTempDeny = Nothing
                                End If
                            End If
                        Else

                            If IsPermissionAppllicable(access) Then
                                If Not strAccountAllowNI.ContainsKey(access.IdentityReference.Value & "$DenyNI") Then
                                    strAccountAllowNI.Add(access.IdentityReference.Value & "$DenyNI", strFullAccess)

                                Else
                                    Dim strBuilderDeny As New StringBuilder()
                                    Dim strTempDeny As String = String.Empty
                                    strAccountAllowNI.TryGetValue(access.IdentityReference.Value & "$DenyNI", strTempDeny)
                                    strBuilderDeny.Append(strFullAccess).Append(strTempDeny)
                                    strAccountAllowNI(access.IdentityReference.Value & "$DenyNI") = strBuilderDeny.ToString
                                    strBuilderDeny = Nothing
                                    strTempDeny = Nothing

                                End If
                            End If

                        End If
                    End If


                End If
            Next
            ' Accounts in mdictExceptionalPermissions are resolved by name. The first list entry, if not empty, is tried as
            ' the second argument to GetAccountSid, then strServerName. An account is added only
            ' if its SID translates back to the same name, compared case-insensitively.
            For Each strKey As String In mdictExceptionalPermissions.Keys
                Dim strAllowedAceListAccount As String
                Dim strGroupSID As String = String.Empty
                Dim strAceAccount As String = String.Empty
                Dim strAceAccountDomain As String = String.Empty
                Dim strSplitAccount As String = String.Empty
                Dim strPermission As New List(Of String)
                strAllowedAceListAccount = String.Empty

                strAllowedAceListAccount = strKey

                mdictExceptionalPermissions.TryGetValue(strKey, strPermission)
                ' Both branches of this test run the same lookups, so the interactive mode does
                ' not change which SID is found.
                If Me.IsInteractive <> "Y" Then
                    ' An empty list leaves strGroupSID empty, so that account is only logged as
                    ' untranslated and nothing is added for it.
                    If strPermission.Count > 0 Then
                        If Not [String].IsNullOrEmpty(strPermission(0).ToString()) Then

                            strGroupSID = GetAccountSid(strKey, strPermission(0).ToString())

                        End If
                        ' The fallback to strServerName runs when the first entry was empty or the
                        ' lookup with it returned nothing.
                        If [String].IsNullOrEmpty(strGroupSID) Then
                            strGroupSID = GetAccountSid(strKey, strServerName)

                        End If
                    End If
                Else
                    If strPermission.Count > 0 Then
                        If Not [String].IsNullOrEmpty(strPermission(0).ToString()) Then

                            strGroupSID = GetAccountSid(strKey, strPermission(0).ToString())

                        End If
                        If [String].IsNullOrEmpty(strGroupSID) Then
                            strGroupSID = GetAccountSid(strKey, strServerName)

                        End If
                    End If
                End If
                If Not [String].IsNullOrEmpty(strGroupSID) Then
                    ' A SID string that SecurityIdentifier cannot parse throws ArgumentException.
                    ' The Catch only logs it, so StoreNestedGroupMemberVulnerabilities is not called and this folder gets nothing
                    ' from this method.
                    objGroupSID1 = New System.Security.Principal.SecurityIdentifier(strGroupSID)
                    ' The SID is translated against strServerName, not the server parsed from the
                    ' folder path. strAceAccountDomain is the variable the Select Case below reads
                    ' as the account type.
                    TranslateAccountSid(objGroupSID1, strServerName, strAceAccount, strAceAccountDomain, "")


                    ' An unknown-account result is only logged here; whether anything is added
                    ' depends on the name check below.
                    If [String].Equals(strAceAccount, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then
                        WriteToLog(Err.Number, "Unable to translate the account" & Space(1) & strAllowedAceListAccount & Space(1) & "on" & Space(1) & strServerName, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionary")
                    End If

                Else
                    ' Both log entries name SeperateUserAndGroupsFromAceListUsingDictionary as
                    ' their source instead of this method, so search the log by that name.
                    WriteToLog(Err.Number, "Unable to translate the account" & Space(1) & strAllowedAceListAccount & Space(1) & "on" & Space(1) & strServerName, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionary")
                End If
                ' The True argument makes the comparison ignore case, so a key ADMINS matches a
                ' translated Admins. When no SID was found, strAceAccount stays empty and only an
                ' empty key could match.
                If (String.Compare(strAllowedAceListAccount, strAceAccount, True) = 0) Then
                    Select Case strAceAccountDomain

                        Case "User"
                            If Not dictExpandingGroups.ContainsKey(strGroupSID) Then
                                dictExpandingGroups.Add(strGroupSID, strGroupSID)

                            End If
                            ' An account already found in the ACL keeps its permission text. Only
                            ' a new one gets NEXP and an empty $AllowNI entry, so it reaches
                            ' StoreNestedGroupMemberVulnerabilities with no rights of its own. The
                            ' Add cannot collide, because every permission key's SID was also
                            ' listed in the matching SID dictionary.
                            If Not dictEnumUserSID.ContainsKey(strGroupSID) Then
                                dictEnumUserSID.Add(strGroupSID, "NEXP")
                                strAccountAllow.Add(strGroupSID & "$AllowNI", "")
                            End If

                        Case "Group", "Alias"

                            If Not dictExpandingGroups.ContainsKey(strGroupSID) Then
                                dictExpandingGroups.Add(strGroupSID, strGroupSID)

                            End If
                            If Not dictEnumGroupSID.ContainsKey(strGroupSID) Then
                                dictEnumGroupSID.Add(strGroupSID, "NEXP")
                                dictGroupPermissions.Add(strGroupSID & "$AllowNI", "")
                            End If
                        Case "Well Known Sid"
                            If Not dictExpandingGroups.ContainsKey(strGroupSID) Then
                                dictExpandingGroups.Add(strGroupSID, strGroupSID)
                            End If
                            If Not dictEnumBuiltinSID.ContainsKey(strGroupSID) Then
                                dictEnumBuiltinSID.Add(strGroupSID, "NEXP")
                                strAccountAllowNI.Add(strGroupSID & "$AllowNI", "")

                            End If

                    End Select
                End If

            Next

            ' All three SID lists, their permission dictionaries and dictExpandingGroups go out in
            ' one call. An exception earlier in the method skips it, so the folder keeps its
            ' main-table row but gets nothing from this step.
            StoreNestedGroupMemberVulnerabilities(dictEnumUserSID, strAccountAllow, dictEnumGroupSID, dictGroupPermissions, dictEnumBuiltinSID, strAccountAllowNI, strShareName, strServer, strFolderPath, strServerName, strPath, dictExpandingGroups, strDomainName)
        Catch Ex As Exception
            ' Errors here are only logged and never reach the caller's Catch, so they produce no
            ' error rows even with IncludeErrorDetails on.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "VulnerabilitiesACEListForEffectiveAccess")
        Finally
            strAccountAllowNI = Nothing
            dictEnumBuiltinSID = Nothing
            strAccountAllow = Nothing
            dictEnumUserSID = Nothing
            dictGroupPermissions = Nothing
            dictEnumGroupSID = Nothing
            ksecurity = Nothing
            aclList = Nothing
            strAccountType = Nothing
            strAccount = Nothing
            pstrServerName = Nothing
            strFullAccess = Nothing
            fsValue = Nothing
            pstrDefaultDir = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Reports each share in varShareFoldersList with the options found at the same index of the
    ''' other arrays. It stops early once a stop request has set mblnStopRequested.
    ''' </summary>
    Sub VulnerabilitiesSharesForNestedGroupMembers(varShareFoldersList As Object(), varEnumShareFolderslevel As Object(), varSubFolderlevelList As Object(), strTableName1 As String, strTableName2 As String, blnHideIdenticalPermissons As Boolean, varShareDomainList As Object(), varEnumIncludeUptoList As Object(), varEnumIncludeOnlyonList As Object(), varEnumIncludeAfterList As Object(), varEnumIncludeLeafList As Object())
        Dim strServerName As String = String.Empty
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
            ' The two table names are kept in fields for the deeper methods; mstrPermissionTable
            ' receives the error rows written in GetFolderObjectPermissionsForEffectiveAccess.
            ' DatabaseName is set to the same fixed name for every run.
            mstrVulnerabilityMainTable = strTableName1
            mstrPermissionTable = strTableName2
            DatabaseName = "NTFSSASV.ark"
            Dim i As Integer
            ' The loop ends at the upper bound minus one. For a list whose upper bound is 3, the
            ' shares at 0, 1 and 2 are reported and the one at 3 is not. Every other array must
            ' reach at least the same index, or the cast throws and the Catch ends the whole run.
            Dim intUbound As Integer = varShareFoldersList.GetUpperBound(0) - 1

            For i = 0 To intUbound
                ' Once mblnStopRequested is True the remaining shares are skipped; nothing in this method
                ' resets it.
                If Me.mblnStopRequested = False Then
                    strServerName = GetServerNameFromUNCPath(CType(varShareFoldersList(i), String))
                    ' The per-share flags are stored on the instance because
                    ' GetVulnerabilitiesSubFolderForNestedGroupMembers reads them rather than
                    ' taking them as arguments. They must be set before that call.
                    Me.IncludeUpto = CType(varEnumIncludeUptoList(i), Boolean)

                    Me.IncludeAfter = CType(varEnumIncludeAfterList(i), Boolean)

                    Me.IncludeLeaf = CType(varEnumIncludeLeafList(i), Boolean)

                    Me.IncludeOnlyon = CType(varEnumIncludeOnlyonList(i), Boolean)
                    Me.Subfolderlevel = CType(varSubFolderlevelList(i), Integer)

                    ' The same subfolder-level entry is stored as Integer in Subfolderlevel and
                    ' passed here as Long. A value beyond Integer range throws on the Integer
                    ' conversion above, before this call is reached.
                    GetVulnerabilitiesSubFolderForNestedGroupMembers(strServerName, CType(varShareFoldersList(i), String), CType(varEnumShareFolderslevel(i), Boolean), CType(varSubFolderlevelList(i), Long), blnHideIdenticalPermissons, CType(varShareDomainList(i), String))

                Else
                    Exit For
                End If
            Next i

        Catch Ex As Exception
            Me.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "VulnerabilitiesSharesForNestedGroupMembers")
        End Try

    End Sub
    ''' <summary>
    ''' Reports one share. It looks up a domain controller when the domain differs from the previous
    ''' share's, reports the root, then has one traversal routine fill a path list and reports each
    ''' path in it. CancelTextBox is checked along the way for a stop request.
    ''' </summary>
    Private Sub GetVulnerabilitiesSubFolderForNestedGroupMembers(strServerName As String, strFolderPath As String, blnFolderLevel As Boolean, lngSubFolderLevel As Long, blnHideIdenticalPermissions As Boolean, strDomainName As String)

        ''''''''''''''''''''''''Declaration of variables''''''''''''''''

        Dim lstFilesCollection As List(Of String) = New List(Of String)
        ' These locals serve only as arguments to GetDomainController.
        Dim objAuthType As Object = Nothing
        Dim objOwnerSID As mVariables.ConMGRConnectionStatusEnum = Nothing
        Dim objOwnerSID1 As Object = Nothing
        Dim blnFileGroup As Boolean = False
        Dim blnIsError As Boolean = False
        Dim strOWnerSid As Object = Nothing
        Dim objServer As Object = Nothing
        Dim blnSameDomain As Boolean = False
        Try
            ''''''''''''''''''''''''Assign the values for the global variables'''''''''''''''''''''''''''

            mstrRootFolder = strFolderPath

            ' blnSameDomain is True only when an earlier share set AssignedDomainName and this
            ' share's domain matches it ignoring case. With DOM1 and then dom1, no new controller
            ' lookup is made and the earlier controller is kept.
            If Not String.IsNullOrEmpty(AssignedDomainName) Then
                If String.Equals(strDomainName, AssignedDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                    blnSameDomain = True
                End If

            End If
            ' AssignedDomainName is overwritten even with an empty domain. A share with an empty
            ' domain therefore makes the next share look up its controller again.
            AssignedDomainName = strDomainName

            ' The stored domain credentials are cleared for every share, before
            ' GetDomainController may run.
            mstrDomainUserName = String.Empty
            mstrDomainPassword = String.Empty
            ' With an empty domain no controller is looked up, and AssignedDomainController keeps
            ' whatever value it had before.
            If Not String.IsNullOrEmpty(strDomainName) Then

                If blnSameDomain = False Then
                    AssignedDomainController = GetDomainController(strDomainName, strOWnerSid, objOwnerSID, blnFileGroup, objOwnerSID1, blnIsError, objAuthType, objServer)
                    ' A missing controller is only logged; the share is still reported.
                    If AssignedDomainController = String.Empty Then
                        WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "GetVulnerabilitiesSubFolderForNestedGroupMembers")
                    End If
                End If
            End If
            ' The share root is reported first. The loops below skip an entry equal to mstrRootFolder so it is
            ' not reported twice. The match is ordinal and case-sensitive, so the root under
            ' different casing would be processed again.
            ShowDetailedProgressTrack(mstrRootFolder, mstrRootFolder, String.Empty, False, False)
            GetFolderObjectPermissionsForEffectiveAccess(strServerName, mstrRootFolder, blnHideIdenticalPermissions, strDomainName)

            ' IncludeFile chooses the traversal that also collects files over the folder-only one.
            ' Otherwise the two branches differ only in where the stop request is checked.
            If IncludeFile Then
                ' The root-level traversal runs only with folder level on, level 0 and leaf mode
                ' off. With folder level off, level 0 and leaf mode off, the Else branch does
                ' nothing, and only the root has been reported.
                If blnFolderLevel And lngSubFolderLevel = 0 And Not IncludeLeaf Then
                    'Fetch only files at the root level

                    TraverseDirectoryWithFileForVulnerabilities(blnFolderLevel, mstrRootFolder, lstFilesCollection)

                    For Each strFilePath As String In lstFilesCollection

                        ' This is checked before each item, so a stop request ends the share at
                        ' the next item and sets mblnStopRequested for the share loop.
                        If Not String.IsNullOrEmpty(Me.CancelTextBox.Text.Trim) Then
                            Me.mblnStopRequested = True
                            Return
                        End If
                        ShowDetailedProgressTrack(mstrRootFolder, strFilePath, String.Empty, False, False)
                        If Not String.Equals(strFilePath, mstrRootFolder) Then
                            GetFolderObjectPermissionsForEffectiveAccess(strServerName, strFilePath, blnHideIdenticalPermissions, strDomainName)
                        End If


                    Next

                Else
                    If lngSubFolderLevel <> 0 Or IncludeLeaf Then

                        ' The first set flag wins, in the order Upto, Onlyon, After, Leaf. If none
                        ' is set, the list stays empty and only the root is reported.
                        If IncludeUpto Then
                            ProcessSVFoldersUptoNLevels(strFolderPath, 0, lstFilesCollection)
                        ElseIf IncludeOnlyon Then
                            ProcessSVFoldersOnlyNLevels(strFolderPath, 0, lstFilesCollection)
                        ElseIf IncludeAfter Then
                            ProcessSVFolderAfterNLevles(strFolderPath, 0, lstFilesCollection)
                        ElseIf IncludeLeaf Then
                            ProcessSVFolderLeafNLevels(strFolderPath, lstFilesCollection)

                        End If

                        For Each strFilePath As String In lstFilesCollection

                            If Not String.IsNullOrEmpty(Me.CancelTextBox.Text.Trim) Then
                                Me.mblnStopRequested = True
                                Return
                            End If
                            ShowDetailedProgressTrack(mstrRootFolder, strFilePath, String.Empty, False, False)
                            If Not String.Equals(strFilePath, mstrRootFolder) Then
                                GetFolderObjectPermissionsForEffectiveAccess(strServerName, strFilePath, blnHideIdenticalPermissions, strDomainName)
                            End If
                        Next

                    End If

                End If
            Else
                ' The selection repeats the file branch, using the folder-only traversal
                ' TraverseDirectoryForVulnerabilities.
                If blnFolderLevel And lngSubFolderLevel = 0 And Not IncludeLeaf Then
                    'Fetch only the root level folders

                    TraverseDirectoryForVulnerabilities(blnFolderLevel, mstrRootFolder, lstFilesCollection)
                    For Each strFilePath As String In lstFilesCollection
                        If Not String.IsNullOrEmpty(Me.CancelTextBox.Text.Trim) Then
                            Me.mblnStopRequested = True
                            Return
                        End If
                        ShowDetailedProgressTrack(mstrRootFolder, strFilePath, String.Empty, False, False)
                        If Not String.Equals(strFilePath, mstrRootFolder) Then
                            GetFolderObjectPermissionsForEffectiveAccess(strServerName, strFilePath, blnHideIdenticalPermissions, strDomainName)
                        End If

                    Next

                Else
                    'Fetch the subfolders as User specified level

                    If lngSubFolderLevel <> 0 Or IncludeLeaf Then

                        If IncludeUpto Then
                            ProcessSVFoldersUptoNLevels(strFolderPath, 0, lstFilesCollection)
                        ElseIf IncludeOnlyon Then
                            ProcessSVFoldersOnlyNLevels(strFolderPath, 0, lstFilesCollection)
                        ElseIf IncludeAfter Then
                            ProcessSVFolderAfterNLevles(strFolderPath, 0, lstFilesCollection)

                        ElseIf IncludeLeaf Then
                            ProcessSVFolderLeafNLevels(strFolderPath, lstFilesCollection)
                        End If
                        ' Here the stop request is checked once, after the whole list is built,
                        ' and not before each path. A stop during the loop is caught by the next
                        ' path's ACE step, which sets mblnStopRequested; this share still runs to
                        ' its end and the share loop stops after it.
                        If Not String.IsNullOrEmpty(Me.CancelTextBox.Text.Trim) Then
                            Me.mblnStopRequested = True
                            Return
                        End If
                        For Each strFilePath As String In lstFilesCollection
                            ShowDetailedProgressTrack(mstrRootFolder, strFilePath, String.Empty, False, False)
                            If Not String.Equals(strFilePath, mstrRootFolder) Then
                                GetFolderObjectPermissionsForEffectiveAccess(strServerName, strFilePath, blnHideIdenticalPermissions, strDomainName)
                            End If
                        Next

                    End If

                End If
            End If
        Catch Ex As Exception
            ' An UnauthorizedAccessException that reaches here ends the current share. It is
            ' logged with a fixed text, while any other exception is logged with its own
            ' description.
            If TypeOf Ex Is UnauthorizedAccessException Then
                Me.WriteToLog(Err.Number, "Acess is denied", "Built-in Reports", "GetVulnerabilitiesSubFolderForNestedGroupMembers")
            Else
                Me.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetVulnerabilitiesSubFolderForNestedGroupMembers")
            End If
        Finally
        End Try
    End Sub
End Class
