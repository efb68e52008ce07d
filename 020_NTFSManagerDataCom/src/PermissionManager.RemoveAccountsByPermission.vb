' Removes access rules from the NTFS folders and files in SharedFolderList, and turns parent-rule
' inheritance back on for folders and files. Each public Remove method walks SharedFolderList and
' stores the entry in MainDirectory and SubDirectory. It then picks one subtree strategy from its
' flags and the ApplyonNlevel, ApplyUptoNlevel and ApplyafterNlevel settings, processes the root,
' and can also process every file beneath it. The strategy helpers receive the name of the
' per-directory operation as a string, so all four public methods share one dispatch shape. Each
' method shown catches Exception itself: its handler clears IsErrorFreeStatus, adds the message to
' ErrorDescription once, and logs it through WriteToLog.
Imports System.IO
Imports System.Security.AccessControl
Imports System.Threading
Imports NTFSSecurityManagementSuiteCommon.mGlob.GlobalVariables
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports System.Security.Principal
Imports System.Data.SqlClient
Imports System.Data
Imports System.Security
Imports NTFSSecurityManagementSuiteCommon
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Management.Automation
Imports System.Management.Automation.Runspaces


Partial Public Class PermissionManager


    ''' <summary>
    ''' These fields hold the descriptor most recently read by Allowrootfolderpermission. Each call
    ''' overwrites them, so their value only means something inside that method.
    ''' </summary>
    Private variable_directorySec As DirectorySecurity
    Private variable_FileSecurity As FileSecurity
    ''' <summary>
    ''' Both fields are set to the current SharedFolderList entry before any traversal starts. The
    ''' file walks pass SubDirectory to SetStausTextnew, so they must run after it is assigned.
    ''' </summary>
    Dim MainDirectory As String
    Dim SubDirectory As String
    ''' <summary>
    ''' Recursively turns on inheritance for everything below path, but not for path itself. For
    ''' each folder, its files are handled first, then each subfolder, then that subfolder's
    ''' contents. For folder S holding a.txt and subfolder D with b.txt, the order is a.txt, D,
    ''' b.txt.
    ''' </summary>
    Private Sub TraverseDirectory(ByVal path As String)
        Try
            Dim dir As New DirectoryInfo(path)
            Dim directories As DirectoryInfo() = dir.GetDirectories()
            TraverseFiles(path)
            For Each filess As DirectoryInfo In directories
                Dim fileName As String = filess.FullName
                Allowrootfolderpermission(fileName)
                Allowrootfolderpermission(fileName)
                TraverseDirectory(fileName)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            ' Here the Err object carries the caught exception's message. The Contains check keeps
            ' each distinct message only once. Failures inside the nested calls are handled by
            ' their own handlers, so this handler mainly sees errors from listing path itself,
            ' which skip that whole folder.
            If Not Me.ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseDirectory")
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same order as TraverseDirectory, but lists subfolders lazily and keeps no depth
    ''' count. Each subfolder is walked fully by TraverseDirectory, so the whole tree below path is
    ''' visited. Because listing is lazy, a listing error can surface mid-loop, after some
    ''' subfolders were already changed. Such an error is logged under the label TraverseDirectory.
    ''' </summary>
    Private Sub TraverseDirectoryUptoNlevel(ByVal path As String)
        Try
            Dim dir As New DirectoryInfo(path)
            Dim directories = dir.EnumerateDirectories().Select(Function(d) d)
            TraverseFiles(path)
            For Each filess As DirectoryInfo In directories
                Dim fileName As String = filess.FullName
                Allowrootfolderpermission(fileName)
                Allowrootfolderpermission(fileName)
                TraverseDirectory(fileName)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not Me.ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseDirectory")
        End Try
    End Sub
    ''' <summary>
    ''' Handles only the immediate contents of path and never descends. An empty folder gets
    ''' inheritance turned on for the folder itself, and a folder with files gets it on each file. A
    ''' folder holding only subfolders is left unchanged: with 0 files and 2 subfolders, both tests
    ''' are false and nothing is written.
    ''' </summary>
    Private Sub TraverseFileswithoutsubDir(ByVal path As String)
        Try
            Dim dir As New System.IO.DirectoryInfo(path)
            Dim Counter As Integer = 0
            Dim fileinfo As IO.FileInfo() = dir.GetFiles
            Dim directoryinfo As IO.DirectoryInfo() = dir.GetDirectories
            If Not ((fileinfo.Length > 0) Or (directoryinfo.Length > 0)) Then
                Allowrootfolderpermission(path)
            Else
                If (fileinfo.Length > 0) Then
                    Dim files As IO.FileInfo() = dir.GetFiles
                    For Each filess As IO.FileInfo In files
                        Dim fileName As String = filess.FullName
                        Allowrootfolderpermission(fileName)
                        Allowrootfolderpermission(fileName)
                    Next
                End If
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not Me.ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseFiles")
        End Try
    End Sub

    ''' <summary>
    ''' Turns on inheritance for each file directly in path; subfolders and path itself are not
    ''' touched. If listing path fails, no file of that folder changes. An error on a single file is
    ''' handled inside Allowrootfolderpermission, and the loop goes on.
    ''' </summary>
    Private Sub TraverseFiles(ByVal path As String)
        Try

            Dim dir As New System.IO.DirectoryInfo(path)
            Dim fileinfo As IO.FileInfo() = dir.GetFiles
            For Each filess As IO.FileInfo In fileinfo
                Dim fileName As String = filess.FullName
                Allowrootfolderpermission(fileName)
                Allowrootfolderpermission(fileName)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not Me.ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseFiles")
        End Try
    End Sub


    ''' <summary>
    ''' Turns inheritance of parent rules back on for a folder or file, keeping its explicit rules.
    ''' Only the Access section is read, so the descriptor written back carries the access list but
    ''' no owner or audit data. A path that is neither a folder nor a file is recorded as
    ''' "&lt;path&gt; not found" instead of raising an error.
    ''' </summary>
    Private Sub Allowrootfolderpermission(ByVal path As String)
        Try
            ' The folder test comes first, so a path that exists as a folder is never treated as a
            ' file.
            If (Directory.Exists(path)) Then
                variable_directorySec = Directory.GetAccessControl(path, AccessControlSections.Access)
                Dim di As DirectoryInfo = New DirectoryInfo(path)
                ' False lifts protection so rules from the parent flow down again. The second
                ' argument only matters when protection is switched on, so it has no effect here.
                variable_directorySec.SetAccessRuleProtection(False, True)
                Directory.SetAccessControl(path, variable_directorySec)
                ' The same descriptor object is applied through the static Directory call and then
                ' through the DirectoryInfo for the same path.
                di.SetAccessControl(variable_directorySec)
            ElseIf (File.Exists(path)) Then
                variable_FileSecurity = File.GetAccessControl(path, AccessControlSections.Access)
                Dim fi As FileInfo = New FileInfo(path)
                variable_FileSecurity.SetAccessRuleProtection(False, True)
                File.SetAccessControl(path, variable_FileSecurity)
                fi.SetAccessControl(variable_FileSecurity)
            Else
                ' Reached when the path vanished after it was listed or never existed. It counts
                ' as a failure, but other paths are still processed.
                IsErrorFreeStatus = False
                If Not Me.ErrorDescription.Contains(path + " not found") Then ErrorDescription.Add(path + " not found")
                WriteToLog(Err.Number, path + " not found", "DataCom-Permission Manager", "AllowinheritedpermissionfromParent")
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not Me.ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "AllowInheritedPermissionfromparent")
        End Try
    End Sub


    ''' <summary>
    ''' Removes the selected accounts from every entry in SharedFolderList. For a folder, it first
    ''' runs one subtree step in this priority: leaf nodes, on level N, up to level N, after level
    ''' N, then RemoveDirectorySelectedAccountswithApplySubDir. The strategy helpers receive
    ''' "RemoveDirectorySelectedAccounts" as the operation to run. A file entry goes only to
    ''' RemoveFileSelectedAccounts, and a missing entry is recorded as not found.
    ''' </summary>
    Public Sub RemoveSelectedAccountandPermissions(ByVal ApplySubDir As Boolean, ByVal ApplysubFiles As Boolean, ByVal ApplyLeafNodes As Boolean)
        Try
            For Each line1 As String In SharedFolderList
                MainDirectory = line1
                SubDirectory = MainDirectory
                SetStausTextnew(SubDirectory, "", "Removing the selected accounts with selected permissions...", "")
                If Directory.Exists(line1) Then
                    ' Every subtree step needs ApplySubDir; when it is False, no branch runs.
                    ' Earlier branches win. For example, ApplySubDir True, ApplyLeafNodes False,
                    ' ApplyonNlevel False and ApplyUptoNlevel True selects
                    ' TraverseShareforSpecificleveltoRevokeAccount even if ApplyafterNlevel is
                    ' also True.
                    If ApplySubDir And ApplyLeafNodes Then
                        TraverseDirstoRevokeAccountfromLeafNodes("RemoveDirectorySelectedAccounts", line1, ApplysubFiles)
                    ElseIf ApplySubDir And ApplyonNlevel Then
                        TraverseFoldersonSpecificLeveltoRevokeAccount("RemoveDirectorySelectedAccounts", line1, ApplysubFiles)
                    ElseIf ApplySubDir And ApplyUptoNlevel Then 'Upto N level included
                        TraverseShareforSpecificleveltoRevokeAccount("RemoveDirectorySelectedAccounts", line1, ApplysubFiles)

                    ElseIf ApplySubDir And ApplyafterNlevel Then 'above N level included
                        TraverseFoldersAfterNthleveltoRevokeAccount("RemoveDirectorySelectedAccounts", line1, ApplysubFiles)

                    ElseIf ApplySubDir Then
                        RemoveDirectorySelectedAccountswithApplySubDir(line1)
                    End If
                    ' Folder files go to TraverseFolderFilestoRevokeAccount only when no level or
                    ' leaf mode is set, since those strategies already received ApplysubFiles.
                    ' ApplySubDir is not tested here, so files can be included even when
                    ' subfolders are not.
                    If ApplysubFiles And ApplyafterNlevel = False And ApplyUptoNlevel = False And ApplyonNlevel = False And ApplyLeafNodes = False Then
                        TraverseFolderFilestoRevokeAccount("RemoveDirectorySelectedAccounts", line1)
                    End If
                    ' The root folder is processed after the subtree step in every case.
                    RemoveDirectorySelectedAccounts(line1)
                    ' This step ignores the level and leaf settings: it passes every file at every
                    ' depth below line1 to RemoveFileSelectedAccounts.
                    If ApplysubFiles Then
                        TraverseRemoveFileSelectedAccountswithApplySubFiles(line1)
                    End If
                ElseIf File.Exists(line1) Then
                    RemoveFileSelectedAccounts(line1)
                Else
                    IsErrorFreeStatus = False
                    If Not Me.ErrorDescription.Contains(line1 + " not found") Then ErrorDescription.Add(line1 + " not found")
                    WriteToLog(Err.Number, line1 + " not found", "DataCom-Permission Manager", "RemoveSelectedAccountandPermissions")
                End If
            Next
        Catch ex As Exception
            ' An exception that reaches this handler ends the loop, so the remaining
            ' SharedFolderList entries are skipped in this call.
            IsErrorFreeStatus = False
            If Not Me.ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveSelectedAccountandPermissions")
        End Try
    End Sub
    ''' <summary>
    ''' Walks in pre-order: the files of path are reported and processed before its subfolders are
    ''' entered. If listing one folder fails, that folder's subtree is skipped. Its sibling folders
    ''' continue, because each recursive call has its own handler.
    ''' </summary>
    Private Sub TraverseRemoveFileSelectedAccountswithApplySubFiles(ByVal path As String)
        Try
            Dim files As String() = Directory.GetFiles(path)
            Dim dir As String
            For Each dir In files
                SetStausTextnew(SubDirectory, dir, "Removing the selected accounts with selected permissions...", "")
                RemoveFileSelectedAccounts(dir)
            Next

            Dim dirs As String() = Directory.GetDirectories(path)
            ' Here dir holds a file path and File a folder path. The local named File hides
            ' System.IO.File in this method, so any file check added here must spell out
            ' System.IO.File.
            Dim File As String
            For Each File In dirs
                TraverseRemoveFileSelectedAccountswithApplySubFiles(File)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not Me.ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileSelectedAccountswithApplySubFiles")
        End Try
    End Sub


    ''' <summary>
    ''' Uses the same dispatch as RemoveSelectedAccountandPermissions, but each step removes all
    ''' explicit accounts. The strategies receive "RemoveDirectoryAllAccounts", the fallback subtree
    ''' call is RemoveDirectoryAllAccountswithApplySubdir, and files go through
    ''' RemoveFileAllAccounts.
    ''' </summary>
    Public Sub RemoveAllaccountwithselectedPermissions(ByVal ApplySubDir As Boolean, ByVal ApplySubFiles As Boolean, ByVal ApplyLeafNodes As Boolean)
        Try
            For Each line1 As String In SharedFolderList
                MainDirectory = line1 'Main Directory
                SubDirectory = MainDirectory 'Current Directory
                SetStausTextnew(SubDirectory, "", "Removing all existing explicit accounts with the selected permissions...", "")
                If Directory.Exists(line1) Then
                    If ApplySubDir And ApplyLeafNodes Then
                        TraverseDirstoRevokeAccountfromLeafNodes("RemoveDirectoryAllAccounts", line1, ApplySubFiles)
                    ElseIf ApplySubDir And ApplyonNlevel Then
                        TraverseFoldersonSpecificLeveltoRevokeAccount("RemoveDirectoryAllAccounts", line1, ApplySubFiles)
                    ElseIf ApplySubDir And ApplyUptoNlevel Then 'Upto N level included
                        TraverseShareforSpecificleveltoRevokeAccount("RemoveDirectoryAllAccounts", line1, ApplySubFiles)

                    ElseIf ApplySubDir And ApplyafterNlevel Then 'above N level included
                        TraverseFoldersAfterNthleveltoRevokeAccount("RemoveDirectoryAllAccounts", line1, ApplySubFiles)

                    ElseIf ApplySubDir Then
                        RemoveDirectoryAllAccountswithApplySubdir(line1)
                    End If

                    ' With ApplySubFiles and ApplyLeafNodes both True, this step is skipped and
                    ' the leaf-node strategy receives the files flag. The full file walk below
                    ' still runs.
                    If ApplySubFiles And ApplyafterNlevel = False And ApplyUptoNlevel = False And ApplyonNlevel = False And ApplyLeafNodes = False Then
                        TraverseFolderFilestoRevokeAccount("RemoveDirectoryAllAccounts", line1)
                    End If
                    RemoveDirectoryAllAccounts(line1)
                    If ApplySubFiles Then
                        TraverseRemoveFileAllAccountswithApplySubFiles(line1)
                    End If
                ElseIf File.Exists(line1) Then
                    RemoveFileAllAccounts(line1)
                Else
                    IsErrorFreeStatus = False
                    If Not Me.ErrorDescription.Contains(line1 + " not found") Then ErrorDescription.Add(line1 + " not found")
                    WriteToLog(Err.Number, line1 + " not found", "DataCom-Permission Manager", "RemoveAllaccountwithselectedPermissions")
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not Me.ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveAllaccountwithselectedPermissions")
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same pre-order walk as the selected-accounts file walk, applying
    ''' RemoveFileAllAccounts to each file.
    ''' </summary>
    Private Sub TraverseRemoveFileAllAccountswithApplySubFiles(ByVal path As String)
        Try
            Dim files As String() = Directory.GetFiles(path)
            Dim dir As String
            For Each dir In files
                SetStausTextnew(SubDirectory, dir, "Removing all existing explicit accounts with the selected permissions...", "")
                RemoveFileAllAccounts(dir)
            Next

            Dim dirs As String() = Directory.GetDirectories(path)
            Dim File As String
            For Each File In dirs
                TraverseRemoveFileAllAccountswithApplySubFiles(File)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not Me.ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileAllAccountswithApplySubFiles")
        End Try
    End Sub


    ''' <summary>
    ''' Exact-match form of the selected-accounts routine. Strategies receive
    ''' "RemoveDirectorySelectedAccountswithExactMatch", the fallback subtree call is
    ''' RemoveDirectorySelectedAccountswithExactMatchwithApplySubDir, and files go through
    ''' RemoveFileSelectedAccountswithExactMatch.
    ''' </summary>
    Public Sub RemoveSelectedAccountwithExactPermission(ByVal ApplysubDir As Boolean, ByVal ApplysubFiles As Boolean, ByVal ApplyLeafNodes As Boolean)
        Try
            For Each line1 As String In SharedFolderList
                MainDirectory = line1 'Main Directory
                SubDirectory = MainDirectory 'Current Directory
                SetStausTextnew(SubDirectory, "", "Removing the selected accounts with the selected permissions...", "")
                If Directory.Exists(line1) Then
                    If ApplysubDir And ApplyLeafNodes Then
                        TraverseDirstoRevokeAccountfromLeafNodes("RemoveDirectorySelectedAccountswithExactMatch", line1, ApplysubFiles)
                    ElseIf ApplysubDir And ApplyonNlevel Then
                        TraverseFoldersonSpecificLeveltoRevokeAccount("RemoveDirectorySelectedAccountswithExactMatch", line1, ApplysubFiles)
                    ElseIf ApplysubDir And ApplyUptoNlevel Then 'Upto N level included
                        TraverseShareforSpecificleveltoRevokeAccount("RemoveDirectorySelectedAccountswithExactMatch", line1, ApplysubFiles)

                    ElseIf ApplysubDir And ApplyafterNlevel Then 'above N level included
                        TraverseFoldersAfterNthleveltoRevokeAccount("RemoveDirectorySelectedAccountswithExactMatch", line1, ApplysubFiles)

                    ElseIf ApplysubDir Then
                        RemoveDirectorySelectedAccountswithExactMatchwithApplySubDir(line1)
                    End If
                    If ApplysubFiles And ApplyafterNlevel = False And ApplyUptoNlevel = False And ApplyonNlevel = False And ApplyLeafNodes = False Then
                        TraverseFolderFilestoRevokeAccount("RemoveDirectorySelectedAccountswithExactMatch", line1)
                    End If
                    RemoveDirectorySelectedAccountswithExactMatch(line1)

                    If ApplysubFiles Then
                        TraverseRemoveFileSelectedAccountswithExactMatchwithApplySubFiles(line1)
                    End If
                ElseIf File.Exists(line1) Then
                    RemoveFileSelectedAccountswithExactMatch(line1)
                Else
                    IsErrorFreeStatus = False
                    If Not Me.ErrorDescription.Contains(line1 + " not found") Then ErrorDescription.Add(line1 + " not found")
                    WriteToLog(Err.Number, line1 + " not found", "DataCom-Permission Manager", "RemoveSelectedAccountwithExactPermission")
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not Me.ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveSelectedAccountwithExactPermission")
        End Try
    End Sub


    ''' <summary>
    ''' Uses the same pre-order file walk, calling RemoveFileSelectedAccountswithExactMatch for each
    ''' file under SubDirectory's status.
    ''' </summary>
    Private Sub TraverseRemoveFileSelectedAccountswithExactMatchwithApplySubFiles(ByVal path As String)
        Try
            Dim files As String() = Directory.GetFiles(path)
            Dim dir As String
            For Each dir In files
                SetStausTextnew(SubDirectory, dir, "Removing the selected accounts with the selected permissions...", "")
                RemoveFileSelectedAccountswithExactMatch(dir)
            Next

            Dim dirs As String() = Directory.GetDirectories(path)
            Dim File As String
            For Each File In dirs
                TraverseRemoveFileSelectedAccountswithExactMatchwithApplySubFiles(File)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not Me.ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileSelectedAccountswithExactMatchwithApplySubFiles")
        End Try
    End Sub


    ''' <summary>
    ''' Exact-match form of the all-accounts routine. Its fallback subtree call is
    ''' TraverseRemoveDirectoryAllAccountswithExactMatch, which handles subfolders before their
    ''' parents.
    ''' </summary>
    Public Sub RemoveAllAccountwithExactPermission(ByVal ApplySubDir As Boolean, ByVal ApplysubFiles As Boolean, ByVal ApplyLeafNodes As Boolean)
        Try
            For Each line1 As String In SharedFolderList
                MainDirectory = line1 'Main Directory
                SubDirectory = MainDirectory 'Current Directory
                SetStausTextnew(SubDirectory, "", "Removing all existing explicit accounts with the selected permissions...", "")
                If Directory.Exists(line1) Then
                    If ApplySubDir And ApplyLeafNodes Then
                        TraverseDirstoRevokeAccountfromLeafNodes("RemoveDirectoryAllAccountswithExactMatch", line1, ApplysubFiles)
                    ElseIf ApplySubDir And ApplyonNlevel Then
                        TraverseFoldersonSpecificLeveltoRevokeAccount("RemoveDirectoryAllAccountswithExactMatch", line1, ApplysubFiles)
                    ElseIf ApplySubDir And ApplyUptoNlevel Then 'Upto N level included
                        TraverseShareforSpecificleveltoRevokeAccount("RemoveDirectoryAllAccountswithExactMatch", line1, ApplysubFiles)

                    ElseIf ApplySubDir And ApplyafterNlevel Then 'above N level included
                        TraverseFoldersAfterNthleveltoRevokeAccount("RemoveDirectoryAllAccountswithExactMatch", line1, ApplysubFiles)

                    ElseIf ApplySubDir Then
                        ' That walk finishes by passing line1 to
                        ' ProcessDirectoryforRevokePermissions. The call after the files guard
                        ' then applies RemoveDirectoryAllAccountswithExactMatch to line1.
                        TraverseRemoveDirectoryAllAccountswithExactMatch(line1)
                    End If
                    If ApplysubFiles And ApplyafterNlevel = False And ApplyUptoNlevel = False And ApplyonNlevel = False And ApplyLeafNodes = False Then
                        TraverseFolderFilestoRevokeAccount("RemoveDirectoryAllAccountswithExactMatch", line1)
                    End If
                    RemoveDirectoryAllAccountswithExactMatch(line1)
                    If ApplysubFiles Then
                        TraverseRemoveFileAllAccountswithExactMatchwithApplySubFiles(line1)
                    End If
                ElseIf File.Exists(line1) Then
                    RemoveFileAllAccountswithExactMatch(line1)
                Else
                    IsErrorFreeStatus = False
                    If Not Me.ErrorDescription.Contains(line1 + " not found") Then ErrorDescription.Add(line1 + " not found")
                    WriteToLog(Err.Number, line1 + " not found", "DataCom-Permission Manager", "RemoveAllAccountwithExactPermission")
                End If
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not Me.ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveAllAccountwithExactPermission")
        End Try
    End Sub


    ''' <summary>
    ''' Uses the same pre-order file walk, calling RemoveFileAllAccountswithExactMatch for each
    ''' file.
    ''' </summary>
    Private Sub TraverseRemoveFileAllAccountswithExactMatchwithApplySubFiles(ByVal path As String)
        Try
            Dim files As String() = Directory.GetFiles(path)
            Dim dir As String
            For Each dir In files
                SetStausTextnew(SubDirectory, dir, "Removing the selected accounts with the selected permissions...", "")
                RemoveFileAllAccountswithExactMatch(dir)
            Next

            Dim dirs As String() = Directory.GetDirectories(path)
            Dim File As String
            For Each File In dirs
                TraverseRemoveFileAllAccountswithExactMatchwithApplySubFiles(File)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not Me.ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileAllAccountswithExactMatchwithApplySubFiles")
        End Try
    End Sub


    ''' <summary>
    ''' Walks in post-order: each subfolder tree is finished through
    ''' TraverseRemoveDirectoryAllAccountswithExactMatched before path itself goes to
    ''' ProcessDirectoryforRevokePermissions. For path S with child A containing B, the order is B,
    ''' A, S. Both branches end with the same call; the count test only decides whether the child
    ''' loop runs.
    ''' </summary>
    Private Sub TraverseRemoveDirectoryAllAccountswithExactMatch(ByVal path As String)
        Dim fileName As String
        Dim Di As DirectoryInfo = Nothing
        fileName = String.Empty
        Try
            Di = New DirectoryInfo(path)
            SetStausTextnew(SubDirectory, path, "Removing all existing explicit accounts with the selected permissions...", "")
            ' The subfolders are listed once for the count and again for the loop. A folder
            ' created or removed in between can change what the loop sees.
            If Di.GetDirectories.Count <> 0 Then
                Dim dir As DirectoryInfo
                For Each dir In Di.GetDirectories()
                    fileName = dir.FullName  'Current directory
                    SetStausTextnew(SubDirectory, fileName, "Removing all existing explicit accounts with the selected permissions...", "")
                    TraverseRemoveDirectoryAllAccountswithExactMatched(fileName)
                Next
                SetStausTextnew(SubDirectory, path, "Removing all existing explicit accounts with the selected permissions...", "")
                ProcessDirectoryforRevokePermissions("RemoveDirectoryAllAccountswithExactMatch", path)
            Else
                ProcessDirectoryforRevokePermissions("RemoveDirectoryAllAccountswithExactMatch", path)
            End If


        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not Me.ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            ' Errors here are logged under the label
            ' RemoveDirectoryAllAccountswithExactMatchwithApplySubDir.
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectoryAllAccountswithExactMatchwithApplySubDir")
        End Try
    End Sub

    ''' <summary>
    ''' Recursive worker for the walk above, with the same post-order: children first, then path.
    ''' Each level has its own handler. If listing a folder fails, that folder is recorded and not
    ''' processed, but its parent is still processed afterwards.
    ''' </summary>
    Private Sub TraverseRemoveDirectoryAllAccountswithExactMatched(ByVal path As String)
        Dim Di As DirectoryInfo = Nothing
        Try
            Di = New DirectoryInfo(path) 'Folder name
            SetStausTextnew(SubDirectory, path, "Removing all existing explicit accounts with the selected permissions...", "")
            If Di.GetDirectories.Count <> 0 Then
                Dim dir As DirectoryInfo
                For Each dir In Di.GetDirectories()
                    SetStausTextnew(SubDirectory, dir.FullName, "Removing all existing explicit accounts with the selected permissions...", "")
                    TraverseRemoveDirectoryAllAccountswithExactMatched(dir.FullName)
                Next
                ProcessDirectoryforRevokePermissions("RemoveDirectoryAllAccountswithExactMatch", path)
            Else
                ProcessDirectoryforRevokePermissions("RemoveDirectoryAllAccountswithExactMatch", path)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If Not Me.ErrorDescription.Contains(Err.Description) Then ErrorDescription.Add(Err.Description)
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseRemoveDirectoryAllAccountswithExactMatch")
        End Try
    End Sub
End Class
