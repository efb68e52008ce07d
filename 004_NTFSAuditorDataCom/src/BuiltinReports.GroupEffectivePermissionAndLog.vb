' Turns stored access entries into effective-permission rows for the built-in reports, and logs
' failures to a text file. SearchAllItemsForAllPrincipalPermissions collects one SID's allow and
' deny entries from a dictionary. Its keys are the SID followed by the ALLOW or DENY constant and
' an optional "NI", and it passes what it finds to the advanced and full-control searches.
' StoreSpecificEffectivePermissionForGroup_File resolves each pending SID to an account and merges
' its allow and deny strings into one '#'-separated result. It can expand group members through
' the shared objEffective list and dtMemberInfo table, then writes rows through an OLE DB or SQL
' Server path chosen by the configured back end. Errors go to WriteToLog, which builds its path
' with CurrentPath from LogDirectory.
Imports System.Data.OleDb
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports NTFSSecurityManagementSuiteCommon.Utilities
Imports NTFSSecurityManagementSuiteCommon.SharedFNS
Imports NTFSSecurityManagementSuiteCommon.UserImpersonation
Imports System.Text

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Folder that CurrentPath puts in front of log file names; WriteToLog reads it after calling
    ''' InitLog.
    ''' </summary>
    Private LogDirectory As String
    ''' <summary>
    ''' Member entries for the group being processed. StoreSpecificEffectivePermissionForGroup_File
    ''' clears it for each SID and reads Members, Type and SubGroup from each item late-bound,
    ''' storing rows per item, or rows with empty member fields when it is empty.
    ''' </summary>
    Private objEffective As List(Of Object)
    ''' <summary>
    ''' Set to the resolved account name just before GetMemberInformation runs for a group that has
    ''' no matching rows in dtMemberInfo.
    ''' </summary>
    Private CurrentGroupName As String
    ''' <summary>
    ''' Group member rows matched by ServerName and UserName; its string columns are added on first
    ''' use, and matching rows take the place of a call to GetMemberInformation.
    ''' </summary>
    Private dtMemberInfo As DataTable
    ''' <summary>
    ''' Scratch holder reused for each column added to dtMemberInfo; it keeps only the last one.
    ''' </summary>
    Private dcDomainName As DataColumn
    ''' <summary>
    ''' Output location passed to every store call and to the final SQL Server bulk write.
    ''' </summary>
    Private OutputFolderPath As String


    ''' <summary>
    ''' For each type in Acetypes, reads the SID's strings from ExistingBasicPermDict under two
    ''' keys: SID &amp; ALLOW (or DENY), and the same key with "NI" appended. Each string is split
    ''' with GetSeperatedBasicPermissions and kept only when IsBasicPermission accepts the split
    ''' list. An empty SearchObjectSID skips every type, and types other than ALLOW_ONLY and
    ''' DENY_ONLY match no case. Exceptions are caught and logged, so callers see no error.
    ''' </summary>
    Public Function SearchAllItemsForAllPrincipalPermissions(ByRef ExistingBasicPermDict As Dictionary(Of String, String), ByRef ExistingAdvancedPermsDict As Dictionary(Of String, String), ByVal Acetypes As List(Of String), ByVal SearchObjectSID As String, ByVal strUserName As String, ByVal strFolderpath As String, ByVal strShareName As String, ByVal strShareFolderName As String, ByVal strServerName As String, ByVal objectType As String, ByVal IsBasic As Boolean, ByVal IsExcInherited As Boolean, ByVal IsExcExplicit As Boolean) As Boolean
        Dim strBasicPermissions As String = String.Empty
        ' The eight lists are declared outside the loop, so if Acetypes names a type twice, the
        ' second pass adds only permissions not yet present and the searches receive the combined
        ' list.
        Dim allowSearchIN As New List(Of String)
        Dim allowSearchNI As New List(Of String)
        Dim denySearchIN As New List(Of String)
        Dim denySearchNI As New List(Of String)
        Dim allowAdvPerm As New List(Of String)
        Dim allowAdvPermNI As New List(Of String)
        Dim denyAdvPerm As New List(Of String)
        Dim denyAdvPermNI As New List(Of String)
        Dim SeperatedAllowBasicPermissionsNI As List(Of String)
        Dim SeperatedDenyBasicPermissionsNI As List(Of String)
        Try
            For Each Acetype As String In Acetypes
                Dim strAllowBasicPermissionsforINDUN As String = String.Empty
                If Not String.IsNullOrEmpty(SearchObjectSID) Then

                    Select Case Acetype
                        Case ALLOW_ONLY
                            ' ContainsKey guards the lookup, so a SID with no allow entry leaves
                            ' allowSearchIN empty for this pass, and the advanced search still
                            ' runs with it.
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & BuiltinReports.ALLOW) Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & BuiltinReports.ALLOW, strAllowBasicPermissionsforINDUN)
                                If Not String.IsNullOrEmpty(strAllowBasicPermissionsforINDUN) Then
                                    Dim SeperatedAllowBasicPermissionsIN As New List(Of String)
                                    SeperatedAllowBasicPermissionsIN = GetSeperatedBasicPermissions(strAllowBasicPermissionsforINDUN)
                                    If (IsBasicPermission(SeperatedAllowBasicPermissionsIN)) Then
                                        For Each perms As String In SeperatedAllowBasicPermissionsIN
                                            If Not allowSearchIN.Contains(perms) Then
                                                allowSearchIN.Add(perms)
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                            strAllowBasicPermissionsforINDUN = String.Empty
                            ' Same steps for the key with "NI" appended, filling allowSearchNI;
                            ' the Contains check keeps a permission such as "Read" only once even
                            ' when it appears in several strings or passes.
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & BuiltinReports.ALLOW & "NI") Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & BuiltinReports.ALLOW & "NI", strAllowBasicPermissionsforINDUN)
                                If Not String.IsNullOrEmpty(strAllowBasicPermissionsforINDUN) Then
                                    SeperatedAllowBasicPermissionsNI = New List(Of String)
                                    SeperatedAllowBasicPermissionsNI = GetSeperatedBasicPermissions(strAllowBasicPermissionsforINDUN)
                                    If (IsBasicPermission(SeperatedAllowBasicPermissionsNI)) Then
                                        For Each perms As String In SeperatedAllowBasicPermissionsNI
                                            If Not allowSearchNI.Contains(perms) Then
                                                allowSearchNI.Add(perms)
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                            ' allowAdvPerm and allowAdvPermNI go in as the output lists; being
                            ' declared before the loop, they are shared by every ALLOW_ONLY pass.
                            SearchAllItemsForAllAdvancedPermissions(allowSearchIN, allowSearchNI, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, BuiltinReports.ALLOW_ONLY, strShareName, strShareFolderName, strServerName, objectType, allowAdvPerm, allowAdvPermNI, IsBasic, IsExcInherited, IsExcExplicit)

                            ' The full-control search runs only in basic mode and reads the two
                            ' dictionaries directly, not the lists built here.
                            If IsBasic Then
                                Call SearchAllItemsForAllFullControlPermissions(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, BuiltinReports.ALLOW_ONLY, strShareName, strShareFolderName, strServerName, objectType, IsBasic, IsExcInherited, IsExcExplicit)
                            End If

                        ' Mirrors the allow case with the DENY keys, filling denySearchIN and
                        ' denySearchNI.
                        Case BuiltinReports.DENY_ONLY
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & BuiltinReports.DENY) Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & BuiltinReports.DENY, strAllowBasicPermissionsforINDUN)
                                Dim SeperatedDenyBasicPermissionsIN As New List(Of String)
                                SeperatedDenyBasicPermissionsIN = GetSeperatedBasicPermissions(strAllowBasicPermissionsforINDUN)
                                If (IsBasicPermission(SeperatedDenyBasicPermissionsIN)) Then
                                    For Each perms As String In SeperatedDenyBasicPermissionsIN
                                        If Not denySearchIN.Contains(perms) Then
                                            denySearchIN.Add(perms)
                                        End If
                                    Next
                                End If
                            End If

                            strAllowBasicPermissionsforINDUN = String.Empty
                            If ExistingBasicPermDict.ContainsKey(SearchObjectSID & BuiltinReports.DENY & "NI") Then
                                ExistingBasicPermDict.TryGetValue(SearchObjectSID & BuiltinReports.DENY & "NI", strAllowBasicPermissionsforINDUN)
                                If Not String.IsNullOrEmpty(strAllowBasicPermissionsforINDUN) Then
                                    SeperatedDenyBasicPermissionsNI = New List(Of String)
                                    SeperatedDenyBasicPermissionsNI = GetSeperatedBasicPermissions(strAllowBasicPermissionsforINDUN)
                                    If (IsBasicPermission(SeperatedDenyBasicPermissionsNI)) Then
                                        For Each perms As String In SeperatedDenyBasicPermissionsNI
                                            If Not denySearchNI.Contains(perms) Then
                                                denySearchNI.Add(perms)
                                            End If
                                        Next
                                    End If
                                End If
                            End If

                            SearchAllItemsForAllAdvancedPermissions(denySearchIN, denySearchNI, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, BuiltinReports.DENY_ONLY, strShareName, strShareFolderName, strServerName, objectType, denyAdvPerm, denyAdvPermNI, IsBasic, IsExcInherited, IsExcExplicit)
                            If IsBasic Then
                                Call SearchAllItemsForAllFullControlPermissions(ExistingBasicPermDict, ExistingAdvancedPermsDict, strUserName, strFolderpath, SearchObjectSID, BuiltinReports.DENY_ONLY, strShareName, strShareFolderName, strServerName, objectType, IsBasic, IsExcInherited, IsExcExplicit)
                            End If
                    End Select
                End If
            Next
        Catch ex As Exception
            ' Err.Number and Err.Description describe the caught exception, because VB fills the
            ' Err object on entering a Catch block.
            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchAllItemsForAllPrincipalPermissions")
        End Try
    End Function

    ''' <summary>
    ''' Recreates TaskStatus.txt under AppPath on each call (append is False), so the file shows
    ''' only the start time, a blank line and the latest folder path. Any exception is swallowed.
    ''' </summary>
    Public Function WriteToStatusFile(ByRef objValidatorinfo As NTFSSecurityManagementSuiteCommon.ValidatorStreamInfo, ByVal FolderPath As String) As Boolean
        Try
            objValidatorinfo.OpenTaskUpdaterStream = New StreamWriter(System.IO.Path.Combine(AppPath, "TaskStatus.txt"), False)
            objValidatorinfo.OpenTaskUpdaterStream.WriteLine("Task started at: " & objValidatorinfo.TaskStartTime)
            objValidatorinfo.OpenTaskUpdaterStream.WriteLine()
            objValidatorinfo.OpenTaskUpdaterStream.WriteLine("Last processed: " & FolderPath)
            ValidatorInfo.OpenTaskUpdaterStream.Close()
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' For every SID in ObjectEffectiveDict that is also a key of ListOfUnProcessedFolders,
    ''' computes the effective permission text, resolves the account, optionally expands group
    ''' members, and stores rows. MS Access rows are written per call; SQL Server rows are gathered
    ''' in subRowquery and written in one bulk call after the loop. Only the keys of
    ''' ObjectEffectiveDict are read.
    ''' </summary>
    Private Sub StoreSpecificEffectivePermissionForGroup_File(ByVal ExistingBasicDict As Dictionary(Of String, String), ByRef ObjectEffectiveDict As Dictionary(Of String, String), ByRef strObject As String, ByRef strServer As String, ByRef strSharePath As String, ByRef ListOfUnProcessedFolders As Dictionary(Of String, String))
        Dim strSID As String
        Dim strPermissioninfo As String = String.Empty
        Dim sSIDDenyNI As String = String.Empty
        Dim sSIDAllowNI As String = String.Empty
        Dim sSIDDeny As String = String.Empty
        Dim sSIDAllow As String = String.Empty
        Dim z As Integer
        Dim strBasicPermissions As String = String.Empty
        Dim subRowquery As New List(Of String)
        Dim dsum As Integer
        Dim suBmember As Object
        Dim strSplitterNI() As String
        Try
            ' SIDs absent from ListOfUnProcessedFolders are skipped and produce no rows.
            For Each strSID In ObjectEffectiveDict.Keys
                sSIDAllow = String.Empty
                sSIDDeny = String.Empty
                strPermissioninfo = String.Empty
                If (ListOfUnProcessedFolders.ContainsKey(strSID)) Then
                    Try
                    ' TryGetValue sets its out value to Nothing when a key is missing, so all four
                    ' strings are replaced on every pass and none carries over from the previous
                    ' SID.
                    ExistingBasicDict.TryGetValue(strSID & BuiltinReports.ALLOW, sSIDAllow)
                    ExistingBasicDict.TryGetValue(strSID & BuiltinReports.DENY, sSIDDeny)
                    ExistingBasicDict.TryGetValue(strSID & BuiltinReports.ALLOW & "NI", sSIDAllowNI)
                    ExistingBasicDict.TryGetValue(strSID & BuiltinReports.DENY & "NI", sSIDDenyNI)

                    sSIDAllow = RemoveDuplicatePermissions(sSIDAllow)
                    sSIDDeny = RemoveDuplicatePermissions(sSIDDeny)
                    sSIDAllowNI = RemoveDuplicatePermissions(sSIDAllowNI)
                    sSIDDenyNI = RemoveDuplicatePermissions(sSIDDenyNI)
                    ' Two-stage merge: the plain allow and deny strings give an intermediate
                    ' result. That result is appended to the NI allow string, and the sum is
                    ' merged with the NI deny string into strBasicPermissions.
                    ComputeEffectivePermissions(sSIDAllow, sSIDDeny, strPermissioninfo)

                    sSIDAllowNI += strPermissioninfo

                    ComputeEffectivePermissions(sSIDAllowNI, sSIDDenyNI, strBasicPermissions)
                    strBasicPermissions = RemoveDuplicatePermissions(strBasicPermissions)
                    ' strPermissioninfo is emptied so that it holds only the final, deduplicated
                    ' result; the intermediate one lives on only inside sSIDAllowNI.
                    strPermissioninfo = ""
                    strPermissioninfo = strPermissioninfo & strBasicPermissions
                    strPermissioninfo = RemoveDuplicatePermissions(strPermissioninfo)

                    ' A string that is not a valid SID makes this constructor throw. The catch
                    ' below logs it and skips this SID; later SIDs and the batched database
                    ' insert still run.
                    Dim Trustee As New System.Security.Principal.SecurityIdentifier(strSID)
                    Dim DoaminName As String = String.Empty
                    Dim IsGroupOrUser As String = String.Empty
                    Dim MemberList As New StringBuilder
                    ' DoaminName and IsGroupOrUser start empty for each SID and are read
                    ' afterwards as the account name and its kind; the name goes into every stored
                    ' row.
                    Call TranslateAccountSid(Trustee, AssignedServerName, DoaminName, IsGroupOrUser, "")
                    ' Emptied per SID so members of an earlier group are not written again. With
                    ' member expansion off, or for an account that is neither "Group" nor "Alias",
                    ' it stays empty and rows carry empty member fields.
                    objEffective.Clear()
                    Dim dataTableMembers As String = String.Empty
                    Dim DtypeForGrpobtained As String = String.Empty
                    Dim ObjSubgrp As String = String.Empty
                    Dim is_subgrp As Boolean = False
                    Dim getgrpRow As DataRow() = Nothing
                    Dim strgrpSearchString As String
                    If (IncludeMember = True) AndAlso ((IsGroupOrUser = "Group") Or (IsGroupOrUser = "Alias")) Then
                        ' Each of the five string columns is added only when missing, so the table
                        ' keeps its layout across SIDs and calls.
                        If Not dtMemberInfo.Columns.Contains("ServerName") Then
                            dcDomainName = New DataColumn
                            dcDomainName.ColumnName = "ServerName"
                            dcDomainName.DataType = System.Type.GetType("System.String")
                            dtMemberInfo.Columns.Add(dcDomainName)
                        End If
                        If Not dtMemberInfo.Columns.Contains("UserName") Then
                            dcDomainName = New DataColumn
                            dcDomainName.ColumnName = "UserName"
                            dcDomainName.DataType = System.Type.GetType("System.String")
                            dtMemberInfo.Columns.Add(dcDomainName)
                        End If
                        If Not dtMemberInfo.Columns.Contains("Members") Then
                            dcDomainName = New DataColumn
                            dcDomainName.ColumnName = "Members"
                            dcDomainName.DataType = System.Type.GetType("System.String")
                            dtMemberInfo.Columns.Add(dcDomainName)
                        End If
                        If Not dtMemberInfo.Columns.Contains("MemberType") Then
                            dcDomainName = New DataColumn
                            dcDomainName.ColumnName = "MemberType"
                            dcDomainName.DataType = System.Type.GetType("System.String")
                            dtMemberInfo.Columns.Add(dcDomainName)
                        End If
                        If Not dtMemberInfo.Columns.Contains("SubGroupMembers") Then
                            dcDomainName = New DataColumn
                            dcDomainName.ColumnName = "SubGroupMembers"
                            dcDomainName.DataType = System.Type.GetType("System.String")
                            dtMemberInfo.Columns.Add(dcDomainName)
                        End If
                        ' With no rows yet, is_subgrp stays False and the members come from
                        ' GetMemberInformation.
                        If dtMemberInfo.Rows.Count > 0 Then
                            ' Single quotes are doubled as DataTable.Select requires inside string
                            ' literals; server "SRV" and name "Sales'A" give ServerName ='SRV' And
                            ' UserName = 'Sales''A'.
                            strgrpSearchString = "ServerName ='" & Replace(AssignedServerName, "'", "''") & "' And " &
                                    " UserName = '" & Replace(DoaminName, "'", "''") & "'"

                            getgrpRow = dtMemberInfo.Select(strgrpSearchString)


                            If getgrpRow.Length > 0 Then
                                is_subgrp = True

                            Else
                                is_subgrp = False


                            End If

                        End If
                        If is_subgrp Then
                            For dsum = 0 To getgrpRow.Length - 1

                                ' Cells are read by ordinal. Positions 2, 3 and 4 are Members,
                                ' MemberType and SubGroupMembers when the table had no other
                                ' columns before these five were added. CStr of a DBNull cell
                                ' throws and ends this SID through the catch below.
                                WriteGroupMembersToList(CStr(getgrpRow(dsum)(2)), CStr(getgrpRow(dsum)(3)), CStr(getgrpRow(dsum)(4)))

                            Next

                        Else
                            ' Set before the lookup; objEffective is emptied again so only this
                            ' group's members are read afterwards.
                            CurrentGroupName = DoaminName
                            objEffective.Clear()
                            Call GetMemberInformation(CType(2, NTFSSecurityManagementSuiteCommon.mGlob.ObjectType), DoaminName, AssignedServerName) 'Populating objEffective with Groups information for split of Folder Effective Permission
                        End If

                    End If
                    ' The permission text is '#'-separated: "Read#Write#" splits into "Read",
                    ' "Write" and an empty entry. MemberList becomes "Read " & CrLf & "Write " &
                    ' CrLf, with the empty entry skipped.
                    strSplitterNI = Split(strPermissioninfo, "#")
                    ' MemberList stays empty under full control, because those rows get the
                    ' literal "Full control" instead.
                    If Not IsFullControlPermission(strSplitterNI) Then
                        For z = 0 To strSplitterNI.Length - 1
                            If Not String.IsNullOrEmpty(strSplitterNI(z)) Then
                                If Not String.IsNullOrEmpty(MemberList.ToString()) Then
                                    MemberList.Append(strSplitterNI(z)).Append(" ").Append(ControlChars.CrLf)
                                Else
                                    MemberList.Append(strSplitterNI(z)).Append(" ").Append(ControlChars.CrLf)
                                End If
                            End If
                        Next
                    End If
                    ' For MS Access, rows go straight through StoreEffectivePermissionForUserOLEDB
                    ' with the label "Explicitly assigned group", False and an empty last
                    ' argument.
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ' Under full control, both this block and the next one run, so each member
                        ' gets one row with empty permission text and then one with "Full
                        ' control".
                        If IsFullControlPermission(strSplitterNI) Then
                            If objEffective.Count > 0 Then
                                For Each suBmember In objEffective
                                    ' Members, Type and SubGroup are late-bound on Object items
                                    ' and resolved at run time. An item without them throws and
                                    ' ends processing of this SID the same way.
                                    dataTableMembers = suBmember.Members
                                    DtypeForGrpobtained = suBmember.Type
                                    ObjSubgrp = suBmember.SubGroup
                                    StoreEffectivePermissionForUserOLEDB(OutputFolderPath, AssignedServerName, strObject, strServer, strSharePath, DoaminName, "", "", "", "Explicitly assigned group", dataTableMembers, DtypeForGrpobtained, ObjSubgrp, False, "")
                                Next
                            Else
                                ' With no members, the row carries the empty member, type and
                                ' subgroup strings set at the start of this SID's pass.
                                StoreEffectivePermissionForUserOLEDB(OutputFolderPath, AssignedServerName, strObject, strServer, strSharePath, DoaminName, "", "", "", "Explicitly assigned group", dataTableMembers, DtypeForGrpobtained, ObjSubgrp, False, "")
                            End If
                        End If
                        ' Full-control rows carry "Full control"; all others carry the MemberList
                        ' text, one permission per line.
                        If IsFullControlPermission(strSplitterNI) Then
                            If objEffective.Count > 0 Then
                                For Each suBmember In objEffective
                                    dataTableMembers = suBmember.Members
                                    DtypeForGrpobtained = suBmember.Type
                                    ObjSubgrp = suBmember.SubGroup
                                    StoreEffectivePermissionForUserOLEDB(OutputFolderPath, AssignedServerName, strObject, strServer, strSharePath, DoaminName, "Full control", "", "", "Explicitly assigned group", dataTableMembers, DtypeForGrpobtained, ObjSubgrp, False, "")
                                Next
                            Else
                                StoreEffectivePermissionForUserOLEDB(OutputFolderPath, AssignedServerName, strObject, strServer, strSharePath,
                                           DoaminName, "Full control", "", "", "Explicitly assigned group", dataTableMembers, DtypeForGrpobtained, ObjSubgrp, False, "")
                            End If
                        Else
                            If objEffective.Count > 0 Then
                                For Each suBmember In objEffective
                                    dataTableMembers = suBmember.Members
                                    DtypeForGrpobtained = suBmember.Type
                                    ObjSubgrp = suBmember.SubGroup

                                    StoreEffectivePermissionForUserOLEDB(OutputFolderPath, AssignedServerName, strObject, strServer, strSharePath,
                                                                      DoaminName, MemberList.ToString(), "", "", "Explicitly assigned group", dataTableMembers, DtypeForGrpobtained, ObjSubgrp, False, "")
                                Next
                            Else
                                StoreEffectivePermissionForUserOLEDB(OutputFolderPath, AssignedServerName, strObject, strServer, strSharePath,
                                               DoaminName, MemberList.ToString(), "", "", "Explicitly assigned group", dataTableMembers, DtypeForGrpobtained, ObjSubgrp, False, "")
                            End If

                        End If
                    ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        ' For SQL Server, StoreEffectivePermissionForUser also receives
                        ' IsGroupOrUser and subRowquery. Rows follow the same layout as the MS
                        ' Access branch: an empty-permission row plus a "Full control" row under
                        ' full control, or the MemberList text otherwise.
                        If IsFullControlPermission(strSplitterNI) Then
                            If objEffective.Count > 0 Then
                                For Each suBmember In objEffective
                                    dataTableMembers = suBmember.Members
                                    DtypeForGrpobtained = suBmember.Type
                                    ObjSubgrp = suBmember.SubGroup

                                    StoreEffectivePermissionForUser(OutputFolderPath, AssignedServerName, strObject, strServer,
                                                                             strSharePath, DoaminName, "", "", "", IsGroupOrUser, "Explicitly assigned group", dataTableMembers, DtypeForGrpobtained, ObjSubgrp, subRowquery)
                                Next
                            Else
                                StoreEffectivePermissionForUser(OutputFolderPath, AssignedServerName, strObject, strServer,
                                                                             strSharePath, DoaminName, "", "", "", IsGroupOrUser, "Explicitly assigned group", dataTableMembers, DtypeForGrpobtained, ObjSubgrp, subRowquery)
                            End If
                        End If
                        If IsFullControlPermission(strSplitterNI) Then
                            If objEffective.Count > 0 Then
                                For Each suBmember In objEffective
                                    dataTableMembers = suBmember.Members
                                    DtypeForGrpobtained = suBmember.Type
                                    ObjSubgrp = suBmember.SubGroup
                                    StoreEffectivePermissionForUser(OutputFolderPath, AssignedServerName, strObject, strServer,
                                                                             strSharePath, DoaminName, "Full control", "", "", IsGroupOrUser, "Explicitly assigned group", dataTableMembers, DtypeForGrpobtained, ObjSubgrp, subRowquery)
                                Next
                            Else
                                StoreEffectivePermissionForUser(OutputFolderPath, AssignedServerName, strObject, strServer,
                                                                            strSharePath, DoaminName, "Full control", "", "", IsGroupOrUser, "Explicitly assigned group", dataTableMembers, DtypeForGrpobtained, ObjSubgrp, subRowquery)
                            End If
                        Else
                            If objEffective.Count > 0 Then
                                For Each suBmember In objEffective
                                    dataTableMembers = suBmember.Members
                                    DtypeForGrpobtained = suBmember.Type
                                    ObjSubgrp = suBmember.SubGroup
                                    StoreEffectivePermissionForUser(OutputFolderPath, AssignedServerName, strObject, strServer,
                                                                             strSharePath, DoaminName, MemberList.ToString(), "", "", IsGroupOrUser, "Explicitly assigned group", dataTableMembers, DtypeForGrpobtained, ObjSubgrp, subRowquery)
                                Next
                            Else
                                StoreEffectivePermissionForUser(OutputFolderPath, AssignedServerName, strObject, strServer,
                                                                             strSharePath, DoaminName, MemberList.ToString(), "", "", IsGroupOrUser, "Explicitly assigned group", dataTableMembers, DtypeForGrpobtained, ObjSubgrp, subRowquery)
                            End If
                        End If
                    End If
                    Catch exSid As Exception
                        ' Logs the failure for this SID only; the loop goes on with the next key.
                        Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSpecificEffectivePermissionForGroup_File")
                    End Try
                End If
            Next
            ' subRowquery has been passed to every SQL Server store call across all SIDs. Its
            ' entries are joined with ';' and sent in one WriteBulkEffectivePermissionAsSQLServer
            ' call, and nothing is sent when it is empty. An exception caught by the outer handler
            ' skips this step.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                Dim subData As String = String.Empty
                If subRowquery.Count > 0 Then
                    subData = String.Join(";", subRowquery.ToArray())
                    Call WriteBulkEffectivePermissionAsSQLServer(OutputFolderPath, subData)
                End If

            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreSpecificEffectivePermissionForGroup_File")
        End Try
    End Sub

    ''' <summary>
    ''' Adds a backslash between LogDirectory and the file name only when the folder does not
    ''' already end in one. "C:\Logs" and "a.log" give "C:\Logs\a.log", and "C:\Logs\" gives the
    ''' same; an empty LogDirectory yields "\a.log". strFileName is not changed.
    ''' </summary>
    Public Function CurrentPath(ByRef strFileName As String) As String
        CurrentPath = LogDirectory & IIf(Not Microsoft.VisualBasic.Right(LogDirectory, 1) = "\", "\", "") & strFileName
    End Function

    ''' <summary>
    ''' Appends three lines to the error log: the date as month-day-year with two-digit month and
    ''' day, the time as hours:minutes:seconds after a leading space, then an indented line with
    ''' object-function name, error number and message separated by tabs. An error in these steps
    ''' jumps to Errorhandler, which resumes at CloseLog, so the error does not reach the caller.
    ''' </summary>
    Public Sub WriteToLog(ByVal aErrorNumber As Integer, ByVal aErrorMessage As String, ByVal aObjectName As String, ByVal aFunctionName As String)
        On Error GoTo Errorhandler
        InitLog
        ' FreeFile returns an unused file number. If InitLog fails first, fn keeps its default of
        ' 0 and the test at CloseLog skips the close.
        Dim fn As Short = FreeFile()
        FileOpen(fn, CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"), OpenMode.Append)
        Dim sSp As Int16 = 90 - Len(aObjectName & "-" & aFunctionName)
        PrintLine(fn, Format(Month(Now()), "0#") & "-" & Format(Now().Day, "0#") & "-" & Format(Year(Now()), "####"))
        PrintLine(fn, " " & Format(DateAndTime.Hour(Now), "0#") & ":" & Format(DateAndTime.Minute(Now), "0#") & ":" & Format(Second(Now), "0#"))
        PrintLine(fn, Space(3) & aObjectName & "-" & aFunctionName & Space(2) & vbTab & aErrorNumber & vbTab & aErrorMessage)
CloseLog:
        ' A nonzero Short converts to True, so the file is closed whenever a number was obtained.
        If fn Then
            FileClose(fn)
        End If
        Exit Sub
Errorhandler:
        Resume CloseLog
    End Sub

End Class
