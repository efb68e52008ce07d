' Builds effective-permission report rows for folder and file resources from their NTFS access
' rules. An ACL is read with Directory.GetAccessControl, and its rules are spread in parallel into
' inclusion, exclusion and well-known-SID dictionaries, which are handed to the ACE-list
' processors. For Report225, the accounts in dictAccountPaths are resolved to SIDs and added to
' those dictionaries instead. GetEffectivePermissionInfoFile turns each SID's allow and deny
' strings into a "#"-separated effective list, expands groups through the dtMembers cache or a
' fresh lookup, and stores one row per member in SQL Server or Access, depending on
' ADConnectionManager.BackEndDatabase. Class fields carry state between these calls:
' AssignedServerName, effectivePermissionsSubGroup, dtMembers and currentReportId.
Imports System.Data.SqlClient
Imports System.DirectoryServices.ActiveDirectory
Imports System.IO
Imports System.Runtime.InteropServices.WindowsRuntime
Imports System.Security
Imports System.Security.AccessControl
Imports System.Security.Cryptography
Imports System.Security.Principal
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Xml.XPath
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.Common
Imports System.Diagnostics.Eventing.Reader
Imports System.DirectoryServices
Imports Pelvera.NTFSAuditor.DynamicAccessControl
Imports DocumentFormat.OpenXml.Office2010.CustomUI
Imports System.Text.RegularExpressions
Partial Public Class BuiltinReports

#Region "Private Variables"
    ''' <summary>
    ''' Members of the group being stored. It is cleared for every SID, and each entry is read
    ''' late-bound through its Members, Type and SubGroup properties.
    ''' </summary>
    Private effectivePermissionsSubGroup As List(Of Object)
    ''' <summary>
    ''' Set to the group name just before GetMemberInformation is called for an account that is not
    ''' cached in dtMembers.
    ''' </summary>
    Private parentFolder As String
    ''' <summary>
    ''' Cache of group memberships, looked up by ServerName and UserName. Its columns are added on
    ''' first use, so a group resolved once on a server is not looked up again.
    ''' </summary>
    Private dtMembers As DataTable
    ''' <summary>
    ''' Scratch column object, reassigned for each missing column added to dtMembers.
    ''' </summary>
    Private colSubGroupMembers As DataColumn
    ''' <summary>
    ''' Compared with the folder path in GetSharePathFromUNCPath. When the two are equal, the path
    ''' is already the share root.
    ''' </summary>
    Private sharePath As String
    ''' <summary>
    ''' Holds the resource path currently being read, set at the start of each ACL pass.
    ''' </summary>
    Private accountName As String
    ''' <summary>
    ''' Passed as the first argument to every store call, so all rows written in a pass carry the
    ''' same report id.
    ''' </summary>
    Private currentReportId As String
#End Region
#Region "Public Variables to store the resource type"
#End Region
    ''' <summary>
    ''' Account name mapped to the list of paths it was found on. Only the Report225 branch reads
    ''' it, taking the first path as the place to resolve the account's SID.
    ''' </summary>
    Private dictAccountPaths As Dictionary(Of String, List(Of String))

    ''' <summary>
    ''' Treats each key of dictExcSidList as a SID string and writes its effective permissions.
    ''' Group accounts are written once per member. Any exception, such as an invalid SID string in
    ''' the SecurityIdentifier constructor, is logged and ends the loop for the remaining SIDs. It
    ''' also skips the final Access member update.
    ''' </summary>
    Private Sub GetEffectivePermissionInfoFile(dictAceList As Dictionary(Of String, String), ByRef dictExcSidList As Dictionary(Of String, String), ByRef recplicateAcee As String, ByRef shareFolderPaths As String, ByRef resourcetype As String)
        Dim strAllow As String = String.Empty
        Dim strDeny As String = String.Empty
        Dim NIAllow As String = String.Empty
        Dim NIDeny As String = String.Empty
        Dim MyMapPermission As String = String.Empty
        Dim CompareString As String = String.Empty
        Dim membersList As New List(Of String)()

        Dim checkInMember As DataRow()
        Dim accountAssignedGroup As String = String.Empty
        Dim strMembers As String
        Dim strSubGroupMembers As String
        Dim StrSearchTermMember As String
        Dim strUserName As String
        Dim IsMemberExists As Boolean = False
        Dim accountType As String = String.Empty
        Dim accountSid As SecurityIdentifier
        Dim MemberSidstr As String

        Try
            For Each item As String In dictExcSidList.Keys

                strAllow = String.Empty
                strDeny = String.Empty
                MyMapPermission = String.Empty
                ' TryGetValue overwrites its output on every call and sets Nothing when the key is
                ' absent. So strAllow, strDeny, NIAllow and NIDeny never carry values over from
                ' the previous SID.
                dictAceList.TryGetValue(item + ALLOW, strAllow)
                dictAceList.TryGetValue(item + DENY, strDeny)
                dictAceList.TryGetValue(item + "$AllowNI", NIAllow)
                dictAceList.TryGetValue(item + "$DenyNI", NIDeny)

                ' Duplicates are dropped before combining, so a permission repeated in one string
                ' does not appear twice in the stored text.
                strAllow = RemoveDuplicatePermissions(strAllow)
                strDeny = RemoveDuplicatePermissions(strDeny)
                NIAllow = RemoveDuplicatePermissions(NIAllow)
                NIDeny = RemoveDuplicatePermissions(NIDeny)

                ' Two-stage merge. First the plain allow and deny strings give MyMapPermission.
                ' That result is appended to the "$AllowNI" allow string, and the combined allow
                ' is resolved against the "$DenyNI" deny string. Only this second result
                ' (CompareString) is kept.
                ComputeEffectivePermissions(strAllow, strDeny, MyMapPermission)
                NIAllow = NIAllow & MyMapPermission
                ComputeEffectivePermissions(NIAllow, NIDeny, CompareString)
                CompareString = RemoveDuplicatePermissions(CompareString)

                ' MyMapPermission is reset and refilled, so the stored text is the second-stage
                ' result, not the first.
                MyMapPermission = ""
                MyMapPermission &= CompareString


                MyMapPermission = RemoveDuplicatePermissions(MyMapPermission)

                accountSid = New SecurityIdentifier(item)


                accountAssignedGroup = String.Empty
                Dim sb As New StringBuilder()
                ' The group name and account type used for the membership lookup and for every row
                ' below come from this call's output arguments. The lookup is made against
                ' AssignedServerName.
                TranslateAccountSid(accountSid, AssignedServerName, accountAssignedGroup, accountType, "")
                effectivePermissionsSubGroup.Clear()
                strMembers = String.Empty
                strUserName = String.Empty
                strSubGroupMembers = String.Empty
                IsMemberExists = False
                checkInMember = Nothing
                ' Members are expanded only when IncludeMember is set and the account resolved as
                ' "Group" or "Alias". User and other accounts keep an empty sub-group list and
                ' produce a single row.
                If IncludeMember Then
                    If (accountType = "Group" Or accountType = "Alias") Then
                        ' Each column is added only if missing, so the first group encountered
                        ' creates the cache schema and later groups reuse it.
                        If Not dtMembers.Columns.Contains("ServerName") Then
                            colSubGroupMembers = New DataColumn
                            colSubGroupMembers.ColumnName = "ServerName"
                            colSubGroupMembers.DataType = System.Type.GetType("System.String")
                            dtMembers.Columns.Add(colSubGroupMembers)
                        End If

                        If Not dtMembers.Columns.Contains("UserName") Then
                            colSubGroupMembers = New DataColumn
                            colSubGroupMembers.ColumnName = "UserName"
                            colSubGroupMembers.DataType = System.Type.GetType("System.String")
                            dtMembers.Columns.Add(colSubGroupMembers)
                        End If

                        If Not dtMembers.Columns.Contains("Members") Then
                            colSubGroupMembers = New DataColumn
                            colSubGroupMembers.ColumnName = "Members"
                            colSubGroupMembers.DataType = System.Type.GetType("System.String")
                            dtMembers.Columns.Add(colSubGroupMembers)
                        End If

                        If Not dtMembers.Columns.Contains("MemberType") Then
                            colSubGroupMembers = New DataColumn
                            colSubGroupMembers.ColumnName = "MemberType"
                            colSubGroupMembers.DataType = System.Type.GetType("System.String")
                            dtMembers.Columns.Add(colSubGroupMembers)
                        End If

                        If Not dtMembers.Columns.Contains("SubGroupMembers") Then
                            colSubGroupMembers = New DataColumn
                            colSubGroupMembers.ColumnName = "SubGroupMembers"
                            colSubGroupMembers.DataType = System.Type.GetType("System.String")
                            dtMembers.Columns.Add(colSubGroupMembers)
                        End If

                        If dtMembers.Rows.Count > 0 Then
                            ' Single quotes are doubled because DataTable.Select parses the filter
                            ' as an expression. For example, a group named O'Brien becomes
                            ' 'O''Brien'.
                            StrSearchTermMember = "ServerName ='" & Replace(AssignedServerName, "'", "''") & "' And  UserName = '" & Replace(accountAssignedGroup, "'", "''") & "'"
                            checkInMember = dtMembers.Select(StrSearchTermMember)
                            If checkInMember.Length > 0 Then
                                IsMemberExists = True
                            Else
                                IsMemberExists = False
                            End If
                        End If

                        If (IsMemberExists = True) Then
                            For jj As Integer = 0 To checkInMember.Length - 1 Step 1
                                ' Reads columns 2, 3 and 4 by position. These match Members,
                                ' MemberType and SubGroupMembers only when the table's columns
                                ' were created in the order above, on an empty table.
                                WriteGroupMembersToList(checkInMember(jj).Item(2), checkInMember(jj).Item(3), checkInMember(jj).Item(4))
                            Next
                        Else
                            ' Cache miss: the list is cleared again and filled by a fresh
                            ' membership lookup on AssignedServerName.
                            parentFolder = accountAssignedGroup
                            effectivePermissionsSubGroup.Clear()
                            GetMemberInformation(mGlob.ObjectType.Group, accountAssignedGroup, AssignedServerName)
                        End If
                    End If
                End If

                ' Turns the "#"-separated permission string into display text, one non-empty entry
                ' per line, each followed by a space. For example, "Read#Write#" becomes "Read
                ' \r\nWrite \r\n"; empty segments from leading or trailing "#" are skipped.
                Dim permission() As String = Split(MyMapPermission, "#")
                If Not IsArrayEmpty(permission) Then
                    For counter As Integer = 0 To permission.Length - 1
                        If Not String.IsNullOrEmpty(permission(counter)) Then
                            If Not String.IsNullOrEmpty(sb.ToString()) Then
                                sb.Append(permission(counter)).Append(" ").Append(vbNewLine)
                            Else
                                sb.Append(permission(counter)).Append(" ").Append(vbNewLine)
                            End If
                        End If
                    Next
                End If

                ' SQL Server rows go through StoreEffectivePermissionForUserOLEDB. Access rows go
                ' through StoreEffectivePermissionForUser, which takes accountType in a different
                ' position and also receives membersList.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                    ' Rows here are stored with an empty permission text.
                    If isFullcontrol(permission) Then

                        ' Rows are fanned out: one per sub-group member when the list has entries.
                        ' Otherwise a single row is stored with the empty strMembers, strUserName
                        ' and strSubGroupMembers reset above. The member's Type value is passed in
                        ' the user-name argument.
                        If effectivePermissionsSubGroup.Count > 0 Then
                            For Each member As Object In effectivePermissionsSubGroup
                                strMembers = member.Members
                                strUserName = member.Type
                                strSubGroupMembers = member.SubGroup
                                StoreEffectivePermissionForUserOLEDB(currentReportId, AssignedServerName, recplicateAcee, shareFolderPaths, resourcetype, accountAssignedGroup, "", "", "", "Explicitly assigned group", strMembers, strUserName, strSubGroupMembers, False, accountType)
                            Next

                        Else
                            StoreEffectivePermissionForUserOLEDB(currentReportId, AssignedServerName, recplicateAcee, shareFolderPaths, resourcetype, accountAssignedGroup, "", "", "", "Explicitly assigned group", strMembers, strUserName, strSubGroupMembers, False, accountType)
                        End If

                    End If

                    ' Rows in this branch are stored with the literal text "Full control". The
                    ' Else branch stores the line-per-permission text built in sb.
                    If IsArrayEmpty(permission) Then

                        If effectivePermissionsSubGroup.Count > 0 Then
                            For Each member As Object In effectivePermissionsSubGroup
                                strMembers = member.Members
                                strUserName = member.Type
                                strSubGroupMembers = member.SubGroup
                                StoreEffectivePermissionForUserOLEDB(currentReportId, AssignedServerName, recplicateAcee, shareFolderPaths, resourcetype, accountAssignedGroup, "Full control", "", "", "Explicitly assigned group", strMembers, strUserName, strSubGroupMembers, False, accountType)
                            Next
                        Else
                            StoreEffectivePermissionForUserOLEDB(currentReportId, AssignedServerName, recplicateAcee, shareFolderPaths, resourcetype, accountAssignedGroup, "Full control", "", "", "Explicitly assigned group", strMembers, strUserName, strSubGroupMembers, False, accountType)

                        End If

                    Else
                        If effectivePermissionsSubGroup.Count > 0 Then
                            For Each member As Object In effectivePermissionsSubGroup
                                strMembers = member.Members
                                strUserName = member.Type
                                strSubGroupMembers = member.SubGroup
                                StoreEffectivePermissionForUserOLEDB(currentReportId, AssignedServerName, recplicateAcee, shareFolderPaths, resourcetype, accountAssignedGroup, sb.ToString(), "", "", "Explicitly assigned group", strMembers, strUserName, strSubGroupMembers, False, accountType)
                            Next
                        Else
                            StoreEffectivePermissionForUserOLEDB(currentReportId, AssignedServerName, recplicateAcee, shareFolderPaths, resourcetype, accountAssignedGroup, sb.ToString(), "", "", "Explicitly assigned group", strMembers, strUserName, strSubGroupMembers, False, accountType)
                        End If

                    End If

                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Same layout as the SQL Server branch. The same membersList instance is
                    ' passed to every Access store call so entries can accumulate across all SIDs.
                    If isFullcontrol(permission) Then
                        If effectivePermissionsSubGroup.Count > 0 Then
                            For Each member As Object In effectivePermissionsSubGroup
                                strMembers = member.Members
                                strUserName = member.Type
                                strSubGroupMembers = member.SubGroup
                                StoreEffectivePermissionForUser(currentReportId, AssignedServerName, recplicateAcee, shareFolderPaths, resourcetype, accountAssignedGroup, "", "", "", accountType, "Explicitly assigned group", strMembers, strUserName, strSubGroupMembers, membersList)
                            Next
                        Else
                            StoreEffectivePermissionForUser(currentReportId, AssignedServerName, recplicateAcee, shareFolderPaths, resourcetype, accountAssignedGroup, "", "", "", accountType, "Explicitly assigned group", strMembers, strUserName, strSubGroupMembers, membersList)
                        End If

                    End If
                    If IsArrayEmpty(permission) Then
                        If effectivePermissionsSubGroup.Count > 0 Then
                            For Each member As Object In effectivePermissionsSubGroup
                                strMembers = member.Members
                                strUserName = member.Type
                                strSubGroupMembers = member.SubGroup
                                StoreEffectivePermissionForUser(currentReportId, AssignedServerName, recplicateAcee, shareFolderPaths, resourcetype, accountAssignedGroup, "Full control", "", "", accountType, "Explicitly assigned group", strMembers, strUserName, strSubGroupMembers, membersList)
                            Next
                        Else
                            StoreEffectivePermissionForUser(currentReportId, AssignedServerName, recplicateAcee, shareFolderPaths, resourcetype, accountAssignedGroup, "Full control", "", "", accountType, "Explicitly assigned group", strMembers, strUserName, strSubGroupMembers, membersList)
                        End If

                    Else
                        If effectivePermissionsSubGroup.Count > 0 Then
                            For Each member As Object In effectivePermissionsSubGroup
                                strMembers = member.Members
                                strUserName = member.Type
                                strSubGroupMembers = member.SubGroup
                                StoreEffectivePermissionForUser(currentReportId, AssignedServerName, recplicateAcee, shareFolderPaths, resourcetype, accountAssignedGroup, sb.ToString(), "", "", accountType, "Explicitly assigned group", strMembers, strUserName, strSubGroupMembers, membersList)
                            Next
                        Else
                            StoreEffectivePermissionForUser(currentReportId, AssignedServerName, recplicateAcee, shareFolderPaths, resourcetype, accountAssignedGroup, sb.ToString(), "", "", accountType, "Explicitly assigned group", strMembers, strUserName, strSubGroupMembers, membersList)
                        End If

                    End If
                End If
            Next


            ' After all SIDs are done, the collected Access entries are joined with ";" into one
            ' update. For example, entries "A" and "B" become "A;B". Nothing is written when the
            ' list is empty.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                MemberSidstr = String.Empty
                If membersList.Count > 0 Then
                    MemberSidstr = String.Join(";", membersList.ToArray)
                    StoreEffectivePermissionFOLDERFILEAccessUpdate(currentReportId, MemberSidstr)

                End If
            End If
        Catch ex As Exception
            ' Err reflects the caught exception, so its number and description are logged under
            ' the report's category.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "StoreEffectivePermission_File")
        End Try

    End Sub


    '
    ' Summary:
    '     This procedure is used to Get resource Type irrespective of whether its folder or 
    '     file for given path i.e You need not specify its a file or a folder 
    '
    ' Parameters:
    '   resourceName: Specify the resource path
    Private Sub CheckResourceType(resourceName As String, ByRef resourceType As String)
        ' File.Exists returns False for directories, for missing paths and for paths that cannot
        ' be checked. So anything that is not a readable existing file is classified as
        ' TYPE_FOLDER.
        Try
            If File.Exists(resourceName) Then
                resourceType = TYPE_FILE
            Else
                resourceType = TYPE_FOLDER
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CheckResourceType")
        End Try
    End Sub

    '
    ' Summary:
    '     This procedure removes the leading \\ from a share folder UNC path
    '
    ' Parameters:
    '   ShareFolderUNCPath: Specify the share folder UNC path
    '   strShareName: the UNC path without its leading \\
    '
    Public Sub GetShareFolderNameFromUNCPathForFile(ShareFolderUNCPath As String, ByRef strShareName As String)
        Try
            ' For example, "\\srv\share" becomes "srv\share". A path without the leading "\\"
            ' leaves strShareName unchanged, because it is ByRef and keeps the caller's value.
            If ShareFolderUNCPath.StartsWith("\\") Then

                strShareName = ShareFolderUNCPath.Remove(0, 2)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetShareFolderNameFromUNCPathForFile")
        End Try
    End Sub
    '
    ' Summary:
    '     This procedure is used to Get the share folder UNC path of a folder path
    '
    ' Parameters:
    '   StrFolderPath: Specify the resource 
    '   strSharePath: Share folder UNC path of the entered path
    '   blideal: when set, the entered path is returned as it is
    Private Sub GetSharePathFromUNCPath(ByVal StrFolderPath As String, ByRef strSharePath As String, Optional ByVal blideal As Boolean = False)
        Dim strShareName As String = String.Empty
        Try
            ' Unless blideal is set or the path equals the sharePath field, the share path is
            ' derived by taking the name from GetShareFolderNameFromUNCPath and dropping its last
            ' segment with Path.GetDirectoryName, then prefixing "\\". For example, a name of
            ' "srv\share\dir" gives "\\srv\share".
            If Not blideal Then
                If Not String.Equals(sharePath, StrFolderPath) Then
                    strShareName = GetShareFolderNameFromUNCPath(StrFolderPath)
                    strShareName = Path.GetDirectoryName(strShareName)
                    strShareName = "\\" & strShareName
                    strSharePath = strShareName
                Else
                    strSharePath = StrFolderPath
                End If
            Else
                strSharePath = StrFolderPath
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetSharePathFromUNCPathForStoring")

        Finally
            ' Clearing the local only releases the reference; strSharePath has already been
            ' assigned.
            strShareName = Nothing
        End Try

    End Sub


    Public Function CreateTrimmedPath(ByVal Input As String) As String
        Dim Output As String = String.Empty
        Dim temp As String = String.Empty
        Try

            ' Only the SQL Server backend trims. For any other backend, Output stays String.Empty
            ' and that is what is returned.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                ' Inputs of 240 characters or more are shortened. If a "<" is present, the first
                ' 185 characters are kept, then "...", then everything from the first "<" onward.
                ' For example, a 300-character input with "<" at index 250 yields 185 + 3 + 50 =
                ' 238 characters. Without "<", the result is the first 240 characters plus "...".
                If Input.Length >= 240 Then
                    If Input.Contains("<") Then
                        Output = Input.Substring(0, 185)
                        temp = Input.Substring(Input.IndexOf("<"))
                        Output = Output + "..." + temp
                    Else
                        Output = Input.Substring(0, 240) + "..."
                    End If
                Else
                    Output = Input
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "CreateTrimmedPath")

        End Try
        Return Output
    End Function

    ''' <summary>
    ''' Reads the folder's ACL and sorts its rules into the dictionaries the ACE-list processors
    ''' consume. AssignedServerName and accountName are set first because later steps in the pass
    ''' read them.
    ''' </summary>
    Private Sub SeperateUserAndGroupsFromAceListUsingDictionaryFOLDERFILE(ByRef _fso As String, ByRef sharePath As String, ByRef resourceName As String, path As String, resourceType As String)
        Dim dictExcSidList As Dictionary(Of String, String)
        Dim res As ParallelLoopResult
        Dim rd As DirectorySecurity = Nothing
        Dim rules As AuthorizationRuleCollection = Nothing
        Dim serverNameFromUNCPartial As String = String.Empty
        Dim dictFinalInclusion As New Dictionary(Of String, String)
        Dim dictFinalExclusion As New Dictionary(Of String, String)
        Dim dictAllIncPer As New Dictionary(Of String, String)
        Dim dictInheritPerInc As New Dictionary(Of String, String)
        Dim dictInheritPerExc As New Dictionary(Of String, String)
        Dim dictWellKnownSid As New Dictionary(Of String, String)
        dictExcSidList = New Dictionary(Of String, String)
        Dim po As ParallelOptions
        Dim accesscontrolType As String = ""
        po = New ParallelOptions()

        Try
            serverNameFromUNCPartial = GetServerNameFromUNCPath(resourceName)
            AssignedServerName = serverNameFromUNCPartial
            accountName = resourceName

            ' With ExcludeInheritance, only explicit rules are taken; otherwise inherited rules
            ' are included too. Rules are returned as SecurityIdentifier values so the
            ' dictionaries are keyed by SID string.
            rd = Directory.GetAccessControl(resourceName)
            If ExcludeInheritance = True Then
                rules = rd.GetAccessRules(True, False, GetType(SecurityIdentifier))
            Else
                rules = rd.GetAccessRules(True, True, GetType(SecurityIdentifier))
            End If

            ' GetAceList receives the same security descriptor along with accesscontrolType. That
            ' value is then passed to both processors below.
            GetAceList(rd, path, accesscontrolType)
            po.MaxDegreeOfParallelism = Environment.ProcessorCount
            ' Runs one iteration per rule, using up to one worker per processor. Every iteration
            ' receives the same dictionary instances.
            res = Parallel.For(0, rules.Count, po, Sub(index)
                                                       AddAccessRuleToDictionaryFOLDERFILE(CType(rules(index), FileSystemAccessRule), serverNameFromUNCPartial, dictInheritPerInc, dictFinalInclusion, dictInheritPerExc, dictFinalExclusion, dictWellKnownSid, dictAllIncPer)
                                                   End Sub)

            ' IsCompleted is False only when the loop was stopped early, which is logged below. An
            ' exception thrown inside the loop surfaces as an AggregateException and goes to the
            ' Catch.
            If res.IsCompleted Then
                ' Every report other than "Report225" is processed directly from the rule
                ' dictionaries. "Report225" also adds the accounts listed in dictAccountPaths.
                If Not ReportId = "Report225" Then


                    ProcessAceListFOLDERFILE(dictInheritPerInc, dictFinalInclusion, dictInheritPerExc, dictFinalExclusion, dictWellKnownSid, dictAllIncPer, _fso, sharePath, resourceName, resourceType, accesscontrolType)
                Else
                    For Each acckey As String In dictAccountPaths.Keys

                        Dim assignedAccountSid As String = String.Empty
                        Dim permissoionList As String = String.Empty
                        Dim accountType As String = String.Empty
                        Dim InheritedFrom As String = String.Empty
                        Dim lsAccount As New List(Of String)()
                        Dim acttName As String = String.Empty
                        acttName = acckey
                        ' The SID is resolved against the account's first recorded path, falling
                        ' back to the current path when that gives nothing. Accounts with an empty
                        ' path list get no SID.
                        dictAccountPaths.TryGetValue(acckey, lsAccount)
                        If Not IsInteractive = "Y" Then
                            If lsAccount.Count > 0 Then
                                If Not String.IsNullOrEmpty(lsAccount.Item(0).ToString()) Then
                                    assignedAccountSid = GetAccountSid(acckey, lsAccount.Item(0).ToString())
                                End If
                                If String.IsNullOrEmpty(assignedAccountSid) Then
                                    assignedAccountSid = GetAccountSid(acckey, path)
                                End If
                            End If
                        Else
                            If lsAccount.Count > 0 Then
                                If Not String.IsNullOrEmpty(lsAccount.Item(0).ToString()) Then
                                    assignedAccountSid = GetAccountSid(acckey, lsAccount.Item(0).ToString())
                                End If
                                If String.IsNullOrEmpty(assignedAccountSid) Then
                                    assignedAccountSid = GetAccountSid(acckey, path)
                                End If
                            End If

                        End If

                        ' The account is translated against the current path. If it maps to
                        ' UNKNOWN_ACCOUNT, or no SID was found, a log entry is written and
                        ' processing continues.
                        If Not String.IsNullOrEmpty(assignedAccountSid) Then
                            Dim accountSid As New SecurityIdentifier(assignedAccountSid)
                            TranslateAccountSid(accountSid, path, permissoionList, accountType, "")
                            If String.Equals(permissoionList, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then
                                WriteToLog(Err.Number, "Unable to translate the account" + Space(1) + acttName + Space(1) + "on" + Space(1) + path, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionaryFolderFile")
                            End If
                        Else
                            WriteToLog(Err.Number, "Unable to translate the account" + Space(1) + acttName + Space(1) + "on" + Space(1) + path, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionaryFolderFile")
                        End If


                        ' An account is added only when its translated name matches the dictionary
                        ' key, ignoring case. Its type decides which pair of dictionaries receives
                        ' it. Each receives an "NEXP" marker plus an empty "$AllowNI" entry.
                        ' ContainsKey guards keep repeated SIDs from triggering Dictionary.Add's
                        ' duplicate-key exception.
                        If String.Compare(acttName, permissoionList, True) = 0 Then
                            Select Case accountType
                                Case "User"
                                    If Not dictExcSidList.ContainsKey(assignedAccountSid) Then
                                        dictExcSidList.Add(assignedAccountSid, assignedAccountSid)
                                    End If
                                    If Not dictInheritPerInc.ContainsKey(assignedAccountSid) Then
                                        dictInheritPerInc.Add(assignedAccountSid, "NEXP")
                                        dictFinalInclusion.Add(assignedAccountSid + "$AllowNI", "")
                                    End If
                                Case "Group", "Alias"
                                    If Not dictExcSidList.ContainsKey(assignedAccountSid) Then
                                        dictExcSidList.Add(assignedAccountSid, assignedAccountSid)
                                    End If
                                    If Not dictInheritPerExc.ContainsKey(assignedAccountSid) Then
                                        dictInheritPerExc.Add(assignedAccountSid, "NEXP")
                                        dictFinalExclusion.Add(assignedAccountSid + "$AllowNI", "")
                                    End If
                                Case "Well Known Sid"
                                    If Not dictExcSidList.ContainsKey(assignedAccountSid) Then
                                        dictExcSidList.Add(assignedAccountSid, assignedAccountSid)
                                    End If
                                    If Not dictWellKnownSid.ContainsKey(assignedAccountSid) Then
                                        dictWellKnownSid.Add(assignedAccountSid, "NEXP")
                                        dictAllIncPer.Add(assignedAccountSid + "$AllowNI", "")
                                    End If
                            End Select
                        End If
                    Next

                    ' dictExcSidList is passed so the processor handles exactly the SIDs collected
                    ' from dictAccountPaths.
                    ProcessAceListFOLDERFILEForAccounts(dictInheritPerInc, dictFinalInclusion, dictInheritPerExc, dictFinalExclusion, dictWellKnownSid, dictAllIncPer, _fso, sharePath, resourceName, resourceType, dictExcSidList, accesscontrolType)

                End If

            Else
                WriteToLog(Err.Number, "parallel loop not completed for " + resourceName, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionaryFOLDERFILE")
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SeperateUserAndGroupsFromAceListUsingDictionaryFOLDERFILE")
        End Try
    End Sub


    ''' <summary>
    ''' Reads a folder's access rules using the same ExcludeInheritance choice as the FOLDERFILE
    ''' routine and sets accountName to the resource path. Errors are logged with the exception
    ''' message.
    ''' </summary>
    Private Sub GetSeperateUserAndGroupsFromAceListUsingDictionary(path As String, accesscontrolType As String, resourceName As String, _fso As String, sharePath As String, resourceType As String)
        Dim rules As AuthorizationRuleCollection
        Dim security As DirectorySecurity = Nothing
        rules = Nothing
        Dim po As ParallelOptions
        Dim serverNameFromUNCPartial As String = String.Empty
        po = New ParallelOptions()

        Try
            serverNameFromUNCPartial = GetServerNameFromUNCPath(resourceName)
            security = Directory.GetAccessControl(resourceName)
            accountName = resourceName
            ' True, False keeps explicit rules only; True, True adds inherited ones.
            If ExcludeInheritance = True Then
                rules = security.GetAccessRules(True, False, GetType(SecurityIdentifier))
            Else
                rules = security.GetAccessRules(True, True, GetType(SecurityIdentifier))
            End If

            po.MaxDegreeOfParallelism = Environment.ProcessorCount


            For Each rule As FileSystemAccessRule In rules

            Next

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "GetSeperateUserAndGroupsFromAceListUsingDictionary")
        Finally
            ' Both locals are released in Finally, whether or not reading the ACL succeeded.
            security = Nothing
            rules = Nothing

        End Try

    End Sub


End Class
