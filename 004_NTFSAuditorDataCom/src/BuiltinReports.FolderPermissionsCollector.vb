' Builds the folder-permission rows of the built-in reports by walking each selected share,
' reading every folder's NTFS security descriptor and turning each access rule into a report row.
' GetSharesPermissionsForFolders hands each share to ForEachReportShare. Its callback collects
' folders with TraverseSubFolders and passes each one to GetFolderObjectPermissions, which stores
' the folder's properties. For Report219, or when IsFolderExists returns False, it goes on through
' GetProcessUserAndGroupFromAceList and GetFolderPermission to ProcessUserAndGroupsFromAceList.
' That last step writes one row per rule, or queues groups in mlstPendingGroups. The methods share
' class fields such as strShareUNCPath, ReportId, AssignedServerName, mdictDomainControllers and
' mdictMembershipAccounts.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Text
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob

Partial Public Class BuiltinReports

#Region "Variables"

    ''' <summary>
    ''' Keyed by resolved account name and filled only while IncludeMembership is on. The first rule
    ''' seen for an account decides the stored share name, object type and server, because later
    ''' rules for the same name are skipped by the ContainsKey check.
    ''' </summary>
    Private mdictMembershipAccounts As New Dictionary(Of String, MemberShipInformation)

#End Region

    ''' <summary>
    ''' Returns, through the ByRef list, the distinct permissions held by an ACE that are not among
    ''' the selected ones, in first-seen order. For example, holding {Read, Write, Read, Modify}
    ''' with selected {Read} gives {Write, Modify}. The ByRef list is assigned only after the loop
    ''' ends, so on an exception the caller's list is left as it was and only a log entry is
    ''' written.
    ''' </summary>
    Sub GetExtraBasicPermissions(HoldingPermisisonsFromACE As List(Of String), SelectedBasicPermissions As List(Of String), ByRef BasicExtraPermissions As List(Of String))
        Dim lstResult As New List(Of String)
        Dim strPermission As String
        Try
            For Each strPermission In HoldingPermisisonsFromACE
                If Not SelectedBasicPermissions.Contains(strPermission) Then
                    ' The second check drops repeats, so a permission held twice still appears
                    ' once in the result.
                    If Not lstResult.Contains(strPermission) Then lstResult.Add(strPermission)
                End If
            Next
            BasicExtraPermissions = lstResult
        Catch Excep As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetExtraBasicPermissions")
        End Try
    End Sub

#Region "Built-in Reports Function Calls"

    ''' <summary>
    ''' Runs a whole report pass over the selected shares. The varShareFoldersList,
    ''' varEnumShareFolderslevel and varSubFolderlevelList arrays are parallel and read by the same
    ''' index, so the two level arrays must be at least as long as the share list. The first pass
    ''' reads ACLs through ForEachReportShare. The second pass re-reads each share's options and
    ''' writes a denial row for the "same location" option. Last, an optional GroupView row is
    ''' written from the shared fields. Only the share list, both table names, the hide flag and the
    ''' domain list are used. The other optional arrays are not read here.
    ''' </summary>
    Public Async Function GetSharesPermissionsForFolders(varShareFoldersList() As Object, varEnumShareFolderslevel() As Object, varSubFolderlevelList() As Object, strTableName1 As String, strTableName2 As String,
                                                    blnHideIdenticalPermissons As Boolean, varShareDomainList() As Object, varshareEnumeration() As Object, Optional varEnumIncludeUptoList() As Object = Nothing, Optional varEnumIncludeOnlyonList() As Object = Nothing,
                                                    Optional varEnumIncludeAfterList() As Object = Nothing, Optional varEnumIncludeLeafList() As Object = Nothing) As Task
        Dim i As Long
        Dim strShareName As String
        Dim strFolderName As String
        Dim strFolderPath As String
        Dim strErrorDescription As String
        Dim strFileEorFolder As String
        Dim intFileCount As Integer
        Dim strFolderOwner As String


        Dim intSubFolderCount As Integer
        Dim boolHasSubFolders As Boolean

        Dim intDirectFileCount As Integer
        Dim intDirectFolderCount As Integer

        Dim intDirectFolderCount_StartPos As Integer

        Dim intDirectFolderCount_EndPos As Integer
        Dim blnIncludesubFolder As Boolean
        Dim strShareFolderName As String = String.Empty

        Dim varEnumSharetmp As Object()
        Dim strSharePath As String

        Dim DomainName As String = ""
        Dim shareEnumVariables As Object()
        Dim strServername As String
        Dim boolFileFoundInSubFolder As Boolean
        Dim booIncludeUpto As Boolean = False
        Dim VarIncludeTempList As Object()

        ' These shared m-prefixed fields are cleared so that values from an earlier run cannot
        ' reach the GroupView row written near the end of this method.
        mintColcount = 0
        mintRowcount = 0
        mstrShareName = ""
        mstrSharePath = ""
        mstrFolderName = ""
        mstrFolderPath = ""
        mStrOwnername = ""
        mStrSpecialPermissionInIDStr = ""
        mStrSpecialPermissionInName = ""
        mStrServerName = ""
        mStrPermission = ""
        mStrBuiltInPermission = ""

        Try
            ' The row writers open CurrentPath(DatabaseName), so it is set before any folder is walked.
            DatabaseName = "NTFSSABR.ark"
            ' An empty share list ends the run here, after DatabaseName has been set and the
            ' shared fields cleared, so nothing is walked or written.
            If varShareFoldersList.Length <= 0 Then Exit Function

            ' Each share folder and its subfolders down to the share's level (with the level flag
            ' set and level 0, the whole tree) get their ACL read.
            ForEachReportShare(varShareFoldersList, varEnumShareFolderslevel, varSubFolderlevelList, strTableName1, strTableName2, varShareDomainList,
                               Sub(strShare, strServer, blnSub, strDomain)
                                   ' The callback runs once per share. It receives the share path,
                                   ' server, include-subfolder flag and domain in that order.
                                   ' Folders are gathered into lstFolders first, and their ACLs
                                   ' are read only afterwards.
                                   Dim lstFolders As New List(Of String)
                                   ' With the include flag off, depth 0 is passed, so only what
                                   ' TraverseSubFolders yields at depth 0 is walked.
                                   TraverseSubFolders(strShare, IIf(blnSub, Subfolderlevel, 0), lstFolders)
                                   ' A level of 0 with the include flag set means no depth limit,
                                   ' so every descendant directory under the share is added
                                   ' through the recursive GetDirectories search.
                                   If blnSub And Subfolderlevel = 0 Then lstFolders.AddRange(Directory.GetDirectories(strShare, "*", SearchOption.AllDirectories))
                                   For Each strFolder As String In lstFolders
                                       ' The server name goes into the parameter called
                                       ' strShareName. Passing False for boolIsExclude lets the
                                       ' folder row be written. GetFolderObjectPermissions is not
                                       ' Async, so each folder is finished before the next one
                                       ' starts.
                                       GetFolderObjectPermissions(strServer, strFolder, False, strDomain)
                                   Next
                               End Sub)

            ' The second pass works on each share again, by index, to handle the level option and
            ' the error rows that the first pass does not write.
            For i = 0 To varShareFoldersList.Length - 1
                ' This sets the shared field that GetFolderObjectPermissions and
                ' GetProcessUserAndGroupFromAceList read to derive the share folder name.
                strShareUNCPath = varShareFoldersList(i)

                Dim strtmpFolderPath As String
                Dim found As Boolean
                Dim vartmp As Object()
                strtmpFolderPath = varShareFoldersList(i)


                ' In VB "\\" is a literal two-character string, so this matches a UNC prefix.
                ' Remove(0, 2) assumes the backslashes are at the start: "\\srv\data" becomes
                ' "srv\data".
                If strShareUNCPath.Contains("\\") Then
                    strFolderPath = strShareUNCPath.Remove(0, 2)
                End If
                strServername = GetServerNameFromUNCPath(strShareUNCPath)

                strSharePath = strShareUNCPath


                Dim varEnumSharePosition As Object
                varEnumSharePosition = varEnumShareFolderslevel(i)
                Dim varSubfolderLevelPosition As Object
                varSubfolderLevelPosition = varSubFolderlevelList(i)

                Dim subfolderlevel As String
                subfolderlevel = varSubfolderLevelPosition


                strShareName = GetShareNameFromUNCPath(strShareUNCPath)
                ' The last two characters of the returned share name are dropped. A name shorter
                ' than two characters makes Remove throw, which ends the whole run in the outer
                ' Catch.
                strShareName = strShareName.Remove(strShareName.Length - 2, 2)


                ' GetParentFolderPath must return exactly four entries for the share to be
                ' processed. Any other count skips the share, and its first entry then replaces
                ' the share path.
                varEnumSharetmp = GetParentFolderPath(varEnumSharePosition)

                If varEnumSharetmp.Length <> 4 Then
                    Continue For
                End If

                strSharePath = varEnumSharetmp(0)


                booIncludeUpto = False
                blnIncludesubFolder = True
                ' In VB, locals declared without an initializer inside a loop body keep their
                ' value from the previous iteration. Once one share sets these flags True, they
                ' stay True for the shares after it.
                Dim boolFileFound As Boolean
                Dim boolIsValid As Boolean
                Dim currentSubFolderLevel As Integer


                ' Only this exact option text marks the share as valid. It sets both flags
                ' together.
                If varEnumSharePosition = "For same location where found with given filter" Then
                    boolFileFound = True
                    boolIsValid = True
                End If

                If boolIsValid Then

                    If Not String.IsNullOrEmpty(mStrErrorString) Then
                        If Not boolFileFound Then
                            Dim tmpStr As String

                            tmpStr = mStrErrorString
                            ' This keeps the text before the first "<" and then appends a fixed
                            ' suffix. For example, "Access denied <x>" becomes "Access denied
                            ' <Failed to collect information>".
                            mStrErrorString = Split(tmpStr, "<")(0)
                            If Not mStrErrorString.Contains("<") Then
                                mStrErrorString = mStrErrorString.Trim() & " <Failed to collect information>"
                            End If

                            tmpStr = Replace(mStrErrorString, "<", " ")
                            tmpStr = Replace(tmpStr, ">", " ")
                            ' tmpStr is rebuilt from mStrErrorString here, so only runs of three
                            ' spaces are collapsed. The angle brackets are removed below: "Access
                            ' denied <Failed to collect information>" ends as "Access denied
                            ' Failed to collect information".
                            tmpStr = Replace(mStrErrorString, "   ", " ")
                            tmpStr = tmpStr.Trim()


                            tmpStr = tmpStr.Replace("<", "")
                            tmpStr = tmpStr.Replace(">", "")
                            strErrorDescription = tmpStr

                            Dim strFolderNameForError As String = GetFolderNameFromUNCPath(strSharePath)
                            strShareFolderName = GetShareNameFromUNCPath(strSharePath)
                            ' The same two-character trim as the share name above is applied, and
                            ' it throws in the same way on names shorter than two characters.
                            strShareFolderName = strShareFolderName.Substring(0, strShareFolderName.Length - 2)

                            ' The True argument is the same flag the error branch of
                            ' GetFolderObjectPermissions passes when it writes its error rows. The
                            ' denial text is appended in angle brackets to the share folder name
                            ' and the path.
                            WriteReportData(strTableName1, strTableName2, "Read permission denied on the selected directory." & strSharePath, strShareFolderName & " <Read permission denied on the selected directory.>", strSharePath & " <Read permission denied on the selected directory.>", strServername, strFolderName, strFolderPath, strShareName, blnHideIdenticalPermissons, True, DomainName)
                        End If

                    End If

                    ' mBoolIsExcludePermissions is used once: it is consumed and reset here. When
                    ' it is not set, the error description is cleared instead.
                    If mBoolIsExcludePermissions Then
                        mBoolIsExcludePermissions = False

                    Else
                        strErrorDescription = String.Empty

                    End If

                End If
                Dim varLeafOptionList() As Object
                Dim intLeafpath As Integer
                intLeafpath = 0

            Next

            ' The check is by substring, so any MainTable name that contains "GroupView" takes
            ' this path.
            If MainTable.Contains("GroupView") Then
                Dim boolCreatePrimaryKey As Boolean
                boolCreatePrimaryKey = True
                Dim strColumnNames As String
                Dim strPrincipalKey As String
                strPrincipalKey = "ID ASC"
                strColumnNames = "[ID] [int] IDENTITY(1,1) primary key, [FolderPath] [nvarchar](2048) NOT NULL,[DomainName] [nvarchar](512),[UserInformation] [nvarchar](400) NOT NULL,[GroupName] [nvarchar](256) NOT NULL,[GroupMember] [nvarchar] (512) NOT NULL, [MemberDisplayName] [nvarchar] (512) NOT NULL, [members] [nvarchar] (4000) NOT NULL, [FolderPermission] [nvarchar](4000) NOT NULL,[Inherited] [nvarchar](64),[IncludeSubFolders] [nvarchar](64),[ApplyTo] [nvarchar](256),[Subject] [nvarchar](256),[LastModified] [datetime],[ScanID][nvarchar](256),[ShareName] [nvarchar](512) NOT NULL,[ServerName] [nvarchar](512) NOT NULL,[AccountStatus] [nvarchar](512) NOT NULL,[SpecialPermissions] [nvarchar](4000),[ShareFolderName] [nvarchar](512),[DommainColumn] [nvarchar](512),[DomainControllerColumn] [nvarchar](512) "

                boolCreatePrimaryKey = False

            End If

            ' The GroupView row is built from the shared m-prefixed fields, plus
            ' strShareFolderName and DomainName as this method last left them. It is skipped when
            ' identical permissions are hidden.
            If Not blnHideIdenticalPermissons Then
                If MainTable.Contains("GroupView") Then
                    WriteGroupViewData(mGroupID, mStrServerName, mStrShareName, mStrFolderName, mStrFolderPath, mStrSID, mStrPermission, mStrIsInherited, mStrApplyTo, mStrSubject, mStrSpecialPermissions, mStrServerName, mStrSpecialPermissionInName, mStrSpecialPermissionInIDStr, mStrAllowDeny, mStrRealSID, mStrGroupMembers, mStrMembersDisplayName, mStrGroupOwner, strShareFolderName, DomainName, "")
                End If
            End If


            ' This resets interactive mode to "N", the value under which
            ' GetFolderObjectPermissions writes each folder path to the status stream, and clears
            ' the exclude flag for the next run.
            IsInteractive = "N"
            mBoolIsExcludePermissions = False


        Catch Excep As Exception
        End Try
    End Function

#Region "Folder Permissions"
    ''' <summary>
    ''' Handles one folder. It derives display names from the shared strShareUNCPath and reads the
    ''' folder's ACL and owner. It then either stores the folder and expands its rules (Report219,
    ''' or when IsFolderExists returns False) or writes a single folder-level row. The first
    ''' parameter holds the server name when called from the share walk. Any exception ends up in
    ''' the Catch, which writes an error row only when IncludeErrorDetails is on.
    ''' </summary>
    Private Function GetFolderObjectPermissions(ByVal strShareName As String, ByVal strSharePath As String, ByVal boolIsExclude As Boolean, ByVal DomainName As String) As Task
        Dim shareFolderCheck As String = String.Empty
        Dim strFolderName As String = String.Empty
        Dim strShareFolderName As String = String.Empty
        Dim strFolderOwner As String = String.Empty
        Dim strAce As String = String.Empty
        Dim strIsInherited As String = String.Empty
        Dim strApplyTo As String = String.Empty
        Dim strIsIncludeSubfolder As String = String.Empty
        Dim BoolHasRights As Boolean = False
        Dim dirSecurity As DirectorySecurity = Nothing
        Dim strNTFSPermission As String = String.Empty

        Try
            strShareFolderName = GetShareFolderNameFromUNCPath(strShareUNCPath)
            ' Path.GetFileName keeps the last path segment, so a value such as "srv\data\hr"
            ' reduces to "hr".
            strShareFolderName = System.IO.Path.GetFileName(strShareFolderName)

            ' The comparison is exact and case-sensitive. Only the share root itself takes the
            ' first branch, where the folder name is the whole UNC path.
            If String.Equals(strShareUNCPath, strSharePath) Then
                strFolderName = strShareUNCPath
                shareFolderCheck = GetShareFolderNameFromUNCPath(strSharePath)
                shareFolderCheck = System.IO.Path.GetFileName(shareFolderCheck)
            Else
                strFolderName = GetShareFolderNameFromUNCPath(strSharePath)
                ' For a subfolder, the folder name is the parent directory with the UNC prefix
                ' restored. For example, "srv\data\hr\pay" gives "\\srv\data\hr".
                strFolderName = System.IO.Path.GetDirectoryName(strFolderName)
                strFolderName = "\\" + strFolderName
                shareFolderCheck = GetShareFolderNameFromUNCPath(strSharePath)
                shareFolderCheck = System.IO.Path.GetFileName(shareFolderCheck)
            End If

            Dim directories As String()
            ' The listing result is not read. Its effect is that a folder whose contents cannot be
            ' listed throws here, and the Catch then records it as an error row.
            If Me.IncludeErrorDetails Then
                directories = System.IO.Directory.GetDirectories(strSharePath)
            End If


            ' A missing or unreadable folder throws here, so the owner lookup and every write
            ' below are skipped for it.
            dirSecurity = System.IO.Directory.GetAccessControl(strSharePath)

            GetFolderOwner(dirSecurity, strShareName, strFolderOwner)

            ' In non-interactive mode, each folder path is written to the validator stream and to
            ' the status file before its rows are stored.
            If IsInteractive = "N" Then
                ValidatorInfo.OpenStream.WriteLine(strSharePath)
                WriteToStatusFile(ValidatorInfo, strSharePath)
            End If

            ' The comparison ignores case. For Report219, and for other reports when
            ' IsFolderExists returns False, rules are expanded only if StoreFolderProperties
            ' returns True.
            If String.Equals(ReportId, "Report219", StringComparison.InvariantCultureIgnoreCase) Then
                If StoreFolderProperties(MainTable, strShareName, strShareFolderName, shareFolderCheck, strSharePath, strFolderOwner, "", "", False) Then
                    GetProcessUserAndGroupFromAceList(strShareFolderName, shareFolderCheck, strSharePath, strShareName, strFolderOwner, DomainName)
                End If
            ElseIf Not IsFolderExists(strSharePath) Then
                If StoreFolderProperties(MainTable, strShareName, strShareFolderName, shareFolderCheck, strSharePath, strFolderOwner, "", "", False) Then
                    GetProcessUserAndGroupFromAceList(strShareFolderName, shareFolderCheck, strSharePath, strShareName, strFolderOwner, DomainName)
                End If

            Else
                Dim strCheckPermission As String
                strCheckPermission = ReportId

                ' With boolIsExclude True, this branch writes nothing at all for the folder.
                If Not boolIsExclude Then
                    ' A folder-level row always carries SAME_AS_PARENT for Apply To and Inherited
                    ' and YES for subfolders. The permission and ACE columns stay empty.
                    strApplyTo = SAME_AS_PARENT
                    strIsInherited = SAME_AS_PARENT
                    strIsIncludeSubfolder = YES

                    If Not String.IsNullOrEmpty(ReportId) Then
                        If String.Equals(ReportId, "Report222", StringComparison.InvariantCultureIgnoreCase) Then
                            ' mblnSelectedAccountsFound is checked again after GetSelectedAccountsFromDB. For
                            ' Report222 a row is written only if mblnSelectedAccountsFound is True at one of the
                            ' two checks.
                            If mblnSelectedAccountsFound Then
                                StoreFolderProperties(MainTable, strShareName, strShareFolderName, shareFolderCheck, strSharePath, strFolderOwner, "", strIsInherited, False)
                                WriteReportData(mstrPermissionTable, strShareName, strShareFolderName, shareFolderCheck, strSharePath, strIsInherited, strApplyTo, strIsIncludeSubfolder, strNTFSPermission, strAce, "", "", "", "", "", "", False, "")
                            Else
                                ' This runs only when no selected accounts have been found yet.
                                ' Its result is read from the shared flag right after the call.
                                GetSelectedAccountsFromDB(ReportId, strShareUNCPath, MainTable, mstrPermissionTable)
                                If mblnSelectedAccountsFound Then
                                    StoreFolderProperties(MainTable, strShareName, strShareFolderName, shareFolderCheck, strSharePath, strFolderOwner, "", strIsInherited, False)
                                    WriteReportData(mstrPermissionTable, strShareName, strShareFolderName, shareFolderCheck, strSharePath, strIsInherited, strApplyTo, strIsIncludeSubfolder, strNTFSPermission, strAce, "", "", "", "", "", "", False, "")
                                End If
                            End If
                        Else
                            ' Any other named report writes its folder row unconditionally.
                            StoreFolderProperties(MainTable, strShareName, strShareFolderName, shareFolderCheck, strSharePath, strFolderOwner, "", strIsInherited, False)
                            WriteReportData(mstrPermissionTable, strShareName, strShareFolderName, shareFolderCheck, strSharePath, strIsInherited, strApplyTo, strIsIncludeSubfolder, strNTFSPermission, strAce, "", "", "", "", "", "", False, "")
                        End If
                    Else
                        ' An empty or missing ReportId is handled the same way as a report other
                        ' than Report222.
                        StoreFolderProperties(MainTable, strShareName, strShareFolderName, shareFolderCheck, strSharePath, strFolderOwner, "", strIsInherited, False)
                        WriteReportData(mstrPermissionTable, strShareName, strShareFolderName, shareFolderCheck, strSharePath, strIsInherited, strApplyTo, strIsIncludeSubfolder, strNTFSPermission, strAce, "", "", "", "", "", "", False, "")
                    End If
                End If
            End If

        Catch Excep As Exception
            Dim Ex As String = String.Empty
            ' In a Catch block, VB's Err object reflects the caught exception. Ex stays empty if
            ' Err.Number is 0, and then no error row is written even with IncludeErrorDetails on.
            If Err.Number <> 0 Then
                Ex = Err.Description
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetFolderObjectPermissions")
            End If

            If Me.IncludeErrorDetails Then
                If Not String.IsNullOrEmpty(Ex) Then
                    ' Only for the SQLite back end are long messages shortened and the names cut
                    ' to 200, 200 and 170 characters before the " <message> " suffix is added. For
                    ' example, a 300-character path keeps its first 170 characters.
                    If ADConnectionManager.BackEndDatabase = NTFSAuditor_BackEnd_Type.Sqlite Then
                        If Ex = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then
                            Ex = "The specified path, file name, or both are too long."
                        End If
                        If strShareFolderName.Length >= 200 Then strShareFolderName = strShareFolderName.Substring(0, 200)
                        If shareFolderCheck.Length >= 200 Then shareFolderCheck = shareFolderCheck.Substring(0, 200)
                        If strSharePath.Length >= 170 Then strSharePath = strSharePath.Substring(0, 170)
                    End If
                    ' Both the folder properties and the report row carry the error text in angle
                    ' brackets, and True marks them as error rows.
                    StoreFolderProperties(MainTable, strShareName, strShareFolderName & " <" & Ex & "> ", shareFolderCheck & " <" & Ex & "> ", strSharePath & " <" & Ex & "> ", strFolderOwner, "", strIsInherited, True)
                    WriteReportData(mstrPermissionTable, strShareName, strShareFolderName & " <" & Ex & "> ", shareFolderCheck & " <" & Ex & "> ", strSharePath & " <" & Ex & "> ", strIsInherited, strApplyTo, strIsIncludeSubfolder, strNTFSPermission, strAce, "", "", "", "", "", "", True, "")

                End If
            End If
        Finally
            dirSecurity = Nothing
            strFolderName = Nothing
            shareFolderCheck = Nothing
            strApplyTo = Nothing
            strNTFSPermission = Nothing
            strIsIncludeSubfolder = Nothing
            strIsInherited = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Expands each access rule of one folder into report rows. Arguments arrive by position from
    ''' GetFolderObjectPermissions: strShareName gets the share folder name, strFolderName gets the
    ''' folder's own name, and strServerName gets the server. A failure reading the ACL is logged,
    ''' and no rows are written for that folder.
    ''' </summary>
    Private Sub GetProcessUserAndGroupFromAceList(ByVal strShareName As String, ByVal strFolderName As String, ByVal strFolderPath As String, ByVal strServerName As String,
                                                  ByVal strFolderOwner As String, ByVal DomainName As String)


        Dim aclAccessRules As System.Security.AccessControl.AuthorizationRuleCollection
        Dim dirSecurity As DirectorySecurity = Nothing
        aclAccessRules = Nothing
        Dim strShareFolderName As String = String.Empty
        Dim strTempServerName As String
        Dim aclAccessRule As FileSystemAccessRule
        Dim rule As AceInformation

        Try

            strTempServerName = GetServerNameFromUNCPath(strFolderPath)
            dirSecurity = System.IO.Directory.GetAccessControl(strFolderPath)

            ' This records the folder being processed in a shared field, before the rules are
            ' read.
            mstrCurrentFolder = strFolderPath


            ' With ExcludeInheritance on, only explicit rules are returned. Identities are always
            ' requested as SecurityIdentifier, which lets ProcessUserAndGroupsFromAceList
            ' DirectCast them without a type check.
            If Me.ExcludeInheritance Then
                aclAccessRules = dirSecurity.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))
            Else
                aclAccessRules = dirSecurity.GetAccessRules(True, True, GetType(System.Security.Principal.SecurityIdentifier))

            End If

            ' The share folder name stored on each rule comes from the shared strShareUNCPath, not
            ' from the strShareName parameter, which goes into rule.ShareName instead.
            strShareFolderName = GetShareFolderNameFromUNCPath(strShareUNCPath)
            strShareFolderName = System.IO.Path.GetFileName(strShareFolderName)


            ' Rules are processed in ACL order. GetFolderPermission catches its own exceptions, so
            ' one failing rule is logged and the rest still run.
            For Each aclAccessRule In aclAccessRules
                rule = New AceInformation
                rule.ace = aclAccessRule
                rule.FolderName = strFolderName
                rule.FolderOwner = strFolderOwner
                rule.FolderPath = strFolderPath
                rule.ShareName = strShareName
                rule.DomainName = DomainName
                rule.ShareFolderName = strShareFolderName
                rule.Servername = strServerName
                ' GetFolderPermission is not Async, so each rule is fully processed before the
                ' next one is built.
                GetFolderPermission(rule)
            Next aclAccessRule
        Catch Excep As Exception
            WriteToLog(Err.Number, Excep.Message, "Built-in Reports", "GetProcessUserAndGroupFromAceList")
        Finally
            aclAccessRules = Nothing
            dirSecurity = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Unpacks an AceInformation into the positional arguments of ProcessUserAndGroupsFromAceList.
    ''' The order matters: ShareFolderName goes before ShareName, and FolderName before FolderPath.
    ''' </summary>
    Private Function GetFolderPermission(ByVal aceInst As AceInformation) As Task
        Try
            ProcessUserAndGroupsFromAceList(aceInst.ace, aceInst.ShareFolderName, aceInst.ShareName, aceInst.FolderName, aceInst.FolderPath, aceInst.Servername, aceInst.FolderOwner, aceInst.DomainName)

        Catch Excep As Exception
            WriteToLog(Err.Number, Excep.Message, "Built-in Reports", "GetFolderPermission")
        End Try
    End Function


    ''' <summary>
    ''' Turns one access rule into one report row. It resolves the SID to an account and picks the
    ''' account's domain. For users it finds a domain controller, caching one per domain, and reads
    ''' the account status. It then builds the rights text, Apply To, Inherited and Allow/Deny
    ''' values and fills placeholders for options that are off. The Disabled/Expired filter can
    ''' suppress the row, and the rest is either written at once or, for groups with member details
    ''' on, queued for later.
    ''' </summary>
    Private Function ProcessUserAndGroupsFromAceList(ByVal aclRule As FileSystemAccessRule, ByVal strShareFolderName As String, ByVal strShareName As String, ByVal strFolderName As String,
                                                     ByVal strFolderPath As String, ByVal strServerName As String, ByVal strFolderOwner As String, ByVal strDomainName As String) As Task

        Dim blnIsHasRights As Boolean = False
        Dim objType As ObjectType
        Dim strAccountType As String = String.Empty
        Dim strAccountName As String = String.Empty
        Dim strADsPath As String = String.Empty
        Dim strTempServerName As String = String.Empty
        Dim strFilePermission As String = String.Empty
        Dim strPermission As String = String.Empty
        Dim strDescription As String = String.Empty
        Dim boolIsOnlyMembership As Boolean = False
        Dim strApplyTo As String = String.Empty
        Dim strIsInherited As String = String.Empty
        Dim strAccessControlType As String = String.Empty
        Dim strAccountCategary As String = String.Empty
        Dim sbMembership As StringBuilder = New StringBuilder()
        Dim strIncludeSIDValue As String = String.Empty
        Dim objAccountStatus As AccountObjectStatus = Nothing
        Dim strSpecialPermission As String = String.Empty
        Dim strUserDomain As String = String.Empty
        Dim objDomainAdmin As Object = Nothing
        Dim obj As Object = Nothing
        Dim sbMemberDetails As StringBuilder = New StringBuilder()
        Dim strDCName As String = ""
        Dim strUserName As String = ""
        Dim strPassword As String = ""
        Dim objDomainInfo As DomainDCInfo = Nothing
        Dim boolisaccountFound As Boolean = False

        Try
            Dim strLookupDomain As String
            Dim strFilePermissions As StringBuilder
            Dim strsResult As String()
            Dim strTempString As String

            strTempServerName = strServerName
            ' AssignedServerName is shared. It is the server column of the rows written below and
            ' the server passed to group-member lookups.
            AssignedServerName = strTempServerName
            strLookupDomain = String.Empty
            ' The DirectCast depends on the rule's identity being a SecurityIdentifier, which the
            ' GetAccessRules call guarantees.
            TranslateAccountSid(DirectCast(aclRule.IdentityReference, SecurityIdentifier), strTempServerName, strAccountName, strAccountType, strLookupDomain)

            If strAccountType = "User" Then
                ' A user's domain comes from the lookup unless it is empty or names Everyone,
                ' BUILTIN, NT AUTHORITY or the local server. For example, "BUILTIN" falls back to
                ' strDomainName. Groups and other types always use strDomainName.
                If Not String.IsNullOrEmpty(strLookupDomain) And Not strLookupDomain.Contains("EVERYONE") And Not strLookupDomain.Contains("BUILTIN") And Not strLookupDomain.Contains("NT AUTHORITY") And Not strLookupDomain.Contains(strTempServerName) Then
                    strUserDomain = strLookupDomain.Trim()
                Else
                    strUserDomain = strDomainName
                End If
            Else
                strUserDomain = strDomainName
            End If

            ' Alias and Group both map to the Group category. Any other type leaves the category
            ' empty and objType at its default value.
            If strAccountType = "Alias" Or strAccountType = "Group" Then
                strAccountCategary = "Group"
                objType = ObjectType.Group
            ElseIf strAccountType = "User" Then
                strAccountCategary = "User"
                objType = ObjectType.User
            ElseIf strAccountType = "Well Known Sid" Then
                strAccountCategary = "Well Known Sid"
                objType = ObjectType.WellKnownSid
            End If

            If strAccountType = "User" Then
                'Find the domain controller here.
                If Not String.IsNullOrEmpty(strUserDomain) Then
                    ' The scan is locked because other code can add to the dictionary. Keys are
                    ' compared without regard to case, so a key stored upper-cased still matches a
                    ' mixed-case domain.
                    SyncLock mdictDomainControllers
                        For Each objDomainEntry As KeyValuePair(Of String, DomainDCInfo) In mdictDomainControllers
                            If String.Equals(objDomainEntry.Key, strUserDomain, StringComparison.InvariantCultureIgnoreCase) Then
                                objDomainInfo = objDomainEntry.Value
                                Exit For
                            End If
                        Next
                    End SyncLock

                    If Not IsNothing(objDomainInfo) Then
                        strDCName = objDomainInfo.DCName
                        strUserName = objDomainInfo.UserName
                        strPassword = objDomainInfo.Password
                        blnIsHasRights = objDomainInfo.IsHasRights
                    Else
                        ' The lookup and the insert share one lock, so two rules for the same new
                        ' domain cannot both add it. When no controller is found, nothing is
                        ' cached, and the next user in that domain tries again.
                        SyncLock mdictDomainControllers
                            GetDomainControllerInfo(strUserDomain, obj, strDCName, strUserName, strPassword, blnIsHasRights)
                            If strDCName = String.Empty Then
                                WriteToLog(0, "Unable to find domain controller.The reported information may be incorrect", "Built-in Reports", "ProcessUserAndGroupsFromAceList")
                            ElseIf Not mdictDomainControllers.ContainsKey(strUserDomain.ToUpper()) Then
                                mdictDomainControllers.Add(strUserDomain.ToUpper(), New DomainDCInfo() With {.DomainName = strUserDomain, .DCName = strDCName, .UserName = strUserName, .Password = strPassword, .IsHasRights = blnIsHasRights})
                            End If
                        End SyncLock

                    End If

                End If

                'Check whether the user is Active or Disabled.
                If Not String.IsNullOrEmpty(strDCName) Then

                    ' Account status is checked only when a controller name is known and an
                    ' ADsPath is found. Otherwise the category stays the plain account type.
                    GetUserADsPath(strAccountName, strADsPath, strUserDomain, strDCName, strUserName, strPassword, blnIsHasRights)

                    If Not String.IsNullOrEmpty(strADsPath) Then
                        ' When the cached entry says the current process has rights, the status
                        ' object gets empty credentials. Otherwise it gets the stored user name
                        ' and password.
                        If blnIsHasRights Then
                            objAccountStatus = New AccountObjectStatus(strADsPath, "", "", False, Nothing, Nothing)
                        Else
                            objAccountStatus = New AccountObjectStatus(strADsPath, strUserName, strPassword, False, Nothing, Nothing)
                        End If
                        Dim intAccountStatus As Integer = 0
                        ' Status text becomes a suffix on the type. "Undetermined" keeps plain
                        ' "User", "Expired, Disabled" gives "User (Expired, Disabled)", and an
                        ' empty status gives "User (Active)".
                        strAccountCategary = objAccountStatus.GetAccountStatus(False, intAccountStatus)
                        If strAccountCategary.Contains("Undetermined") Then
                            strAccountCategary = strAccountType
                        ElseIf Not String.IsNullOrEmpty(strAccountCategary) Then
                            strAccountCategary = strAccountType & " (" & strAccountCategary & ")"
                        Else
                            strAccountCategary = strAccountType & " (Active)"
                        End If
                    End If

                End If

            End If

            boolIsOnlyMembership = False
            ' This returns the basic-rights text and sets, through its ByRef arguments, whether
            ' only the special-permission list applies and that list itself, separated by "#".
            strPermission = InterpretAccessMaskBasicRights(aclRule.FileSystemRights, boolIsOnlyMembership, strFilePermission)

            'Get the Apply to information
            strApplyTo = CStr(GetApplyTo(CShort(aclRule.InheritanceFlags), CShort(aclRule.PropagationFlags), strFolderPath))

            If aclRule.IsInherited Then
                strIsInherited = YES
            Else
                strIsInherited = NO
            End If

            If aclRule.AccessControlType = System.Security.AccessControl.AccessControlType.Allow Then
                strAccessControlType = ALLOW_ONLY
            Else

                strAccessControlType = DENY_ONLY
            End If

            ' While IncludeMembership is on, each resolved account except the unknown one is
            ' recorded once, for expansion later.
            If Me.IncludeMembership And Not strAccountName = UNKNOWN_ACCOUNT Then
                sbMembership.Length = 0
                If Not mdictMembershipAccounts.ContainsKey(strAccountName) Then
                    mdictMembershipAccounts.Add(strAccountName, New MemberShipInformation() With {.strSidValue = strAccountName, .strShareName = strShareFolderName, .objType = objType, .ServerName = strTempServerName})
                End If
            End If


            ' Options that are off write the fixed "Option not selected" text instead of an empty
            ' column.
            If Not Me.IncludeMembership Then
                sbMembership.Clear()
                sbMembership.Append("Option not selected")
            End If

            If Not Me.IncludeSID Then
                strIncludeSIDValue = "Option not selected"
            Else

                strIncludeSIDValue = aclRule.IdentityReference.Value

            End If

            If Not IncludeMember Then
                sbMemberDetails.Clear()
                sbMemberDetails.Append("Option not selected")

            End If


            ' An unresolved account shows UNKNOWN_ACCOUNT as its category too, replacing any
            ' status text.
            If String.Equals(strAccountName, UNKNOWN_ACCOUNT, StringComparison.InvariantCultureIgnoreCase) Then
                strAccountCategary = strAccountName
            End If

            strFilePermissions = New StringBuilder
            ' Each permission line ends with a space and CRLF, and both inner branches append the
            ' same text. For example, "Read#Write#" splits into "Read \r\nWrite \r\n", and the
            ' empty piece after the trailing "#" is skipped.
            If Not boolIsOnlyMembership Then

                If Not String.IsNullOrEmpty(strFilePermissions.ToString) Then
                    strFilePermissions.Append(strPermission).Append(" ").Append(vbCrLf)
                Else
                    strFilePermissions.Append(strPermission).Append(" ").Append(vbCrLf)
                End If
            Else
                strsResult = Split(strFilePermission, "#")
                For Each strTempString In strsResult
                    If Not String.IsNullOrEmpty(strTempString) Then
                        If Not String.IsNullOrEmpty(strFilePermissions.ToString) Then
                            strFilePermissions.Append(strTempString).Append(" ").Append(vbCrLf)
                        Else

                            strFilePermissions.Append(strTempString).Append(" ").Append(vbCrLf)
                        End If
                    End If

                Next
            End If

            ' When either filter option is on, boolisaccountFound is set for a matching category,
            ' and every write below needs it False. For example, with DisabledAccounts on, "User
            ' (Disabled)" and "User (Expired, Disabled)" rules produce no row.
            If DisabledAccounts Or ExpiredAccounts Then
                boolisaccountFound = False
                If DisabledAccounts Then
                    If strAccountCategary = "User (Disabled)" Then
                        boolisaccountFound = True
                    ElseIf strAccountCategary = "User (Expired, Disabled)" Then
                        boolisaccountFound = True

                    End If
                End If

                If ExpiredAccounts Then
                    If strAccountCategary = "User (Expired)" Then
                        boolisaccountFound = True
                    ElseIf strAccountCategary = "User (Expired, Disabled)" Then
                        boolisaccountFound = True
                    End If
                End If
            End If

            ' With member details on, groups and aliases are queued in mlstPendingGroups for later expansion
            ' instead of being written now. Every other account is written at once.
            If Me.IncludeMember And Not strAccountName = UNKNOWN_ACCOUNT Then
                If strAccountType = "Group" Or strAccountType = "Alias" Then


                    If Not boolisaccountFound Then
                        ' For Report219, the group's members are looked up first, using the first
                        ' stored controller for the domain. An empty list throws, and the Catch
                        ' then logs the error without queuing the group.
                        If mstrCurrentReport = "Report219" Then
                            Dim alDomain As List(Of String) = Nothing
                            If strAccountType = "Group" Or strAccountType = "Alias" Then
                                alDomain = ADConnectionManager.GetStoredPasswordsForDomain(strDomainName)
                                Dim strGroupDCName As String
                                strGroupDCName = alDomain(0)

                                ADConnectionManager.FindCredentailsOfConnectionManager(strDomainName, strGroupDCName, strPassword)

                                Dim strGroupMembers As String
                                strGroupMembers = Nothing

                                GetMemebersOfGroup(strAccountName, AssignedServerName, strDomainName, strGroupDCName, strPassword, strFolderPath, strFolderName, strGroupMembers)

                            End If

                            mlstPendingGroups.Add(New GroupMemeberInfo() With {.ServerName = strServerName, .strShareName = strShareFolderName, .strFolderName = strFolderName, .strFolderPath = strFolderPath, .strSidValue = strAccountName, .strPermission = strFilePermissions.ToString, .strIsInherited = strIsInherited, .strApplyTo = strApplyTo, .strAccountType = strAccountCategary, .strAccessType = strAccessControlType, .strObjectSIDValue = strIncludeSIDValue, .IncludegroupMembership = Me.IncludeMembership, .objType = objType})
                        Else
                            mlstPendingGroups.Add(New GroupMemeberInfo() With {.ServerName = strServerName, .strShareName = strShareFolderName, .strFolderName = strFolderName, .strFolderPath = strFolderPath, .strSidValue = strAccountName, .strPermission = strFilePermissions.ToString, .strIsInherited = strIsInherited, .strApplyTo = strApplyTo, .strAccountType = strAccountCategary, .strAccessType = strAccessControlType, .strObjectSIDValue = strIncludeSIDValue, .IncludegroupMembership = Me.IncludeMembership, .objType = objType})
                        End If

                    End If
                ElseIf Not boolisaccountFound Then
                    ' Non-group accounts are written at once with an empty member-details column,
                    ' because member details apply only to groups.
                    WriteReportData(mstrPermissionTable, AssignedServerName, strShareFolderName, strFolderName, strFolderPath, strAccountName,
                                    strFilePermissions.ToString, strIsInherited, strApplyTo, strAccountCategary, strAccessControlType, strIncludeSIDValue, sbMembership.ToString, "", "", "", False, "")
                End If

            ElseIf Not boolisaccountFound Then
                ' Without member details, every account not removed by the filter is written here.
                ' Report219 also runs the group-member lookup before writing.
                If mstrCurrentReport = "Report219" Then
                    Dim alDomain As List(Of String) = Nothing
                    If strAccountType = "Group" Or strAccountType = "Alias" Then
                        alDomain = ADConnectionManager.GetStoredPasswordsForDomain(strDomainName)
                        Dim strGroupDCName As String
                        strGroupDCName = alDomain(0)

                        ADConnectionManager.FindCredentailsOfConnectionManager(strDomainName, strGroupDCName, strPassword)

                        Dim strGroupMembers As String
                        strGroupMembers = Nothing

                        GetMemebersOfGroup(strAccountName, AssignedServerName, strDomainName, strGroupDCName, strPassword, strFolderPath, strFolderName, strGroupMembers)
                    End If
                    WriteReportData(mstrPermissionTable, AssignedServerName, strShareFolderName, strFolderName, strFolderPath, strAccountName,
                                    strFilePermissions.ToString, strIsInherited, strApplyTo, strAccountCategary, strAccessControlType, strIncludeSIDValue, sbMembership.ToString, sbMemberDetails.ToString, "", "", False, "")
                Else

                    WriteReportData(mstrPermissionTable, AssignedServerName, strShareFolderName, strFolderName, strFolderPath, strAccountName,
                                    strFilePermissions.ToString, strIsInherited, strApplyTo, strAccountCategary, strAccessControlType, strIncludeSIDValue, sbMembership.ToString, sbMemberDetails.ToString, "", "", False, "")
                End If

            End If
        Catch Excep As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "ProcessUserAndGroupsFromAceList")

        Finally
            ' The locals are cleared on every exit path, including after a logged exception.
            strAccountType = Nothing
            strAccountName = Nothing
            strTempServerName = Nothing
            strFilePermission = Nothing
            strPermission = Nothing
            strDescription = Nothing
        End Try
    End Function

#End Region

#End Region
End Class
