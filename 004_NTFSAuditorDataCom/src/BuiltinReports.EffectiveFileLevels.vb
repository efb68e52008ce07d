' Builds the file-level rows of the effective permission report and sorts each file's access rules
' into dictionaries keyed by SID for the report writers. Five Async entry points each await a
' worker with the same arguments and add nothing of their own.
' GetFileObjectEffectivePermissionAsync handles one path. It works out the share name, display
' name and long path, then reads the ACL and owner. Next it either stores the file's properties
' and hands the ACL to a splitter or, when AllowOnlyNonsecurityAudit returns True, writes one
' SAME_AS_PARENT row. SeperateUserAndGroupsFromAceListUsingDictionaryFile fills six dictionaries
' and passes them to GetUsersEffectivePermissionFromDictionary_FileFolder or, for Report225, to
' GetEffectivePermissionSingleReportType225. Both methods read class state set before they run:
' strShareUNCPath, ReportId, IsInteractive, ExcludeInheritance, mblnSelectedAccountsFound and
' mdictFilterAccounts.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Text

Partial Public Class BuiltinReports


#Region "Effective Permission Without Effective Users in Access Column"
    ''' <summary>
    ''' Awaits ProcessDirectoryForEffectiveFileAsync with all five arguments unchanged, so it
    ''' completes or faults exactly when that task does. It is the only entry point here that takes
    ''' blnEnumSubFolders; the four level variants take level and lsubfolderlevel instead.
    ''' </summary>
    Async Function ProcessDirectoryForEffectiveFile(ByVal targetDirectory As String, _
                                                ByVal StrServerName As String, _
                                                ByVal lbhidesamperm As Boolean, _
                                                ByVal blnEnumSubFolders As Boolean, _
                                                ByVal StrDomainName As String) As Task

        Await ProcessDirectoryForEffectiveFileAsync(targetDirectory, StrServerName, lbhidesamperm, blnEnumSubFolders, StrDomainName)

    End Function

    ''' <summary>
    ''' Passes all six arguments straight on without checking level or lsubfolderlevel. Its worker
    ''' is named ProcessDirectoryForEffectiveFileAsyncUpto, with Async before Upto, while the other
    ''' three level workers end in Async.
    ''' </summary>
    Async Function ProcessDirectoryForEffectiveFileUptoLevel(ByVal level As Long, _
                                                             ByVal lsubfolderlevel As Long, _
                                                             ByVal targetDirectory As String, _
                                                ByVal StrServerName As String, _
                                                             ByVal lbhidesamperm As Boolean, _
                                                             ByVal StrDomainName As String) As Task

        Await ProcessDirectoryForEffectiveFileAsyncUpto(level, lsubfolderlevel, targetDirectory, StrServerName, lbhidesamperm, StrDomainName)

    End Function
    ''' <summary>
    ''' Awaits ProcessDirectoryForEffectiveFileOnlyLevelAsync with the same six arguments in the
    ''' same order; nothing here constrains level, so a zero or negative value reaches the worker as
    ''' given.
    ''' </summary>
    Async Function ProcessDirectoryForEffectiveFileOnlyLevel(ByVal level As Long, _
                                                             ByVal lsubfolderlevel As Long, _
                                                             ByVal targetDirectory As String, _
                                                ByVal StrServerName As String, _
                                                             ByVal lbhidesamperm As Boolean, _
                                                             ByVal StrDomainName As String) As Task

        Await ProcessDirectoryForEffectiveFileOnlyLevelAsync(level, lsubfolderlevel, targetDirectory, StrServerName, lbhidesamperm, StrDomainName)

    End Function
    ''' <summary>
    ''' Awaits ProcessDirectoryForEffectiveFileAfterLevelAsync. The argument order is level,
    ''' lsubfolderlevel, path, server, hide flag, domain, the same in every level variant, so a
    ''' caller can switch variant by name alone.
    ''' </summary>
    Async Function ProcessDirectoryForEffectiveFileAfterLevel(ByVal level As Long, _
                                                                 ByVal lsubfolderlevel As Long, _
                                                                 ByVal targetDirectory As String, _
                                                    ByVal StrServerName As String, _
                                                                 ByVal lbhidesamperm As Boolean, _
                                                                 ByVal StrDomainName As String) As Task

        Await ProcessDirectoryForEffectiveFileAfterLevelAsync(level, lsubfolderlevel, targetDirectory, StrServerName, lbhidesamperm, StrDomainName)

    End Function
    ''' <summary>
    ''' Awaits ProcessDirectoryForEffectiveFileLeafLevelAsync with the arguments unchanged; none of
    ''' these wrappers returns data, only the completed task.
    ''' </summary>
    Async Function ProcessDirectoryForEffectiveFileLeafLevel(ByVal level As Long, _
                                                                   ByVal lsubfolderlevel As Long, _
                                                                   ByVal targetDirectory As String, _
                                                      ByVal StrServerName As String, _
                                                                   ByVal lbhidesamperm As Boolean, _
                                                                   ByVal StrDomainName As String) As Task

        Await ProcessDirectoryForEffectiveFileLeafLevelAsync(level, lsubfolderlevel, targetDirectory, StrServerName, lbhidesamperm, StrDomainName)

    End Function

    ''' <summary>
    ''' Handles one path and runs synchronously despite its name: the Sub returns only after every
    ''' row for the path has been stored. An exception from any step in the Try is caught and logged
    ''' here and never reaches the caller. A path that fails this way stores nothing past the
    ''' failing step.
    ''' </summary>
    Private Sub GetFileObjectEffectivePermissionAsync(ByVal ServerName As String, _
                                ByVal UNCFilePath As String, _
                                ByVal lbhidesamperm As Boolean, _
                                ByVal StrDomainName As String)
        Dim afilesecurity As FileSecurity = Nothing
        Dim accessRules As String
        Dim sids As String
        Dim ownerName As String
        Dim inheritedFlag As String
        Dim strfilename As String
        Dim strLONGPATH As String = String.Empty
        Dim ShareFolderName As String = String.Empty
        Dim strType As String
        Dim inheritance As String = String.Empty
        inheritedFlag = String.Empty
        ' sids is never filled in this method, so the SAME_AS_PARENT row always carries an empty
        ' SID column.
        sids = String.Empty
        accessRules = String.Empty
        strType = String.Empty
        ownerName = String.Empty
        strfilename = String.Empty

        Try
            ' Fills strType, which picks the naming logic below. If strType ends up matching
            ' neither TYPE_FILE nor TYPE_FOLDER, strfilename stays empty and the stored rows carry
            ' no name.
            GetInitialPath(UNCFilePath, strType)

            ' The share name comes from strShareUNCPath, not from UNCFilePath, so every row of
            ' one scan carries the share name of the scan root.
            ShareFolderName = GetShareFolderNameFromUNCPath(strShareUNCPath)
            ' Keeps only the last segment: if the call above returned srv\Data, ShareFolderName
            ' becomes Data.
            ShareFolderName = Path.GetFileName(ShareFolderName)

            If strType = TYPE_FILE Then
                ' For a file, the long path comes from GetShareFolderNameFromUNCPathForFile and
                ' the display name is its last segment.
                GetShareFolderNameFromUNCPathForFile(UNCFilePath, strLONGPATH)
                strfilename = Path.GetFileName(strLONGPATH)
            ElseIf strType = TYPE_FOLDER Then
                ' Only the scan root itself keeps strShareUNCPath as its long path. Any other
                ' folder gets its parent directory as the long path, with "\\" put in front.
                If String.Equals(strShareUNCPath, UNCFilePath) Then
                    strLONGPATH = strShareUNCPath
                    strfilename = GetShareFolderNameFromUNCPath(UNCFilePath)
                    strfilename = Path.GetFileName(strfilename)
                Else
                    strLONGPATH = GetShareFolderNameFromUNCPath(UNCFilePath)
                    ' Worked case: if GetShareFolderNameFromUNCPath returns srv\Data\Sub,
                    ' GetDirectoryName gives srv\Data, so the long path becomes \\srv\Data and
                    ' strfilename becomes Sub.
                    strLONGPATH = Path.GetDirectoryName(strLONGPATH)
                    strLONGPATH = "\\" & strLONGPATH
                    strfilename = GetShareFolderNameFromUNCPath(UNCFilePath)
                    strfilename = Path.GetFileName(strfilename)
                End If
            End If

            ' The ACL is read here only to find the owner; the splitter reads it again itself.
            ' Because this read and the owner lookup come before the status write, a path whose
            ' ACL cannot be read never reaches the status stream or status file.
            afilesecurity = File.GetAccessControl(UNCFilePath)

            GetFolderOwner(afilesecurity, ServerName, ownerName)

            ' In non-interactive mode every path that got this far is logged to
            ' ValidatorInfo.OpenStream and the status file before it is classified, whether or not
            ' it gets rows.
            If IsInteractive = "N" Then

                ValidatorInfo.OpenStream.WriteLine(UNCFilePath)
                WriteToStatusFile(ValidatorInfo, UNCFilePath)

            End If

            ' When AllowOnlyNonsecurityAudit returns False, the path gets full treatment. The rule
            ' split runs only if StoreFileProperties returns True, so a path it rejects gets a
            ' properties attempt but no permission rows.
            If Not AllowOnlyNonsecurityAudit(UNCFilePath) Then
                If StoreFileProperties(MainTable, ServerName, ShareFolderName, strfilename, strType, UNCFilePath, ownerName, False) Then
                    If strType = TYPE_FILE Then
                        SeperateUserAndGroupsFromAceListUsingDictionaryFile(ShareFolderName, strfilename, UNCFilePath, ServerName, StrDomainName)
                    Else
                        ' Folders, and any strType other than TYPE_FILE, go to the folder variant
                        ' of the splitter.
                        SeperateUserAndGroupsFromAceList_UsingDictionary_FolderFile(ShareFolderName, strfilename, UNCFilePath, ServerName, StrDomainName)
                    End If
                End If
            ElseIf Not lbhidesamperm Then
                ' This branch runs when AllowOnlyNonsecurityAudit returns True and lbhidesamperm
                ' is False. One row stands in for the whole ACL: SAME_AS_PARENT in the access and
                ' inheritance columns and YES in the inherited column. With lbhidesamperm True,
                ' nothing is stored for such a path at all.
                accessRules = SAME_AS_PARENT
                inheritance = SAME_AS_PARENT
                inheritedFlag = YES
                If Not String.IsNullOrEmpty(ReportId) Then
                    ' For Report225, mblnSelectedAccountsFound is tested, and if it is False, GetSelectedAccountsFromDB
                    ' runs and mblnSelectedAccountsFound is tested again. The placeholder row is written only if mblnSelectedAccountsFound
                    ' is True at one of those two checks. Any other report, or an empty ReportId,
                    ' always gets the placeholder row.
                    If String.Equals(ReportId, "Report225", StringComparison.InvariantCultureIgnoreCase) Then
                        If mblnSelectedAccountsFound Then
                            StoreFileProperties(MainTable, ServerName, ShareFolderName, strfilename, strType, UNCFilePath, ownerName, False)
                            StoreFolderSecurity(mstrPermissionTable, ServerName, ShareFolderName, strfilename, UNCFilePath, inheritance, accessRules, inheritedFlag, sids, "", "", "", "", False, "")
                        Else
                            ' GetSelectedAccountsFromDB gets one chance per path to set
                            ' mblnSelectedAccountsFound. While that field stays True, later paths
                            ' take the branch above and skip this call.
                            GetSelectedAccountsFromDB(ReportId, strShareUNCPath, MainTable, mstrPermissionTable)
                            If mblnSelectedAccountsFound Then
                                StoreFileProperties(MainTable, ServerName, ShareFolderName, strfilename, strType, UNCFilePath, ownerName, False)
                                StoreFolderSecurity(mstrPermissionTable, ServerName, ShareFolderName, strfilename, UNCFilePath, inheritance, accessRules, inheritedFlag, sids, "", "", "", "", False, "")
                            End If
                        End If
                    Else
                        StoreFileProperties(MainTable, ServerName, ShareFolderName, strfilename, strType, UNCFilePath, ownerName, False)
                        StoreFolderSecurity(mstrPermissionTable, ServerName, ShareFolderName, strfilename, UNCFilePath, inheritance, accessRules, inheritedFlag, sids, "", "", "", "", False, "")
                    End If
                Else
                    ' A null or empty ReportId lands here. The row it writes matches the Report225
                    ' rows argument for argument.
                    StoreFileProperties(MainTable, ServerName, ShareFolderName, strfilename, strType, UNCFilePath, ownerName, False)
                    StoreFolderSecurity(mstrPermissionTable, ServerName, ShareFolderName, strfilename, UNCFilePath, inheritance, accessRules, inheritedFlag, sids, "", "", "", "", False, "")
                End If
            End If

        Catch ex As Exception
            Dim ErrDescription As String = String.Empty
            ' Logging is driven by Err().Number, not by ex. A zero number means nothing is written
            ' to the log.
            If Err().Number <> Nothing Then
                ErrDescription = Err().Description
                WriteToLog(Err().Number, Err().Description, "Built-in Reports", "GetFileObjectEffectivePermissionAsync")
            Else
            End If
        Finally
            afilesecurity = Nothing
            strLONGPATH = Nothing
            strfilename = Nothing
            accessRules = Nothing
            sids = Nothing
            inheritedFlag = Nothing
            inheritance = Nothing
        End Try
    End Sub
#Region "FILE level"
    ''' <summary>
    ''' Groups the allow and deny rules of one file into users, groups or aliases, and well-known
    ''' SIDs, then writes them out. For Report225 it also adds the chosen accounts in mdictFilterAccounts that are
    ''' absent from the ACL. Every dictionary key is a SID string, because the rules are read with
    ''' GetType(SecurityIdentifier).
    ''' </summary>
    Private Sub SeperateUserAndGroupsFromAceListUsingDictionaryFile(ByRef ShareFolderName As String, _
                                                     ByRef FileName As String, _
                                                     ByRef UNCFilePath As String, _
                                                     ByVal ServerName As String, _
                                                     ByVal StrDomainName As String)

        Dim rule As FileSystemAccessRule

        Dim File_secuinstance As FileSecurity = Nothing
        Dim authorizationRuleCollectionFile As AuthorizationRuleCollection = Nothing

        Dim sb As StringBuilder
        Dim ownerName As String
        Dim strAuditUNCShareFolderPath As String = String.Empty
        Dim GroupDirect As String = String.Empty
        Dim UserDirect As String = String.Empty
        Dim WellknownDirect As String = String.Empty

        ' Each of these three rights dictionaries maps SID plus a suffix to a rights string. The
        ' suffix is ALLOW or DENY for inherited rules and "$AllowNI" or "$DenyNI" for explicit
        ' ones. This first dictionary holds users, the next holds groups and aliases, and the
        ' third holds well-known SIDs.
        Dim ListOfInheritedPermissionNotInherited As New Dictionary(Of String, String)
        Dim ListOfPermissionNotInheritedGroup As New Dictionary(Of String, String)
        Dim ListOfInheritedPermissionNotInheritedGroupNotInherited As New Dictionary(Of String, String)
        ' These three act as sets of SIDs for users, groups or aliases, and well-known SIDs. An
        ' ACL entry stores the SID as its own value, while a Report225 addition stores "NEXP".
        Dim ListOfPermission As New Dictionary(Of String, String)
        Dim ListOfGroup As New Dictionary(Of String, String)
        Dim ListOfWellKnownGroup As New Dictionary(Of String, String)
        ' Filled only on the Report225 path, with each chosen account whose SID resolved and whose
        ' translated name matched its alias.
        Dim ListOfinvalidAccount As New Dictionary(Of String, String)
        ownerName = ""

        Dim oSid As SecurityIdentifier
        Dim ca_alias As String = String.Empty

        Try

            ' Owner lookup and translation of ACL entries use the server part of UNCFilePath, not
            ' ServerName, and AssignedServerName is set to it too. The Report225 SID lookups
            ' further down use ServerName instead.
            strAuditUNCShareFolderPath = GetServerNameFromUNCPath(UNCFilePath)

            AssignedServerName = strAuditUNCShareFolderPath

            ' mstrCurrentFolder is an instance field, so it holds the path of the file handled most recently by
            ' this object.
            mstrCurrentFolder = UNCFilePath

            ' Reads the ACL afresh rather than reusing the caller's copy, so this method also
            ' works when called on its own.
            File_secuinstance = File.GetAccessControl(UNCFilePath)

            ' With ExcludeInheritance True only explicit rules come back, so every rule has
            ' IsInherited False. Only the "$AllowNI" and "$DenyNI" keys then get filled.
            If ExcludeInheritance = True Then
                authorizationRuleCollectionFile = File_secuinstance.GetAccessRules(True, False, GetType(SecurityIdentifier))
            Else
                authorizationRuleCollectionFile = File_secuinstance.GetAccessRules(True, True, GetType(SecurityIdentifier))
            End If

            GetFolderOwner(File_secuinstance, strAuditUNCShareFolderPath, ownerName)

            ' These locals are reused for every rule. Inside the loop only TranslateAccountSid
            ' writes the account name and category.
            Dim UserInheritedGroup As String = String.Empty
            Dim AccountName As String = String.Empty
            Dim WellKnownInheritedPermission As String = String.Empty
            Dim WellKnownDirectPermission As String = String.Empty

            For Each rule In authorizationRuleCollectionFile

                ' The category it returns, "User", "Group", "Alias" or "Well Known Sid", decides
                ' which dictionaries take the rule.
                TranslateAccountSid(rule.IdentityReference, strAuditUNCShareFolderPath, AccountName, UserInheritedGroup, "")
                ' The same rights text goes to whichever dictionary the rule lands in, for allow
                ' and deny alike.
                WellKnownInheritedPermission = GetAceRights(rule.FileSystemRights)
                WellKnownDirectPermission = WellKnownInheritedPermission

                ' Any AccessControlType other than Allow takes the deny side below. That side
                ' mirrors this one, with DENY and "$DenyNI" in place of ALLOW and "$AllowNI".
                If rule.AccessControlType = AccessControlType.Allow Then

                    ' Alias and Group share the group dictionaries. A rule whose category matches
                    ' none of the three tested strings is dropped without a trace.
                    If UserInheritedGroup = "Alias" Or UserInheritedGroup = "Group" Then
                        ' The SID set keeps one entry per account, however many rules name it.
                        If Not ListOfGroup.ContainsKey(rule.IdentityReference.Value) Then
                            ListOfGroup.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited Then
                            ' Inherited allow rules go under SID & ALLOW, and explicit ones go
                            ' under SID & "$AllowNI" in the else branch below. The suffix is what
                            ' tells the writers the two kinds apart.
                            If Not ListOfPermissionNotInheritedGroup.ContainsKey(rule.IdentityReference.Value + ALLOW) Then

                                ListOfPermissionNotInheritedGroup.Add(rule.IdentityReference.Value + ALLOW, WellKnownInheritedPermission)

                            Else
                                GroupDirect = String.Empty
                                sb = New StringBuilder()
                                ListOfPermissionNotInheritedGroup.TryGetValue(rule.IdentityReference.Value + ALLOW, GroupDirect)
                                ' A repeat key puts the new rights in front of the stored text
                                ' with no separator. For example, a stored "X" plus a new "Y"
                                ' becomes "YX". Every merge branch in this loop follows the same
                                ' pattern.
                                sb.Append(WellKnownInheritedPermission).Append(GroupDirect)
                                ListOfPermissionNotInheritedGroup(rule.IdentityReference.Value + ALLOW) = sb.ToString
                                sb = Nothing
                                GroupDirect = Nothing

                            End If
                        Else
                            If Not ListOfPermissionNotInheritedGroup.ContainsKey(rule.IdentityReference.Value + "$AllowNI") Then

                                ListOfPermissionNotInheritedGroup.Add(rule.IdentityReference.Value + "$AllowNI", WellKnownInheritedPermission)

                            Else
                                GroupDirect = String.Empty
                                sb = New StringBuilder()
                                ListOfPermissionNotInheritedGroup.TryGetValue(rule.IdentityReference.Value + "$AllowNI", GroupDirect)
                                sb.Append(WellKnownInheritedPermission).Append(GroupDirect)
                                ListOfPermissionNotInheritedGroup(rule.IdentityReference.Value + "$AllowNI") = sb.ToString
                                sb = Nothing
                                GroupDirect = Nothing
                            End If
                        End If

                    ElseIf UserInheritedGroup = "User" Then
                        ' Users follow the group pattern, with ListOfPermission as the SID set and
                        ' ListOfInheritedPermissionNotInherited for rights.
                        If Not ListOfPermission.ContainsKey(rule.IdentityReference.Value) Then
                            ListOfPermission.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited Then

                            If Not ListOfInheritedPermissionNotInherited.ContainsKey(rule.IdentityReference.Value + ALLOW) Then
                                ListOfInheritedPermissionNotInherited.Add(rule.IdentityReference.Value + ALLOW, WellKnownInheritedPermission)
                            Else
                                UserDirect = String.Empty
                                sb = New StringBuilder()
                                ListOfInheritedPermissionNotInherited.TryGetValue(rule.IdentityReference.Value + ALLOW, UserDirect)
                                sb.Append(WellKnownInheritedPermission).Append(UserDirect)
                                ListOfInheritedPermissionNotInherited(rule.IdentityReference.Value + ALLOW) = sb.ToString()
                                sb = Nothing
                                UserDirect = Nothing
                            End If
                        Else
                            If Not ListOfInheritedPermissionNotInherited.ContainsKey(rule.IdentityReference.Value + "$AllowNI") Then
                                ListOfInheritedPermissionNotInherited.Add(rule.IdentityReference.Value + "$AllowNI", WellKnownInheritedPermission)
                            Else
                                UserDirect = String.Empty
                                sb = New StringBuilder()
                                ListOfInheritedPermissionNotInherited.TryGetValue(rule.IdentityReference.Value + "$AllowNI", UserDirect)
                                sb.Append(WellKnownInheritedPermission).Append(UserDirect)
                                ListOfInheritedPermissionNotInherited(rule.IdentityReference.Value + "$AllowNI") = sb.ToString()
                                sb = Nothing
                                UserDirect = Nothing
                            End If
                        End If

                    ElseIf UserInheritedGroup = "Well Known Sid" Then
                        ' Well-known SIDs follow the same pattern, with ListOfWellKnownGroup as
                        ' the SID set and ListOfInheritedPermissionNotInheritedGroupNotInherited
                        ' for rights.
                        If Not ListOfWellKnownGroup.ContainsKey(rule.IdentityReference.Value) Then
                            ListOfWellKnownGroup.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited Then

                            If Not ListOfInheritedPermissionNotInheritedGroupNotInherited.ContainsKey(rule.IdentityReference.Value + ALLOW) Then
                                ListOfInheritedPermissionNotInheritedGroupNotInherited.Add(rule.IdentityReference.Value + ALLOW, WellKnownInheritedPermission)
                            Else
                                WellknownDirect = String.Empty
                                sb = New StringBuilder()
                                ListOfInheritedPermissionNotInheritedGroupNotInherited.TryGetValue(rule.IdentityReference.Value + ALLOW, WellknownDirect)
                                sb.Append(WellKnownInheritedPermission).Append(WellknownDirect)
                                ListOfInheritedPermissionNotInheritedGroupNotInherited(rule.IdentityReference.Value + ALLOW) = sb.ToString()
                                sb = Nothing
                                WellknownDirect = Nothing
                            End If
                        Else
                            If Not ListOfInheritedPermissionNotInheritedGroupNotInherited.ContainsKey(rule.IdentityReference.Value + "$AllowNI") Then
                                ListOfInheritedPermissionNotInheritedGroupNotInherited.Add(rule.IdentityReference.Value + "$AllowNI", WellKnownInheritedPermission)
                            Else
                                WellknownDirect = String.Empty
                                sb = New StringBuilder()
                                ListOfInheritedPermissionNotInheritedGroupNotInherited.TryGetValue(rule.IdentityReference.Value + "$AllowNI", WellknownDirect)
                                sb.Append(WellKnownInheritedPermission).Append(WellknownDirect)
                                ListOfInheritedPermissionNotInheritedGroupNotInherited(rule.IdentityReference.Value + "$AllowNI") = sb.ToString()
                                sb = Nothing
                                WellknownDirect = Nothing
                            End If
                        End If

                    End If

                Else
                    ' Deny rules reuse the same SID sets as allow rules, so an account with both
                    ' kinds has one set entry and separate rights keys.
                    If UserInheritedGroup = "Alias" Or UserInheritedGroup = "Group" Then

                        If Not ListOfGroup.ContainsKey(rule.IdentityReference.Value) Then
                            ListOfGroup.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited Then
                            If Not ListOfPermissionNotInheritedGroup.ContainsKey(rule.IdentityReference.Value + DENY) Then

                                ListOfPermissionNotInheritedGroup.Add(rule.IdentityReference.Value + DENY, WellKnownInheritedPermission)

                            Else
                                GroupDirect = String.Empty
                                sb = New StringBuilder()
                                ListOfPermissionNotInheritedGroup.TryGetValue(rule.IdentityReference.Value + DENY, GroupDirect)
                                sb.Append(WellKnownInheritedPermission).Append(GroupDirect)
                                ListOfPermissionNotInheritedGroup(rule.IdentityReference.Value + DENY) = sb.ToString
                                sb = Nothing
                                GroupDirect = Nothing

                            End If
                        Else
                            If Not ListOfPermissionNotInheritedGroup.ContainsKey(rule.IdentityReference.Value + "$DenyNI") Then

                                ListOfPermissionNotInheritedGroup.Add(rule.IdentityReference.Value + "$DenyNI", WellKnownInheritedPermission)

                            Else
                                GroupDirect = String.Empty
                                sb = New StringBuilder()
                                ListOfPermissionNotInheritedGroup.TryGetValue(rule.IdentityReference.Value + "$DenyNI", GroupDirect)
                                sb.Append(WellKnownInheritedPermission).Append(GroupDirect)
                                ListOfPermissionNotInheritedGroup(rule.IdentityReference.Value + "$DenyNI") = sb.ToString
                                sb = Nothing
                                GroupDirect = Nothing
                            End If
                        End If

                    ElseIf UserInheritedGroup = "User" Then
                        If Not ListOfPermission.ContainsKey(rule.IdentityReference.Value) Then
                            ListOfPermission.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited Then

                            If Not ListOfInheritedPermissionNotInherited.ContainsKey(rule.IdentityReference.Value + DENY) Then
                                ListOfInheritedPermissionNotInherited.Add(rule.IdentityReference.Value + DENY, WellKnownInheritedPermission)
                            Else
                                UserDirect = String.Empty
                                sb = New StringBuilder()
                                ListOfInheritedPermissionNotInherited.TryGetValue(rule.IdentityReference.Value + DENY, UserDirect)
                                sb.Append(WellKnownInheritedPermission).Append(UserDirect)
                                ListOfInheritedPermissionNotInherited(rule.IdentityReference.Value + DENY) = sb.ToString()
                                sb = Nothing
                                UserDirect = Nothing
                            End If
                        Else

                            If Not ListOfInheritedPermissionNotInherited.ContainsKey(rule.IdentityReference.Value + "$DenyNI") Then
                                ListOfInheritedPermissionNotInherited.Add(rule.IdentityReference.Value + "$DenyNI", WellKnownInheritedPermission)
                            Else
                                UserDirect = String.Empty
                                sb = New StringBuilder()
                                ListOfInheritedPermissionNotInherited.TryGetValue(rule.IdentityReference.Value + "$DenyNI", UserDirect)
                                sb.Append(WellKnownInheritedPermission).Append(UserDirect)
                                ListOfInheritedPermissionNotInherited(rule.IdentityReference.Value + "$DenyNI") = sb.ToString()
                                sb = Nothing
                                UserDirect = Nothing
                            End If
                        End If

                    ElseIf UserInheritedGroup = "Well Known Sid" Then
                        If Not ListOfWellKnownGroup.ContainsKey(rule.IdentityReference.Value) Then
                            ListOfWellKnownGroup.Add(rule.IdentityReference.Value, rule.IdentityReference.Value)
                        End If
                        If rule.IsInherited Then

                            If Not ListOfInheritedPermissionNotInheritedGroupNotInherited.ContainsKey(rule.IdentityReference.Value + DENY) Then
                                ListOfInheritedPermissionNotInheritedGroupNotInherited.Add(rule.IdentityReference.Value + DENY, WellKnownInheritedPermission)
                            Else
                                WellknownDirect = String.Empty
                                sb = New StringBuilder()
                                ListOfInheritedPermissionNotInheritedGroupNotInherited.TryGetValue(rule.IdentityReference.Value + DENY, WellknownDirect)
                                sb.Append(WellKnownInheritedPermission).Append(WellknownDirect)
                                ListOfInheritedPermissionNotInheritedGroupNotInherited(rule.IdentityReference.Value + DENY) = sb.ToString()
                                sb = Nothing
                                WellknownDirect = Nothing
                            End If
                        Else
                            If Not ListOfInheritedPermissionNotInheritedGroupNotInherited.ContainsKey(rule.IdentityReference.Value + "$DenyNI") Then
                                ListOfInheritedPermissionNotInheritedGroupNotInherited.Add(rule.IdentityReference.Value + "$DenyNI", WellKnownInheritedPermission)
                            Else
                                WellknownDirect = String.Empty
                                sb = New StringBuilder()
                                ListOfInheritedPermissionNotInheritedGroupNotInherited.TryGetValue(rule.IdentityReference.Value + "$DenyNI", WellknownDirect)
                                sb.Append(WellKnownInheritedPermission).Append(WellknownDirect)
                                ListOfInheritedPermissionNotInheritedGroupNotInherited(rule.IdentityReference.Value + "$DenyNI") = sb.ToString()
                                sb = Nothing
                                WellknownDirect = Nothing
                            End If
                        End If
                    End If

                End If
            Next

            ' Any report other than Report225 writes the rules found in the ACL. Report225 first
            ' adds the chosen accounts from mdictFilterAccounts and then writes through SeperateInvlidAccountlist.
            If ReportId <> "Report225" Then
                ' Receives ServerName, the six dictionaries, the names, the domain and the owner.
                ' The owner comes from this method's own read of the ACL, not from the caller.
                GetUsersEffectivePermissionFromDictionary_FileFolder(ServerName, ListOfPermission, ListOfInheritedPermissionNotInherited, ListOfGroup, ListOfPermissionNotInheritedGroup, ListOfWellKnownGroup, ListOfInheritedPermissionNotInheritedGroupNotInherited, ShareFolderName, FileName, UNCFilePath, StrDomainName, ownerName)
            Else

                ' Each key of mdictFilterAccounts is an account alias. The first item of its list, if not empty,
                ' names the place where the SID is looked up first.
                For Each ca_alias In mdictFilterAccounts.Keys

                    ' Declared inside the loop, so a SID, name or type from one alias never
                    ' carries over to the next.
                    Dim ca_Sid As String = String.Empty
                    Dim ca_accountName As String = String.Empty
                    Dim ca_accountType As String = String.Empty
                    Dim ls_accountName As String = String.Empty
                    Dim strList As New List(Of String)

                    Dim _accountAlias As String = ca_alias

                    ' The key comes from the dictionary itself, so the lookup finds it and strList
                    ' becomes the stored list in place of the new empty one.
                    mdictFilterAccounts.TryGetValue(ca_alias, strList)

                    ' Both branches look up the SID the same way. They try the place named by
                    ' strList(0) when it has text, then ServerName when that gave nothing. An
                    ' empty list leaves ca_Sid empty, so the alias is only logged.
                    If IsInteractive <> "Y" Then
                        If strList.Count > 0 Then
                            If String.IsNullOrEmpty(strList.Item(0).ToString) = False Then
                                ca_Sid = GetAccountSid(ca_alias, strList.Item(0).ToString)
                            End If
                            If String.IsNullOrEmpty(ca_Sid) Then
                                ca_Sid = GetAccountSid(ca_alias, ServerName)
                            End If
                        End If
                    Else
                        If strList.Count > 0 Then
                            If String.IsNullOrEmpty(strList.Item(0).ToString) = False Then
                                ca_Sid = GetAccountSid(ca_alias, strList.Item(0).ToString)
                            End If
                            If String.IsNullOrEmpty(ca_Sid) Then
                                ca_Sid = GetAccountSid(ca_alias, ServerName)
                            End If
                        End If
                    End If

                    ' New SecurityIdentifier throws on malformed SID text. That exception lands in
                    ' the outer Catch, which ends the loop and skips the writer call for this
                    ' file.
                    If String.IsNullOrEmpty(ca_Sid) = False Then
                        oSid = New SecurityIdentifier(ca_Sid)
                        TranslateAccountSid(oSid, ServerName, ca_accountName, ca_accountType, "")
                        ' An unknown account is logged but not skipped here. It drops out at the
                        ' name comparison below unless the alias itself equals UNKNOWN_ACCOUNT.
                        If String.Equals(ca_accountName, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then
                            WriteToLog(Err().Number, "Unable to translate the account" & Space(1) & _accountAlias & Space(1) & "on" & Space(1) & ServerName, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionaryFile")
                        End If
                    Else
                        WriteToLog(Err().Number, "Unable to translate the account" & Space(1) & _accountAlias & Space(1) & "on" & Space(1) & ServerName, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionaryFile")
                    End If

                    ' Only an alias whose translated name equals it, ignoring case, is added:
                    ' "ops" translating to "OPS" passes. An unresolved alias leaves ca_accountName
                    ' empty and fails, unless the alias is empty too.
                    If String.Compare(_accountAlias, ca_accountName, True) = 0 Then
                        If ca_accountType = "User" Then  'USERS

                            ' The SID goes into ListOfinvalidAccount even when the ACL already
                            ' named the account. A placeholder pairs the SID with "NEXP" and an
                            ' explicit-allow key with empty rights, so the writer sees the account
                            ' with no rights. It is added only when the SID set lacks the account.
                            If Not ListOfinvalidAccount.ContainsKey(ca_Sid) Then

                                ListOfinvalidAccount.Add(ca_Sid, ca_Sid)

                            End If
                            If Not ListOfPermission.ContainsKey(ca_Sid) Then

                                ListOfPermission.Add(ca_Sid, "NEXP")
                                ListOfInheritedPermissionNotInherited.Add(ca_Sid + "$AllowNI", "")

                            End If

                        ElseIf ca_accountType = "Group" OrElse ca_accountType = "Alias" Then

                            ' Groups and aliases get the same treatment in the group dictionaries.
                            If Not ListOfinvalidAccount.ContainsKey(ca_Sid) Then

                                ListOfinvalidAccount.Add(ca_Sid, ca_Sid)

                            End If
                            If Not ListOfGroup.ContainsKey(ca_Sid) Then

                                ListOfGroup.Add(ca_Sid, "NEXP")
                                ListOfPermissionNotInheritedGroup.Add(ca_Sid + "$AllowNI", "")

                            End If

                        ElseIf ca_accountType = "Well Known Sid" Then 'WELL_KNOWN_SID
                            ' Well-known SIDs get the same treatment in their own dictionaries.
                            If Not ListOfinvalidAccount.ContainsKey(ca_Sid) Then

                                ListOfinvalidAccount.Add(ca_Sid, ca_Sid)

                            End If
                            If Not ListOfWellKnownGroup.ContainsKey(ca_Sid) Then

                                ListOfWellKnownGroup.Add(ca_Sid, "NEXP")
                                ListOfInheritedPermissionNotInheritedGroupNotInherited.Add(ca_Sid + "$AllowNI", "")

                            End If

                        End If
                    End If
                Next

                ' Unlike the writer above, this one also receives ListOfinvalidAccount and takes
                ' ServerName last.
                GetEffectivePermissionSingleReportType225(ListOfPermission, ListOfInheritedPermissionNotInherited, ListOfGroup, ListOfPermissionNotInheritedGroup, ListOfWellKnownGroup, ListOfInheritedPermissionNotInheritedGroupNotInherited, ShareFolderName, FileName, UNCFilePath, StrDomainName, ListOfinvalidAccount, ownerName, ServerName)

            End If

        Catch ex As Exception
            ' The log entry names the source as
            ' "SeperateUserAndGroupsFromAceListUsingDictionary_FILEAsync", so search the log by
            ' that text.
            WriteToLog(Err().Number, Err().Description, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionary_FILEAsync")
        End Try
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Set before the ACL is read, so it still names the file when reading that file's ACL fails.
    ''' </summary>
    Dim mstrCurrentFolder As String
    ''' <summary>
    ''' Created with the object and read here only on the Report225 path; its values are lists whose
    ''' first item may be empty.
    ''' </summary>
    Dim mdictFilterAccounts As New Dictionary(Of String, List(Of String))
End Class
