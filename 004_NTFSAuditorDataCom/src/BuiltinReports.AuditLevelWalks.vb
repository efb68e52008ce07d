' Walks a folder tree in four ways to drive audit reporting. Three recursive walkers call
' ProcessReport on selected folders: those at exactly MaxLevel, those deeper than MaxLevel, or
' those with no subfolders. The fourth walker passes every file and subfolder to Dataloader
' instead. When bDFS is true it recurses through the whole tree; otherwise it goes one folder
' deep. All four share the gbln_Searching flag, which is set once the search file name box holds
' text and then stops further walking. They also share the start and end lists, which cause
' matching subfolders to be skipped. Each visited path is logged through LogWrite under
' ActualDomainName.
Option Explicit On
Imports NTFSAuditorDataCom.EnumValues
Imports System.Data.SqlClient
Imports System.IO
Imports System.Collections.Concurrent
Imports Pelvera.NTFSSecurityManagementSuite.Common
Imports System.DirectoryServices
Imports Pelvera.NTFSAuditor.DynamicAccessControl

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Recursively walks down from ParentPath and reports only folders whose depth equals MaxLevel,
    ''' where CurrentLevel is the depth of ParentPath. For example, with CurrentLevel 1 and MaxLevel
    ''' 3, the root's grandchildren are reported. Their children are entered at level 4 and return
    ''' at once. A folder at MaxLevel still lists its children and recurses into them, but those
    ''' calls exit at the first guard.
    ''' </summary>
    Private Async Function ProcessDirectoryAuditOnlyLevel(ByVal CurrentLevel As Long, ByVal MaxLevel As Long, ByVal ShowFileForAudit As Boolean, ByVal ParentPath As String, ByVal UID As String, ByVal NodeIndex As Object, ByVal bDFSOn As Object) As Task


        Try

            Dim objDirectories() As String
            Dim ThisDirectory As String

            ' Caps the recursion, because any call made deeper than the target level has nothing
            ' left to report.
            If CurrentLevel > MaxLevel Then Exit Function

            If CurrentLevel = MaxLevel Then

                ' A ParentPath equal to ActualDomainName is never reported, compared without
                ' regard to case. A walk started at the domain root therefore yields no report for
                ' the root itself.
                If String.Equals(ActualDomainName, ParentPath, StringComparison.InvariantCultureIgnoreCase) <> True Then

                    Await ProcessReport(UID, ParentPath, NodeIndex, bDFSOn)
                End If

            End If

            ' A missing or unreadable folder makes GetDirectories throw. The Catch below logs it
            ' and abandons this subtree, but sibling folders handled by the caller carry on.
            objDirectories = Directory.GetDirectories(ParentPath)

            'Global search. Don't exclude path, Proceed all folder level
            If Not (Me.SearchFileNameTextBox Is Nothing) Then

                ' A non-blank search file name sets the shared gbln_Searching flag and returns
                ' before any child is touched. Callers higher up then stop their own loops at the
                ' gbln_Searching check.
                If Not String.IsNullOrEmpty(Me.SearchFileNameTextBox.Text.Trim()) Then
                    gbln_Searching = True
                    Exit Function
                End If

            End If

            ' GetDirectories returns an empty array rather than Nothing for a folder with no
            ' subfolders, so the loop below simply runs zero times in that case.
            If objDirectories Is Nothing Then Exit Function

            For iCounter = 0 To objDirectories.Length - 1
                ThisDirectory = objDirectories(iCounter)
                If Not String.IsNullOrEmpty(ThisDirectory) Then
                    ' Filtering only happens when at least one of the two lists has entries. With
                    ' both lists empty, every child is logged and visited.
                    If ((Me.SearchStartStringlist.Count = 0) And (Me.SearchEndStringlist.Count = 0)) = False Then

                        'Start with option and not contains the search start list, ignore the folder
                        If Me.SearchStartStringlist.Count <> 0 Then
                            For Each SearchString As String In SearchStartStringlist
                                ' The comparison uses the value returned by GetPathNameFromUNCPath
                                ' rather than the raw child path, and it ignores case.
                                Dim strCurrentFolderPath As String = Me.GetPathNameFromUNCPath(ThisDirectory)
                                If (strCurrentFolderPath.StartsWith(SearchString, StringComparison.InvariantCultureIgnoreCase)) = True Then
                                    ' A child whose converted path starts with any entry is
                                    ' skipped together with its whole subtree. It is neither
                                    ' logged nor descended into.
                                    GoTo ContinueNext
                                End If

                            Next
                        End If
                        'End with option and not contains the search end list, ignore the folder

                        If Me.SearchEndStringlist.Count <> 0 Then
                            For Each SearchString As String In SearchEndStringlist
                                Dim strCurrentFolderPath As String = Me.GetPathNameFromUNCPath(ThisDirectory)
                                ' In the same way, a child whose converted path ends with any
                                ' entry in the end list is skipped with its subtree.
                                If (strCurrentFolderPath.EndsWith(SearchString, StringComparison.InvariantCultureIgnoreCase)) = True Then
                                    GoTo ContinueNext
                                End If

                            Next
                        End If

                    End If

                    ' Once any call has flagged a search, the remaining siblings at this level are
                    ' abandoned.
                    If gbln_Searching = True Then
                        Exit For
                    Else
                        LogWrite(ActualDomainName, ThisDirectory, "", False, False)
                        ' When ShowFileForAudit is false, children are logged but never entered. A
                        ' report can then only come from the starting folder itself, and only if
                        ' CurrentLevel already equals MaxLevel.
                        If ShowFileForAudit = True Then
                            Await ProcessDirectoryAuditOnlyLevel(CurrentLevel + 1, MaxLevel, ShowFileForAudit, ThisDirectory, UID, NodeIndex, bDFSOn)
                        End If
                    End If
                End If
ContinueNext:
            Next
        Catch ex As Exception

            ' Both log entries carry Err.Number. The second one records which folder failed, so a
            ' maintainer can trace the subtree that was skipped.
            Me.WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ProcessDirectoryAuditOnlyLevel")
            Me.WriteToLog(Err.Number, "Folder Path: " & ParentPath, "Built-in Reports", "ProcessDirectoryAuditOnlyLevel")

        End Try

    End Function

    ''' <summary>
    ''' Uses the same walk as the exact-level version, but reports every folder deeper than
    ''' MaxLevel, and no depth check ever stops the recursion. For example, with CurrentLevel 1 and
    ''' MaxLevel 2, folders at levels 3, 4 and below are all reported, right down to the bottom of
    ''' the tree.
    ''' </summary>
    Private Async Function ProcessDirectoryAuditAfterLevel(ByVal CurrentLevel As Long, ByVal MaxLevel As Long, ByVal ShowFileForAudit As Boolean, ByVal ParentPath As String, ByVal UID As String, ByVal NodeIndex As Object, ByVal bDFSOn As Object) As Task


        Try

            Dim objDirectories() As String
            Dim ThisDirectory As String

            ' This branch reports and then falls through, so traversal continues below the
            ' reported folder rather than returning.
            If CurrentLevel > MaxLevel Then

                If String.Equals(ActualDomainName, ParentPath, StringComparison.InvariantCultureIgnoreCase) <> True Then

                    Await ProcessReport(UID, ParentPath, NodeIndex, bDFSOn)
                End If

            End If

            ' This enumeration happens for every visited folder regardless of depth, including the
            ' shallow ones that are never reported.
            objDirectories = Directory.GetDirectories(ParentPath)

            'Global search. Don't exclude path, Proceed all folder level
            If Not (Me.SearchFileNameTextBox Is Nothing) Then

                If Not String.IsNullOrEmpty(Me.SearchFileNameTextBox.Text.Trim()) Then
                    gbln_Searching = True
                    Exit Function
                End If

            End If

            If objDirectories Is Nothing Then Exit Function

            For iCounter = 0 To objDirectories.Length - 1
                ThisDirectory = objDirectories(iCounter)
                If Not String.IsNullOrEmpty(ThisDirectory) Then
                    ' The filtering is the same as in the exact-level walk: matching the start or
                    ' end lists after GetPathNameFromUNCPath skips a child and everything under
                    ' it.
                    If ((Me.SearchStartStringlist.Count = 0) And (Me.SearchEndStringlist.Count = 0)) = False Then

                        'Start with option and not contains the search start list, ignore the folder
                        If Me.SearchStartStringlist.Count <> 0 Then
                            For Each SearchString As String In SearchStartStringlist
                                Dim strCurrentFolderPath As String = Me.GetPathNameFromUNCPath(ThisDirectory)
                                If (strCurrentFolderPath.StartsWith(SearchString, StringComparison.InvariantCultureIgnoreCase)) = True Then
                                    GoTo ContinueNext
                                End If

                            Next
                        End If
                        'End with option and not contains the search end list, ignore the folder

                        If Me.SearchEndStringlist.Count <> 0 Then
                            For Each SearchString As String In SearchEndStringlist
                                Dim strCurrentFolderPath As String = Me.GetPathNameFromUNCPath(ThisDirectory)
                                If (strCurrentFolderPath.EndsWith(SearchString, StringComparison.InvariantCultureIgnoreCase)) = True Then
                                    GoTo ContinueNext
                                End If

                            Next
                        End If

                    End If

                    ' Once gbln_Searching is set, every pending loop up the call chain exits as
                    ' soon as it reaches this check.
                    If gbln_Searching = True Then
                        Exit For
                    Else
                        LogWrite(ActualDomainName, ThisDirectory, "", False, False)
                        If ShowFileForAudit = True Then
                            ' Each deeper call receives CurrentLevel + 1, which is what eventually
                            ' pushes descendants past MaxLevel and into reporting.
                            Await ProcessDirectoryAuditAfterLevel(CurrentLevel + 1, MaxLevel, ShowFileForAudit, ThisDirectory, UID, NodeIndex, bDFSOn)
                        End If
                    End If
                End If
ContinueNext:
            Next
        Catch ex As Exception

            Me.WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ProcessDirectoryAuditAfterLevel")
            Me.WriteToLog(Err.Number, "Folder Path: " & ParentPath, "Built-in Reports", "ProcessDirectoryAuditAfterLevel")

        End Try

    End Function

    ''' <summary>
    ''' Reports only folders that have no subfolders. CurrentLevel and MaxLevel are passed down but
    ''' decide nothing here. For example, in a tree A\B\C and A\D, only C and D are reported, as
    ''' long as ShowFileForAudit lets the walk descend.
    ''' </summary>
    Private Async Function ProcessDirectoryAuditLeafLevel(ByVal CurrentLevel As Long, ByVal MaxLevel As Long, ByVal ShowFileForAudit As Boolean, ByVal ParentPath As String, ByVal UID As String, ByVal NodeIndex As Object, ByVal bDFSOn As Object) As Task


        Try

            Dim objDirectories() As String
            Dim objChildDirectories() As String
            Dim ThisDirectory As String

            ' This first listing is used only to test whether the folder is a leaf. If it throws,
            ' the Catch logs the error and nothing in this subtree is reported.
            objChildDirectories = Directory.GetDirectories(ParentPath)

            ' A leaf folder is reported before the second listing. That listing then yields zero
            ' children, so the call ends after the report.
            If objChildDirectories.Count = 0 Then

                If String.Equals(ActualDomainName, ParentPath, StringComparison.InvariantCultureIgnoreCase) <> True Then
                    Await ProcessReport(UID, ParentPath, NodeIndex, bDFSOn)

                End If

            End If

            ' The folder is listed a second time to drive the walk. Any change on disk between the
            ' two calls is seen only by this loop.
            objDirectories = Directory.GetDirectories(ParentPath)

            'Global search. Don't exclude path, Proceed all folder level
            If Not (Me.SearchFileNameTextBox Is Nothing) Then

                If Not String.IsNullOrEmpty(Me.SearchFileNameTextBox.Text.Trim()) Then
                    gbln_Searching = True
                    Exit Function
                End If

            End If

            If objDirectories Is Nothing Then Exit Function

            For iCounter = 0 To objDirectories.Length - 1
                ThisDirectory = objDirectories(iCounter)
                If Not String.IsNullOrEmpty(ThisDirectory) Then
                    If ((Me.SearchStartStringlist.Count = 0) And (Me.SearchEndStringlist.Count = 0)) = False Then

                        'Start with option and not contains the search start list, ignore the folder
                        If Me.SearchStartStringlist.Count <> 0 Then
                            For Each SearchString As String In SearchStartStringlist
                                Dim strCurrentFolderPath As String = Me.GetPathNameFromUNCPath(ThisDirectory)
                                If (strCurrentFolderPath.StartsWith(SearchString, StringComparison.InvariantCultureIgnoreCase)) = True Then
                                    GoTo ContinueNext
                                End If

                            Next
                        End If
                        'End with option and not contains the search end list, ignore the folder

                        If Me.SearchEndStringlist.Count <> 0 Then
                            For Each SearchString As String In SearchEndStringlist
                                Dim strCurrentFolderPath As String = Me.GetPathNameFromUNCPath(ThisDirectory)
                                If (strCurrentFolderPath.EndsWith(SearchString, StringComparison.InvariantCultureIgnoreCase)) = True Then
                                    GoTo ContinueNext
                                End If

                            Next
                        End If

                    End If

                    If gbln_Searching = True Then
                        Exit For
                    Else
                        LogWrite(ActualDomainName, ThisDirectory, "", False, False)
                        If ShowFileForAudit = True Then
                            ' Recursion continues through every non-skipped child, so each leaf in
                            ' the tree is eventually reached and reported.
                            Await ProcessDirectoryAuditLeafLevel(CurrentLevel + 1, MaxLevel, ShowFileForAudit, ThisDirectory, UID, NodeIndex, bDFSOn)
                        End If
                    End If
                End If
ContinueNext:
            Next
        Catch ex As Exception

            Me.WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ProcessDirectoryAuditLeafLevel")
            Me.WriteToLog(Err.Number, "Folder Path: " & ParentPath, "Built-in Reports", "ProcessDirectoryAuditLeafLevel")

        End Try

    End Function


    ''' <summary>
    ''' Feeds the files of ParentDirectoryPath to Dataloader, then each subfolder and its contents.
    ''' With bDFS true it recurses, so every file and folder in the tree is loaded. With bDFS false
    ''' it loads each immediate subfolder and that subfolder's files, and goes no deeper.
    ''' </summary>
    Private Async Function ProcessDirectoryWithFileForAudit(ByVal ParentDirectoryPath As String, ByVal UID As String, ByVal NodeIndex As String, ByVal bDFS As Boolean) As Task

        If Not String.IsNullOrEmpty(Me.SearchFileNameTextBox.Text.Trim()) Then
            'Specified file should do files in all folder
            gbln_Searching = True
            Exit Function
        End If

        Dim objFiles() As String = Nothing
        ' If the files cannot be listed, the error is logged and objFiles stays Nothing. The file
        ' loop is then skipped, but subfolders are still processed below.
        Try
            objFiles = Directory.GetFiles(ParentDirectoryPath)
        Catch ex As Exception
            Me.WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ProcessDirectoryWithFileForAudit")
        End Try

        Dim ChildFilePath As String = Nothing
        Dim iFileCounter As Integer

        If objFiles Is Nothing = False Then

            For iFileCounter = 0 To objFiles.Length - 1
                ChildFilePath = objFiles(iFileCounter)

                ' The search box is re-read for each file. Once it holds text, the remaining files
                ' are still iterated but none of them are loaded.
                If Not String.IsNullOrEmpty(Me.SearchFileNameTextBox.Text.Trim()) Then
                    'Specified file should do files in all folder
                    gbln_Searching = True
                End If

                If String.IsNullOrEmpty(ChildFilePath) = False Then
                    If gbln_Searching = False Then
                        LogWrite(ActualDomainName, ChildFilePath, "", False, False)
                        ' Dataloader receives AssignedDomainName, while logging uses
                        ' ActualDomainName.
                        Await Dataloader(UID, Me.AssignedDomainName, ChildFilePath, NodeIndex)
                    End If
                End If
            Next
        End If


        'Proceed Directory Process
        Dim objDirectories() As String = Nothing
        Try
            objDirectories = Directory.GetDirectories(ParentDirectoryPath)
        Catch ex As Exception
            Me.WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ProcessDirectoryWithFileForAudit")
        End Try

        ' A subfolder listing that failed leaves objDirectories as Nothing, which ends the call
        ' after the files have been loaded.
        If objDirectories Is Nothing Then Exit Function

        Dim strDirectoryPath As String = Nothing

        For iCounter = 0 To objDirectories.Length - 1
            strDirectoryPath = objDirectories(iCounter)

            'Optimized recurive not to call if single file / or Search name was entered
            If Me.SearchFileNameTextBox IsNot Nothing AndAlso Not String.IsNullOrEmpty(Me.SearchFileNameTextBox.Text.Trim()) Then
                gbln_Searching = True
            End If

            ' Empty entries are skipped before the start and end filters are applied.
            If strDirectoryPath = "" Then
                GoTo ContinueNext
            End If


            ' The start and end lists skip a matching subfolder here as well, so the folder is
            ' neither loaded nor recursed into.
            If ((Me.SearchStartStringlist.Count = 0) And (Me.SearchEndStringlist.Count = 0)) = False Then

                'Start with option and not contains the search start list, ignore the folder
                If Me.SearchStartStringlist.Count <> 0 Then
                    For Each SearchString As String In SearchStartStringlist
                        Dim strCurrentFolderPath As String = Me.GetPathNameFromUNCPath(strDirectoryPath)
                        If (strCurrentFolderPath.StartsWith(SearchString, StringComparison.InvariantCultureIgnoreCase)) = True Then
                            GoTo ContinueNext
                        End If

                    Next
                End If
                'End with option and not contains the search end list, ignore the folder

                If Me.SearchEndStringlist.Count <> 0 Then
                    For Each SearchString As String In SearchEndStringlist
                        Dim strCurrentFolderPath As String = Me.GetPathNameFromUNCPath(strDirectoryPath)
                        If (strCurrentFolderPath.EndsWith(SearchString, StringComparison.InvariantCultureIgnoreCase)) = True Then
                            GoTo ContinueNext
                        End If

                    Next
                End If

            End If

            ' Unlike the level walkers, a flagged search does not break out of the loop here. The
            ' remaining subfolders are skipped one at a time, so nothing more is loaded from this
            ' loop.
            If gbln_Searching = True Then
                GoTo ContinueNext
            Else
                ' Two log entries are written per folder, first the bare folder name and then the
                ' full path.
                LogWrite(ActualDomainName, IO.Path.GetFileName(strDirectoryPath), "", False, False)
                LogWrite(ActualDomainName, strDirectoryPath, "", False, False)

                ' Each folder is loaded before any of its contents.
                Await Dataloader(UID, Me.AssignedDomainName, strDirectoryPath, NodeIndex)

                If bDFS = True Then

                    ' On this path the recursive call loads the subfolder's files at its own
                    ' start, so no file loop is needed here.
                    Await ProcessDirectoryWithFileForAudit(strDirectoryPath, UID, NodeIndex, bDFS)

                Else

                    If Not String.IsNullOrEmpty(Me.SearchFileNameTextBox.Text.Trim()) Then
                        'Specified file should do files in all folder
                        gbln_Searching = True
                        ' This returns from the whole call, which drops the remaining sibling
                        ' subfolders, whereas the check at the gbln_Searching test only skips one
                        ' folder at a time.
                        Exit Function
                    End If

                    Dim objFilesOnly() As String = Nothing
                    Try
                        objFilesOnly = Directory.GetFiles(strDirectoryPath)
                    Catch ex As Exception
                        Me.WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ProcessDirectoryWithFileForAudit")
                    End Try

                    ' A subfolder whose files cannot be listed is still counted as loaded, since
                    ' its own Dataloader call has already run. Only its files are missed.
                    If objFilesOnly Is Nothing Then
                        GoTo ContinueNext
                    End If


                    ' ChildFilePath is reused from the top-level file loop, so after this loop it
                    ' holds the last file of the last subfolder processed.
                    For Each ChildFilePath In objFilesOnly
                        If Not String.IsNullOrEmpty(Me.SearchFileNameTextBox.Text.Trim()) Then
                            'Specified file should do files in all folder
                            gbln_Searching = True
                        End If

                        If String.IsNullOrEmpty(ChildFilePath) Then
                            ' Empty file entries jump to the end of the inner loop, so the walk
                            ' moves on to the next file rather than the next folder.
                            GoTo ContinueChildFiles
                        End If
                        If gbln_Searching = False Then
                            LogWrite(ActualDomainName, ChildFilePath, "", False, False)

                            Await Dataloader(UID, Me.AssignedDomainName, ChildFilePath, NodeIndex)

                        End If
ContinueChildFiles:
                    Next

                End If
            End If

ContinueNext:

        Next
    End Function

End Class
