' Replaces permissions for selected accounts across a list of shared folders and files. It walks
' each directory tree and hands each chosen folder or file to per-item routines.
' RemoveSelectedReplaceAccounts is the entry point. For each entry in SharedFolderList it picks a
' walk from the flags: leaf folders only, exactly N levels down, up to N levels, beyond N levels,
' or the whole tree. It then optionally walks files and finally processes the entry itself. Every
' folder reached goes through CheckPatternAndReplaceSelectedAccount, which filters by the start
' and end pattern lists. Progress is shown through SetStausTextnew, and failures are collected
' into ErrorDescription, clear IsErrorFreeStatus and are logged rather than thrown.
Imports System.IO
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.Threading
Imports System.Windows.Forms
Imports NTFSSecurityManagementSuiteCommon.mGlob
Partial Public Class PermissionManager
    ''' <summary>
    ''' Working rights value shared between ReplaceExistAccountsinfile and GetRights. GetRights
    ''' stores its result here, and the caller reads this field rather than the return value when it
    ''' builds the rule to remove.
    ''' </summary>
    Private objPermissions As FileSystemRights
    ''' <summary>
    ''' SID string of the row currently being handled in ReplaceExistAccountsinfile. An empty value
    ''' makes the comparison skip every rule for that row.
    ''' </summary>
    Private objCurrentSID As String
    ''' <summary>
    ''' Used as the loop variable of RemoveSelectedReplaceAccounts, so after a run it holds the last
    ''' entry visited.
    ''' </summary>
    Private SharingFolder As String
    Private _StatusTextBox1 As RichTextBox
    Private _StatusTextBox2 As RichTextBox
    Private _StatusTextBox3 As RichTextBox
    ''' <summary>
    ''' Top-level entry being processed. Walkers that pass it to SetStausTextnew keep the "Current
    ''' folder" line on the entry while the processing line shows the deeper path.
    ''' </summary>
    Private _CurrentFolderText As String

#Region "Replace Permissions"

    ''' <summary>
    ''' Replace Existing accounts in Win folder
    ''' </summary>
    ''' <param name="strFilename"></param>
    ''' <remarks></remarks>
    Private Sub ReplaceExistAccountsinfile(ByVal strFilename As String, ByVal objcopypermissions As ListView)
        Dim i As Integer
        ' Cleared so a value left from an earlier call cannot carry into this one; GetRights sets
        ' it again before every removal.
        objPermissions = Nothing
        Try
            ' Index i is also used on CopyPermission and SID, so those lists need at least as many
            ' items as objcopypermissions, in the same order.
            For i = 0 To objcopypermissions.Items.Count - 1
                If objcopypermissions.Items(i).Checked = True Then
                    ' The ACL is read again for each checked row, so removals saved for an earlier
                    ' row are already part of the security object the next row edits.
                    Dim objinfo As New FileInfo(strFilename)
                    ' Get the FileSecurity object that represents the current
                    ' security settings.
                    Dim objfilesecurity As FileSecurity = objinfo.GetAccessControl()
                    SetStausTextnew(_CurrentFolderText, CopyPermission.Items.Item(i).Text, " Replacing existing account permissions with the new permissions...", "")
                    'Replace existing accounts
                    objCurrentSID = SID.Items(i).Text

                    ' Only explicit rules are requested, and identities come back as
                    ' SecurityIdentifier. IdentityReference.ToString therefore yields the SID
                    ' string form, which can be compared directly with objCurrentSID.
                    Dim objAuthorizationRuleCollection As AuthorizationRuleCollection = objfilesecurity.GetAccessRules(True, False, GetType(SecurityIdentifier))
                    For Each ObjFileSystemAccessRule As FileSystemAccessRule In objAuthorizationRuleCollection
                        If ObjFileSystemAccessRule.IsInherited = False Then
                            If Not objCurrentSID = String.Empty Then
                                If ObjFileSystemAccessRule.IdentityReference.ToString = objCurrentSID Then
                                    ' remove explict permissions
                                    GetRights(ObjFileSystemAccessRule)
                                    ' The rule to remove is rebuilt with the matched rule's
                                    ' inheritance, propagation and allow/deny type, and with
                                    ' rights normalised by GetRights, so RemoveAccessRule targets
                                    ' that same entry. Each explicit rule for the SID is handled
                                    ' in turn.
                                    objfilesecurity.RemoveAccessRule(New FileSystemAccessRule(New SecurityIdentifier(objCurrentSID), objPermissions, ObjFileSystemAccessRule.InheritanceFlags, ObjFileSystemAccessRule.PropagationFlags, ObjFileSystemAccessRule.AccessControlType))
                                    ' Saving right after each removal writes every change to disk
                                    ' as it happens, so if a later step throws, the removals
                                    ' already saved stay in place.
                                    objinfo.SetAccessControl(objfilesecurity)
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            ' Any failure ends processing of the remaining rows for this file. The message goes
            ' into ErrorDescription only if it is not already there, so the same error from many
            ' files is listed once, while WriteToLog records every occurrence.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) Then
            Else
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ReplaceExistAccountsinfile")
        End Try
    End Sub
    ''' <summary>
    ''' Gets Rights
    ''' </summary>
    ''' <param name="objright"></param>
    ''' <remarks></remarks>
    Public Function GetRights(ByVal objright As FileSystemAccessRule) As FileSystemRights
        Try
            ' A raw rights value equal to one of the listed numbers is replaced by a fixed
            ' combination of named FileSystemRights flags; any other value passes through
            ' unchanged. The result is stored in objPermissions as well as returned, because
            ' ReplaceExistAccountsinfile reads the field.
            If objright.FileSystemRights = 268435456 Then
                objPermissions = FileSystemRights.FullControl
            ElseIf objright.FileSystemRights = -536805376 Then
                objPermissions = FileSystemRights.Read Or FileSystemRights.Write Or FileSystemRights.AppendData Or FileSystemRights.ReadExtendedAttributes Or FileSystemRights.WriteExtendedAttributes Or FileSystemRights.ExecuteFile Or FileSystemRights.ReadAttributes Or FileSystemRights.WriteAttributes Or FileSystemRights.Delete Or FileSystemRights.ReadPermissions Or FileSystemRights.Synchronize
            ElseIf objright.FileSystemRights = -1610612736 Then
                objPermissions = FileSystemRights.Read Or FileSystemRights.ReadExtendedAttributes Or FileSystemRights.ExecuteFile Or FileSystemRights.ReadAttributes Or FileSystemRights.ReadPermissions Or FileSystemRights.Synchronize
            ElseIf objright.FileSystemRights = 270467583 Then
                objPermissions = FileSystemRights.FullControl
            ElseIf objright.FileSystemRights = (-535625281) Then
                objPermissions = FileSystemRights.Modify
            Else
                ' Example: a rule whose rights are exactly FileSystemRights.Modify matches none of
                ' the listed numbers and comes back as Modify.
                objPermissions = objright.FileSystemRights
            End If
            Return objPermissions
        Catch ex As Exception
            ' Errors here are only logged; they are not added to ErrorDescription and do not clear
            ' IsErrorFreeStatus.
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "GetPermissionRights")
        End Try
    End Function

    ''' <summary>
    ''' Set Status Text to Status text Box in Status window
    ''' </summary>
    ''' <param name="Foldertext"></param>
    ''' <param name="Processingtext"></param>
    ''' <param name="ProcessingTaskname"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SetStausTextnew(ByVal Foldertext As String, ByVal Processingtext As String, ByVal ProcessingTaskname As String, ByVal uitext As String) As Boolean
        Try
            ' Nothing is shown unless all three report controls have been set, so with no status
            ' window attached every call leaves the display untouched.
            If Not _permissionReportFolderTextbox Is Nothing AndAlso Not _permissionReportFolderProcessingTextbox Is Nothing AndAlso Not _permissionReportProcessingTaskName Is Nothing Then
                ' A non-empty uitext only rewrites the task-name line and leaves the folder and
                ' processing lines as they were.
                If Not uitext = "" Then
                    _permissionReportProcessingTaskName.Text = uitext
                Else
                    _permissionReportFolderTextbox.Text = ""
                    _permissionReportFolderTextbox.Text = "Current folder: " & Foldertext
                    ' An empty Processingtext keeps the previous "Currently processing" line, so
                    ' folder-level calls that pass "" leave the last file or folder path on
                    ' screen.
                    If Not String.Equals(Processingtext, String.Empty, StringComparison.InvariantCultureIgnoreCase) Then
                        _permissionReportFolderProcessingTextbox.Text = ""
                        _permissionReportFolderProcessingTextbox.Text = "Currently processing: " & Processingtext
                    End If
                    _permissionReportProcessingTaskName.Text = ""
                    _permissionReportProcessingTaskName.Text = ProcessingTaskname
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "SetStausTextnew")
        End Try
    End Function

    ''' <summary>
    ''' Removed Selected Replace Accounts
    ''' </summary>
    ''' <param name="ApplySubDirs"></param>
    ''' <param name="ApplySubFiles"></param>
    ''' <remarks></remarks>
    Public Sub RemoveSelectedReplaceAccounts(ByVal ApplySubDirs As Boolean, ByVal ApplySubFiles As Boolean, ByVal ReplaceLeafNodes As Boolean)
        Try
            ' Each entry may be a directory or a single file path. Anything that is neither is
            ' recorded as not found, and the loop moves on to the next entry.
            For Each SharingFolder In SharedFolderList
                ' Set before any walk so that status updates made deep in the tree keep showing
                ' this entry as the current folder.
                Me._CurrentFolderText = SharingFolder
                SetStausTextnew(_CurrentFolderText, "", "Replacing the selected accounts with permissions...", "")
                If Directory.Exists(SharingFolder) Then
                    'Applies if i select replace selected accounts on leaf nodes option and apply selected account permissions on file and subfolder option
                    If ApplySubDirs = True And ReplaceLeafNodes = True Then
                        TraverseDirstoReplaceSelectedAccountOnLeafNodes(SharingFolder, ApplySubFiles)
                    ElseIf ApplySubDirs = True And ReplaceonNlevel = True Then
                        ProcessFoldersOnNthlevelforReplace(SharingFolder, ApplySubFiles)
                    ElseIf ApplySubDirs = True And ReplaceUptoNlevel = True Then
                        ProcessFoldersUptoNlevelsforReplace(SharingFolder, ApplySubFiles)
                    ElseIf ApplySubDirs = True And ReplaceafterNlevel = True Then
                        ProcessFoldersOnAfterNthlevelforReplace(SharingFolder, ApplySubFiles)
                    ElseIf ApplySubDirs = True Then
                        ' No mode flag is set, so the whole tree under this folder is processed,
                        ' each folder after its subfolders.
                        RemoveDirectorySelectedReplaceAccountswithApplySubDir(SharingFolder)
                    End If

                    'Applies if i select replace selected accounts on files, unless a level or leaf nodes routine above already took them with the subfolders
                    If ApplySubFiles = True And (ApplySubDirs = False Or (ReplaceafterNlevel = False And ReplaceUptoNlevel = False And ReplaceonNlevel = False And ReplaceLeafNodes = False)) Then
                        ' This walker visits every file in the entry and in all its subfolders,
                        ' even when ApplySubDirs is False, because it recurses on its own.
                        RemoveFileSelectedReplaceAccountswithApplySubFiles(SharingFolder)
                    End If

                    ' The entry folder itself is filtered and processed last, after any subfolders
                    ' and files handled above.
                    CheckPatternAndReplaceSelectedAccount(SharingFolder)

                ElseIf File.Exists(SharingFolder) Then
                    RemoveRootFileSelectedReplaceAccounts(SharingFolder)
                Else
                    ' A missing entry is recorded like other errors: once per unique message in
                    ' ErrorDescription, and every time in the log.
                    IsErrorFreeStatus = False
                    If ErrorDescription.Contains(SharingFolder & " not found") Then
                    Else
                        ErrorDescription.Add(SharingFolder & " not found")
                    End If
                    WriteToLog(Err.Number, SharingFolder & " not found", "DataCom-Permission Manager", "RemoveSelectedReplaceAccounts")
                End If
            Next
        Catch ex As Exception
            ' An exception reaching here ends the loop, so the remaining entries in
            ' SharedFolderList are not processed.
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) Then
            Else
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveSelectedReplaceAccounts")
        End Try
    End Sub

    ''' <summary>
    ''' Checks Pattern and Replaces selected Account
    ''' </summary>
    ''' <param name="strFolderName"></param>
    ''' <remarks></remarks>
    Private Sub CheckPatternAndReplaceSelectedAccount(ByVal strFolderName As String)
        Try
            Dim PathToChkinList As String
            Dim strDirName As String

            ' Integer counts are used as Booleans, so any non-zero count counts as True. When
            ' either list has entries, a folder is processed only if it matches; when both are
            ' empty, every folder is processed.
            If SearchStartStringList.Count Or SearchEndStringList.Count Then
                If SearchStartStringList.Count Then
                    ' Each matching entry triggers its own call, so a folder matching several
                    ' patterns is processed that many times. Example: with start list {"Data"} and
                    ' end list {"Archive"}, a converted path that starts with Data and ends with
                    ' Archive gives two calls.
                    For Each PathToChk In SearchStartStringList
                        ' The test uses the path returned by GetPathNameFromUNCPath, not
                        ' strFolderName itself, and ignores case.
                        PathToChkinList = GetPathNameFromUNCPath(strFolderName)
                        If PathToChkinList.StartsWith(PathToChk, StringComparison.InvariantCultureIgnoreCase) Then
                            RemoveDirectorySelectedReplaceAccounts(strFolderName)
                        End If
                    Next
                End If

                If SearchEndStringList.Count Then
                    For Each PathToChk In SearchEndStringList
                        strDirName = GetPathNameFromUNCPath(strFolderName)
                        If strDirName.EndsWith(PathToChk, StringComparison.InvariantCultureIgnoreCase) = True Then
                            RemoveDirectorySelectedReplaceAccounts(strFolderName)
                        End If
                    Next
                End If
            ElseIf SearchStartStringList.Count = 0 And SearchEndStringList.Count = 0 Then
                ' With both lists empty there is no filter, and the folder is always processed.
                RemoveDirectorySelectedReplaceAccounts(strFolderName)
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) Then
            Else
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "CheckPatternAndReplaceSelectedAccount")
        End Try
    End Sub

    ''' <summary>
    ''' Traverses Directory to Replace Selected Account on leaf nodes
    ''' </summary>
    ''' <param name="Rootdirectory"></param>
    ''' <param name="ApplyFiles"></param>
    ''' <remarks></remarks>
    Private Sub TraverseDirstoReplaceSelectedAccountOnLeafNodes(ByVal Rootdirectory As String, ByVal ApplyFiles As Boolean)
        Try
            ' Only folders with no subfolders are processed; folders that have subfolders are just
            ' descended into. Example: for Root\A\B and Root\C, this walk processes only B and C,
            ' never Root or A.
            Dim folders As String() = Directory.GetDirectories(Rootdirectory)   'Gets the collection of folders from main directory
            'i select replace selected account on leafnode
            If folders.Count = 0 Then
                SetStausTextnew(GetPathNameFromUNCPath(Rootdirectory), "", "Replacing permissions for the selected accounts...", "")
                CheckPatternAndReplaceSelectedAccount(Rootdirectory)

                ' Files are handled only in leaf folders. The called walker can recurse, but a
                ' leaf has no subfolders, so only its own files are touched.
                If ApplyFiles = True Then
                    RemoveFileSelectedReplaceAccountswithApplySubFiles(Rootdirectory)
                End If
            End If

            For Each folder As String In folders
                ' Each recursive call has its own Try, so a folder that cannot be listed is logged
                ' and skipped while its siblings are still processed.
                TraverseDirstoReplaceSelectedAccountOnLeafNodes(folder, ApplyFiles) 'For each and every subdirectories again traverse the directory
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) Then
            Else
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseDirstoReplaceSelectedAccountOnLeafNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Removes file with Selected Replace Accounts with File and Sub-Directories
    ''' </summary>
    ''' <param name="Rootdirectory"></param>
    ''' <remarks></remarks>
    Private Sub RemoveFileSelectedReplaceAccountswithApplySubFiles(ByVal Rootdirectory As String)
        Try
            ' A folder's files are handled before its subfolders. The status keeps
            ' _CurrentFolderText as the folder and shows the full file path as the item being
            ' processed.
            Dim subfiles As String() = Directory.GetFiles(Rootdirectory)        'Gets the collection of Files in Directory
            For Each file As String In subfiles
                SetStausTextnew(_CurrentFolderText, file, "Replacing the selected accounts with permissions...", "")
                RemoveFileSelectedReplaceAccounts(file)
            Next
            Dim subdirectories As String() = Directory.GetDirectories(Rootdirectory)    'Gets the Collection of SubDirectoies
            For Each subdirectory As String In subdirectories
                ' A failure inside one subfolder ends only that branch; this loop carries on with
                ' the next subfolder.
                RemoveFileSelectedReplaceAccountswithApplySubFiles(subdirectory)
            Next
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) Then
            Else
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveFileSelectedReplaceAccountswithApplySubFiles")
        End Try
    End Sub

    ''' <summary>
    ''' Process Folders on On Nthlevel for Replace 
    ''' </summary>
    ''' <param name="Rootdirectory"></param>
    ''' <param name="ApplySubFiles"></param>
    ''' <remarks></remarks>
    Private Sub ProcessFoldersOnNthlevelforReplace(ByVal Rootdirectory As String, ByVal ApplySubFiles As Boolean)
        Try
            Dim SubDir As DirectoryInfo = Nothing
            Dim strFolder As String = String.Empty
            SubDir = New DirectoryInfo(Rootdirectory)
            ' Only the entry's direct subfolders start the walk, each with counter Subfolderlevel.
            ' The entry folder itself is not processed here, and with no subfolders nothing
            ' happens.
            Select Case SubDir.GetDirectories.Count()
                Case Is <> 0                 'If folder contains subfolder                
                    Dim subDirList As DirectoryInfo()

                    subDirList = SubDir.GetDirectories
                    For Each strDir In subDirList
                        strFolder = strDir.FullName
                        SetStausTextnew(GetPathNameFromUNCPath(strFolder), "", "Replacing permissions for the selected accounts...", "")
                        OnNLevels(strFolder, Subfolderlevel, ApplySubFiles)
                    Next
            End Select
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) Then
            Else
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseSharetoNthleveltoReplaceModifierAccount")
        End Try
    End Sub

    ''' <summary>
    ''' Process Folder on Nthlevel for Replace
    ''' </summary>
    ''' <param name="strFolder"></param>
    ''' <param name="Folderlevel"></param>
    ''' <param name="ApplySubFiles"></param>
    ''' <remarks></remarks>
    Private Sub OnNLevels(ByVal strFolder As String, ByVal Folderlevel As Integer, ByVal ApplySubFiles As Boolean)
        Dim SubDir As DirectoryInfo = Nothing
        Try
            ' A folder is processed only when its counter is exactly 1. With Subfolderlevel = 2,
            ' the entry's children (counter 2) are skipped, its grandchildren (counter 1) are
            ' processed, and their children get 0 and do nothing. A Subfolderlevel of 0 or less
            ' processes nothing.
            If Folderlevel = 1 Then
                SubDir = New DirectoryInfo(strFolder)
                SetStausTextnew(GetPathNameFromUNCPath(strFolder), "", "Replacing permissions for the selected accounts...", "")
                CheckPatternAndReplaceSelectedAccount(strFolder)
                ' Only the files directly in this folder are handled, not files in deeper folders.
                If ApplySubFiles Then
                    Dim strfileinfo As FileInfo
                    For Each strfileinfo In SubDir.GetFiles
                        SetStausTextnew(GetPathNameFromUNCPath(strfileinfo.FullName), "", "Replacing permissions for the selected accounts...", "")
                        RemoveFileSelectedReplaceAccounts(strfileinfo.FullName)
                    Next
                End If

            End If

            ' Recursion continues while the counter is positive, so a level-1 folder still lists
            ' its subfolders and calls them with 0; those calls return without work.
            If Folderlevel > 0 Then
                Dim strSubDir As DirectoryInfo
                SubDir = New DirectoryInfo(strFolder)
                Select Case SubDir.GetDirectories.Count()
                    Case Is <> 0                 'If folder contains subfolder
                        For Each strSubDir In SubDir.GetDirectories              'Begin to loop through each sub directory
                            SetStausTextnew(GetPathNameFromUNCPath(strSubDir.FullName), "", "Replacing permissions for the selected accounts...", "")
                            OnNLevels(strSubDir.FullName, Folderlevel - 1, ApplySubFiles) 'Re run this subroutine using the sub directory

                        Next
                End Select
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) Then
            Else
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ProcessFoldersOnNthlevelforReplace")
        End Try
    End Sub

    ''' <summary>
    ''' Process Folders Upto Nthlevel 
    ''' </summary>
    ''' <param name="Rootdirectory"></param>
    ''' <param name="ApplyFiles"></param>
    ''' <remarks></remarks>
    Private Sub ProcessFoldersUptoNlevelsforReplace(ByVal Rootdirectory As String, ByVal ApplyFiles As Boolean)
        Try
            Dim SubDir As DirectoryInfo = Nothing 'declare an instance of the subdirectory class
            Dim strFolder As String = String.Empty
            Dim strfileinfo As FileInfo
            SubDir = New DirectoryInfo(Rootdirectory) 'assign the sub directory being looked at
            ' Up-to mode processes the entry and every folder down to Subfolderlevel deep, each
            ' folder after its subfolders. With Subfolderlevel = 2, children (counter 2) and
            ' grandchildren (counter 1) are processed, and great-grandchildren get 0 and are
            ' skipped.
            Select Case SubDir.GetDirectories.Count()
                Case Is <> 0                 'If folder contains subfolder
                    Dim subDirList As DirectoryInfo()

                    subDirList = SubDir.GetDirectories
                    For Each strDir In subDirList
                        strFolder = strDir.FullName
                        SetStausTextnew(GetPathNameFromUNCPath(strFolder), "", "Replacing permissions for the selected accounts...", "")
                        OnNLevelsandUptoNLevel(strFolder, Subfolderlevel, ApplyFiles)
                    Next
                    ' The entry folder and its own files come after its whole subtree has been
                    ' handled.
                    SetStausTextnew(GetPathNameFromUNCPath(Rootdirectory), "", "Replacing permissions for the selected accounts...", "")
                    CheckPatternAndReplaceSelectedAccount(Rootdirectory)
                    If ApplyFiles Then
                        For Each strfileinfo In SubDir.GetFiles
                            SetStausTextnew(GetPathNameFromUNCPath(strfileinfo.FullName), "", "Replacing permissions for the selected accounts...", "")
                            RemoveFileSelectedReplaceAccounts(strfileinfo.FullName)
                        Next
                    End If
                ' With no subfolders, the entry and its files are processed directly: the same
                ' work as the branch above without the recursion.
                Case Else
                    SetStausTextnew(GetPathNameFromUNCPath(Rootdirectory), "", "Replacing permissions for the selected accounts...", "")
                    CheckPatternAndReplaceSelectedAccount(Rootdirectory)
                    If ApplyFiles Then
                        For Each strfileinfo In SubDir.GetFiles
                            SetStausTextnew(GetPathNameFromUNCPath(strfileinfo.FullName), "", "Replacing permissions for the selected accounts...", "")
                            RemoveFileSelectedReplaceAccounts(strfileinfo.FullName)
                        Next
                    End If
            End Select
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) Then
            Else
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseShareforSpecificleveltoReplaceSelectedAccount")
        End Try
    End Sub

    ''' <summary>
    ''' Process Folder on Nthlevel Upto Nthlevel for Replace
    ''' </summary>
    ''' <param name="strFolder"></param>
    ''' <param name="Folderlevel"></param>
    ''' <param name="ApplyFiles"></param>
    ''' <remarks></remarks>
    Private Sub OnNLevelsandUptoNLevel(ByVal strFolder As String, ByVal Folderlevel As Integer, ByVal ApplyFiles As Boolean)
        Dim SubDir As DirectoryInfo = Nothing
        Try
            ' A counter of 0 or less ends the branch without processing the folder, which is what
            ' bounds the depth.
            If Folderlevel > 0 Then
                SubDir = New DirectoryInfo(strFolder)
                Select Case SubDir.GetDirectories.Count()
                    Case Is <> 0                 'If folder contains subfolder
                        Dim strSubDir As DirectoryInfo
                        ' Subfolders are recursed with the counter reduced by one before this
                        ' folder and its files are processed, so deeper folders are finished
                        ' first.
                        For Each strSubDir In SubDir.GetDirectories              'Begin to loop through each sub directory
                            SetStausTextnew(GetPathNameFromUNCPath(strSubDir.FullName), "", "Replacing permissions for the selected accounts...", "")
                            OnNLevelsandUptoNLevel(strSubDir.FullName, Folderlevel - 1, ApplyFiles) 'Re run this subroutine using the sub directory
                        Next
                        SetStausTextnew(GetPathNameFromUNCPath(strFolder), "", "Replacing permissions for the selected accounts...", "")
                        CheckPatternAndReplaceSelectedAccount(strFolder)
                        If ApplyFiles Then
                            Dim strfileinfo As FileInfo
                            For Each strfileinfo In SubDir.GetFiles
                                SetStausTextnew(GetPathNameFromUNCPath(strfileinfo.FullName), "", "Replacing permissions for the selected accounts...", "")
                                RemoveFileSelectedReplaceAccounts(strfileinfo.FullName)
                            Next
                        End If
                    Case Else
                        SetStausTextnew(GetPathNameFromUNCPath(strFolder), "", "Replacing permissions for the selected accounts...", "")
                        CheckPatternAndReplaceSelectedAccount(strFolder)
                        If ApplyFiles Then
                            Dim strfileinfo As FileInfo
                            For Each strfileinfo In SubDir.GetFiles
                                SetStausTextnew(GetPathNameFromUNCPath(strfileinfo.FullName), "", "Replacing permissions for the selected accounts...", "")
                                RemoveFileSelectedReplaceAccounts(strfileinfo.FullName)
                            Next
                        End If
                End Select
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) Then
            Else
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ProcessFoldersUptoNlevelsforReplace")
        End Try
    End Sub

    ''' <summary>
    ''' Process Folders on After Nthlevel for Replace
    ''' </summary>
    ''' <param name="Rootdirectory"></param>
    ''' <param name="ApplySubFiles"></param>
    ''' <remarks></remarks>
    Private Sub ProcessFoldersOnAfterNthlevelforReplace(ByVal Rootdirectory As String, ByVal ApplySubFiles As Boolean)
        Try
            Dim SubDir As DirectoryInfo = Nothing
            Dim strFolder As String = String.Empty
            SubDir = New DirectoryInfo(Rootdirectory)
            ' Only the entry's direct subfolders start the walk, each with counter Subfolderlevel.
            ' Nothing above the cut-off depth is processed, including the entry itself.
            Select Case SubDir.GetDirectories.Count()
                Case Is <> 0                 'If folder contains subfolder                
                    Dim subDirList As DirectoryInfo()

                    subDirList = SubDir.GetDirectories
                    For Each strDir In subDirList
                        strFolder = strDir.FullName
                        SetStausTextnew(GetPathNameFromUNCPath(strFolder), "", "Replacing permissions for the selected accounts...", "")
                        AfterNLevels(strFolder, Subfolderlevel, ApplySubFiles)
                    Next
            End Select
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) Then
            Else
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseSharesAfterNthleveltoReplaceSelectedAccount")
        End Try
    End Sub

    ''' <summary>
    ''' Process Folders on After Nthlevel for Replace
    ''' </summary>
    ''' <param name="strFolder"></param>
    ''' <param name="Folderlevel"></param>
    ''' <param name="ApplySubFiles"></param>
    ''' <remarks></remarks>
    Private Sub AfterNLevels(ByVal strFolder As String, ByVal Folderlevel As Integer, ByVal ApplySubFiles As Boolean)
        Dim SubDir As DirectoryInfo = Nothing
        Try
            ' While the counter is positive, the folder is only descended into; at 0 or less, the
            ' folder and its entire subtree are processed. With Subfolderlevel = 2, children get
            ' 2, grandchildren 1 and great-grandchildren 0, so processing starts three levels
            ' below the entry. With Subfolderlevel = 0, the children and everything under them are
            ' processed.
            If Folderlevel > 0 Then
                SubDir = New DirectoryInfo(strFolder)
                Select Case SubDir.GetDirectories.Count()

                    Case Is <> 0                 'If folder contains subfolder
                        Dim strSubDir As DirectoryInfo
                        For Each strSubDir In SubDir.GetDirectories              'Begin to loop through each sub directory
                            SetStausTextnew(GetPathNameFromUNCPath(strSubDir.FullName), "", "Replacing permissions for the selected accounts...", "")
                            AfterNLevels(strSubDir.FullName, Folderlevel - 1, ApplySubFiles) 'Re run this subroutine using the sub directory
                        Next
                End Select
            Else
                SetStausTextnew(GetPathNameFromUNCPath(strFolder), "", "Replacing permissions for the selected accounts...", "")
                RemoveDirectorySelectedReplaceAccountswithApplySubDir(strFolder)
                If ApplySubFiles Then
                    SetStausTextnew(GetPathNameFromUNCPath(strFolder), "", "Replacing permissions for the selected accounts...", "")
                    ' Files in this folder and in all of its subfolders are walked too, since that
                    ' walker recurses.
                    RemoveFileSelectedReplaceAccountswithApplySubFiles(strFolder)
                End If
            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) Then
            Else
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "ProcessFoldersOnAfterNthlevelforReplace")
        End Try
    End Sub

    ''' <summary>
    ''' Removes Selected Replace Accounts with Directory and Sub-Directories
    ''' </summary>
    ''' <param name="Rootdirectory"></param>
    ''' <remarks></remarks>
    Private Sub RemoveDirectorySelectedReplaceAccountswithApplySubDir(ByVal Rootdirectory As String)
        Dim SubDir As DirectoryInfo = Nothing
        Dim strFolder As String = String.Empty

        Try
            SubDir = New DirectoryInfo(Rootdirectory)
            SetStausTextnew(_CurrentFolderText, Rootdirectory, "Replacing the selected accounts with permissions...", "")
            ' The count is used as a Boolean, so any non-zero number of subfolders takes the first
            ' branch. Both branches end by processing Rootdirectory, the first one only after its
            ' whole subtree.
            If SubDir.GetDirectories.Count() Then                                   ' If folder contains subfolder
                Dim subDirList As DirectoryInfo

                For Each subDirList In SubDir.GetDirectories
                    strFolder = subDirList.FullName
                    SetStausTextnew(_CurrentFolderText, strFolder, "Replacing the selected accounts with permissions...", "")
                    ' Each subfolder's whole subtree is processed before Rootdirectory, children
                    ' before parents.
                    TraverseRemoveDirectorySelectedReplaceAccounts(strFolder)
                Next
                SetStausTextnew(GetPathNameFromUNCPath(Rootdirectory), "", "Replacing permissions for the selected accounts...", "")
                CheckPatternAndReplaceSelectedAccount(Rootdirectory)


            Else
                SetStausTextnew(GetPathNameFromUNCPath(Rootdirectory), "", "Replacing permissions for the selected accounts...", "")
                CheckPatternAndReplaceSelectedAccount(Rootdirectory)

            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) Then
            Else
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "RemoveDirectorySelectedReplaceAccountswithApplySubDir")
        End Try
    End Sub

    ''' <summary>
    ''' Traverses Remove Directory Selected Replace Accounts
    ''' </summary>
    ''' <param name="Rootdirectory"></param>
    ''' <remarks></remarks>
    Private Sub TraverseRemoveDirectorySelectedReplaceAccounts(ByVal Rootdirectory As String)
        Dim SubDir As DirectoryInfo = Nothing 'declare an instance of the subdirectory class
        Try
            SubDir = New DirectoryInfo(Rootdirectory) 'assign the sub directory being looked at
            SetStausTextnew(_CurrentFolderText, Rootdirectory, "Replacing the selected accounts with permissions...", "")
            ' The same post-order walk, with no depth limit: every descendant is processed first,
            ' then this folder.
            If SubDir.GetDirectories.Count() Then                                 'If folder contains subfolder
                Dim subDirList As DirectoryInfo
                For Each subDirList In SubDir.GetDirectories
                    SetStausTextnew(_CurrentFolderText, subDirList.FullName, "Replacing the selected accounts with permissions...", "")
                    ' Each recursive call catches its own errors, so one unreadable subfolder does
                    ' not stop its siblings.
                    TraverseRemoveDirectorySelectedReplaceAccounts(subDirList.FullName)
                Next
                SetStausTextnew(GetPathNameFromUNCPath(Rootdirectory), "", "Replacing permissions for the selected accounts...", "")
                CheckPatternAndReplaceSelectedAccount(Rootdirectory)

            Else
                SetStausTextnew(GetPathNameFromUNCPath(Rootdirectory), "", "Replacing permissions for the selected accounts...", "")
                CheckPatternAndReplaceSelectedAccount(Rootdirectory)

            End If
        Catch ex As Exception
            IsErrorFreeStatus = False
            If ErrorDescription.Contains(Err.Description) Then
            Else
                ErrorDescription.Add(Err.Description)
            End If
            WriteToLog(Err.Number, Err.Description, "DataCom-Permission Manager", "TraverseRemoveDirectorySelectedReplaceAccounts")
        End Try
    End Sub
#End Region

End Class
