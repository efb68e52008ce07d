' Collects permission and Central Access Policy report rows for each path in SharedFolderList. The
' public Search methods walk every selected path. Depending on the sub-directory, sub-file,
' leaf-node and level flags, they pass folders and files to traversal and collector routines, then
' collect the selected path itself. The collectors read the explicit access rules of a file or
' folder, with identities given as SIDs. They keep the rules that match the selected accounts, the
' replacement accounts or, in the Exist variants, every account, and give each one to a Store
' routine. The class fields below are overwritten as these calls run, so their values describe
' only the call in progress. No exception leaves these methods: each catch clears
' IsErrorFreeStatus, adds to ErrorDescription and writes to the log.
Imports System.IO
Imports System.Security.AccessControl
Imports NTFSSecurityManagementSuiteCommon.mGlob

Partial Public Class PermissionManager
    ''' <summary>
    ''' Apply-to text of the rule being stored. Each collector sets it from GetApplyTo just before
    ''' calling a Store routine, so it holds only the latest rule's value.
    ''' </summary>
    Dim strApplyTo As String
    ''' <summary>
    ''' SID string of the account now being matched, reset by GetSidValue for every account in turn.
    ''' An empty value means the account could not be resolved for that path.
    ''' </summary>
    Dim strAccountSID As String
    ''' <summary>
    ''' Serves as the For Each control variable of the Search methods, so during a search it names
    ''' the selected path being processed.
    ''' </summary>
    Dim strPath As String
    ''' <summary>
    ''' Top-level selected path that the recursive walkers pass to SetStausTextnew while they
    ''' descend, so the status line keeps showing which selection is active.
    ''' </summary>
    Dim strSelectedPath As String

    ''' <summary>
    ''' Reports the explicit rules of one file that belong to any account in
    ''' SelectedReplaceAccounts. It is the replace-account counterpart of
    ''' CollectSelectedAccountFilePermissions and stores through StoreCollectedPermissionsforReplace
    ''' instead of StoreCollectedPermissions.
    ''' </summary>
    Private Sub CollectSelectedReplaceAccountFilePermissions(ByVal strFile As String)
        Dim ReplaceAccountToPermission As System.Security.AccessControl.FileSystemRights


        Try

            Dim strFileInfo As FileInfo = New FileInfo(strFile)
            'Declare the required variable
            ReplaceAccountToPermission = Nothing
            Dim filesecurity As FileSecurity = Nothing

            Dim acl As AuthorizationRuleCollection = Nothing
            Dim ReplaceAccountToIsInerithance As Boolean = False


            Dim ReplaceAccountToApplyTo As String = String.Empty
            Dim ReplaceAccountToProtocol As String = String.Empty
            Dim ReplaceAccountToAccountName As String = String.Empty
            Dim ReplaceAccountToPermissionType As String = String.Empty
            Dim ReplaceAccountToPermissionList As String = String.Empty
            Dim ReplaceAccountToSrnotation As String = String.Empty

            ReplaceAccountToProtocol = GetServerNameFromUNCPath(strFile)
            ' The access rules are read once per file, before the account loop, so every account
            ' is matched against the same rule collection.
            filesecurity = System.IO.File.GetAccessControl(strFile)
            ' The arguments include explicit rules, exclude inherited ones, and return identities
            ' as SecurityIdentifier. IdentityReference.ToString therefore yields the SID string
            ' form that can be compared with strAccountSID.
            acl = filesecurity.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))


            ' The status line is set per account, so for a file with three replacement accounts it
            ' changes three times.
            For Each currentAccount In SelectedReplaceAccounts
                SetStausTextnew(strFile, currentAccount, "Collecting permissions report...", "")
                ' The SID is resolved with the file path as context. An account that resolves for
                ' one path but not another is reported only for the path where it fails.
                strAccountSID = GetSidValue(currentAccount, strFile)
                If strAccountSID <> String.Empty Then

                    For Each accessRule As System.Security.AccessControl.FileSystemAccessRule In acl

                        'Removed the Files for the Inherited permission charles 2614
                        If accessRule.IsInherited = False Then

                            ' The comparison is case-insensitive SID text against SID text. One
                            ' account can match several rules, for example an Allow and a Deny
                            ' rule, and each match becomes its own stored row.
                            If (String.Equals(strAccountSID, accessRule.IdentityReference.ToString, StringComparison.InvariantCultureIgnoreCase)) = True Then

                                'Get File User 
                                ReplaceAccountToPermissionList = SeperateBasicandAdvancedPermission(accessRule.FileSystemRights)

                                'Apply To
                                strApplyTo = GetApplyTo(accessRule.InheritanceFlags, accessRule.PropagationFlags, strFile)

                                'Allow or Deny permission
                                ReplaceAccountToPermissionType = (accessRule.AccessControlType.ToString)
                                ReplaceAccountToIsInerithance = True

                                ' Every stored row passes "No" as the last argument, which agrees
                                ' with only rules whose IsInherited is False getting this far.
                                StoreCollectedPermissionsforReplace(strFile, currentAccount, ReplaceAccountToPermissionList, ReplaceAccountToPermissionType, strApplyTo, "No")

                            End If
                        End If

                    Next
                Else
                    ' An unresolved account marks the whole run as not error-free. Its message is
                    ' added only once, however many files report it, while the log gets an entry
                    ' for each file.
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains("Unable to Find the Permissions of Account" & currentAccount) Then
                        ErrorDescription.Add("Unable to Find the Permissions of Account" & currentAccount)
                    End If
                    WriteToLog(Err.Number, "Unable to Find the Permission of Account" & currentAccount, "DataCom-Permission Manager", "CollectSelectedReplaceAccountFilePermissions")
                End If

            Next


        Catch ex As Exception
            IsErrorFreeStatus = False
            ' The Contains check keeps ErrorDescription free of repeated messages, whereas
            ' WriteToLog below runs for every failure.
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedReplaceAccountFilePermissions")
        End Try
    End Sub
    ''' <summary>
    ''' Entry point for the selected-account permission report. For each selected path it picks one
    ''' folder traversal by flag priority, then a file pass, then collects the folder itself. A
    ''' plain file is collected directly, and a missing path is recorded as an error.
    ''' </summary>
    Public Sub SearchselectedAccountpathPermissions(ByVal strTaskName As String, ByVal ApplySubDir As Boolean, ByVal ApplysubFiles As Boolean, ByVal ApplyLeafNodes As Boolean)
        Try

            ' ZapDataTable is called once before the loop, not once per path, so the rows from all
            ' selected paths build up together.
            ZapDataTable()

            For Each strPath In SharedFolderList
                ' strSelectedPath keeps the top-level selection so status text from the nested
                ' walks still shows which selected path is being processed. currentSharedPath
                ' lets the walks leave this folder itself to the direct collection after them.
                strSelectedPath = strPath
                currentSharedPath = strPath
                SetStausTextnew(strSelectedPath, "", "Collecting permissions report...", "")
                If Directory.Exists(strPath) = True Then

                    ' Only the first true flag in this chain runs. For example, with
                    ' ApplyLeafNodes False, ApplyonNlevel False and ApplyUptoNlevel True,
                    ' TraverseShareforSpecificleveltoCollectRevokeAccount runs and
                    ' ApplyafterNlevel and ApplySubDir are ignored. ApplySubDir is used only when
                    ' every level and leaf flag is False.
                    If ApplyLeafNodes = True Then
                        TraverseDirstoCollectRevokeAccountfromLeafNodes(strPath, strTaskName, ApplysubFiles)
                    ElseIf ApplyonNlevel = True Then
                        TraverseSharetoNthleveltoCollectRevokeAccounts(strPath, strTaskName, ApplysubFiles)
                    ElseIf ApplyUptoNlevel = True Then
                        TraverseShareforSpecificleveltoCollectRevokeAccount(strPath, strTaskName, ApplysubFiles)
                    ElseIf ApplyafterNlevel = True Then
                        TraverseSharesAfterNthleveltoCollectRevokeAccount(strPath, strTaskName, ApplysubFiles)

                        '7286 changed to  new function CollectSelectedAccountSubDirPermissionswithSubdir
                    ElseIf ApplySubDir = True Then
                        CollectSelectedAccountSubDirPermissionswithSubdir(strPath, "SearchselectedAccountpath")
                    End If

                    ' TraverseFilestoRevokeAccount handles sub-files only when no level or leaf
                    ' flag is set. Example: with ApplysubFiles True and ApplyUptoNlevel True, the
                    ' first condition is False, so the ElseIf calls
                    ' CollectSelectedAccountFilePermissionswithSubfiles. With ApplysubFiles False,
                    ' neither call runs.
                    If ApplysubFiles = True And ApplyafterNlevel = False And ApplyUptoNlevel = False And ApplyonNlevel = False And ApplyLeafNodes = False Then
                        TraverseFilestoRevokeAccount(strPath, strTaskName)

                    ElseIf ApplysubFiles = True Then

                        CollectSelectedAccountFilePermissionswithSubfiles(strPath)
                    End If

                    ' The selected folder's own rules are collected after any traversal, whatever
                    ' the flags are.
                    CollectSelectedAccountDirPermissions(strPath)
                ElseIf System.IO.File.Exists(strPath) Then
                    ' A selected path that is a file skips all traversal flags and is checked only
                    ' against SelectedAccounts.
                    CollectSelectedAccountFilePermissions(strPath)
                Else
                    ' A path that is neither a folder nor a file is recorded and the loop moves on
                    ' to the next selected path.
                    IsErrorFreeStatus = False
                    ErrorDescription.Add(strPath & " not found")
                    WriteToLog(Err.Number, strPath & " not found", "DataCom-Permission Manager", "SearchselectedAccountpathPermissions")
                End If
            Next

        Catch ex As Exception
            ' This catch sits outside the For Each, so an exception that escapes a callee ends the
            ' search for every selected path not yet processed.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "SearchselectedAccountpathPermissions")
        End Try

    End Sub
    ''' <summary>
    ''' To collect permissions for files in the selected folders and its sub folders
    ''' </summary>
    ''' <param name="sSharedFolder"></param>
    ''' <remarks></remarks>
    Private Sub CollectSelectedAccountFilePermissionswithSubfiles(ByVal sSharedFolder As String)
        Dim files As String() = Nothing
        Dim foldername As String

        Try
            ' Depth-first walk: first the files directly in this folder are collected, then each
            ' subfolder is handled recursively in the same way. A folder with no files and no
            ' subfolders adds nothing.
            files = System.IO.Directory.GetFiles(sSharedFolder)
            For Each fName As String In files
                SetStausTextnew(strSelectedPath, fName, "Collecting permissions report...", "")
                CollectSelectedAccountFilePermissions(fName)
            Next


            Dim directries As String() = System.IO.Directory.GetDirectories(sSharedFolder)
            For Each foldername In directries
                ' Each recursive call has its own Try, so a folder whose listing fails, for
                ' example through access denied, is logged and its subtree skipped. The caller's
                ' loop then continues with the next sibling folder.
                CollectSelectedAccountFilePermissionswithSubfiles(foldername)
            Next

        Catch ex As Exception
            ' The error flag is cleared even though the walk goes on, so a single unreadable
            ' folder marks the whole run as not error-free.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then

                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedAccountFilePermissionswithSubfiles")

        End Try
    End Sub
    ''' <summary>
    ''' Entry point for the Central Access Policy report. ApplySubDir chooses between a
    ''' single-folder and a subdirectory collection, ApplysubFiles adds a recursive file pass, and
    ''' RevokeSpecified is passed through unchanged to every collector.
    ''' </summary>
    Public Sub SearchselectedpathCAP(ByVal ApplySubDir As Boolean, ByVal ApplysubFiles As Boolean, ByVal RevokeSpecified As Boolean)
        '7284 Added strPath
        Try
            ' The CAP table is reset once per search, just as the permission searches reset
            ' theirs.
            ZapCAPDataTable()

            For Each strPath In SharedFolderList
                strSelectedPath = strPath

                'Start 7286 changed CollectFolderCAPs  to CollectSelectedpathCAPs condition for subdirectory 
                SetStausTextnew(strSelectedPath, "", "Collecting Central Access Policies report...", "")
                If Directory.Exists(strPath) = True Then
                    ' For example, with ApplySubDir True and ApplysubFiles True, a folder gets
                    ' btnCollectSelectedpathDirCAPswithApplySubDir and then the recursive file
                    ' pass. With both False, only btnCollectSelectedpathDirCAP runs on the folder
                    ' itself.
                    If ApplySubDir = False Then
                        btnCollectSelectedpathDirCAP(strPath, RevokeSpecified)
                    Else
                        btnCollectSelectedpathDirCAPswithApplySubDir(strPath, RevokeSpecified)
                    End If
                    If ApplysubFiles = True Then
                        CollectSelectedpathFileCAPswithApplySubFiles(strPath, RevokeSpecified)
                    End If

                ElseIf IO.File.Exists(strPath) Then
                    ' A selected file goes to the same btnCollectSelectedpathDirCAP routine as a
                    ' folder, which is given either kind of path here.
                    btnCollectSelectedpathDirCAP(strPath, RevokeSpecified)

                Else

                    ' This branch, unlike the not-found branches of the permission searches,
                    ' checks for an existing message before adding one.
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains(strPath & " not found") Then
                        ErrorDescription.Add(strPath & " not found")
                    End If

                    WriteToLog(Err.Number, strPath & " not found", "DataCom-Permission Manager", "SearchselectedpathCAP")
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "SearchselectedpathCAP")
        End Try
    End Sub

    ''' <summary>
    ''' To collect Central Access Policies for Files in the selected folders and its subfolders
    ''' </summary>
    ''' <param name="strFolder"></param>
    ''' <remarks></remarks>
    Private Sub CollectSelectedpathFileCAPswithApplySubFiles(ByVal strFolder As String, ByVal RevokeSpecified As Boolean)
        Dim files As String() = Nothing
        Dim foldername As String
        Try
            ' Recursive file pass for CAPs, in the same order as the permission walkers: files of
            ' this folder first, then each subfolder. Folder paths themselves are not collected
            ' here.
            files = System.IO.Directory.GetFiles(strFolder)
            For Each fName As String In files
                SetStausTextnew(strSelectedPath, fName, "Collecting Central Access Policies report...", "")
                ' Each file path goes to btnCollectSelectedpathDirCAP, the same routine used for
                ' folders.
                btnCollectSelectedpathDirCAP(fName, RevokeSpecified)
            Next
            Dim directries As String() = System.IO.Directory.GetDirectories(strFolder)
            For Each foldername In directries
                CollectSelectedpathFileCAPswithApplySubFiles(foldername, RevokeSpecified)
            Next

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedpathFileCAPswithApplySubFiles")
        End Try

    End Sub
    ''' <summary>
    ''' Selected-path permission report. Its flag priority and order match
    ''' SearchselectedAccountpathPermissions, but the subdirectory, file and folder collections use
    ''' the btn* routines, which take no account list from this file.
    ''' </summary>
    Public Sub SearchselectedpathPermissions(ByVal strTaskName As String, ByVal ApplySubDir As Boolean, ByVal ApplysubFiles As Boolean, ByVal ApplyLeafNodes As Boolean)
        Try

            ZapDataTable()
            For Each strPath In SharedFolderList
                strSelectedPath = strPath
                currentSharedPath = strPath
                SetStausTextnew(strSelectedPath, "", "Collecting permissions report...", "")
                If Directory.Exists(strPath) = True Then
                    If ApplyLeafNodes = True Then
                        TraverseDirstoCollectRevokeAccountfromLeafNodes(strPath, strTaskName, ApplysubFiles)
                    ElseIf ApplyonNlevel = True Then
                        TraverseSharetoNthleveltoCollectRevokeAccounts(strPath, strTaskName, ApplysubFiles)
                    ElseIf ApplyUptoNlevel = True Then
                        TraverseShareforSpecificleveltoCollectRevokeAccount(strPath, strTaskName, ApplysubFiles)
                    ElseIf ApplyafterNlevel = True Then
                        TraverseSharesAfterNthleveltoCollectRevokeAccount(strPath, strTaskName, ApplysubFiles)
                    ElseIf ApplySubDir = True Then

                        ' The audit label "Searchselectedpath" is passed here, where the account
                        ' search passes "SearchselectedAccountpath".
                        btnCollectSelectedpathDirPermissionswithApplySubDir(strPath, "Searchselectedpath")
                    End If

                    ' The same flag test as the account search: TraverseFilestoRevokeAccount runs
                    ' only when no level or leaf flag is set, and otherwise the recursive btn file
                    ' walk runs.
                    If ApplysubFiles = True And ApplyafterNlevel = False And ApplyUptoNlevel = False And ApplyonNlevel = False And ApplyLeafNodes = False Then
                        TraverseFilestoRevokeAccount(strPath, strTaskName)
                    ElseIf ApplysubFiles = True Then
                        CollectSelectedpathFilePermissionswithApplySubFiles(strPath)
                    End If
                    ' The selected folder itself is collected last, after any traversal and file
                    ' pass.
                    btnCollectSelectedpathDirPermissions(strPath)
                ElseIf System.IO.File.Exists(strPath) Then
                    btnCollectSelectedPathFilePermissions(strPath)
                Else
                    IsErrorFreeStatus = False
                    ErrorDescription.Add(strPath & " not found")
                    WriteToLog(Err.Number, strPath & " not found", "DataCom-Permission Manager", "SearchselectedpathPermissions")
                End If

            Next

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "SearchselectedpathPermissions")
        End Try

    End Sub
    ''' <summary>
    ''' To collect permissions for files in the selected folders and its sub folders
    ''' </summary>
    ''' <param name="sSharedFolder"></param>
    ''' <remarks></remarks>
    Private Sub CollectSelectedpathFilePermissionswithApplySubFiles(ByVal sSharedFolder As String)
        Dim files As String() = Nothing
        Dim foldername As String

        Try
            ' Depth-first walk that sends every file under sSharedFolder to
            ' btnCollectSelectedPathFilePermissions. It has the same per-folder error isolation as
            ' CollectSelectedAccountFilePermissionswithSubfiles.
            files = System.IO.Directory.GetFiles(sSharedFolder)
            For Each fName As String In files
                SetStausTextnew(strSelectedPath, fName, "Collecting permissions report...", "")
                btnCollectSelectedPathFilePermissions(fName)
            Next


            Dim directries As String() = System.IO.Directory.GetDirectories(sSharedFolder)
            For Each foldername In directries
                CollectSelectedpathFilePermissionswithApplySubFiles(foldername)
            Next

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then

                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedpathFilePermissionswithApplySubFiles")


        End Try
    End Sub

    ''' <summary>
    ''' Reports every explicit rule on a file, for any account, rather than only the selected ones.
    ''' With boolAppsubFiles True, a file is reported only when inheritance is blocked on it
    ''' (AreAccessRulesProtected). With False, its explicit rules are reported whatever its
    ''' inheritance state.
    ''' </summary>
    Private Sub CollectFileExistAccounts(ByVal fileName As String, ByVal boolAppsubFiles As Boolean)

        Dim strFileInfo As FileInfo
        Dim strFolderAcls As FileSecurity
        Dim acl As AuthorizationRuleCollection
        Dim folderFileSystemRights As System.Security.AccessControl.FileSystemRights
        Dim ExistIsInerithance As Boolean = False

        Dim ExistAccountSID As String = String.Empty
        Dim ExistProtocol As String = String.Empty
        Dim ExistAccountName As String = String.Empty
        Dim ExistPermissionType As String = String.Empty
        Dim ExistPermissionList As String = String.Empty
        Dim ExistSrnotation As String = String.Empty
        Try

            strFileInfo = New FileInfo(fileName)
            'Declare the required variable
            folderFileSystemRights = Nothing
            strFolderAcls = Nothing
            acl = Nothing

            'Get Folder Server name as Protocal
            ExistProtocol = GetServerNameFromUNCPath(fileName)
            strFolderAcls = System.IO.File.GetAccessControl(fileName)
            acl = strFolderAcls.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))

            ' Example: with boolAppsubFiles True, a file that still inherits from its folder adds
            ' no rows, even if it has explicit rules. The same file called with False reports
            ' those rules.
            If boolAppsubFiles = True Then
                If strFolderAcls.AreAccessRulesProtected = True Then

                    For Each accessRule As System.Security.AccessControl.FileSystemAccessRule In acl
                        If accessRule.IsInherited = False Then
                            ' The name stored below is whatever ExistAccountName holds after this
                            ' call, given the rule's identity and the server name taken from the
                            ' path.
                            CollectAccountnameSidvalue(accessRule.IdentityReference, ExistProtocol, ExistAccountName, ExistAccountSID)
                            ExistPermissionList = SeperateBasicandAdvancedPermission(accessRule.FileSystemRights)
                            strApplyTo = GetApplyTo(accessRule.InheritanceFlags, accessRule.PropagationFlags, fileName)
                            ExistPermissionType = (accessRule.AccessControlType.ToString)
                            ExistIsInerithance = True
                            ' One row is stored per explicit rule, so an account with both an
                            ' Allow and a Deny rule on the file appears twice.
                            StoreCollectedPermissions(fileName, ExistAccountName, ExistPermissionList, ExistPermissionType, strApplyTo, "No")
                        End If
                    Next
                End If
            Else

                For Each accessRule As System.Security.AccessControl.FileSystemAccessRule In acl
                    If accessRule.IsInherited = False Then
                        CollectAccountnameSidvalue(accessRule.IdentityReference, ExistProtocol, ExistAccountName, ExistAccountSID)
                        'Get User Permission
                        ExistPermissionList = SeperateBasicandAdvancedPermission(accessRule.FileSystemRights)
                        'GetApplyTo
                        strApplyTo = GetApplyTo(accessRule.InheritanceFlags, accessRule.PropagationFlags, fileName)
                        'Get Allow Or Deny Access
                        ExistPermissionType = (accessRule.AccessControlType.ToString)
                        ExistIsInerithance = True

                        StoreCollectedPermissions(fileName, ExistAccountName, ExistPermissionList, ExistPermissionType, strApplyTo, "No")
                    End If

                Next
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectFileExistAccounts")
        End Try
    End Sub
    ''' <summary>
    ''' Directory counterpart of CollectFileExistAccounts. It reads DirectorySecurity and, with
    ''' boolAppsubdir True, reports only folders whose rule inheritance is protected.
    ''' </summary>
    Private Sub CollectExistSubDirAccounts(ByVal PathName As String, ByVal boolAppsubdir As Boolean)

        Dim strFileInfo As DirectoryInfo
        Dim strFolderAcls As DirectorySecurity
        Dim acl As AuthorizationRuleCollection
        Dim folderFileSystemRights As System.Security.AccessControl.FileSystemRights
        Dim ExistIsInerithance As Boolean = False

        Dim ExistAccountSID As String = String.Empty
        Dim ExistProtocol As String = String.Empty
        Dim ExistAccountName As String = String.Empty
        Dim ExistPermissionType As String = String.Empty
        Dim ExistPermissionList As String = String.Empty
        Dim ExistSrnotation As String = String.Empty
        Try

            strFileInfo = New DirectoryInfo(PathName)
            'Declare the required variable
            folderFileSystemRights = Nothing
            strFolderAcls = Nothing
            acl = Nothing

            'Get Folder Server name as Protocal
            ExistProtocol = GetServerNameFromUNCPath(PathName)
            strFolderAcls = System.IO.Directory.GetAccessControl(PathName)
            acl = strFolderAcls.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))

            If boolAppsubdir = True Then
                ' The protection test applies to the folder's own ACL. A protected folder
                ' therefore reports all of its explicit rules, while an unprotected folder reports
                ' none while boolAppsubdir is True.
                If strFolderAcls.AreAccessRulesProtected = True Then
                    For Each accessRule As System.Security.AccessControl.FileSystemAccessRule In acl
                        If accessRule.IsInherited = False Then

                            CollectAccountnameSidvalue(accessRule.IdentityReference, ExistProtocol, ExistAccountName, ExistAccountSID)
                            ExistPermissionList = SeperateBasicandAdvancedPermission(accessRule.FileSystemRights)
                            strApplyTo = GetApplyTo(accessRule.InheritanceFlags, accessRule.PropagationFlags, PathName)
                            ExistPermissionType = (accessRule.AccessControlType.ToString)
                            ExistIsInerithance = True

                            StoreCollectedPermissions(PathName, ExistAccountName, ExistPermissionList, ExistPermissionType, strApplyTo, "No")
                        End If
                    Next
                End If
            Else
                For Each accessRule As System.Security.AccessControl.FileSystemAccessRule In acl
                    If accessRule.IsInherited = False Then

                        CollectAccountnameSidvalue(accessRule.IdentityReference, ExistProtocol, ExistAccountName, ExistAccountSID)
                        ExistPermissionList = SeperateBasicandAdvancedPermission(accessRule.FileSystemRights)
                        strApplyTo = GetApplyTo(accessRule.InheritanceFlags, accessRule.PropagationFlags, PathName)
                        ExistPermissionType = (accessRule.AccessControlType.ToString)
                        ExistIsInerithance = True

                        StoreCollectedPermissions(PathName, ExistAccountName, ExistPermissionList, ExistPermissionType, strApplyTo, "No")
                    End If
                Next
            End If

        Catch ex As Exception
            ' Two entries are added on a new error, the message and then the folder path, so the
            ' report shows which folder failed. If the message is already present, neither entry
            ' is added, but both log writes still happen.
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then

                ErrorDescription.Add(Err.Description)
                ErrorDescription.Add("Folder Path: " + PathName)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectExistSubDirAccounts")

            '3453
            WriteToLog(Err.Number, "Folder Path: " + PathName, "DataCom-Permission Manager", "CollectExistSubDirAccounts")
            '3453
        End Try
    End Sub
    ''' <summary>
    ''' Reports the explicit rules of one folder for each account in SelectedAccounts. Rows are
    ''' stored under the account name as selected, not under a name resolved from the rule.
    ''' </summary>
    Private Sub CollectSelectedAccountDirPermissions(ByVal strFolder As String)
        Dim strFileInfo As DirectoryInfo
        Dim strFolderAcls As DirectorySecurity
        Dim acl As AuthorizationRuleCollection
        Dim StrFolderFileSystemRights As System.Security.AccessControl.FileSystemRights
        Dim StrFileName As String = String.Empty
        Dim StrIsInerithance As Boolean = False

        Dim StrProtocol As String = String.Empty
        Dim SrAccountName As String = String.Empty
        Dim StrPermissionType As String = String.Empty
        Dim StrPermissionList As String = String.Empty
        Dim StrSrnotation As String = String.Empty

        Try

            strFileInfo = New DirectoryInfo(strFolder)

            StrFolderFileSystemRights = Nothing
            strFolderAcls = Nothing
            acl = Nothing


            StrProtocol = GetServerNameFromUNCPath(strFolder)
            strFolderAcls = System.IO.Directory.GetAccessControl(strFolder)
            acl = strFolderAcls.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))

            ' Each account is resolved and matched on its own. An account with no SID adds an
            ' error message but does not stop the accounts after it.
            For Each strAccName In SelectedAccounts
                strAccountSID = GetSidValue(strAccName, strFolder)
                If strAccountSID <> String.Empty Then

                    For Each accessRule As System.Security.AccessControl.FileSystemAccessRule In acl

                        If accessRule.IsInherited = False Then

                            If (String.Equals(strAccountSID, accessRule.IdentityReference.ToString, StringComparison.InvariantCultureIgnoreCase)) = True Then

                                'Get Folder User 
                                StrPermissionList = SeperateBasicandAdvancedPermission(accessRule.FileSystemRights)

                                'Apply To
                                strApplyTo = GetApplyTo(accessRule.InheritanceFlags, accessRule.PropagationFlags, strFolder)

                                'Allow or Deny permission
                                StrPermissionType = (accessRule.AccessControlType.ToString)
                                StrIsInerithance = True
                                ' For example, selected accounts A and B, where A has an explicit
                                ' Allow and B has no explicit rule on the folder, give one row for
                                ' A. B yields nothing and no error, because its SID still
                                ' resolved.
                                StoreCollectedPermissions(strFolder, strAccName, StrPermissionList, StrPermissionType, strApplyTo, "No")
                            End If
                        End If

                    Next
                Else

                    ' An error here means only that GetSidValue returned an empty string for this
                    ' folder. Having no matching rule is not an error.
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains("Unable to Find the Permissions of Account" & strAccName) Then
                        ErrorDescription.Add("Unable to Find the Permissions of Account" & strAccName)
                    End If
                    WriteToLog(Err.Number, "Unable to Find the Permissions of Account" & strAccName, "DataCom-Permission Manager", "CollectSelectedAccountDirPermissions")
                End If
            Next

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedAccountDirPermissions")
        End Try

    End Sub

    ''' <summary>
    ''' Handles one level below strFolder. If the folder has subdirectories, each direct child goes
    ''' to Searchselectedpathpermwithforder. Otherwise the folder itself goes to
    ''' Searchselectedpathpermwithforderfile. auditMessage is passed through to either call
    ''' unchanged.
    ''' </summary>
    Private Sub CollectSelectedAccountSubDirPermissionswithSubdir(ByVal strFolder As String, Optional ByVal auditMessage As String = "SearchselectedAccountpath")

        Dim strNameofsubfilesfiles As String
        Dim foldername As DirectoryInfo = Nothing
        strNameofsubfilesfiles = String.Empty
        Try
            '7284 
            foldername = New DirectoryInfo(strFolder)
            SetStausTextnew(strSelectedPath, strFolder, "Collecting permissions report...", "")
            ' Nothing compared with an Integer is 0, so this tests for at least one subdirectory.
            ' Example: with subfolders A and B, Searchselectedpathpermwithforder is called twice
            ' and the file search is skipped. With no subfolders, one file-search call on
            ' strFolder is made.
            If foldername.GetDirectories().Count <> Nothing Then
                For Each subDir As DirectoryInfo In foldername.GetDirectories()
                    strNameofsubfilesfiles = subDir.FullName
                    SetStausTextnew(strSelectedPath, strNameofsubfilesfiles, "Collecting permissions report...", "")
                    Searchselectedpathpermwithforder(strNameofsubfilesfiles, auditMessage)
                Next

            Else
                'Search Sub file
                Searchselectedpathpermwithforderfile(strFolder, auditMessage)
            End If

        Catch ex As Exception
            IsErrorFreeStatus = False

            If Not ErrorDescription.Contains(Err.Description) Then

                ErrorDescription.Add(Err.Description)
            End If

            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedAccountDirPermissionswithSubdir")
        End Try
    End Sub
    ''' <summary>
    ''' File counterpart of CollectSelectedAccountDirPermissions. It reads FileSecurity and matches
    ''' the explicit rules against each account in SelectedAccounts. Single files reach it from the
    ''' Search method and from the recursive file walk.
    ''' </summary>
    Private Sub CollectSelectedAccountFilePermissions(ByVal strFile As String)
        Dim strFileInfo As FileInfo
        Dim strFolderAcls As FileSecurity
        Dim acl As AuthorizationRuleCollection
        Dim StrFolderFileSystemRights As FileSystemRights
        Dim StrFileName As String = String.Empty
        Dim StrIsInerithance As Boolean = False

        Dim StrProtocol As String = String.Empty
        Dim SrAccountName As String = String.Empty
        Dim StrPermissionType As String = String.Empty
        Dim StrPermissionList As String = String.Empty
        Dim StrSrnotation As String = String.Empty
        Try

            strFileInfo = New FileInfo(strFile)

            StrFolderFileSystemRights = Nothing
            strFolderAcls = Nothing
            acl = Nothing

            StrProtocol = GetServerNameFromUNCPath(strFile)
            strFolderAcls = System.IO.File.GetAccessControl(strFile)

            acl = strFolderAcls.GetAccessRules(True, False, GetType(System.Security.Principal.SecurityIdentifier))


            ' SelectedAccounts is walked once for every file, so a walk over n files resolves each
            ' account n times, each time with that file's path as context.
            For Each strAccName In SelectedAccounts
                strAccountSID = GetSidValue(strAccName, strFile)
                If strAccountSID <> String.Empty Then
                    For Each accessRule As System.Security.AccessControl.FileSystemAccessRule In acl
                        'For Filtering inherited permissions 2614
                        If accessRule.IsInherited = False Then
                            If (String.Equals(strAccountSID, accessRule.IdentityReference.ToString, StringComparison.InvariantCultureIgnoreCase)) = True Then

                                'Get File User 
                                StrPermissionList = SeperateBasicandAdvancedPermission(accessRule.FileSystemRights)

                                'Apply To
                                strApplyTo = GetApplyTo(accessRule.InheritanceFlags, accessRule.PropagationFlags, strFile)

                                'Allow or Deny permission
                                StrPermissionType = (accessRule.AccessControlType.ToString)
                                StrIsInerithance = True


                                ' Rows carry the account name as given in SelectedAccounts, so two
                                ' selected names that resolve to the same SID each produce their
                                ' own rows for the same rule.
                                StoreCollectedPermissions(strFile, strAccName, StrPermissionList, StrPermissionType, strApplyTo, "No")
                            End If
                        End If

                    Next
                Else
                    IsErrorFreeStatus = False
                    If Not ErrorDescription.Contains("Unable to Find the Permissions of Account" & strAccName) Then
                        ErrorDescription.Add("Unable to Find the Permissions of Account" & strAccName)
                    End If
                    WriteToLog(Err.Number, "Unable to Find the Permission of Account" & strAccName, "DataCom-Permission Manager", "CollectSelectedAccountDirPermissions")
                End If

            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CollectSelectedAccountFilePermissions")
        End Try
    End Sub

End Class
