' Supports the built-in folder-security reports in two ways: it turns per-SID permission strings
' into effective-permission text and writes it to SQL Server, and it answers group-membership
' questions for a server. Membership checks start at CheckLocalMemberShip, which reduces a
' qualified group name to its short form and routes it to the built-in or the custom-group lookup.
' Each lookup reads a native result buffer and retries once when the first call returns 5. Both
' SQL writers bind their values through AddQueryValue. Shared state lives in class fields:
' directory-bind credentials, the target table name and a pause flag set by the cancel event.
' Except for the cancel handler and AddQueryValue, each method catches its own exceptions, logs
' them with WriteToLog and returns whatever result it had reached.
Option Strict Off
Option Explicit On
Imports Microsoft.Win32
Imports System.IO
Imports System.IO.StringReader
Imports System.Security.AccessControl
Imports System.Data.SqlClient
Imports System.DirectoryServices
Imports System.IO.Directory
Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Permissions
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions

Imports NTFSSecurityManagementSuiteCommon
Imports System.Security
Imports AuditorUtilities

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Account and password for the directory bind in IsGroupMemberOfAdminstrator, used only when
    ''' m_UseDefaultCredentials is False.
    ''' </summary>
    Private m_UserName As String
    Private m_Password As String
    ''' <summary>
    ''' Set to True by cancelreport when the processing dialog raises its cancel event; nothing in
    ''' this file sets it back to False.
    ''' </summary>
    Private IsPause As Boolean
    ''' <summary>
    ''' Table name that StoreSpecificEffectivePermission_File passes as the first argument of
    ''' StoreFolderSecuritySQL.
    ''' </summary>
    Private strFolderSecurity As String
    ''' <summary>
    ''' When True, the Administrators entry is bound with the process's own security context instead
    ''' of m_UserName and m_Password.
    ''' </summary>
    Private m_UseDefaultCredentials As Boolean

    ''' <summary>
    ''' Produces one stored result per key of objUserhashtable, taking that SID's permission strings
    ''' from GroupCon; only the keys of objUserhashtable are read, never its values.
    ''' </summary>
    Private Sub StoreSpecificEffectivePermission_File(ByVal GroupCon As Dictionary(Of String, String), ByRef objUserhashtable As Dictionary(Of String, String), ByRef SharePath As String, ByRef FolderPath As String, ByRef finalfoldername As String)

        Dim Permissionsplitter As String()

        Dim AllowAce As String = String.Empty
        Dim AllowNonInherited As String
        Dim type As String
        Dim combinedNonInherited As String
        Dim sb As StringBuilder
        Dim denyAce As String = String.Empty
        type = String.Empty
        sb = New StringBuilder
        AllowNonInherited = String.Empty
        Dim denyNonInherited As String = String.Empty
        combinedNonInherited = String.Empty
        Dim val1 As StringBuilder
        Dim usersid As String = String.Empty
        val1 = New StringBuilder
        Dim groupname As String
        Dim sidFilePath As SecurityIdentifier

        Try

            ' The whole loop sits inside one Try, so an exception for one SID is logged and every
            ' later SID is skipped. One example is a key that is not a valid SID string, which
            ' makes the SecurityIdentifier constructor throw.
            For Each sidfile As String In objUserhashtable.Keys

                ' val1 and the per-SID strings are declared once outside the loop, so they are
                ' cleared here; without the Clear, each SID's text would start with the previous
                ' SID's permissions.
                val1.Clear()
                AllowAce = String.Empty
                denyAce = String.Empty
                type = String.Empty
                ' Keys are the SID string plus a suffix, for example "S-1-5-32-544$Allow".
                ' TryGetValue sets its output to Nothing when a key is absent, so the String.Empty
                ' set above does not survive a miss and RemoveDuplicatePermissions receives Nothing.
                ' The NI variables are not reset per SID, but they are always overwritten here, so
                ' nothing carries over from the previous SID.
                GroupCon.TryGetValue(sidfile & ALLOW, AllowAce)
                GroupCon.TryGetValue(sidfile & DENY, denyAce)
                GroupCon.TryGetValue(sidfile & "$AllowNI", AllowNonInherited)
                GroupCon.TryGetValue(sidfile & "$DenyNI", denyNonInherited)

                ' Each input is deduplicated before the effective computation, so repeated tokens
                ' never reach ComputeEffectivePermissions.
                AllowAce = RemoveDuplicatePermissions(AllowAce)
                denyAce = RemoveDuplicatePermissions(denyAce)
                AllowNonInherited = RemoveDuplicatePermissions(AllowNonInherited)
                denyNonInherited = RemoveDuplicatePermissions(denyNonInherited)

                ' ComputeEffectivePermissions writes its result into its third argument. The first
                ' pass weighs the ALLOW entry against the DENY entry, and its result is appended
                ' to the $AllowNI entry. The second pass then weighs that combined text against
                ' the $DenyNI entry.
                ComputeEffectivePermissions(AllowAce, denyAce, type)
                AllowNonInherited &= type
                ComputeEffectivePermissions(AllowNonInherited, denyNonInherited, combinedNonInherited)

                combinedNonInherited = RemoveDuplicatePermissions(combinedNonInherited)

                ' type is rebuilt from the second-pass result alone, so the first-pass result
                ' survives only through what was appended to AllowNonInherited.
                type = ""
                type = type & combinedNonInherited
                type = RemoveDuplicatePermissions(type)

                sidFilePath = New SecurityIdentifier(sidfile)

                ' Cleared per SID, so if TranslateAccountSid leaves it untouched the row gets an
                ' empty name rather than the previous SID's name.
                groupname = String.Empty

                TranslateAccountSid(sidFilePath, AssignedServerName, groupname, usersid, "")

                ' Permissions are '#'-separated tokens, and a trailing or doubled '#' yields empty
                ' entries that the loop skips. Example: 'Read#Write#' splits into 'Read', 'Write'
                ' and '', which produces 'Read ' and 'Write ', each followed by a line break.
                Permissionsplitter = Split(type, "#")

                ' The token list is only built when the set is not full control, because that case
                ' is stored as the fixed text 'Full control' below.
                If Not IsFullControlPermission(Permissionsplitter) Then
                    For d = 0 To Permissionsplitter.Length - 1
                        If Not String.IsNullOrEmpty(Permissionsplitter(d)) Then
                            If Not String.IsNullOrEmpty(val1.ToString) Then
                                val1.Append(Permissionsplitter(d)).Append(" ").Append(vbNewLine)
                            Else
                                val1.Append(Permissionsplitter(d)).Append(" ").Append(vbNewLine)
                            End If
                        End If

                    Next
                End If

                If IsArrayEmpty(Permissionsplitter) Then
                End If

                ' Each SID is stored with the label 'Explicitly assigned group' and either 'Full
                ' control' or the multi-line token list built above as its permission text.
                If IsFullControlPermission(Permissionsplitter) Then
                    StoreFolderSecuritySQL(strFolderSecurity, AssignedServerName, SharePath, FolderPath, finalfoldername, groupname, "Full control", "", "", "Explicitly assigned group", "", "", "", False, usersid)
                Else
                    StoreFolderSecuritySQL(strFolderSecurity, AssignedServerName, SharePath, FolderPath, finalfoldername, groupname, val1.ToString, "", "", "Explicitly assigned group", "", "", "", False, usersid)
                End If

            Next

        Catch ex As Exception

            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSpecificEffectivePermission_File")
        End Try

    End Sub


    ''' <summary>
    ''' Function for checking any user is member of input usergroup
    ''' </summary>
    ''' <param name="Servername">suppiled servername</param>
    ''' <param name="username">user to serach</param>
    ''' <param name="ReferenceGroupName">usergroup</param>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Public Function CheckLocalMemberShip(ByVal Servername As String, ByVal username As String, ByVal ReferenceGroupName As String) As Boolean
        Dim pBuf As New IntPtr
        Dim bufptr1 As String
        Dim CheckMe As Boolean
        Dim Respath1 As Integer = 0
        CheckMe = False
        bufptr1 = String.Empty
        Try
            bufptr1 = ReferenceGroupName
            ' Both slash styles are accepted, so 'BUILTIN/Administrators' and
            ' 'BUILTIN\Administrators' both reduce to 'Administrators' below; a name with no
            ' separator is used as it stands.
            bufptr1 = bufptr1.Replace("/", "\")
            Dim split As String() = bufptr1.Split("\"c)
            ' With a separator present the split always has at least two parts, and the second
            ' part is taken. Anything after a second separator is dropped: 'A\B\C' gives 'B'.
            If bufptr1.Contains("\") AndAlso split IsNot Nothing Then
                If split.Length = 1 Then
                    bufptr1 = split(0)
                ElseIf split.Length > 0 Then
                    bufptr1 = split(1)
                End If
            End If

            ' 'Users' is answered True without querying the server, and Exit Try jumps straight to
            ' the Return.
            If bufptr1 = "Users" Then
                CheckMe = True
                Exit Try
            Else
                ' Names on the fixed built-in list are checked through the user's list of local
                ' groups; any other short name is checked through the group's member list. The
                ' custom lookup takes the group argument before the user.
                If IsLocalBultinAccount(bufptr1) Then
                    CheckMe = CheckBultinGroupMembership(Servername, username, ReferenceGroupName, bufptr1)
                Else
                    CheckMe = CheckLocalCustomGroupMemberhip(Servername, bufptr1, username)
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckLocalMemberShip")
        End Try
        Return CheckMe
    End Function

    ''' <summary>
    ''' Checks inputuser is guestaccount
    ''' </summary>
    ''' <param name="usersid"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Public Function IsGuestAccount(ByVal usersid As String) As Boolean
        Dim IsGuest As Boolean = False
        Try
            ' Only the end of the SID string is compared, so any SID ending in '-501' or '-514'
            ' counts, whatever its domain or machine part. A Nothing argument throws, is logged,
            ' and gives False.
            If usersid.EndsWith("-501") Or usersid.EndsWith("-514") Then
                IsGuest = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsGuestAccount")
        End Try
        Return IsGuest
    End Function

    ''' <summary>
    ''' Checks the Given ACE is explicitly visible or not (GUI Permission page)
    ''' </summary>
    ''' <param name="objAce">The ace rule to check</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function IsPermissionAppllicable(ByVal objAce As FileSystemAccessRule) As Boolean

        Dim IsInheritOnly As Boolean = False
        Dim IsThisFolderAndSubFolders As Boolean = False
        Dim IsThisFolderAndFiles As Boolean = False
        Dim applicable As Boolean = False
        Dim rightsmatch As Short = 8
        Try


            ' Only rules whose identity value is exactly the string 'S-1-1-0' can be rejected;
            ' every other identity is applicable. The identity must already be in SID form, since
            ' a translated account name never equals this string.
            If objAce.IdentityReference.Value = "S-1-1-0" Then

                ' For that identity the result is False only when PropagationFlags is exactly
                ' InheritOnly. Any other value, including InheritOnly combined with
                ' NoPropagateInherit, makes it True, because both branches below set applicable.
                If objAce.PropagationFlags = System.Security.AccessControl.PropagationFlags.InheritOnly Then
                    IsInheritOnly = True
                End If
                If objAce.InheritanceFlags And InheritanceFlags.ContainerInherit = InheritanceFlags.ContainerInherit Then
                    IsThisFolderAndSubFolders = True
                End If
                If objAce.InheritanceFlags And InheritanceFlags.None = InheritanceFlags.None Then
                    IsThisFolderAndFiles = True
                End If
                If IsInheritOnly = False Then
                    If IsThisFolderAndSubFolders = True Or IsThisFolderAndFiles = True Then
                        applicable = True
                    Else
                        applicable = True
                    End If
                End If


                If IsThisFolderAndSubFolders = True Then
                    If IsInheritOnly = False Then
                        If IsThisFolderAndSubFolders = True Then

                        End If
                    Else
                        If IsThisFolderAndFiles = False Then
                        End If
                    End If
                End If
                If IsThisFolderAndFiles Then

                    If IsInheritOnly = False Then
                        If IsThisFolderAndSubFolders = True Then

                        End If
                    Else
                        If IsThisFolderAndSubFolders = True Then

                        End If
                    End If
                End If


            Else
                applicable = True


            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsPermissionAppllicable")
        End Try
        Return applicable


    End Function


    ''' <summary>
    ''' Checks the Given ACE is explicitly visible or not (GUI Permission page)
    ''' </summary>
    ''' <param name="objAce">The ace rule to check</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function IsPermissionAppllicableAudit(ByVal objAce As FileSystemAuditRule) As Boolean

        Dim IsInheritOnly As Boolean = False
        Dim IsThisFolderAndSubFolders As Boolean = False
        Dim IsThisFolderAndFiles As Boolean = False
        Dim applicable As Boolean = False
        Dim rightsmatch As Short = 8
        Try

            ' Makes the same decision as IsPermissionAppllicable, applied to an audit rule. The
            ' result is False only for the 'S-1-1-0' identity with PropagationFlags exactly
            ' InheritOnly, or when reading the rule throws; every other rule gives True.
            If objAce.IdentityReference.Value = "S-1-1-0" Then

                If objAce.PropagationFlags = System.Security.AccessControl.PropagationFlags.InheritOnly Then
                    IsInheritOnly = True
                End If
                If objAce.InheritanceFlags And InheritanceFlags.ContainerInherit = InheritanceFlags.ContainerInherit Then
                    IsThisFolderAndSubFolders = True
                End If
                If objAce.InheritanceFlags And InheritanceFlags.None = InheritanceFlags.None Then
                    IsThisFolderAndFiles = True
                End If
                If IsInheritOnly = False Then
                    If IsThisFolderAndSubFolders = True Or IsThisFolderAndFiles = True Then
                        applicable = True
                    Else
                        applicable = True
                    End If

                End If


                If IsThisFolderAndSubFolders = True Then
                    If IsInheritOnly = False Then
                        If IsThisFolderAndSubFolders = True Then
                        End If
                    Else
                        If IsThisFolderAndFiles = False Then
                        End If

                    End If
                End If
                If IsThisFolderAndFiles Then

                    If IsInheritOnly = False Then
                        If IsThisFolderAndSubFolders = True Then
                        End If
                    Else
                        If IsThisFolderAndSubFolders = True Then
                        End If


                    End If
                End If


            Else
                applicable = True


            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsPermissionAppllicable")
        End Try
        Return applicable
    End Function

    ''' <summary>
    ''' Checks input groupname is built in group
    ''' </summary>
    ''' <param name="groupname"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsLocalBultinAccount(ByVal groupname As String) As Boolean
        Dim TempisBultinGroup As Boolean
        Try
            ' Expects the short form with no domain prefix, matched against this fixed list;
            ' anything else, including Nothing, gives False. CheckLocalMemberShip relies on this
            ' result to choose the built-in lookup.
            Select Case groupname
                Case "Backup Operators", "Administrators", "Guests", "HelpServicesGroup", "Network Configuration Operators", "Offer Remote Assistance Helpers",
                    "Power Users", "Remote Desktop Users", "Replicator", "Users"
                    TempisBultinGroup = True
            End Select
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsLocalBultinAccount")
        End Try
        Return TempisBultinGroup
    End Function

    ''' <summary>
    ''' Checks whether the user is a member of the given local (non built-in) group
    ''' </summary>
    ''' <param name="ServerName">server to query</param>
    ''' <param name="GroupName">local group</param>
    ''' <param name="UserName">user to search</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckLocalCustomGroupMemberhip(ByVal ServerName As String, ByVal GroupName As String, ByVal UserName As String) As Boolean
        Dim bufptr As New IntPtr
        Dim EntriesRead As Integer
        Dim IsMember As Boolean
        Dim RetVal As Integer
        Dim TotalEntries As Integer
        Dim MemberInfo As LOCALGROUP_MEMBERS_INFO_3
        Dim Offset As Integer
        Dim LoopIndex As Integer
        Dim CurrentPtr As IntPtr
        Dim MemberInfo1 As LOCALGROUP_MEMBERS_INFO_3
        Dim Offset1 As Integer
        Dim LoopIndex1 As Integer
        Dim CurrentPtr1 As IntPtr
        Dim ResumeHandle As IntPtr
        Try
            ' Asks for level 0 with no buffer size limit. The returned buffer is then read as
            ' LOCALGROUP_MEMBERS_INFO_3 records laid end to end.
            RetVal = NetGroupGetUsers(ServerName, GroupName, 0, bufptr, -1, EntriesRead, TotalEntries, ResumeHandle)
            ' On 5 the call is repeated only when both the session check and the remote registry
            ' read succeed; if either fails, the result stays False.
            If RetVal = 5 Then
                If CheckSessionStatus(ServerName, IsInteractive) AndAlso IsRegistryAccessAllowed(ServerName, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall") Then
                    Offset = 0
                    RetVal = NetGroupGetUsers(ServerName, GroupName, 0, bufptr, -1, EntriesRead, TotalEntries, ResumeHandle)
                    If RetVal = 0 Then
                        For LoopIndex = 0 To EntriesRead - 1
                            ' Each record starts one record size after the previous one, so entry
                            ' n is read at the buffer address plus n times Marshal.SizeOf. ToInt64
                            ' keeps this address arithmetic valid in 64-bit processes.
                            CurrentPtr = New IntPtr(bufptr.ToInt64() + Offset)
                            MemberInfo = CType(Marshal.PtrToStructure(CurrentPtr, GetType(LOCALGROUP_MEMBERS_INFO_3)), LOCALGROUP_MEMBERS_INFO_3)
                            Offset = Offset + Marshal.SizeOf(GetType(LOCALGROUP_MEMBERS_INFO_3))
                            ' String.Equals on two strings is ordinal and case-sensitive, so
                            ' UserName must match the returned name exactly, including any domain
                            ' prefix and letter case.
                            If String.Equals(MemberInfo.strname, UserName) Then
                                IsMember = True
                                Exit For
                            End If
                        Next
                    End If
                    ' The buffer is allocated by the native call, not by this code, and is
                    ' released here once the records have been read.
                    NetApiBufferFree(bufptr)
                End If
            Else
                Offset1 = 0
                If RetVal = 0 Then
                    For LoopIndex1 = 0 To EntriesRead - 1
                        CurrentPtr1 = New IntPtr(bufptr.ToInt64() + Offset1)
                        MemberInfo1 = CType(Marshal.PtrToStructure(CurrentPtr1, GetType(LOCALGROUP_MEMBERS_INFO_3)), LOCALGROUP_MEMBERS_INFO_3)
                        Offset1 = Offset1 + Marshal.SizeOf(GetType(LOCALGROUP_MEMBERS_INFO_3))
                        If String.Equals(MemberInfo1.strname, UserName) Then
                            IsMember = True
                            Exit For
                        End If
                    Next
                End If
                NetApiBufferFree(bufptr)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckLocalCustomGroupMemberhip")
        End Try
        Return IsMember
    End Function

    ''' <summary>
    ''' Checks whether the user is a member of the given built-in group
    ''' </summary>
    ''' <param name="Servername">server to query</param>
    ''' <param name="username">user to search</param>
    ''' <param name="ReferenceGroupName">usergroup</param>
    ''' <param name="tempgroupname">group name without domain</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckBultinGroupMembership(ByVal Servername As String, ByVal username As String, ByVal ReferenceGroupName As String, ByVal tempgroupname As String) As Boolean
        Dim EntriesRead As Integer
        Dim TotalEntries As Integer
        Dim bufptr As New IntPtr
        Dim IsMember As Boolean
        Dim GroupInfo As LOCALGROUP_USERS_INFO_0
        Dim Offset As Integer = 0
        IsMember = False
        Dim RetVal As Integer
        Dim LoopIndex As Integer
        Dim CurrentPtr As IntPtr
        Dim LoopIndex1 As Integer
        Dim CurrentPtr1 As IntPtr
        Try
            ' Level 0 with flag 1 also lists groups held indirectly, with no limit on the buffer
            ' size. Access denied (5) is retried once under the same two checks as the
            ' custom-group lookup.
            RetVal = NetUserGetLocalGroups(Servername, username, 0, 1, bufptr, -1, EntriesRead, TotalEntries)
            If RetVal = 5 Then
                If CheckSessionStatus(Servername, IsInteractive) AndAlso IsRegistryAccessAllowed(Servername, "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall") Then
                    RetVal = NetUserGetLocalGroups(Servername, username, 0, 1, bufptr, -1, EntriesRead, TotalEntries)
                    If RetVal = 0 Then
                        ' Once the call succeeds, 'Users' counts as membership without reading the
                        ' list. A tempgroupname of 'Users' is therefore True whenever the user's
                        ' groups can be read.
                        If tempgroupname = "Users" Then
                            IsMember = True
                            Exit Try
                        End If
                        For LoopIndex = 0 To EntriesRead - 1
                            CurrentPtr = New IntPtr(bufptr.ToInt64() + Offset)
                            GroupInfo = CType(Marshal.PtrToStructure(CurrentPtr, GetType(LOCALGROUP_USERS_INFO_0)), LOCALGROUP_USERS_INFO_0)
                            Offset = Offset + Marshal.SizeOf(GetType(LOCALGROUP_USERS_INFO_0))
                            If tempgroupname = "Users" Then
                                IsMember = True
                                Exit For
                            End If
                            ' The short group name is compared ordinally and case-sensitively
                            ' against each group name returned for the user, so casing must match
                            ' what the server reports.
                            If String.Equals(GroupInfo.GroupName, tempgroupname) Then
                                IsMember = True
                                Exit For
                            End If
                        Next
                        NetApiBufferFree(bufptr)
                    End If
                End If
            Else
                If RetVal = 0 Then
                    If tempgroupname = "Users" Then
                        IsMember = True
                        Exit Try
                    End If
                    For LoopIndex1 = 0 To EntriesRead - 1
                        CurrentPtr1 = New IntPtr(bufptr.ToInt64() + Offset)
                        GroupInfo = CType(Marshal.PtrToStructure(CurrentPtr1, GetType(LOCALGROUP_USERS_INFO_0)), LOCALGROUP_USERS_INFO_0)
                        Offset = Offset + Marshal.SizeOf(GetType(LOCALGROUP_USERS_INFO_0))
                        If tempgroupname = "Users" Then
                            IsMember = True
                            Exit For
                        End If
                        If String.Equals(GroupInfo.GroupName, tempgroupname) Then
                            IsMember = True
                            Exit For
                        End If
                    Next
                    NetApiBufferFree(bufptr)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckBultinGroupMembership")
        End Try
        Return IsMember
    End Function

    ''' <summary>
    ''' subroutine to cancel the report collecgtion
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub cancelreport() Handles objProcessingDlg.onReportCollectionCanceled
        ' The Handles clause runs this whenever the dialog raises onReportCollectionCanceled; the
        ' only thing it does is set the flag.
        Me.IsPause = True
    End Sub

    ''' <summary>
    ''' Checks whether the given group is a member of the built-in Administrators group
    ''' </summary>
    ''' <param name="CurrentGroupSID">SID of the group to check</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsGroupMemberOfAdminstrator(ByVal CurrentGroupSID As String) As Boolean
        Dim GroupType As Integer
        Dim GroupName As String
        Dim AdminToken As Integer
        Dim AdminPath As String
        Dim objGroup As DirectoryEntry
        Dim Result As Object
        Dim IsMember As Boolean
        Dim TempString As String
        Dim GroupToken As Integer
        Dim GroupPath As String = String.Empty
        IsMember = False
        AdminPath = String.Empty
        TempString = String.Empty
        AdminToken = 0
        GroupToken = 0
        GroupName = String.Empty
        Try
            ' The check runs only when the assigned server is the assigned domain controller; on
            ' any other server the result is False and no directory query is made.
            If AssignedServerName = AssignedDomainController Then
                ' The SID is turned into a group name, then both that name and
                ' 'BUILTIN/ADMINISTRATORS' are turned into ADsPath strings. An empty path for
                ' either one ends the check with False.
                GetGroupNameFromSID(CurrentGroupSID, AssignedServerName, GroupName)
                GetUserADsPath("BUILTIN/ADMINISTRATORS", AdminPath)
                If AdminPath <> "" Then
                    GetUserADsPath(GroupName, GroupPath)
                    If GroupPath <> "" Then
                        GetGroupTokenFrompath(AdminPath, AdminToken)
                        GetGroupTokenFrompath(GroupPath, GroupToken)
                        ' Equal tokens mean the group is the Administrators group itself. Two zero
                        ' tokens are excluded because they would compare equal even when neither
                        ' lookup produced a token. Tokens 0 and 0 give no match, 7 and 7 give
                        ' True, and 7 and 9 fall through to the nested query.
                        If Not (AdminToken = 0 And GroupToken = 0) AndAlso AdminToken = GroupToken Then
                            IsMember = True
                            Exit Try
                        End If
                        ' The nested-membership query runs only when the type value read for the
                        ' Administrators entry is not 2.
                        GetGroupTypeFromPath(AdminPath, GroupType)
                        If GroupType <> 2 Then
                            If m_UseDefaultCredentials Then
                                objGroup = New DirectoryEntry(AdminPath)
                            Else
                                objGroup = New DirectoryEntry(AdminPath, m_UserName, m_Password)
                            End If
                            ' Invoke calls the ADSI IsMember method late-bound; Option Strict Off
                            ' lets the returned Object be compared to True directly.
                            Result = objGroup.Invoke("ismember", GroupPath)
                            If Result = True Then
                                IsMember = True
                                Exit Try
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "IsGroupMemberOfAdminstrator")
        Finally
            Result = Nothing
            GroupPath = Nothing
            AdminPath = Nothing
            TempString = Nothing
            If objGroup IsNot Nothing Then
                objGroup.Dispose()
            End If
            objGroup = Nothing
        End Try
        Return IsMember
    End Function

    ''' <summary>
    ''' removes the given substring from the main string
    ''' </summary>
    ''' <param name="inputstring"></param>
    ''' <param name="sourcestring"></param>
    ''' <param name="DestinationString"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function RemoveFirstOccurence(ByVal inputstring As String, ByVal sourcestring As String, ByVal DestinationString As String) As String
        Dim OutPString As String = String.Empty
        Dim TempString As String = String.Empty
        Try
            TempString = inputstring

            ' Only strings that contain a slash or backslash and do not begin with one are
            ' changed. Everything else, and any result that would be empty, comes back as the
            ' original input.
            If TempString.Contains("\") Or TempString.Contains("/") Then
                If Not TempString.StartsWith("\") And Not TempString.StartsWith("/") Then
                    ' The limit of 2 splits at the first match only, and CompareMethod.Text makes
                    ' the match case-insensitive. Example: 'CORP\Sales\Team' with 'corp\' gives
                    ' 'Sales\Team'; if sourcestring is absent, the single part is the whole input.
                    Dim splitted As String() = Split(TempString, sourcestring, 2, CompareMethod.Text)

                    If splitted IsNot Nothing Then
                        If splitted.Length = 0 Then
                            OutPString = splitted(0)
                        Else

                            Dim finalval As String = String.Empty
                            ' Joining the non-empty parts removes the matched text wherever it
                            ' occurred and joins the two sides directly: 'A\xB' with 'x' splits
                            ' into 'A\' and 'B', giving 'A\B'.
                            For i = 0 To splitted.Length - 1
                                If Not String.IsNullOrEmpty(splitted(i)) Then
                                    finalval &= splitted(i)
                                End If
                            Next

                            OutPString = finalval
                        End If
                    End If
                End If
            End If
            ' An input made up only of the matched text leaves nothing after the join, so the
            ' original input is returned instead.
            If String.IsNullOrEmpty(OutPString) Then
                OutPString = inputstring
            End If
        Catch ex As Exception
            ' A Nothing input throws at the Contains call before the fallback above runs, so the
            ' function returns an empty string in that case.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "RemoveFirstOccurence")
        End Try
        RemoveFirstOccurence = OutPString
    End Function

    ''' <summary>
    ''' stores the folder security information into the SQL DB
    ''' </summary>
    ''' <param name="TableName">table name</param>
    ''' <param name="HostName">host name</param>
    ''' <param name="SecShareName">secsharename</param>
    ''' <param name="SecFolderName">secfoldername</param>
    ''' <param name="FullFolderPath">full folder path</param>
    ''' <param name="Member">Group/user</param>
    ''' <returns>db insert success or failed</returns>
    ''' <remarks></remarks>
    Private Function StoreFolderSecuritySQL(ByVal TableName As String, ByVal HostName As String, ByVal SecShareName As String, ByVal SecFolderName As String,
                                            ByVal FullFolderPath As String, ByVal Member As String, ByVal AccountType As String, ByVal TypeOfPermission As String, ByVal SentToXls As Boolean) As Boolean
        Dim sqlConnection As New SqlConnection
        Dim Value As SqlCommand
        Dim SQLQuery As String
        Dim Dupquery As String = String.Empty
        Try
            ' GetLocationPath derives the SecFolderPath value from FullFolderPath and SentToXls;
            ' the full path is also stored in its own column.
            GetLocationPath(FullFolderPath, Dupquery, SentToXls)
            ' The connection opens against the master database, so the table name is qualified
            ' with the report database name in the statement text.
            If OpenSQLConnection(sqlConnection, "Master") Then

                ' The insert names no columns, so the seven parameters must follow the table's
                ' column order exactly.
                SQLQuery = "Insert into [" & ADConnectionManager.GetSQLDBName() & "]" & ".dbo." & TableName & " values (@HostName,@SecShareName,@SecFolderName,@SecFolderPath,@Member,@ClientComputer,@FullFolderPath)"
                Value = New SqlCommand(SQLQuery, sqlConnection)
                AddQueryValue(Value, "@HostName", HostName)
                AddQueryValue(Value, "@SecShareName", SecShareName)
                AddQueryValue(Value, "@SecFolderName", SecFolderName)
                AddQueryValue(Value, "@SecFolderPath", Dupquery)
                AddQueryValue(Value, "@Member", Member)
                AddQueryValue(Value, "@ClientComputer", varClientComputer)
                AddQueryValue(Value, "@FullFolderPath", FullFolderPath)
                Value.ExecuteNonQuery()
                If (Err.Number <> 0) Then
                    Value.Cancel()
                    StoreFolderSecuritySQL = False
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderPropertiesInSQL")
                End If
                ' Returns True once the insert has run. If the connection does not open, nothing
                ' is assigned and the function's default of False is returned.
                StoreFolderSecuritySQL = True
            End If
        Catch ex As Exception
            StoreFolderSecuritySQL = False
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderPropertiesInSQL")
        Finally
            ' The connection is closed in every case, including after an exception.
            CloseSQLConnection(sqlConnection, True)
            sqlConnection = Nothing
            Value = Nothing
            Dupquery = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Stores the permission's into the respective sql tables
    ''' </summary>
    ''' <param name="TableName">table name</param>
    ''' <param name="HostName">host name</param>
    ''' <param name="SecShareName">secsharename</param>
    ''' <param name="SecFolderName">secfoldername</param>
    ''' <param name="FullFolderPath">full folder path</param>
    ''' <param name="Member">Group/user</param>
    ''' <param name="EffectivePermissions">effective permissions</param>
    ''' <param name="AccountType">account type</param>
    ''' <param name="TypeOfPermission">is it expicit or inhrited permission</param>
    ''' <param name="GroupMembers">group members</param>
    ''' <param name="MemberNamedType">member type</param>
    ''' <param name="SubGroups">sub-group members</param>
    ''' <returns>db insert success or failed</returns>
    ''' <remarks></remarks>
    Private Function StoreFolderSecuritySQL(ByVal TableName As String, ByVal HostName As String, ByVal SecShareName As String, ByVal SecFolderName As String, ByVal FullFolderPath As String,
                                            ByVal Member As String, ByVal EffectivePermissions As String, ByVal AuidtEvent As String, ByVal AccessListName As String,
                                            ByVal AccountType As String, ByVal TypeOfPermission As String, ByVal GroupMembers As String, ByVal MemberNamedType As String, ByVal SubGroups As String, ByVal SentToXls As Boolean) As Boolean
        Dim sqlConnection As SqlConnection
        Dim value As SqlCommand
        Dim result As Boolean = False
        sqlConnection = New SqlConnection
        Dim SqlQuery As String
        Dim SelectQuery As String = String.Empty
        Dim dupquery As String = String.Empty
        SqlQuery = String.Empty

        Try

            GetLocationPath(FullFolderPath, dupquery, SentToXls)

            SelectQuery = "SELECT * FROM [" & ADConnectionManager.GetSQLDBName() & "]" & ".dbo." & TableName & " Where 1=2"


            ' Unlike the shorter overload, this one opens the connection on the report database
            ' itself and names every target column, so the table's column order does not matter.
            If OpenSQLConnection(sqlConnection, ADConnectionManager.GetSQLDBName()) Then

                SqlQuery = "Insert into [" & ADConnectionManager.GetSQLDBName() & "]" & ".dbo." & TableName & "([Host Name],[SecShareName],[SecFolderName],[SecFolderPath],[User/Group Name],[Effective Permissions] ,[Account Type],[Type (Inherited & Explicit)],[Members],[Member Type],[Sub-Group Members],[FullFolderPath]) values (@HostName,@SecShareName,@SecFolderName,@SecFolderPath,@Member,@EffectivePermissions,@AccountType,@TypeOfPermission,@GroupMembers,@MemberNamedType,@SubGroups,@FullFolderPath)"


                value = New SqlCommand(SqlQuery, sqlConnection)
                AddQueryValue(value, "@HostName", HostName)
                AddQueryValue(value, "@SecShareName", SecShareName)
                AddQueryValue(value, "@SecFolderName", SecFolderName)
                AddQueryValue(value, "@SecFolderPath", dupquery)
                AddQueryValue(value, "@Member", Member)
                AddQueryValue(value, "@EffectivePermissions", EffectivePermissions)
                AddQueryValue(value, "@AccountType", AccountType)
                AddQueryValue(value, "@TypeOfPermission", TypeOfPermission)
                AddQueryValue(value, "@GroupMembers", GroupMembers)
                AddQueryValue(value, "@MemberNamedType", MemberNamedType)
                AddQueryValue(value, "@SubGroups", SubGroups)
                AddQueryValue(value, "@FullFolderPath", FullFolderPath)
                value.ExecuteNonQuery()

                If (Err.Number <> 0) Then
                    result = False
                    value.Cancel()
                    WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderSecuritySQL")
                End If
                ' result becomes True only after ExecuteNonQuery returns. An exception or a failed
                ' open skips this line and leaves it False.
                result = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreFolderSecuritySQL")
        Finally
            CloseSQLConnection(sqlConnection, True)
            sqlConnection = Nothing
            value = Nothing
            dupquery = Nothing
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Binds each value as a parameter and replaces Nothing with an empty string, so missing values
    ''' are stored as empty text rather than NULL. Without this, a Nothing value would leave the
    ''' parameter unsupplied and the command would fail. AddWithValue infers the SQL type from the
    ''' runtime type of the value.
    ''' </summary>
    Private Shared Sub AddQueryValue(ByVal command As SqlCommand, ByVal name As String, ByVal data As Object)
        command.Parameters.AddWithValue(name, If(data, CObj(String.Empty)))
    End Sub

End Class
