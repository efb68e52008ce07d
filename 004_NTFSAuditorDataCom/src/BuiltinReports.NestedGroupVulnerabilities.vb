' Builds the nested-group rows of a folder permissions report.
' GetFolderObjectForNestedGroupMembers stores a folder's owner and properties and, only if that
' store succeeds, hands the folder to GetFolderNestedGroupParseAndInsertIntoDB, which turns each
' access rule into rights, apply-to, inherited and allow/deny text. Group rules go to
' GetMemberShipInformationForNestedGroupsInVulnerabilities, which picks the domain-controller or
' the local expansion. The local expansion reads members with NetLocalGroupGetMembers, writes a
' permission row for each user or domain member, and recurses into subgroups. Fields such as
' strShareUNCPath, ExcludeInheritance, IncludeErrorDetails and AssignedServerName are shared, and
' non-empty CancelTextBox text stops the run.
Imports System.Windows.Forms
Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class BuiltinReports

#Region "Fields"

#End Region

#Region "Constants"

#End Region

#Region "Class Members"

#End Region

#Region "Common Methods"

    ''' <summary>
    ''' Reads one folder's security descriptor, derives the share and folder names used as report
    ''' columns, and stores the folder row with its owner. It then starts the per-rule pass for that
    ''' folder. Any exception is logged. With IncludeErrorDetails set and a non-empty error text,
    ''' the folder row and a permission row are written instead, each carrying the message in angle
    ''' brackets, so the failed folder still appears in the report.
    ''' </summary>
    Private Sub GetFolderObjectForNestedGroupMembers(ByVal FileName As String, ByVal FolderName As String, ByVal Recurse As Boolean, ByVal StrDomainName As String)

        Dim rwls As System.Security.AccessControl.DirectorySecurity = Nothing

        Dim accessRules As System.Security.AccessControl.AuthorizationRuleCollection = Nothing

        Dim InheritedFrom As String = String.Empty
        Dim ShareFolderName As String = String.Empty
        Dim ErString As String = String.Empty

        Dim TraversingOrder As String
        Dim rwstring As String = String.Empty
        Dim InheritedFromPath As String = String.Empty
        Dim InheritedFromName As String = String.Empty
        Dim inhstring As String = String.Empty
        TraversingOrder = String.Empty
        Dim invString As String = String.Empty

        Dim FolderPath As String = String.Empty

        Try

            ' The share folder name is the last path segment of the share root in strShareUNCPath.
            ShareFolderName = GetShareFolderNameFromUNCPath(strShareUNCPath)
            ShareFolderName = Path.GetFileName(ShareFolderName)

            GetLocationPath(FolderName, FolderPath)

            ' At the share root the folder is treated as inheriting from the share path itself.
            ' Below the root, the parent is rebuilt as a UNC path by putting "\\" before the
            ' directory part of the name. In both cases ErString ends up as the folder's own last
            ' name segment.
            If String.Equals(strShareUNCPath, FolderName) Then

                InheritedFrom = strShareUNCPath
                ErString = GetShareFolderNameFromUNCPath(FolderName)
                ErString = Path.GetFileName(ErString)

            Else

                InheritedFrom = GetShareFolderNameFromUNCPath(FolderName)
                InheritedFrom = Path.GetDirectoryName(InheritedFrom)
                InheritedFrom = "\\" & InheritedFrom
                ErString = GetShareFolderNameFromUNCPath(FolderName)
                ErString = Path.GetFileName(ErString)

            End If


            ' When this listing throws, for example on an unreadable or too-long path, control
            ' goes to the Catch below, where error rows are written because IncludeErrorDetails is
            ' set.
            If IncludeErrorDetails = True Then

                Dim directories As String() = Directory.GetDirectories(FolderName)

            End If

            ' Directory.GetAccessControl also throws for a missing or unreadable folder, and that
            ' exception takes the same Catch path.
            rwls = Directory.GetAccessControl(FolderName)

            If ExcludeInheritance = True Then
                accessRules = rwls.GetAccessRules(True, False, GetType(SecurityIdentifier))
            Else
                accessRules = rwls.GetAccessRules(True, True, GetType(SecurityIdentifier))
            End If

            ' invString, as GetOwnerName leaves it, is stored in the folder row and is also passed
            ' to the rule pass as its InheritedFrom argument.
            GetOwnerName(rwls, FileName, invString)

            ' Rule rows are produced only when the folder row is stored, so a False result skips
            ' the whole rule pass for this folder. The arguments map ShareFolderName, ErString and
            ' FolderName onto the callee's ShareName, ShareFolderName and ShareFolderPath.
            If StoreFolderProperties(MainTable, FileName, ShareFolderName, ErString, FolderName, invString, "", "", False) Then
                GetFolderNestedGroupParseAndInsertIntoDB(ShareFolderName, ErString, FolderName, FileName, invString, StrDomainName)

            End If

        Catch ex As Exception
            Dim exMessage As String = String.Empty

            ' exMessage is set only in this first branch, and in a Catch block Err reflects the
            ' caught exception. Error rows below are therefore written only for a non-zero
            ' Err.Number.
            If Err.Number <> 0 Then

                exMessage = Err.Description

                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderObjectForNestedGroupMembers")

            ElseIf Err.Number = 5 Then

                WriteToLog(Err.Number, "Access is denied", "Built-in Reports", "GetFolderObjectForNestedGroupMembers")

            Else

                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderObjectForNestedGroupMembers")

            End If

            If IncludeErrorDetails = True AndAlso Not String.IsNullOrEmpty(exMessage) Then

                ' For an Access backend the stored text is kept short. The standard long-path
                ' message is cut to its first sentence, and the three names are cut to 200, 200
                ' and 170 characters before the message is added. A 250-character ShareFolderName
                ' keeps its first 200 characters, followed by " <message> ". FolderName is ByVal,
                ' so the caller's value is untouched.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                    If exMessage = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then

                        exMessage = "The specified path, file name, or both are too long."

                    End If

                    If ShareFolderName.Length >= 200 Then

                        ShareFolderName = ShareFolderName.Substring(0, 200)

                    End If

                    If ErString.Length >= 200 Then
                        ErString = ErString.Substring(0, 200)
                    End If

                    If FolderName.Length >= 170 Then
                        FolderName = FolderName.Substring(0, 170)
                    End If

                End If

                ' The error folder row passes True as its last argument, where the normal store
                ' above passes False, and rwstring is still empty at this point.
                StoreFolderProperties(MainTable, FileName, ShareFolderName & " <" & exMessage & "> ", ErString & " <" & exMessage & "> ", FolderName & " <" & exMessage & "> ", invString, "", rwstring, True)


                ' The member and permission columns of this row are filled from locals that are
                ' still empty. Only the three name columns tagged with the message carry content.
                StoreBasicFolderSecurityNestedGroups(mstrPermissionTable, FileName, ShareFolderName & " <" & exMessage & "> ", ErString & " <" & exMessage & "> ", FolderName & " <" & exMessage & "> ", rwstring, inhstring, InheritedFromPath, InheritedFromName, TraversingOrder, "", "", "", True)

            End If

        Finally

            rwls = Nothing
            accessRules = Nothing
            InheritedFrom = Nothing
            ErString = Nothing
            inhstring = Nothing
            InheritedFromName = Nothing
            InheritedFromPath = Nothing
            rwstring = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Reads the access rules of ShareFolderPath again and handles them one rule at a time. For
    ''' each rule it resolves the SID to an account name and type on the folder's server, builds the
    ''' rights, apply-to, inherited and allow/deny text, and classifies the account. Group rules are
    ''' expanded, and each member row receives that rule's text. For user rules the account status
    ''' is looked up through the domain. An exception ends the loop and is logged under the name
    ''' VulnerabilitiesACEListForNestedGroupMembers.
    ''' </summary>
    Private Sub GetFolderNestedGroupParseAndInsertIntoDB(ByRef ShareName As String, ByRef ShareFolderName As String, ByRef ShareFolderPath As String, ByRef FileName As String, ByRef InheritedFrom As String, ByVal StrDomainName As String)

        Dim iinherited As Boolean = False
        Dim hhinherited As Boolean
        Dim iiinherited As Boolean = False
        Dim hInherited As Boolean = False

        Dim aaccessmask, ainherited, arights, aapplyto, arulevalue, aGrpType, aaccounttype As String

        Dim ThreadedGroups As New List(Of String)

        Dim accountstatus As NTFSSecurityManagementSuiteCommon.AccountObjectStatus = Nothing

        Dim rules As AuthorizationRuleCollection = Nothing

        Dim Ace As FileSystemAccessRule

        Dim getAce As Object
        Dim DSAceResults As Object = Nothing
        Dim HasThreadObject As Object = Nothing
        Dim InheritValue As Object = Nothing

        Dim Shrdfol As System.Security.AccessControl.DirectorySecurity = Nothing

        Dim ObjectTypeOfReports As mGlob.ObjectType

        Dim ArrAllString() As String

        Dim InhstrnglistFolder As New StringBuilder

        Dim ObjName As String = String.Empty
        Dim Accnt As String = String.Empty
        Dim InvStr As String = String.Empty
        Dim ThreadedString As String = String.Empty
        Dim acctname As String = String.Empty
        Dim CArrAllString As String = String.Empty
        Dim HInheritedFromPath As String = String.Empty
        Dim HInheritedFromName As String = String.Empty
        Dim ServerName As String = String.Empty
        Dim RootShareFolderName As String = String.Empty

        aaccessmask = String.Empty
        arights = String.Empty
        aapplyto = String.Empty
        arulevalue = String.Empty
        ainherited = String.Empty
        aGrpType = String.Empty


        Try

            ' AssignedServerName is a shared field that is passed on as the server for group
            ' expansion. It must be set before the rule loop starts.
            ServerName = GetServerNameFromUNCPath(ShareFolderPath)
            AssignedServerName = ServerName

            mstrCurrentFolder = ShareFolderPath


            Shrdfol = Directory.GetAccessControl(ShareFolderPath)
            ' Explicit rules are always requested, and ExcludeInheritance drops the inherited
            ' ones. Asking for SecurityIdentifier gives every rule a SID, which the loop then
            ' translates into a name.
            If ExcludeInheritance = True Then
                rules = Shrdfol.GetAccessRules(True, False, GetType(SecurityIdentifier))
            Else
                rules = Shrdfol.GetAccessRules(True, True, GetType(SecurityIdentifier))
            End If

            ShowDetailedProgressTrack(mstrRootFolder, ShareFolderPath, "", False, False)

            RootShareFolderName = GetShareFolderNameFromUNCPath(strShareUNCPath)
            RootShareFolderName = Path.GetFileName(RootShareFolderName)

            For Each Ace In rules

                ' TranslateAccountSid resolves the rule's SID against ServerName. It leaves the
                ' account name in acctname and its type text in Accnt, and both drive the branch
                ' choices below.
                TranslateAccountSid(CType(Ace.IdentityReference, SecurityIdentifier), ServerName, acctname, Accnt, "")

                ' hInherited is reset for each rule, so the flag InterpretAccessMaskBasicRights
                ' set for the previous rule cannot decide this one.
                hInherited = False

                aaccessmask = InterpretAccessMaskBasicRights(Ace.FileSystemRights, hInherited, CArrAllString)

                ' When hInherited is False, the mask text is used as returned. Otherwise
                ' CArrAllString holds pieces separated by "#", and they are joined with no
                ' separator, so "A#B" becomes "AB".
                If hInherited = False Then

                    arulevalue = aaccessmask

                Else

                    ArrAllString = Split(CArrAllString, "#")

                    Dim sb As New StringBuilder
                    For Each value As String In ArrAllString
                        sb = sb.Append(value)
                    Next

                    arulevalue = sb.ToString

                End If

                aapplyto = GetApplyTo(Ace.InheritanceFlags, Ace.PropagationFlags, ShareFolderPath)

                If Ace.IsInherited = True Then

                    ainherited = YES

                Else

                    ainherited = NO

                End If

                If Ace.AccessControlType = Security.AccessControl.AccessControlType.Allow Then

                    arights = ALLOW_ONLY

                Else

                    arights = DENY_ONLY

                End If

                ' Alias and Group both count as groups. An unresolved account (UNKNOWN_ACCOUNT)
                ' counts as a user unless its type is Alias or Group. When Accnt matches none of
                ' the branches, aGrpType and ObjectTypeOfReports keep the values set for the
                ' previous rule.
                If Accnt = "Alias" Or Accnt = "Group" Then

                    aGrpType = "Group"

                    ObjectTypeOfReports = mGlob.ObjectType.Group

                ElseIf Accnt = "User" Or acctname = UNKNOWN_ACCOUNT Then

                    aGrpType = "User"

                    ObjectTypeOfReports = mGlob.ObjectType.User

                ElseIf Accnt = "Well Known Sid" Then

                    aGrpType = "Well Known Sid"

                    ObjectTypeOfReports = mGlob.ObjectType.WellKnownSid

                End If


                ' Checked once per rule. Non-empty text in CancelTextBox sets mblnStopRequested and leaves at once,
                ' so the remaining rules are skipped; Finally still runs.
                If CancelTextBox IsNot Nothing AndAlso Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then

                    mblnStopRequested = True

                    Exit Sub

                End If

                ' Unknown accounts are never expanded as groups. The two collections are reset for
                ' each group rule. The group name and this rule's permission, inherited, apply-to
                ' and allow/deny text are the values every member row written during the expansion
                ' receives.
                If ObjectTypeOfReports = mGlob.ObjectType.Group And (acctname <> UNKNOWN_ACCOUNT) Then

                    ThreadedGroups.Clear()
                    InhstrnglistFolder.Length = 0

                    ShowDetailedProgressTrack(mstrRootFolder, CStr(CInt(ObjectTypeOfReports)), String.Empty, True, False)

                    ThreadedGroups = GetMemberShipInformationForNestedGroupsInVulnerabilities(ObjectTypeOfReports, acctname, AssignedServerName, ShareName, ShareFolderName, ShareFolderPath, arulevalue, ainherited, aapplyto, arights, StrDomainName, False)

                ElseIf ObjectTypeOfReports = mGlob.ObjectType.User Then

                    ' A domain controller is looked up for every user rule whenever StrDomainName
                    ' is given. When StrDomainName is empty, no lookup runs and
                    ' AssignedDomainController keeps whatever value it already holds.
                    If Not String.IsNullOrEmpty(StrDomainName) Then

                        AssignedDomainController = GetDomainController(StrDomainName, getAce, Nothing, hhinherited, DSAceResults, iiinherited, HasThreadObject, InheritValue)

                        If AssignedDomainController = String.Empty Then

                            WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "VulnerabilitiesACEListForNestedGroupMembers")

                        End If

                    End If

                    ' The status lookup needs both a controller name and a non-empty directory
                    ' path from GetUserADsPath; without either, aaccounttype is not set here.
                    If Not String.IsNullOrEmpty(AssignedDomainController) Then

                        GetUserADsPath(acctname, ThreadedString)

                        If Not String.IsNullOrEmpty(ThreadedString) Then

                            ' With mblnHasRights set, the status object is built with empty strings
                            ' instead of mstrDomainUserName and mstrDomainPassword.
                            If mblnHasRights Then

                                accountstatus = New NTFSSecurityManagementSuiteCommon.AccountObjectStatus(ThreadedString, String.Empty, String.Empty, False)

                            Else

                                accountstatus = New NTFSSecurityManagementSuiteCommon.AccountObjectStatus(ThreadedString, mstrDomainUserName, mstrDomainPassword, False)

                            End If

                            ' The status text is added in parentheses after the type. Accnt "User"
                            ' with status "X" gives "User (X)", and an empty status gives "User
                            ' (Active)".
                            aaccounttype = accountstatus.GetAccountStatus(False, 0)

                            If Not String.IsNullOrEmpty(aaccounttype) Then

                                aaccounttype = Accnt & " (" & aaccounttype & ")"

                            Else

                                aaccounttype = Accnt & " (Active)"

                            End If

                        End If

                    End If

                    ' The comparison ignores case. An unknown account takes its own name as type
                    ' text, replacing any status result from above.
                    If String.Equals(acctname, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then

                        aaccounttype = acctname

                    End If

                ElseIf ObjectTypeOfReports = mGlob.ObjectType.WellKnownSid Then

                End If

            Next

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "VulnerabilitiesACEListForNestedGroupMembers")

        Finally

            Shrdfol = Nothing
            rules = Nothing
            Accnt = Nothing
            acctname = Nothing
            ServerName = Nothing
            CArrAllString = Nothing
            aaccessmask = Nothing
            ObjName = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Expands only group objects; for any other objType the method returns without doing any work.
    ''' Groups that IsLocalGroupForMembership reports as local go to the NetLocalGroupGetMembers
    ''' walk, and all others go to the domain-controller walk. The group name itself starts the
    ''' traversal path. lstGroupsForNestedGroups is a new list handed down through the whole
    ''' recursion. Exceptions are logged here and not rethrown.
    ''' </summary>
    Public Function GetMemberShipInformationForNestedGroupsInVulnerabilities(ByVal objType As mGlob.ObjectType, ByVal strObjectName As String, ByVal strServerName As String, ByVal ShareName As String, ByVal ShareFolderName As String, ByVal ShareFolderPath As String, ByVal Permissions As String, ByVal Inherited As String, ByVal ApplyTo As String, ByVal AccessType As String, ByVal StrDomainName As String, Optional ByVal fromGroup As Boolean = False) As List(Of String)

        Dim lstGroupsForNestedGroups As List(Of String)

        Dim groups As New List(Of String)

        Dim strGroupName As String = String.Empty

        lstGroupsForNestedGroups = New List(Of String)

        Try

            If objType = mGlob.ObjectType.Group Then

                strGroupName = strObjectName

                If IsLocalGroupForMembership(strObjectName) = False Then

                    GetMembershipForGroupFromDCForNestedGroupsInVulnerabilities(strObjectName, strServerName, ShareName, ShareFolderName, ShareFolderPath, Permissions, Inherited, ApplyTo, AccessType, strGroupName, lstGroupsForNestedGroups, StrDomainName, False)
                Else

                    GetLocalCustomGroupMemberhipForNestedGroupsInVulnerabilities(strServerName, strObjectName, ShareName, ShareFolderName, ShareFolderPath, Permissions, Inherited, ApplyTo, AccessType, strGroupName, lstGroupsForNestedGroups, StrDomainName)

                End If

            End If

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetMemberShipInformationForNestedGroupsInVulnerabilities")

        End Try

        Return groups

    End Function

    ''' <summary>
    ''' Lists the members of a local group on ServerName and writes one permission row for each user
    ''' or domain member, using the folder and rule text passed in. It recurses into each member
    ''' group, choosing domain or local expansion for every subgroup. TraversalOrder carries the
    ''' path of groups from the rule's group down to this one. Because the cancel check runs at the
    ''' top of every call, each further call returns at once after a stop request.
    ''' </summary>
    Public Overloads Sub GetLocalCustomGroupMemberhipForNestedGroupsInVulnerabilities(ByVal ServerName As String, ByVal GroupName As String, ByVal ShareName As String, ByVal ShareFolderName As String, ByVal ShareFolderPath As String, ByVal Permissions As String, ByVal Inherited As String, ByVal ApplyTo As String, ByVal AccessType As String, ByVal TraversalOrder As String, ByVal TraversalGroups As List(Of String), ByVal DomainName As String)

        Dim lpMemberInfo As IntPtr = IntPtr.Zero
        Dim totEntries As Integer
        Dim user As NTFSSecurityManagementSuiteCommon.AccountObjectStatus = Nothing
        Dim EntriesRead As Integer
        Dim ObjectType As String = String.Empty
        Dim UNCPath As String = String.Empty
        Dim sdsinfo As String = String.Empty
        Dim srvgroupname As String = String.Empty
        Dim EntryCount As Integer
        Dim slashStr() As String
        Dim LocalGrpInfo2 As NTFSSecurityManagementSuiteCommon.Utilities.LOCALGROUP_MEMBERS_INFO_2
        Dim PtrVal As Integer
        Dim l As Integer
        Dim MemberName As String
        Dim lpInfo As IntPtr
        Dim lgrInfo2 As NTFSSecurityManagementSuiteCommon.Utilities.LOCALGROUP_MEMBERS_INFO_2
        Dim BufferOffset As Integer
        Dim UserStatus1 As String
        Dim UserStatus As String
        Dim i As Integer
        Dim gName As String
        Dim lpBuffer As IntPtr
        Dim ResumeHandle As Integer
        Dim SubGroupOrder As String
        Dim MemberOrder As String

        Try


            If CancelTextBox IsNot Nothing AndAlso Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then

                mblnStopRequested = True

                Exit Sub

            End If

            GetLocationPath(ShareFolderPath, UNCPath)

            srvgroupname = GroupName
            ' Forward slashes are treated as separators. When a backslash is present, the second
            ' segment is used, so "SRV\Admins" gives "Admins" and "A\B\C" gives "B". A name with
            ' no backslash is used as it is.
            srvgroupname = srvgroupname.Replace("/", "\")

            slashStr = srvgroupname.Split("\"c)

            If srvgroupname.Contains("\") Then

                If slashStr IsNot Nothing Then

                    If (slashStr.Length = 1) Then

                        srvgroupname = slashStr(0)

                    Else

                        If slashStr.Length > 0 Then

                            srvgroupname = slashStr(1)

                        End If

                    End If

                End If

            End If

            ShowDetailedProgressTrack(mstrRootFolder, srvgroupname, String.Empty, True, False)

            ' Level 2 returns LOCALGROUP_MEMBERS_INFO_2 entries. A preferred maximum of -1 lets
            ' the API allocate room for every member, so the single call with ResumeHandle 0
            ' returns them all and is not repeated.
            Dim level As Integer = 2
            Dim max_size As Integer = -1


            ResumeHandle = 0
            ' The value stored in EntriesRead is the API's status code, not a count. Status 0 is
            ' read as success below, and status 5 takes the retry branch.
            EntriesRead = NTFSSecurityManagementSuiteCommon.Utilities.NetLocalGroupGetMembers(ServerName, srvgroupname, level, lpMemberInfo, max_size, totEntries, EntryCount, ResumeHandle)

            ' On status 5 the call is repeated only if CheckSessionStatus and
            ' IsRegistryAccessAllowed both pass for ServerName. The retry passes GroupName
            ' unsplit, so any domain prefix is kept.
            If EntriesRead = 5 Then

                If (CheckSessionStatus(ServerName, IsInteractive)) Then

                    If IsRegistryAccessAllowed(ServerName, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall") = True Then

                        PtrVal = 0

                        level = 2
                        max_size = -1

                        ResumeHandle = 0
                        EntriesRead = NTFSSecurityManagementSuiteCommon.Utilities.NetLocalGroupGetMembers(ServerName, GroupName, level, lpMemberInfo, max_size, totEntries, EntryCount, ResumeHandle)

                        If EntriesRead = 0 Then

                            ' Entries lie back to back in the buffer, and PtrVal grows by one
                            ' structure size per entry. Entry k is therefore read at lpMemberInfo
                            ' + k × Marshal.SizeOf(LOCALGROUP_MEMBERS_INFO_2). Using ToInt64 keeps
                            ' the address arithmetic correct in 64-bit processes.
                            For l = 0 To totEntries - 1

                                lpInfo = New IntPtr(lpMemberInfo.ToInt64 + PtrVal)
                                Dim oi As Object = Marshal.PtrToStructure(lpInfo, GetType(NTFSSecurityManagementSuiteCommon.Utilities.LOCALGROUP_MEMBERS_INFO_2))

                                LocalGrpInfo2 = CType(oi, NTFSSecurityManagementSuiteCommon.Utilities.LOCALGROUP_MEMBERS_INFO_2)

                                PtrVal += (Marshal.SizeOf(GetType(NTFSSecurityManagementSuiteCommon.Utilities.LOCALGROUP_MEMBERS_INFO_2)))

                                MemberName = Marshal.PtrToStringUni(LocalGrpInfo2.DomainAndName)

                                ' Members that are neither groups nor well-known groups become
                                ' rows. A well-known group matches neither this branch nor the
                                ' group branch, so it is skipped. In this retry branch user status
                                ' is not looked up, and SID types other than user or domain keep
                                ' the previous member's ObjectType.
                                If (LocalGrpInfo2.SidUsage <> NTFSSecurityManagementSuiteCommon.mGlob.SID_NAME_USAGE.SidTypeGroup) And (LocalGrpInfo2.SidUsage <> NTFSSecurityManagementSuiteCommon.mGlob.SID_NAME_USAGE.SidTypeWellKnownGroup) Then

                                    If LocalGrpInfo2.SidUsage = NTFSSecurityManagementSuiteCommon.mGlob.SID_NAME_USAGE.SidTypeUser Then

                                        ObjectType = "User"

                                    ElseIf LocalGrpInfo2.SidUsage = NTFSSecurityManagementSuiteCommon.mGlob.SID_NAME_USAGE.SidTypeDomain Then

                                        ObjectType = "WellKnownSid"

                                    End If

                                    ' Each member row records only its immediate group in
                                    ' MemberOrder, not the full traversal path.
                                    MemberOrder = GroupName

                                    StoreBasicFolderSecurityNestedGroups(mstrPermissionTable, ServerName, ShareName, ShareFolderName, ShareFolderPath, MemberName, Permissions, Inherited, ApplyTo, ObjectType, AccessType, "", MemberOrder, False)


                                ElseIf (LocalGrpInfo2.SidUsage = NTFSSecurityManagementSuiteCommon.mGlob.SID_NAME_USAGE.SidTypeGroup) And (LocalGrpInfo2.SidUsage <> NTFSSecurityManagementSuiteCommon.mGlob.SID_NAME_USAGE.SidTypeWellKnownGroup) Then

                                    If Not String.IsNullOrEmpty(TraversalOrder) Then

                                        ' Nested group paths are joined with " ->". "Admins" then
                                        ' "Ops" gives "Admins ->Ops". Each subgroup's path is
                                        ' built from this group's, without its earlier siblings.
                                        SubGroupOrder = TraversalOrder & " ->" & MemberName

                                    Else

                                        ' When TraversalOrder is empty, the member name alone
                                        ' starts the path, with no leading " ->".
                                        SubGroupOrder = TraversalOrder & MemberName

                                    End If

                                    ' A subgroup gets the same choice as at the top: the
                                    ' domain-controller walk for non-local groups, or this method
                                    ' again for local ones. Its rows keep the original rule's
                                    ' permission text.
                                    If Me.IsLocalGroupForMembership(MemberName) = False Then

                                        Call GetMembershipForGroupFromDCForNestedGroupsInVulnerabilities(MemberName, ServerName, ShareName, ShareFolderName, ShareFolderPath, Permissions, Inherited, ApplyTo, AccessType, SubGroupOrder, TraversalGroups, DomainName, False)

                                    Else

                                        GetLocalCustomGroupMemberhipForNestedGroupsInVulnerabilities(ServerName, MemberName, ShareName, ShareFolderName, ShareFolderPath, Permissions, Inherited, ApplyTo, AccessType, SubGroupOrder, TraversalGroups, DomainName)

                                    End If

                                End If

                            Next

                        End If

                        ' The buffer from the retry call is released after its members are
                        ' processed. The first call's buffer is not freed on this path.
                        NetApiBufferFree(lpMemberInfo)

                    End If

                End If

            Else

                ' On the normal path, status 0 walks the buffer in the same way as the retry, and
                ' any other status writes nothing. Here user members also receive an account
                ' status suffix.
                BufferOffset = 0
                UserStatus = String.Empty
                UserStatus1 = String.Empty

                If (EntriesRead = 0) Then

                    For i = 0 To totEntries - 1

                        lpBuffer = New IntPtr(lpMemberInfo.ToInt64 + BufferOffset)

                        Dim oi As Object = Marshal.PtrToStructure(lpBuffer, GetType(NTFSSecurityManagementSuiteCommon.Utilities.LOCALGROUP_MEMBERS_INFO_2))

                        lgrInfo2 = CType(oi, NTFSSecurityManagementSuiteCommon.Utilities.LOCALGROUP_MEMBERS_INFO_2)

                        BufferOffset += Marshal.SizeOf(GetType(NTFSSecurityManagementSuiteCommon.Utilities.LOCALGROUP_MEMBERS_INFO_2))

                        gName = Marshal.PtrToStringUni(lgrInfo2.DomainAndName)

                        If (lgrInfo2.SidUsage <> NTFSSecurityManagementSuiteCommon.mGlob.SID_NAME_USAGE.SidTypeGroup) And (lgrInfo2.SidUsage <> NTFSSecurityManagementSuiteCommon.mGlob.SID_NAME_USAGE.SidTypeWellKnownGroup) Then


                            If lgrInfo2.SidUsage = NTFSSecurityManagementSuiteCommon.mGlob.SID_NAME_USAGE.SidTypeUser Then

                                ObjectType = "User"

                                ' When GetUserADsPath leaves UserStatus empty, no status lookup is
                                ' made and the member is stored as plain "User".
                                GetUserADsPath(gName, UserStatus)

                                If Not String.IsNullOrEmpty(UserStatus) Then


                                    ' When mblnHasRights is set, the status object is created with
                                    ' empty credentials. Otherwise it uses mstrDomainUserName and
                                    ' mstrDomainPassword.
                                    If mblnHasRights Then

                                        user = New NTFSSecurityManagementSuiteCommon.AccountObjectStatus(UserStatus, String.Empty, String.Empty, False)

                                    Else

                                        user = New NTFSSecurityManagementSuiteCommon.AccountObjectStatus(UserStatus, mstrDomainUserName, mstrDomainPassword, False)

                                    End If

                                    ResumeHandle = 0
                                    UserStatus1 = user.GetAccountStatus(False, ResumeHandle)

                                    ' A user with status "X" is stored as "User (X)", and an empty
                                    ' status gives "User (Active)".
                                    If Not String.IsNullOrEmpty(UserStatus1) Then

                                        ObjectType = ObjectType + " (" + UserStatus1 + ")"

                                    Else

                                        ObjectType = ObjectType + " (Active)"

                                    End If

                                End If


                            ElseIf lgrInfo2.SidUsage = NTFSSecurityManagementSuiteCommon.mGlob.SID_NAME_USAGE.SidTypeDomain Then

                                ObjectType = "WellKnownSid"

                            End If

                            MemberOrder = GroupName

                            StoreBasicFolderSecurityNestedGroups(mstrPermissionTable, ServerName, ShareName, ShareFolderName, ShareFolderPath, gName, Permissions, Inherited, ApplyTo, ObjectType, AccessType, "", MemberOrder, False)

                        ElseIf (lgrInfo2.SidUsage = NTFSSecurityManagementSuiteCommon.mGlob.SID_NAME_USAGE.SidTypeGroup) And (lgrInfo2.SidUsage <> NTFSSecurityManagementSuiteCommon.mGlob.SID_NAME_USAGE.SidTypeWellKnownGroup) Then

                            If Not String.IsNullOrEmpty(TraversalOrder) Then

                                SubGroupOrder = TraversalOrder & " ->" & gName

                            Else

                                SubGroupOrder = TraversalOrder & gName

                            End If

                            If IsLocalGroupForMembership(gName) = False Then

                                GetMembershipForGroupFromDCForNestedGroupsInVulnerabilities(gName, ServerName, ShareName, ShareFolderName, ShareFolderPath, Permissions, Inherited, ApplyTo, AccessType, SubGroupOrder, TraversalGroups, DomainName, False)

                            Else

                                GetLocalCustomGroupMemberhipForNestedGroupsInVulnerabilities(ServerName, gName, ShareName, ShareFolderName, ShareFolderPath, Permissions, Inherited, ApplyTo, AccessType, SubGroupOrder, TraversalGroups, DomainName)

                            End If

                        End If

                    Next

                End If

                ' This runs after the walk for every status other than 5, including failure
                ' statuses that read nothing.
                NetApiBufferFree(lpMemberInfo)

            End If


        Catch ex As Exception

            ' Exceptions from a subgroup's expansion are handled in that call. An exception raised
            ' here stops only this group's remaining members.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetLocalCustomGroupMemberhipForNestedGroupsInVulnerabilities")

        End Try

    End Sub

#End Region

End Class
