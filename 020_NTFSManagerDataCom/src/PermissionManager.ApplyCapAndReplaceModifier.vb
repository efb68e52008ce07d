' Applies or clears a central access policy on each folder in the shared list, and walks folder
' trees to replace the selected accounts' permissions using several depth strategies. The policy
' path runs ApplyCAPtoshare, then ApplyCAP per path, then RunScript, which runs get-acl and
' set-acl in a PowerShell runspace, and finally CheckandAllowInheritance. The replacement walkers
' recurse with System.IO and send each folder to CheckPatternAndReplaceAccount, and optionally
' each file to ReplaceSelectedModifierFileAccounts. Every method catches its own exceptions, sets
' IsErrorFreeStatus to False, adds the message to the shared ErrorDescription list and writes a
' log entry. Because of this, a failure in one folder stops only that call, and the caller's loop
' moves on to the next sibling.
Imports System.IO
Imports System.Text
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Management.Automation
Imports System.Management.Automation.Runspaces
Imports System.Collections.ObjectModel

Partial Public Class PermissionManager
    ''' <summary>
    ''' Holds the access section of the last folder read by ApplyCAP; it is overwritten on every
    ''' call and only that method reads it here.
    ''' </summary>
    Dim security As DirectorySecurity
    ''' <summary>
    ''' Goes through SharedFolderList in order and applies PolicyName to every path that exists as a
    ''' directory or a file. A missing path is recorded once in ErrorDescription and the loop
    ''' continues. An exception thrown inside this loop lands in the outer Catch and skips all the
    ''' remaining items.
    ''' </summary>
    Public Sub ApplyCAPtoshare()
        Dim item As String
        Try
            For Each item In SharedFolderList
                ' Sets the shared foldername field, so other members of the class can see which
                ' item is current.
                foldername = item
                SetStausTextnew(foldername, "", "Applying new central access policy to the share...", "")
                If IO.Directory.Exists(item) = True Or IO.File.Exists(item) = True Then
                    ApplyCAP(item)
                Else
                    IsErrorFreeStatus = False
                    ' The Contains check keeps ErrorDescription free of duplicates when the same
                    ' missing path appears more than once in the list.
                    If Not ErrorDescription.Contains(item & " not found") Then
                        ErrorDescription.Add(item & " not found")
                    End If
                    NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, item & " not found", "DataCom-Permission Manager", "ApplyCAPtoshare")
                End If
            Next

        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ApplyCAPtoshare")

        End Try
    End Sub

    ''' <summary>
    ''' Records the folder's inheritance state, sets the policy through RunScript, and then passes
    ''' that recorded state to CheckandAllowInheritance. The state has to be read before the script
    ''' runs, because set-acl writes the ACL back and the value handed on must describe the folder
    ''' as it was before.
    ''' </summary>
    Private Sub ApplyCAP(foldername As String)
        Try
            Dim dir As New DirectoryInfo(foldername)
            ' Only the Access section is requested, which is enough to read
            ' AreAccessRulesProtected. The SACL is read later, inside the PowerShell script.
            security = Directory.GetAccessControl(foldername, AccessControlSections.Access)
            ' The flag is stored inverted: IsProtected becomes True when the rules are NOT
            ' protected, which means inheritance is on. For example, a folder with inheritance
            ' disabled gives AreAccessRulesProtected = True and IsProtected = False.
            If security.AreAccessRulesProtected = True Then
                IsProtected = False
            Else
                IsProtected = True
            End If
            RunScript(foldername, PolicyName)
            Call CheckandAllowInheritance(foldername, IsProtected)


        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ApplyCAP")
        End Try
    End Sub
    ''' <summary>
    ''' Builds a fresh runspace for each call, loads the folder, SID and policy name into it as
    ''' PowerShell variables, and runs a two-script pipeline whose output is piped through
    ''' Out-String. It returns that text joined with line breaks, or an empty string if an exception
    ''' occurred. Errors are recorded in the shared error state; they are not returned.
    ''' </summary>
    Function RunScript(foldername As String, policyname As String) As String
        Dim pscmdtoset As String = String.Empty
        Dim sb As New System.Text.StringBuilder
        Dim scriptText As String = String.Empty
        Dim _rs1 As Runspace = Nothing
        Try
            _rs1 = RunspaceFactory.CreateRunspace()
            _rs1.Open()
            ' Passing values as runspace variables means a path that contains spaces or quotes
            ' reaches get-acl and set-acl unchanged, because it is never concatenated into the
            ' script text.
            _rs1.SessionStateProxy.SetVariable("folderPath", foldername)
            _rs1.SessionStateProxy.SetVariable("policySid", PolicySid)
            _rs1.SessionStateProxy.SetVariable("policyName", policyname)
            Dim pipeLine1 As Pipeline = _rs1.CreatePipeline()
            ' new Set-Acl attempt
            pscmdtoset = "$acl = get-acl $folderPath -audit"
            ' Which branch runs is decided in this order: the sentinel name clears the policy,
            ' then a non-blank PolicySid is used, and only then the name. For example, policyname
            ' "no central access policy" clears the policy even when PolicySid is set, because the
            ' comparison ignores case.
            If String.Equals(policyname, "No Central Access Policy", StringComparison.InvariantCultureIgnoreCase) Then
                scriptText = "set-acl $folderPath $acl -ClearCentralAccessPolicy"
            ElseIf Not String.IsNullOrWhiteSpace(PolicySid) Then
                ' The SID or the name is given to set-acl as its third positional argument, after
                ' the path and the ACL object.
                scriptText = "set-acl $folderPath $acl $policySid"
            Else
                scriptText = "set-acl $folderPath $acl $policyName"
            End If
            ' Both scripts run in the same pipeline, so $acl from the first one is still defined
            ' when the second one runs.
            pipeLine1.Commands.AddScript(pscmdtoset)
            pipeLine1.Commands.AddScript(scriptText)
            pipeLine1.Commands.Add("Out-String")
            Dim output As Collection(Of PSObject) = pipeLine1.Invoke()
            ' Non-terminating PowerShell errors do not throw into .NET; HadErrors is the only way
            ' they are detected here. This message is added without the duplicate check, so each
            ' failing folder adds its own entry.
            If pipeLine1.HadErrors = True Then
                IsErrorFreeStatus = False
                ErrorDescription.Add("Could not set central access policy on " & foldername)
                NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "APPlyCAP")
            End If
            ' The runspace is closed before the output is read. Invoke has already returned the
            ' complete result collection, so nothing is lost.
            _rs1.Close()
            For Each item As PSObject In output
                sb.AppendLine(item.ToString())
            Next
            pscmdtoset = Nothing
            scriptText = Nothing
        Catch ex As Exception
            IsErrorFreeStatus = False
            ' When the exception text is exactly the SeSecurityPrivilege message, that message is
            ' stored once (deduplicated). Any other exception is stored as a generic per-folder
            ' message instead.
            If Not String.Equals(ex.Message.ToString, "The process does not possess the 'SeSecurityPrivilege' privilege which is required for this operation.", StringComparison.InvariantCultureIgnoreCase) Then
                ErrorDescription.Add("Could not set central access policy on " & foldername)
            Else
                If Not ErrorDescription.Contains(Err.Description) Then
                    ErrorDescription.Add(Err.Description)
                End If
            End If
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "APPlyCAP")
        Finally
            If _rs1 IsNot Nothing Then
                _rs1.Dispose()
            End If
        End Try
        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Works like RunScript but always runs set-acl with -ClearCentralAccessPolicy. It needs no
    ''' policy variables, and its errors are labelled with removal wording.
    ''' </summary>
    Function RunScriptToRevokeCAP(foldername As String) As String
        Dim pscmdtoset As String = String.Empty
        Dim sb As New System.Text.StringBuilder
        Dim scriptText As String = String.Empty
        Dim _rs1 As Runspace = Nothing
        Try
            _rs1 = RunspaceFactory.CreateRunspace()
            _rs1.Open()
            _rs1.SessionStateProxy.SetVariable("folderPath", foldername)
            Dim pipeLine1 As Pipeline = _rs1.CreatePipeline()
            ' new Set-Acl attempt
            pscmdtoset = "$acl = get-acl $folderPath -audit"

            scriptText = "set-acl $folderPath $acl -ClearCentralAccessPolicy"
            pipeLine1.Commands.AddScript(pscmdtoset)
            pipeLine1.Commands.AddScript(scriptText)
            pipeLine1.Commands.Add("Out-String")
            Dim output As Collection(Of PSObject) = pipeLine1.Invoke()
            If pipeLine1.HadErrors = True Then
                IsErrorFreeStatus = False
                ErrorDescription.Add("Could not remove central access policy from " & foldername)
                NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "Revoke CAP")
            End If
            _rs1.Close()
            For Each item As PSObject In output
                sb.AppendLine(item.ToString())
            Next
            pscmdtoset = Nothing
            scriptText = Nothing
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not String.Equals(ex.Message.ToString, "The process does not possess the 'SeSecurityPrivilege' privilege which is required for this operation.", StringComparison.InvariantCultureIgnoreCase) Then
                ErrorDescription.Add("Could not remove central access policy from " & foldername)
            Else
                If Not ErrorDescription.Contains(Err.Description) Then
                    ErrorDescription.Add(Err.Description)
                End If
            End If
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "Revoke CAP")
        Finally
            If _rs1 IsNot Nothing Then
                _rs1.Dispose()
            End If
        End Try
        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Decides whether the folder's accounts get replaced by matching its last path segment against
    ''' the start and end pattern lists. If both lists are empty, every folder is processed.
    ''' Otherwise a folder is processed once for each matching pattern. For example, "Sales2020"
    ''' with start pattern "Sales" and end pattern "2020" leads to
    ''' ReplaceSelectedModifierRootDirAccounts being called twice.
    ''' </summary>
    Private Sub CheckPatternAndReplaceAccount(modifier As SecurityIdentifier, item As String)
        Dim Filenamestringstart As String
        Dim Filenamestringend As String
        Try
            ' With at least one pattern present, a folder that matches none of the patterns is
            ' left untouched.
            If SearchStartStringList.Count <> 0 Or SearchEndStringList.Count <> 0 Then

                If SearchStartStringList.Count <> 0 Then
                    For Each searchstringstart As String In SearchStartStringList
                        Filenamestringstart = GetPathNameFromUNCPath(item)
                        ' Matching ignores case and only looks at the final segment, so
                        ' "\\srv\share\sales" matches start pattern "SAL" while "\\srv\sales\x"
                        ' does not.
                        If Filenamestringstart.StartsWith(searchstringstart, StringComparison.InvariantCultureIgnoreCase) Then
                            Call ReplaceSelectedModifierRootDirAccounts(modifier, item)
                        End If

                    Next
                End If
                If SearchEndStringList.Count <> 0 Then
                    For Each searchstringend As String In SearchEndStringList
                        Filenamestringend = GetPathNameFromUNCPath(item)
                        If Filenamestringend.EndsWith(searchstringend, StringComparison.InvariantCultureIgnoreCase) Then
                            Call ReplaceSelectedModifierRootDirAccounts(modifier, item)
                        End If

                    Next
                End If

            Else
                Call ReplaceSelectedModifierRootDirAccounts(modifier, item)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CheckPatternAndReplaceAccount")
        End Try
    End Sub
    ''' <summary>
    ''' Returns the text after the last backslash, for both UNC and local paths. For example,
    ''' "\\srv\share\dept" loses its leading "\\", is split into srv, share and dept, and yields
    ''' "dept". "C:\data\dept" also gives "dept". A trailing backslash gives an empty string, and a
    ''' path without any backslash is returned whole, because LastIndexOf returns -1 and
    ''' Substring(0) keeps everything.
    ''' </summary>
    Function GetPathNameFromUNCPath(ShareFolderUNCPath As String) As String
        Dim ShareFolderPath As String = String.Empty
        Dim slashPos As Integer
        Dim chars() As String
        Try
            ' The two leading backslashes are removed first so that Split does not create empty
            ' leading entries; only the last entry is used anyway.
            If ShareFolderUNCPath.StartsWith("\\") Then
                ShareFolderPath = ShareFolderUNCPath.Remove(0, 2)
                chars = Split(ShareFolderPath, "\")
                ShareFolderPath = chars(chars.Count - 1)
            Else
                slashPos = ShareFolderUNCPath.LastIndexOf("\")
                ShareFolderPath = ShareFolderUNCPath.Substring(slashPos + 1)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "GetServerNameFromUNCPath")
        End Try
        Return ShareFolderPath
    End Function
    ''' <summary>
    ''' Replaces account permissions on every file in the folder, then recurses into each subfolder.
    ''' The folders themselves are not passed to any folder-level replacement by this method. If
    ''' listing a folder fails, the rest of that folder is skipped, while the parent's loop
    ''' continues.
    ''' </summary>
    Private Sub TraverseFilestoReplaceModifierAccount(ByVal modifier As SecurityIdentifier, ByVal string1 As String)
        Dim filesList() As String
        Dim foldersList() As String
        Try
            ' Files are handled before subfolders, so the status text shows a folder's files
            ' before its children.
            filesList = Directory.GetFiles(string1)
            Dim files As String
            For Each files In filesList
                Dim filename As String = GetPathNameFromUNCPath(files)
                SetStausTextnew(filename, "", "Replacing permissions for the selected accounts...", "")
                ReplaceSelectedModifierFileAccounts(modifier, files)
            Next

            foldersList = Directory.GetDirectories(string1)
            Dim folders As String
            For Each folders In foldersList
                Dim foldername As String = GetPathNameFromUNCPath(folders)
                SetStausTextnew(foldername, "", "Replacing permissions for the selected accounts...", "")
                TraverseFilestoReplaceModifierAccount(modifier, folders)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseFilestoReplaceModifierAccount")
        End Try


    End Sub
    ''' <summary>
    ''' Processes the whole tree below the share in post-order. Each subfolder is handed to
    ''' TraverseDirectoryforReplaceRootShareNew, and the share folder itself goes through
    ''' CheckPatternAndReplaceAccount last. Files are not touched.
    ''' </summary>
    Private Sub TraverseSharetoReplaceModifierAccount(ByVal modifier As SecurityIdentifier, ByVal foldername As String)
        Dim dir As DirectoryInfo = Nothing
        Dim subdirectory As String = String.Empty
        Try
            dir = Nothing
            subdirectory = String.Empty
            dir = New DirectoryInfo(foldername)

            ' The non-empty and empty branches both end the same way, so the root is always
            ' processed. The only difference is whether children are handled first.
            If Not dir.GetDirectories.Count = 0 Then
                Dim subdir As DirectoryInfo
                For Each subdir In dir.GetDirectories
                    subdirectory = subdir.FullName
                    Dim _subfoldername As String = GetPathNameFromUNCPath(subdirectory)
                    SetStausTextnew(_subfoldername, "", "Replacing permissions for the selected accounts...", "")
                    TraverseDirectoryforReplaceRootShareNew(modifier, subdirectory)
                Next
                Dim _foldername As String = GetPathNameFromUNCPath(foldername)
                SetStausTextnew(_foldername, "", "Replacing permissions for the selected accounts...", "")
                CheckPatternAndReplaceAccount(modifier, foldername)
            Else
                Dim _foldername As String = GetPathNameFromUNCPath(foldername)
                SetStausTextnew(_foldername, "", "Replacing permissions for the selected accounts...", "")
                CheckPatternAndReplaceAccount(modifier, foldername)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseSharetoReplaceModifierAccount")
        End Try

    End Sub
    ''' <summary>
    ''' Recursive post-order walk. Every descendant is processed before its parent, and each one
    ''' goes through the pattern filter in CheckPatternAndReplaceAccount.
    ''' </summary>
    Private Sub TraverseDirectoryforReplaceRootShareNew(ByVal modifier As SecurityIdentifier, ByVal foldername As String)
        Dim dir As DirectoryInfo = Nothing
        Dim subdir As DirectoryInfo
        Try
            dir = New DirectoryInfo(foldername)
            ' This first status call shows the full path; the calls that follow show only the last
            ' segment.
            SetStausTextnew(foldername, " ", "Replacing permissions for the selected accounts...", "")
            If Not dir.GetDirectories.Count = 0 Then
                For Each subdir In dir.GetDirectories
                    Dim subfoldername As String = GetPathNameFromUNCPath(subdir.FullName)
                    SetStausTextnew(subfoldername, "", "Replacing permissions for the selected accounts...", "")
                    TraverseDirectoryforReplaceRootShareNew(modifier, subdir.FullName)
                Next
                Dim _foldername As String = GetPathNameFromUNCPath(foldername)
                SetStausTextnew(_foldername, "", "Replacing permissions for the selected accounts...", "")
                CheckPatternAndReplaceAccount(modifier, foldername)
            Else
                Dim _foldername As String = GetPathNameFromUNCPath(foldername)
                SetStausTextnew(_foldername, "", "Replacing permissions for the selected accounts...", "")
                CheckPatternAndReplaceAccount(modifier, foldername)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseDirectoryforReplaceRootShareNew")
        End Try

    End Sub
    ''' <summary>
    ''' Processes only leaf folders, meaning folders with no subfolders, anywhere in the tree. When
    ''' FilePermission is True, it also processes every file below each leaf. Files in folders that
    ''' have subfolders are never processed here.
    ''' </summary>
    Private Sub TraverseDirstoReplaceModifierAccountOnLeafNodes(ByVal modifier As SecurityIdentifier, ByVal foldername As String, ByVal FilePermission As Boolean)
        Dim directoryList() As String
        Dim subdir As String
        Try
            directoryList = Directory.GetDirectories(foldername)
            ' A folder that has children is only walked through. The loop below still runs, but
            ' for a leaf the directory list is empty, so the recursion stops.
            If directoryList.Count = 0 Then
                SetStausTextnew(GetPathNameFromUNCPath(foldername), "", "Replacing permissions for the selected accounts...", "")
                CheckPatternAndReplaceAccount(modifier, foldername)

                If FilePermission = True Then
                    TraverseFilestoReplaceModifierAccount(modifier, foldername)
                End If
            End If
            For Each subdir In directoryList
                TraverseDirstoReplaceModifierAccountOnLeafNodes(modifier, subdir, FilePermission)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseDirstoReplaceModifierAccountOnLeafNodes")
        End Try

    End Sub
    ''' <summary>
    ''' Processes the root folder and its subfolders down to Subfolderlevel levels below it. Each
    ''' child is handed to ProcessFoldersUptoNlevels before the root's own folder and its files are
    ''' processed.
    ''' </summary>
    Private Sub TraverseShareforSpecificleveltoReplaceModifierAccount(ByVal modifier As SecurityIdentifier, ByVal foldername As String, ByVal FilePermission As Boolean)
        Dim dir As DirectoryInfo = Nothing
        Dim subdirectory As String = String.Empty
        Dim subdir As DirectoryInfo
        Dim file As FileInfo
        Try
            dir = Nothing
            subdirectory = String.Empty
            dir = New DirectoryInfo(foldername)

            ' Both branches process the root the same way. The only difference is the child pass,
            ' and dir.GetDirectories is evaluated again for it.
            If Not dir.GetDirectories.Count = 0 Then
                For Each subdir In dir.GetDirectories
                    subdirectory = subdir.FullName
                    SetStausTextnew(GetPathNameFromUNCPath(subdirectory), "", "Replacing permissions for the selected accounts...", "")
                    ProcessFoldersUptoNlevels(subdirectory, Subfolderlevel, modifier, FilePermission)
                Next
                SetStausTextnew(GetPathNameFromUNCPath(foldername), "", "Replacing permissions for the selected accounts...", "")
                CheckPatternAndReplaceAccount(modifier, foldername)

                If FilePermission = True Then
                    For Each file In dir.GetFiles
                        SetStausTextnew(GetPathNameFromUNCPath(file.FullName), "", "Replacing permissions for the selected accounts...", "")
                        ReplaceSelectedModifierFileAccounts(modifier, file.FullName)
                    Next
                End If
            Else
                SetStausTextnew(GetPathNameFromUNCPath(foldername), "", "Replacing permissions for the selected accounts...", "")
                CheckPatternAndReplaceAccount(modifier, foldername)
                If FilePermission = True Then
                    For Each file In dir.GetFiles
                        SetStausTextnew(GetPathNameFromUNCPath(file.FullName), "", "Replacing permissions for the selected accounts...", "")
                        ReplaceSelectedModifierFileAccounts(modifier, file.FullName)
                    Next
                End If
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseShareforSpecificleveltoReplaceModifierAccount")
        End Try

    End Sub
    ''' <summary>
    ''' Processes this folder and recurses while level stays above zero. Every child is handled
    ''' before its parent. A level of zero or less does nothing at all, and no status text is shown
    ''' for it.
    ''' </summary>
    Private Sub ProcessFoldersUptoNlevels(ByVal foldername As String, ByVal level As Integer, ByVal modifier As SecurityIdentifier, ByVal FilePermission As Boolean)
        Dim dir As DirectoryInfo = Nothing
        Dim subdir As DirectoryInfo
        Dim file As FileInfo
        Try
            ' Example with level 2: the child called with 2 is processed, its children called with
            ' 1 are processed, and their children called with 0 are skipped. That is two levels
            ' below the root.
            If level > 0 Then
                dir = New DirectoryInfo(foldername)

                If Not dir.GetDirectories.Count = 0 Then
                    For Each subdir In dir.GetDirectories
                        SetStausTextnew(GetPathNameFromUNCPath(subdir.FullName), "", "Replacing permissions for the selected accounts...", "")
                        ProcessFoldersUptoNlevels(subdir.FullName, level - 1, modifier, FilePermission)
                    Next
                    SetStausTextnew(GetPathNameFromUNCPath(foldername), "", "Replacing permissions for the selected accounts...", "")
                    CheckPatternAndReplaceAccount(modifier, foldername)
                    If FilePermission = True Then
                        For Each file In dir.GetFiles
                            SetStausTextnew(GetPathNameFromUNCPath(file.FullName), "", "Replacing permissions for the selected accounts...", "")
                            ReplaceSelectedModifierFileAccounts(modifier, file.FullName)
                        Next
                    End If
                Else
                    SetStausTextnew(GetPathNameFromUNCPath(foldername), "", "Replacing permissions for the selected accounts...", "")
                    CheckPatternAndReplaceAccount(modifier, foldername)
                    If FilePermission = True Then
                        For Each file In dir.GetFiles
                            SetStausTextnew(GetPathNameFromUNCPath(file.FullName), "", "Replacing permissions for the selected accounts...", "")
                            ReplaceSelectedModifierFileAccounts(modifier, file.FullName)
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ProcessFoldersUptoNlevels")
        End Try

    End Sub
    ''' <summary>
    ''' Processes only folders exactly Subfolderlevel levels below foldername1. The root itself is
    ''' never processed, and a root without subfolders leads to no work.
    ''' </summary>
    Private Sub TraverseShareforOnlyNthLevelFolderstoReplaceModifierAccount(ByVal modifier As SecurityIdentifier, ByVal foldername1 As String, ByVal FilePermission As Boolean)
        Dim dir As DirectoryInfo = Nothing
        Dim subdirectory As String = String.Empty
        Dim subdir As DirectoryInfo
        Try
            dir = Nothing
            subdirectory = String.Empty

            dir = New DirectoryInfo(foldername1)

            If Not dir.GetDirectories.Count = 0 Then
                For Each subdir In dir.GetDirectories
                    subdirectory = subdir.FullName
                    SetStausTextnew(GetPathNameFromUNCPath(subdirectory), "", "Replacing permissions for the selected accounts...", "")
                    ProcessFoldersOnNthlevel(subdirectory, Subfolderlevel, modifier, FilePermission)
                Next

            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseSharetoNthleveltoReplaceModifierAccount")
        End Try

    End Sub
    ''' <summary>
    ''' Processes this folder only when level equals 1. It keeps recursing with level - 1 while
    ''' level is above zero, so the calls that reach level 0 do nothing. For example, with level 2
    ''' the child is skipped and the grandchild is processed.
    ''' </summary>
    Private Sub ProcessFoldersOnNthlevel(ByVal foldername As String, ByVal level As Integer, ByVal modifier As SecurityIdentifier, ByVal FilePermission As Boolean)
        Dim dir As DirectoryInfo = Nothing
        Dim subdir As DirectoryInfo
        Dim file As FileInfo
        Try
            If level = 1 Then
                dir = New DirectoryInfo(foldername)
                SetStausTextnew(GetPathNameFromUNCPath(foldername), "", "Replacing permissions for the selected accounts...", "")
                CheckPatternAndReplaceAccount(modifier, foldername)
                If FilePermission = True Then
                    For Each file In dir.GetFiles
                        SetStausTextnew(GetPathNameFromUNCPath(file.FullName), "", "Replacing permissions for the selected accounts...", "")
                        ReplaceSelectedModifierFileAccounts(modifier, file.FullName)
                    Next
                End If

            End If
            ' A folder at level 1 still lists its subfolders and shows their status before calling
            ' with level 0. Those calls process nothing.
            If level > 0 Then
                dir = New DirectoryInfo(foldername)

                If Not dir.GetDirectories.Count = 0 Then
                    For Each subdir In dir.GetDirectories
                        SetStausTextnew(GetPathNameFromUNCPath(subdir.FullName), "", "Replacing permissions for the selected accounts...", "")
                        ProcessFoldersOnNthlevel(subdir.FullName, level - 1, modifier, FilePermission)
                    Next

                End If
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ProcessFoldersOnNthlevel")
        End Try
    End Sub

    ''' <summary>
    ''' Hands each direct subfolder of the root to ProcessFoldersOnAfterNthlevel together with
    ''' Subfolderlevel. The root folder and its files are not processed by this method.
    ''' </summary>
    Private Sub TraverseSharesAfterNthleveltoReplaceModifierAccount(ByVal modifier As SecurityIdentifier, ByVal foldername As String, ByVal FilePermission As Boolean)
        Dim dir As DirectoryInfo = Nothing
        Dim subdirectory As String = String.Empty
        Dim subdir As DirectoryInfo
        Try
            dir = Nothing
            subdirectory = String.Empty

            dir = New DirectoryInfo(foldername)

            If Not dir.GetDirectories.Count = 0 Then
                For Each subdir In dir.GetDirectories
                    subdirectory = subdir.FullName
                    SetStausTextnew(GetPathNameFromUNCPath(subdirectory), "", "Replacing permissions for the selected accounts...", "")
                    ProcessFoldersOnAfterNthlevel(subdirectory, Subfolderlevel, modifier, FilePermission)
                Next
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not ErrorDescription.Contains(Err.Description) Then
                ErrorDescription.Add(Err.Description)
            End If
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseSharesAfterNthleveltoReplaceModifierAccount")
        End Try

    End Sub

End Class
