' Builds two security-audit reports over shared folders by reading each folder's NTFS access rules
' and writing rows through StoreFolderProperties and StoreACEDetailsForSecurityVulnerabilities.
' VulnerabilitiesSharesForDestructiveAccess walks a set of parallel per-share arrays and copies
' each share's depth settings into class-level fields. It then hands the share to
' GetVulnerabilitiesSubFolderForDestructiveAccess, which picks the folders to visit and calls
' GetVulnerabilitiesACEListForDestructiveAccess once per folder.
' GetVulnerabilitiesACEListForDisableAccount separately turns the access rules of one folder into
' rows, keeping only rules whose account is a disabled user. The methods share state through class
' fields such as strShareUNCPath, mstrPermissionTable, the Include flags and the domain controller
' and credential fields. They also share mblnStopRequested, which the folder-level cancel checks
' set and the share loop reads before each share.
Imports System.IO
Imports System.Text
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class BuiltinReports

#Region "Class Level Variables"

#End Region

#Region "NTFS Permissions for Disable Accounts"
    ''' <summary>
    ''' Writes one row to the mstrPermissionTable table for each access rule on the folder whose account resolves
    ''' to exactly "User (Disabled)". Every other rule is read and then dropped. Any exception ends
    ''' the whole folder, but rows already written for earlier rules stay.
    ''' </summary>
    Private Sub GetVulnerabilitiesACEListForDisableAccount(ByRef strRootPath As String, ByRef strObjectLocation As String,
                                        ByRef strObjectPath As String, ByRef strObjectName As String,
                                        ByRef strSharePath As String, ByRef strDomainController As String)
        Dim aclObjectSecurity As Security.AccessControl.DirectorySecurity = Nothing
        Dim acRules As Security.AccessControl.AuthorizationRuleCollection = Nothing
        Dim strUserType As String = String.Empty
        Dim strObjectType As String = String.Empty
        Dim strAccountName As String = String.Empty
        Dim strDisableADPath As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim strInheritType As String = String.Empty
        Dim granularAccess As String = String.Empty
        Dim strParentObjectPath As String = String.Empty
        Dim blnNeedToCalculateAcessRights As Boolean = False
        Dim strApplyTo As String = String.Empty
        Dim strShareFolderName As String = String.Empty
        Dim strInherited As String = String.Empty
        Dim strAccessType As String = String.Empty
        Dim strAccountGroups As List(Of String) = New List(Of String)
        Dim bld As New StringBuilder
        Dim strUserGroups As String = String.Empty
        Dim objAccountStatus As AccountObjectStatus = Nothing
        Dim strObjectCategory As String = String.Empty
        Dim strPrincipalName As String = String.Empty
        Dim blnIsAuditorDomainAccount As Boolean = False
        Dim blnIsMainAceipal As Boolean = False
        Dim blnIsAutoRidRange As Boolean
        Dim objSearchResult As mVariables.ConMGRConnectionStatusEnum = Nothing
        Dim subRoot As Object = Nothing
        Dim objServerEntries As Object = Nothing
        Dim subSourceDomainName As Object = Nothing
        Dim objDeAdvancedSearcher As Object = Nothing
        Dim strDomainControllerName As String = String.Empty
        Dim strGroupAccountInfo As String = String.Empty
        Dim strMemberOf As String = String.Empty
        Dim bldGroupMembers As New StringBuilder
        Dim blnRowFound As Boolean = False
        Dim drRows() As DataRow = Nothing
        Dim enumObjectType As NTFSSecurityManagementSuiteCommon.mGlob.ObjectType
        Dim subAcRule As Security.AccessControl.FileSystemAccessRule
        ' mlstExpandedMembers is emptied on entry and again after each rule, so entries left from
        ' earlier work never carry into this folder's rules.
        mlstExpandedMembers.Clear()
        Dim strFileSystemType As String = ""
        Try
            ' Any non-blank text in CancelTextBox means the user asked to stop. mblnStopRequested carries that
            ' request back to the share loop, which then skips the remaining shares.
            If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then
                mblnStopRequested = True
                Return
            End If
            ' AssignedServerName and mstrCurrentFolder are class fields, so they keep this
            ' folder's server and path after the method returns; each stored row takes its server
            ' from AssignedServerName.
            strServerName = GetServerNameFromUNCPath(strObjectPath)
            AssignedServerName = strServerName
            mstrCurrentFolder = strObjectPath
            ' Reading the ACL of a folder the process cannot open throws here, which sends control
            ' to the Catch before any row is written.
            aclObjectSecurity = Directory.GetAccessControl(strObjectPath)
            ' strFileSystemType is handed in here and later stored unchanged with every row
            ' written for this folder.
            GetFolderPermissionText(strObjectPath, strFileSystemType)
            ' Rules come back keyed by SecurityIdentifier, and each one is turned into an account
            ' name and type by TranslateAccountSid inside the loop.
            acRules = aclObjectSecurity.GetAccessRules(True, True, GetType(Security.Principal.SecurityIdentifier))
            ' The share name comes from the class-level strShareUNCPath, not from strObjectPath,
            ' so every folder under one share gets the same name; Path.GetFileName keeps only its
            ' last segment.
            strShareFolderName = GetShareFolderNameFromUNCPath(strShareUNCPath)
            strShareFolderName = Path.GetFileName(strShareFolderName)
            For Each subAcRule In acRules
                ' strAccountName and strObjectType are read after this call for the current rule's
                ' SID; strObjectType drives the type mapping and the status lookup below.
                TranslateAccountSid(subAcRule.IdentityReference, strServerName, strAccountName, strObjectType, "")
                ' Reset for every rule because it is read after InterpretAccessMaskBasicRights; otherwise a True left over
                ' from the previous rule would change how this rule's rights are formatted.
                blnNeedToCalculateAcessRights = False
                'Gets access type 
                granularAccess = InterpretAccessMaskBasicRights(subAcRule.FileSystemRights, blnNeedToCalculateAcessRights, strInheritType)

                'gets apply to 
                strApplyTo = GetApplyTo(subAcRule.InheritanceFlags, subAcRule.PropagationFlags, strObjectPath)
                ' Inherited rules can appear here because GetAccessRules was asked for inherited
                ' entries as well as explicit ones.
                If subAcRule.IsInherited Then
                    strInherited = YES
                Else
                    strInherited = NO
                End If

                'Get the access type values
                If subAcRule.AccessControlType = Security.AccessControl.AccessControlType.Allow Then
                    strAccessType = ALLOW_ONLY
                Else
                    strAccessType = DENY_ONLY
                End If


                ' Reset per rule; an object type other than Alias, Group, User or Well Known Sid
                ' leaves strUserType empty, so such a rule can never pass the disabled-user test.
                strUserType = String.Empty
                If strObjectType = "Alias" Or strObjectType = "Group" Then
                    strUserType = "Group"
                    enumObjectType = NTFSSecurityManagementSuiteCommon.mGlob.ObjectType.Group
                ElseIf strObjectType = "User" Then
                    strUserType = "User"
                    enumObjectType = NTFSSecurityManagementSuiteCommon.mGlob.ObjectType.User
                ElseIf strObjectType = "Well Known Sid" Then
                    strUserType = "Well Known Sid"
                End If
                ' Only user accounts get an account-status lookup; groups and well-known SIDs keep
                ' their plain type and are therefore never written.
                If strObjectType = "User" Then
                    If Not String.IsNullOrEmpty(strDomainController) Then
                        ' When strDomainController is given, the controller is looked up again for
                        ' every user rule and the result replaces AssignedDomainController; an
                        ' empty result is only logged and the rule is still processed.
                        AssignedDomainController = GetDomainController(strDomainController, objDeAdvancedSearcher, objSearchResult, blnIsAutoRidRange,
                        objServerEntries, blnIsAuditorDomainAccount, subRoot, subSourceDomainName)

                        If AssignedDomainController = String.Empty Then
                            WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "VulnerabilitiesACEListForDisableAccount")
                        End If
                    End If
                    ' With no controller, either because strDomainController is empty and no
                    ' earlier value is held in AssignedDomainController or because the lookup
                    ' failed, strUserType stays "User" and the rule is dropped.
                    If Not String.IsNullOrEmpty(AssignedDomainController) Then
                        ' Only a non-empty strDisableADPath leads to a status lookup; otherwise
                        ' strUserType stays plain "User".
                        GetUserADsPath(strAccountName, strDisableADPath)
                        If Not String.IsNullOrEmpty(strDisableADPath) Then
                            ' When mblnHasRights is set, the status check gets empty strings instead of
                            ' mstrDomainUserName and mstrDomainPassword.
                            If mblnHasRights Then
                                objAccountStatus = New AccountObjectStatus(strDisableADPath, String.Empty, String.Empty, False, Nothing, Nothing)
                            Else
                                objAccountStatus = New AccountObjectStatus(strDisableADPath, mstrDomainUserName, mstrDomainPassword, False, Nothing, Nothing)
                            End If
                            Dim aI As Integer = 0
                            ' The status text is wrapped with the object type: a status of
                            ' "Disabled" gives "User (Disabled)", which passes the test below,
                            ' while "Locked" gives "User (Locked)" and an empty status gives "User
                            ' (Active)", and both are dropped.
                            strUserType = objAccountStatus.GetAccountStatus(False, aI)
                            If Not String.IsNullOrEmpty(strUserType) Then
                                strUserType = strObjectType & " (" & strUserType & ")"
                            Else
                                strUserType = strObjectType & " (Active)"
                            End If
                        End If
                    End If
                End If

                ' An unresolved account replaces the type with the account name itself, so the
                ' disabled-user test below compares that name instead of any status.
                If String.Equals(strAccountName, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then
                    strUserType = strAccountName
                End If
                ' A new builder is made for each rule, so rights text never accumulates across
                ' rules.
                Dim strAccessTypes As StringBuilder = New System.Text.StringBuilder

                ' When no calculation is needed the rights text is one line, e.g. a granularAccess
                ' of "Full Control" becomes "Full Control " followed by CRLF.
                If blnNeedToCalculateAcessRights = False Then
                    If Not String.IsNullOrEmpty(strAccessTypes.ToString()) Then
                        strAccessTypes.Append(granularAccess).Append(" ").Append(vbCrLf)
                    Else
                        strAccessTypes.Append(granularAccess).Append(" ").Append(vbCrLf)
                    End If
                Else
                    ' Otherwise strInheritType, the third argument given to
                    ' InterpretAccessMaskBasicRights, holds several rights joined by "#":
                    ' "Read#Write#" splits into Read, Write and an empty piece, giving "Read "
                    ' CRLF "Write " CRLF with the empty piece skipped.
                    Dim strAccessRights() As String = Split(strInheritType, "#")
                    For Each strAccessrights1 As String In strAccessRights
                        If Not String.IsNullOrEmpty(strAccessrights1) Then
                            If Not String.IsNullOrEmpty(strAccessTypes.ToString()) Then
                                strAccessTypes.Append(strAccessrights1).Append(" ").Append(vbCrLf)
                            Else
                                strAccessTypes.Append(strAccessrights1).Append(" ").Append(vbCrLf)
                            End If
                        End If
                    Next
                End If
                ' This is the only place a row is written; strUserGroups, bld,
                ' strDomainControllerName, strGroupAccountInfo and strMemberOf are never filled in
                ' this method, so those columns are empty.
                If String.Equals(strUserType, "User (Disabled)", StringComparison.InvariantCultureIgnoreCase) Then
                    StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, AssignedServerName, strShareFolderName, strObjectLocation, strObjectPath,
            strAccountName, strAccessTypes.ToString, strInherited, strApplyTo, strUserType, strAccessType, strUserGroups, bld.ToString, strDomainControllerName.ToString,
            strGroupAccountInfo.ToString, strMemberOf.ToString, strFileSystemType, False, "")

                End If
                'Clear the object permission obj
                mlstExpandedMembers.Clear()
                ' Per-rule report fields are cleared so the next rule starts from empty values.
                strDomainControllerName = String.Empty
                strGroupAccountInfo = String.Empty
                strMemberOf = String.Empty
            Next


        Catch ex As Exception
            ' Err is populated from the caught exception; logging is the only handling, so the
            ' method returns normally to its caller.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "VulnerabilitiesACEListForDisableAccount")
        Finally
            ' Finally only drops references, and it runs after a normal end, after an exception
            ' and after the early Return on cancel.
            aclObjectSecurity = Nothing
            acRules = Nothing
            strObjectType = Nothing
            strAccountName = Nothing
            strServerName = Nothing
            strInheritType = Nothing
            granularAccess = Nothing
            strParentObjectPath = Nothing
            strDomainControllerName = Nothing
            strGroupAccountInfo = Nothing
            strMemberOf = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Entry point for the destructive-access report: element intCnt of each array describes the
    ''' same share, and strTableName1 and strTableName2 become the main and permission table names
    ''' for the whole run.
    ''' </summary>
    Public Sub VulnerabilitiesSharesForDestructiveAccess(ByVal varShareFoldersList() As Object, ByVal varEnumShareFolderslevel() As Object,
            ByVal varSubFolderlevelList() As Object, ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean,
          ByVal varShareDomainList() As Object, ByVal varEnumIncludeUptoList() As Object, ByVal varEnumIncludeOnlyonList() As Object, ByVal varEnumIncludeAfterList() As Object,
          ByVal varEnumIncludeLeafList() As Object)

        Dim strSerMName As String = String.Empty
        Dim intCnt As Integer
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow

            ' mstrPermissionTable names the table that StoreACEDetailsForSecurityVulnerabilities writes to in both the disabled-account and
            ' destructive-access passes.
            mstrVulnerabilityMainTable = strTableName1
            mstrPermissionTable = strTableName2

            ' DatabaseName is set to the same fixed value on every run of this report, whatever
            ' table names are passed in.
            DatabaseName = "NTFSSASV.ark"

            ' Indices run from 0 to one below the upper bound of varShareFoldersList, and the same
            ' index selects that share's settings from every other array, so those arrays must be
            ' at least as long.
            For intCnt = 0 To varShareFoldersList.GetUpperBound(0) - 1
                ' The stop flag is checked before each share; once a folder-level cancel check has
                ' set it, Exit Sub skips all remaining shares.
                If mblnStopRequested = False Then
                    strSerMName = GetServerNameFromUNCPath(varShareFoldersList(intCnt))
                    strShareUNCPath = CStr(varShareFoldersList(intCnt))
                    ' The exceptional-permissions dictionary is reloaded for ReportId on each
                    ' share, replacing the class-level value before the share is scanned.
                    mdictExceptionalPermissions = GetExceptionalPermissions4DenyAccess(ReportId)
                    ' These per-share depth settings are class fields read by
                    ' GetVulnerabilitiesSubFolderForDestructiveAccess and its level helpers, so
                    ' they must be set before the call below.
                    IncludeUpto = varEnumIncludeUptoList(intCnt)
                    IncludeAfter = varEnumIncludeAfterList(intCnt)
                    IncludeLeaf = varEnumIncludeLeafList(intCnt)
                    IncludeOnlyon = varEnumIncludeOnlyonList(intCnt)
                    Subfolderlevel = varSubFolderlevelList(intCnt)
                    ' The share's level entry is passed a second time as lngSubFolderError, where
                    ' zero versus non-zero chooses a full walk or level-based selection.
                    GetVulnerabilitiesSubFolderForDestructiveAccess(strSerMName, varShareFoldersList(intCnt), varEnumShareFolderslevel(intCnt), varSubFolderlevelList(intCnt), blnHideIdenticalPermissons, varShareDomainList(intCnt))
                Else
                    Exit Sub
                End If

            Next intCnt
        Catch ex As Exception
            ' The Catch sits outside the loop, so an exception from any share ends the run and
            ' later shares are not processed.
            Call WriteToLog(Err.Number, ex.Message, "Built-in Reports", "VulnerabilitiesSharesForDestructiveAccess")
        End Try
    End Sub

    ''' <summary>
    ''' Scans one share by reporting the root folder first and then each subfolder chosen by the
    ''' traversal settings, calling GetVulnerabilitiesACEListForDestructiveAccess once per folder.
    ''' </summary>
    Private Sub GetVulnerabilitiesSubFolderForDestructiveAccess(ByVal strServerName As String, ByVal strObjectPath As String,
              ByVal blnEnumLocalSharedFolderslevel As Boolean, ByVal lngSubFolderError As Long, ByVal blnHideIdenticalPermissons As Boolean, ByVal strDomainName As String)
        Dim blnIsAuditorDomainAccount As Boolean = False
        Dim blnIsAutoRidRange As Boolean
        Dim blnTargetDomainSearched As Boolean = False
        Dim objSearchResult As mVariables.ConMGRConnectionStatusEnum = Nothing
        Dim objServerEntries As Object = Nothing
        Dim subRoot As Object = Nothing
        Dim strSubFolders As List(Of String) = New List(Of String)
        Dim ssFolder As String
        Dim objDeAdvancedSearcher As Object = Nothing
        Dim subSourceDomainName As Object = Nothing
        Try
            ' mstrRootFolder is the share root for this call. Every ShowDetailedProgressTrack call receives it, and every subfolder
            ' is compared against it.
            mstrRootFolder = strObjectPath

            ' blnTargetDomainSearched becomes True only when the previous share's domain, kept in
            ' AssignedDomainName, equals this one ignoring case; the controller lookup below is
            ' then skipped and the earlier AssignedDomainController is reused.
            If Not String.IsNullOrEmpty(AssignedDomainName) AndAlso String.Equals(strDomainName, AssignedDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                'This will avoid the searching from the same domain 
                blnTargetDomainSearched = True
            End If
            ' Stored after the comparison so the next share is compared against this one.
            AssignedDomainName = strDomainName

            ' The domain credentials are cleared for every share, so any account-status check made
            ' after this reads empty values from them.
            mstrDomainUserName = String.Empty
            mstrDomainPassword = String.Empty

            ' An empty domain name skips the lookup and leaves AssignedDomainController as it was.
            If Not String.IsNullOrEmpty(strDomainName) AndAlso blnTargetDomainSearched = False Then
                AssignedDomainController = GetDomainController(strDomainName, objDeAdvancedSearcher, objSearchResult, blnIsAutoRidRange, objServerEntries, blnIsAuditorDomainAccount,
                                                                subRoot, subSourceDomainName)

                If AssignedDomainController = String.Empty Then
                    WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "GetVulnerabilitiesSubFolderForDestructiveAccess")
                End If
            End If

            ' The root folder is always reported first, before any subfolder is chosen.
            ShowDetailedProgressTrack(mstrRootFolder, mstrRootFolder, "", False, False)
            GetVulnerabilitiesACEListForDestructiveAccess(strServerName, mstrRootFolder, blnHideIdenticalPermissons, strDomainName)
            ' IncludeFile selects the traversal helper that also collects files; apart from that
            ' call the two branches match.
            If IncludeFile Then
                ' A full walk runs when enumeration is on, the level value is zero and leaf-only
                ' is off. Example: enumeration off, level 0 and IncludeLeaf False match neither
                ' branch, so only the root is reported.
                If blnEnumLocalSharedFolderslevel And lngSubFolderError = 0 And Not IncludeLeaf Then
                    TraverseDirectoryWithFileForVulnerabilities(blnEnumLocalSharedFolderslevel, mstrRootFolder, strSubFolders)
                    ' Each folder re-checks CancelTextBox, so a cancel stops the share mid-walk
                    ' and Return leaves the remaining folders unvisited.
                    For Each ssFolder In strSubFolders
                        If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then
                            mblnStopRequested = True
                            Return
                        End If
                        ShowDetailedProgressTrack(mstrRootFolder, ssFolder, "", False, False)

                        ' A folder equal to the root by exact, case-sensitive comparison is
                        ' skipped because the root was already reported above.
                        If Not String.Equals(ssFolder, mstrRootFolder) Then
                            GetVulnerabilitiesACEListForDestructiveAccess(strServerName, ssFolder, blnHideIdenticalPermissons, strDomainName)
                        End If
                    Next
                ElseIf (lngSubFolderError <> 0) Or IncludeLeaf Then
                    If IncludeUpto Then
                        ProcessSVFoldersUptoNLevels(strObjectPath, 0, strSubFolders)
                    ElseIf IncludeOnlyon Then
                        ProcessSVFoldersOnlyNLevels(strObjectPath, 0, strSubFolders)
                    ElseIf IncludeAfter Then
                        ProcessSVFolderAfterNLevles(strObjectPath, 0, strSubFolders)
                    ElseIf IncludeLeaf Then
                        ProcessSVFolderLeafNLevels(strObjectPath, strSubFolders)
                    End If
                    For Each ssFolder In strSubFolders
                        If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then
                            mblnStopRequested = True
                            Return
                        End If
                        ShowDetailedProgressTrack(mstrRootFolder, ssFolder, "", False, False)
                        If Not String.Equals(ssFolder, mstrRootFolder) Then
                            GetVulnerabilitiesACEListForDestructiveAccess(strServerName, ssFolder, blnHideIdenticalPermissons, strDomainName)
                        End If
                    Next
                End If
            Else
                ' Same decision as in the IncludeFile branch, but
                ' TraverseDirectoryForVulnerabilities does the full walk.
                If blnEnumLocalSharedFolderslevel And lngSubFolderError = 0 And Not IncludeLeaf Then
                    TraverseDirectoryForVulnerabilities(blnEnumLocalSharedFolderslevel, mstrRootFolder, strSubFolders)
                    For Each ssFolder In strSubFolders
                        If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then
                            mblnStopRequested = True
                            Return
                        End If
                        ShowDetailedProgressTrack(mstrRootFolder, ssFolder, "", False, False)
                        If Not String.Equals(ssFolder, mstrRootFolder) Then
                            GetVulnerabilitiesACEListForDestructiveAccess(strServerName, ssFolder, blnHideIdenticalPermissons, strDomainName)
                        End If
                    Next
                ElseIf (lngSubFolderError <> 0) Or IncludeLeaf Then
                    If IncludeUpto Then
                        ProcessSVFoldersUptoNLevels(strObjectPath, 0, strSubFolders)
                    ElseIf IncludeOnlyon Then
                        ProcessSVFoldersOnlyNLevels(strObjectPath, 0, strSubFolders)
                    ElseIf IncludeAfter Then
                        ProcessSVFolderAfterNLevles(strObjectPath, 0, strSubFolders)
                    ElseIf IncludeLeaf Then
                        ProcessSVFolderLeafNLevels(strObjectPath, strSubFolders)
                    End If
                    For Each ssFolder In strSubFolders
                        If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then
                            mblnStopRequested = True
                            Return
                        End If
                        ShowDetailedProgressTrack(mstrRootFolder, ssFolder, "", False, False)
                        If Not String.Equals(ssFolder, mstrRootFolder) Then
                            GetVulnerabilitiesACEListForDestructiveAccess(strServerName, ssFolder, blnHideIdenticalPermissons, strDomainName)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            ' An access-denied error is logged with fixed text instead of its description.
            If TypeOf ex Is UnauthorizedAccessException Then
                WriteToLog(Err.Number, "Acess is denied", "Built-in Reports", "GetVulnerabilitiesSubFolderForDestructiveAccess")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetVulnerabilitiesSubFolderForDestructiveAccess")
            End If
            ' Per-folder errors are caught inside GetVulnerabilitiesACEListForDestructiveAccess,
            ' so an exception here comes from the domain lookup or traversal and abandons the rest
            ' of this share, while the share loop goes on to the next one.
            Exit Sub
        Finally

        End Try
    End Sub


    ''' <summary>
    ''' Reports one folder by storing its folder row and, when that succeeds, passing the folder on
    ''' to GetVulnerabilitiesForDestructiveAccess; on failure it can record error rows instead.
    ''' </summary>
    Private Sub GetVulnerabilitiesACEListForDestructiveAccess(ByVal strServerName As String, ByVal strFolderpath As String, ByVal blnHideIdenticalPermissons As Boolean, ByVal strDomainName As String)
        Dim acRules As Security.AccessControl.AuthorizationRuleCollection = Nothing
        Dim aclObjectSecurity As Security.AccessControl.DirectorySecurity = Nothing
        Dim strUserType As String = String.Empty
        Dim strApplyTo As String = String.Empty
        Dim strFolderacRules As String = String.Empty
        Dim strUserGroups As String = String.Empty
        Dim strFileSystemType As String = String.Empty
        Dim strSharefoldername As String = String.Empty
        Dim strShareName As String = String.Empty
        Dim strUserWithDomain As String = String.Empty
        Dim strObjectType As String = String.Empty
        Dim strGroupAccountInfo As String = String.Empty
        Dim ErrorInformation As String = String.Empty
        Try
            ' strShareName is the last segment of the current share taken from strShareUNCPath, so
            ' it is the same for every folder of that share.
            strShareName = GetShareFolderNameFromUNCPath(strShareUNCPath)
            strShareName = Path.GetFileName(strShareName)
            GetFolderPermissionText(strFolderpath, strFileSystemType)
            ' For the share root strSharefoldername is the share path, and for a subfolder it is
            ' the parent directory prefixed with "\\"; in both cases strUserWithDomain ends up as
            ' the folder's own last segment.
            If String.Equals(strShareUNCPath, strFolderpath) Then
                strSharefoldername = strShareUNCPath
                strUserWithDomain = GetShareFolderNameFromUNCPath(strFolderpath)
                strUserWithDomain = Path.GetFileName(strUserWithDomain)
            Else
                strSharefoldername = GetShareFolderNameFromUNCPath(strFolderpath)
                strSharefoldername = Path.GetDirectoryName(strSharefoldername)
                strSharefoldername = "\\" & strSharefoldername
                strUserWithDomain = GetShareFolderNameFromUNCPath(strFolderpath)
                strUserWithDomain = Path.GetFileName(strUserWithDomain)
            End If
            ' If listing the subdirectories throws, control goes to the Catch below, which records
            ' the folder as error rows when IncludeErrorDetails is on.
            If IncludeErrorDetails AndAlso Not File.Exists(strFolderpath) Then
                Dim str() As String = Directory.GetDirectories(strFolderpath)
            End If

            aclObjectSecurity = Directory.GetAccessControl(strFolderpath)
            ' With ExcludeInheritance on, inherited entries are left out and only explicit rules
            ' are returned.
            If ExcludeInheritance Then
                acRules = aclObjectSecurity.GetAccessRules(True, False, GetType(Security.Principal.SecurityIdentifier))
            Else
                acRules = aclObjectSecurity.GetAccessRules(True, True, GetType(Security.Principal.SecurityIdentifier))
            End If
            ' strFolderacRules is passed here and is then stored in the folder row and handed on
            ' for rule analysis.
            GetFolderOwner(aclObjectSecurity, strServerName, strFolderacRules)
            ' In non-interactive runs each folder path is written to the validator stream and the
            ' status file before its rows are stored.
            If IsInteractive = "N" Then
                ValidatorInfo.OpenStream.WriteLine(strFolderpath)
                WriteToStatusFile(ValidatorInfo, strFolderpath)
            End If

            'Fills the database
            If StoreFolderProperties(MainTable, strServerName, strShareName, strUserWithDomain, strFolderpath, strFolderacRules, "", "", False) Then

                ' Rule-level analysis runs only when the folder row was stored successfully.
                GetVulnerabilitiesForDestructiveAccess(strShareName, strUserWithDomain, strFolderpath, strServerName, strFolderacRules, strDomainName)
            End If

        Catch ex As Exception
            ' Err carries the exception's number and description; without a description no error
            ' rows are written, even when IncludeErrorDetails is on.
            ErrorInformation = String.Empty
            If Err.Number <> 0 Then
                ErrorInformation = Err.Description
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderObjectPermissionsForDestructiveAccess")
            End If
            If IncludeErrorDetails Then
                If Not String.IsNullOrEmpty(ErrorInformation) Then
                    ' For a SQL Server back end the long-path message is replaced by its first
                    ' sentence, names of 200 characters or more are cut to 200 and the path to
                    ' 170. Example: a 250-character path keeps its first 170 characters before "
                    ' <message> " is appended.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        If ErrorInformation = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then
                            ErrorInformation = "The specified path, file name, or both are too long."
                        End If

                        If strShareName.Length >= 200 Then
                            strShareName = strShareName.Substring(0, 200)
                        End If
                        If strUserWithDomain.Length >= 200 Then
                            strUserWithDomain = strUserWithDomain.Substring(0, 200)
                        End If
                        If strFolderpath.Length >= 170 Then
                            strFolderpath = strFolderpath.Substring(0, 170)
                        End If
                    End If
                    ' Error rows carry the message in angle brackets after the share name, folder
                    ' name and path, and the last argument is True here, unlike the normal call
                    ' above.
                    StoreFolderProperties(MainTable, strServerName, strShareName & " <" & ErrorInformation & "> ", strUserWithDomain & " <" & ErrorInformation & "> ", strFolderpath & " <" & ErrorInformation & "> ", strFolderacRules, "", strGroupAccountInfo, True)
                    ' The remaining rule fields are empty because this method never assigns
                    ' strUserType, strUserGroups, strApplyTo, strObjectType or
                    ' strGroupAccountInfo.
                    StoreACEDetailsForSecurityVulnerabilities(mstrPermissionTable, strServerName, strShareName & " <" & ErrorInformation & "> ", strUserWithDomain & " <" & ErrorInformation & "> ", strFolderpath & " <" & ErrorInformation & "> ", strGroupAccountInfo, strUserType, strUserGroups, strApplyTo, strObjectType,
                         "", "", "", "", "", "", strFileSystemType, True, "")
                End If
            End If

        Finally
            aclObjectSecurity = Nothing
            acRules = Nothing
            strSharefoldername = Nothing
            strUserWithDomain = Nothing
            strUserType = Nothing
            strApplyTo = Nothing
            strUserGroups = Nothing
            strGroupAccountInfo = Nothing
        End Try
    End Sub
#End Region
End Class
