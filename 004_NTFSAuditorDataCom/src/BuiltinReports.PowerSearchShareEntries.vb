' Walks share folders for the power-search reports, fetching security details for each folder and
' file it reaches and recording failures as error rows. SearchShareFoldersPermissions and
' SearchShareFilePermissions take parallel per-entry arrays, copy each entry's options into
' instance fields, clear the cached server assignment when the server changes, and pass the entry
' to a report routine. The two recursive walkers share SearchCancelled, the text of
' CancelIndicator, the start/end skip lists, MainTable and ResultTable, and pass one SqlCommand
' down every level. ProcessFilessLeafLevelForPowerSearch reports only folders with no subfolders
' and their files, while ProcessFileUptoLevelForPowerSearch reports files and subfolders down to a
' depth limit. CompletePathBlocks closes the input block and waits for both blocks to finish.
Imports System.Data.SqlClient
Imports System.IO


Partial Public Class BuiltinReports
    ''' <summary>
    ''' Recursive walk that reports only leaf folders, meaning folders with no subdirectories, and
    ''' the files directly inside them. It descends into subfolders only when
    ''' OnlyOneSubfolderLevelInclude is True; otherwise it inspects just FolderPath itself.
    ''' </summary>
    Private Async Function ProcessFilessLeafLevelForPowerSearch(ByVal SkipLevel As Long, ByVal OneSubfolderLevelInclude As Boolean, ByVal OnlyOneSubfolderLevelInclude As Boolean, ByVal FolderPath As String, ByVal ReportId As Long, ByVal ReportName As String, ByVal objCmd As SqlCommand, ByVal IsRootFolder As Boolean) As Task
        ' Any non-blank text in CancelIndicator counts as a cancel request; the flag is shared, so
        ' once it is set, every pending level of the recursion skips its work.
        If CancelIndicator IsNot Nothing AndAlso Not String.IsNullOrEmpty(CancelIndicator.Text.Trim()) Then
            SearchCancelled = True
        Else
            Try
                Dim SubFolders As String() = Directory.GetDirectories(FolderPath)
                ' An empty subdirectory list marks FolderPath as a leaf, so the folder itself and
                ' then each of its files are sent to GetPathSecurityDetails.
                If SubFolders.Count() = 0 Then
                    If Not SearchCancelled Then
                        Call Progress(progressPanel, FolderPath, "", False, False)
                        Await GetPathSecurityDetails(ReportId, objCmd, FolderPath, ReportName)
                    End If
                    ' This inner Try covers only the file enumeration, so a file-listing failure
                    ' is recorded and the subfolder loop below still runs.
                    Try
                        For Each Dir As String In Directory.GetFiles(FolderPath)
                            ' Cancellation is rechecked for each file, but the loop keeps going;
                            ' the remaining files are skipped by the SearchCancelled test rather
                            ' than by leaving the loop.
                            If Not String.IsNullOrEmpty(CancelIndicator.Text.Trim()) Then
                                SearchCancelled = True
                            End If
                            If Not String.IsNullOrEmpty(Dir) Then
                                If Not SearchCancelled Then
                                    Call Progress(progressPanel, Dir, "", False, False)
                                    Await GetPathSecurityDetails(ReportId, objCmd, Dir, ReportName)
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        Dim ErrorName As String = String.Empty
                        ErrorName = ex.Message
                        WriteToLog(Err.Number, ex.Message, "Built-in Reports", " ProcessFilessLeafLevelForPowerSearch")
                        ' Error rows for a failed file listing are written only when
                        ' IncludeErrorDetails is set; otherwise the failure is logged and nothing
                        ' else happens.
                        If IncludeErrorDetails Then
                            Dim ErrorMessage As String = String.Empty
                            Dim ErrorMessagePath As String = String.Empty
                            Dim ErrorValue As String = String.Empty
                            GetErrorDetailsForSaving(False, progressPanel, FolderPath, ErrorMessage, ErrorMessagePath, ErrorValue)
                            ' Each stored field gets the exception text appended in angle
                            ' brackets, e.g. an ErrorName of "Access denied" turns ErrorValue "X"
                            ' into "X <Access denied> ".
                            Call AddErrorDetails(MainTable, ReportId, ErrorMessage + " <" + ErrorName + "> ", ErrorValue + " <" + ErrorName + "> ", TYPE_FILE, FolderPath + " <" + ErrorName + "> ", "", True)
                            Call AddErrorResultParameters(ResultTable, ReportId, ErrorMessage + " <" + ErrorName + "> ", ErrorValue + " <" + ErrorName + "> ", FolderPath + " <" + ErrorName + "> ", "", "", "", "", "", "", "", "", True, "")
                        End If
                    End Try
                End If
                ' The folder is listed again here; for a leaf this returns nothing, so the loop
                ' does real work only for folders that have subfolders.
                For Each Dir As String In Directory.GetDirectories(FolderPath)
                    If Not String.IsNullOrEmpty(Dir) Then
                        ' A subfolder is skipped, contents and all, when the value
                        ' GetPathNameFromUNCPath returns for it starts with any
                        ' SearchStartStringlist entry or ends with any SearchEndStringlist entry,
                        ' ignoring case. For example, the entry "arch" skips a folder whose name
                        ' is "ArchiveOld".
                        If Not (SearchStartStringlist.Count = 0) Or Not (SearchEndStringlist.Count = 0) Then
                            If SearchStartStringlist.Count <> 0 Then
                                For Each LocalSearchText As String In SearchStartStringlist
                                    Dim LocalSearchtextDir = GetPathNameFromUNCPath(Dir)
                                    If LocalSearchtextDir.StartsWith(LocalSearchText, StringComparison.InvariantCultureIgnoreCase) Then
                                        GoTo NextFolder
                                    End If
                                Next
                            End If
                            If SearchEndStringlist.Count <> 0 Then
                                For Each LocalSearchText As String In SearchEndStringlist
                                    Dim LocalSearchtextDir = GetPathNameFromUNCPath(Dir)
                                    If LocalSearchtextDir.EndsWith(LocalSearchText, StringComparison.InvariantCultureIgnoreCase) Then
                                        GoTo NextFolder
                                    End If
                                Next
                            End If
                        End If
                        ' Once cancelled, Exit For stops the remaining siblings at this level, and
                        ' the callers' loops stop the same way as the recursion unwinds.
                        If Not SearchCancelled Then
                            Call Progress(progressPanel, Dir, "", False, False)
                            ' The recursive call gives the child IsRootFolder False and SkipLevel
                            ' one higher.
                            If OnlyOneSubfolderLevelInclude Then
                                Await ProcessFilessLeafLevelForPowerSearch(SkipLevel + 1, OneSubfolderLevelInclude, OnlyOneSubfolderLevelInclude, Dir, ReportId, ReportName, objCmd, False)
                            End If
                        Else
                            Exit For
                        End If
                    End If
' Jump target for the skip-list matches, so a filtered folder moves straight to the next sibling
' without progress or recursion.
NextFolder:
                Next

            Catch ex As Exception
                ' Any failure outside the file loop lands here, including an unreadable FolderPath
                ' or a failed subfolder listing, and the rest of this level is abandoned.
                Dim ErrorName As String = String.Empty
                ErrorName = ex.Message
                WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ProcessFilesUptoLevelForPowerSearch")
                WriteToLog(Err.Number, "Folder Path: " + FolderPath, "Built-in Reports", "ProcessFilesUptoLevelForPowerSearch")
                Dim ErrorMessage As String = String.Empty
                Dim ErrorMessagePath As String = String.Empty
                Dim ErrorValue As String = String.Empty
                GetErrorDetailsForSaving(False, progressPanel, FolderPath, ErrorMessage, ErrorMessagePath, ErrorValue)
                ' On an MS Access back end, long text is cut before storing. The framework's
                ' long-path message is replaced by its first sentence, and an ErrorMessage or
                ' ErrorValue of 240 or more characters is cut to 200. A path of 250 characters is
                ' cut to 170 before " <ErrorName> " is appended.
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Const MaxErrorMessage As String = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters."
                    If ErrorName = MaxErrorMessage Then
                        ErrorName = "The specified path, file name, or both are too long."
                    End If
                    If ErrorMessage.Length >= 240 Then
                        ErrorMessage = ErrorMessage.Substring(0, 200)
                    End If
                    If ErrorValue.Length >= 240 Then
                        ErrorValue = ErrorValue.Substring(0, 200)
                    End If
                    If FolderPath.Length >= 240 Then
                        FolderPath = FolderPath.Substring(0, 170)
                    End If
                End If

                ' Unlike the file-loop handler, this one writes the error rows whether or not
                ' IncludeErrorDetails is set.
                Call StoreFolderProperties(MainTable, ReportId, ErrorMessage + " <" + ErrorName + "> ", ErrorValue + " <" + ErrorName + "> ", FolderPath + " <" + ErrorName + "> ", "", "", "", True)
                Call AddReportResultParameters(ResultTable, ReportId, ErrorMessage + " <" + ErrorName + "> ", ErrorValue + " <" + ErrorName + "> ", FolderPath + " <" + ErrorName + "> ", "", "", "", "", "", "", "", "", "", "", "", True, "")
            End Try
        End If

    End Function
    ''' <summary>
    ''' Recursive walk bounded by depth: while SkipLevel is at most UptoLevel, it reports every file
    ''' in FolderPath, then reports each subfolder that passes the skip lists and recurses into it
    ''' with SkipLevel + 1. Called with SkipLevel 1 and UptoLevel 2, it reports files at that level,
    ''' subfolders one level down, their files, and folders two levels down. The level-3 calls then
    ''' do nothing.
    ''' </summary>
    Private Async Function ProcessFileUptoLevelForPowerSearch(ByVal SkipLevel As Long, ByVal UptoLevel As Long, ByVal FolderPath As String, ByVal ReportId As Long, ByVal ReportName As String, ByVal objCmd As SqlCommand) As Task
        If Not String.IsNullOrEmpty(CancelIndicator.Text.Trim()) Then
            SearchCancelled = True
        Else
            ' This guard is what ends the recursion; FolderPath itself is never reported here,
            ' because each subfolder is reported by its parent call just before descending.
            If SkipLevel <= UptoLevel Then
                Try
                    For Each Dir As String In Directory.GetFiles(FolderPath)
                        If Not String.IsNullOrEmpty(CancelIndicator.Text.Trim()) Then
                            SearchCancelled = True
                        End If
                        If Not String.IsNullOrEmpty(Dir) Then
                            If Not SearchCancelled Then
                                Call Progress(progressPanel, Dir, "", False, False)
                                Await GetPathSecurityDetails(ReportId, objCmd, Dir, ReportName)
                            End If
                        End If
                    Next
                Catch ex As Exception
                    Dim ErrorName As String = String.Empty
                    ErrorName = ex.Message
                    WriteToLog(Err.Number, ex.Message, "Built-in Reports", " ProcessFileUptoLevelForPowerSearch")
                    If IncludeErrorDetails Then
                        Dim ErrorMessage As String = String.Empty
                        Dim ErrorMessagePath As String = String.Empty
                        Dim ErrorValue As String = String.Empty
                        GetErrorDetailsForSaving(False, progressPanel, FolderPath, ErrorMessage, ErrorMessagePath, ErrorValue)
                        Call AddErrorDetails(MainTable, ReportId, ErrorMessage + " <" + ErrorName + "> ", ErrorValue + " <" + ErrorName + "> ", TYPE_FILE, FolderPath + " <" + ErrorName + "> ", "", True)
                        Call AddErrorResultParameters(ResultTable, ReportId, ErrorMessage + " <" + ErrorName + "> ", ErrorValue + " <" + ErrorName + "> ", FolderPath + " <" + ErrorName + "> ", "", "", "", "", "", "", "", "", True, "")
                    End If
                End Try
                ' The subfolder listing has its own Try, so a failure in the file loop above does
                ' not stop subfolders from being visited.
                Try
                    For Each Dir As String In Directory.GetDirectories(FolderPath)
                        ' In this loop, cancellation leaves the loop running, and later subfolders
                        ' are skipped one by one through the SearchCancelled test.
                        If CancelIndicator IsNot Nothing AndAlso CancelIndicator.Text <> "" Then
                            SearchCancelled = True
                        End If
                        If Dir <> "" Then
                            If Not (SearchStartStringlist.Count = 0) Or Not (SearchEndStringlist.Count = 0) Then
                                If SearchStartStringlist.Count <> 0 Then
                                    For Each LocalSearchText As String In SearchStartStringlist
                                        Dim LocalSearchtextDir = GetPathNameFromUNCPath(Dir)
                                        If LocalSearchtextDir.StartsWith(LocalSearchText, StringComparison.InvariantCultureIgnoreCase) Then
                                            GoTo NextFolder
                                        End If
                                    Next
                                End If
                                If SearchEndStringlist.Count <> 0 Then
                                    For Each LocalSearchText As String In SearchEndStringlist
                                        Dim LocalSearchtextDir = GetPathNameFromUNCPath(Dir)
                                        If LocalSearchtextDir.EndsWith(LocalSearchText, StringComparison.InvariantCultureIgnoreCase) Then
                                            GoTo NextFolder
                                        End If
                                    Next
                                End If
                            End If
                            If Not SearchCancelled Then
                                Call Progress(progressPanel, Dir, "", False, False)
                                Await GetPathSecurityDetails(ReportId, objCmd, Dir, ReportName)
                                ' The subfolder's security details are fetched before the
                                ' recursion, so each folder's row comes ahead of the rows for its
                                ' contents.
                                Await ProcessFileUptoLevelForPowerSearch(SkipLevel + 1, UptoLevel, Dir, ReportId, ReportName, objCmd)
                            End If
                        End If
NextFolder:
                    Next
                Catch ex As Exception
                    ' A failure while listing or walking subfolders abandons the rest of this
                    ' level, and error rows are added only when IncludeErrorDetails is set.
                    Dim ErrorName As String = String.Empty
                    ErrorName = ex.Message
                    WriteToLog(Err.Number, ex.Message, "Built-in Reports", " ProcessDirectoryForEffectiveFileUptoLevel")
                    If IncludeErrorDetails Then
                        Dim ErrorMessage As String = String.Empty
                        Dim ErrorMessagePath As String = String.Empty
                        Dim ErrorValue As String = String.Empty
                        GetErrorDetailsForSaving(False, progressPanel, FolderPath, ErrorMessage, ErrorMessagePath, ErrorValue)
                        Call AddErrorDetails(MainTable, ReportId, ErrorMessage + " <" + ErrorName + "> ", ErrorValue + " <" + ErrorName + "> ", TYPE_FILE, FolderPath + " <" + ErrorName + "> ", "", True)
                        Call AddErrorResultParameters(ResultTable, ReportId, ErrorMessage + " <" + ErrorName + "> ", ErrorValue + " <" + ErrorName + "> ", FolderPath + " <" + ErrorName + "> ", "", "", "", "", "", "", "", "", True, "")
                    End If
                End Try
            End If
        End If

    End Function

    ''' <summary>
    ''' The array arguments are parallel: index i of each one describes the same search entry. For
    ''' each entry, the entry's flags are copied into instance fields that the report routine reads,
    ''' and the per-entry report is awaited before the next entry starts.
    ''' </summary>
    Private Async Function SearchShareFoldersPermissions(ByVal locMainTable As DataTable, ByVal locResultTable As DataTable, ByVal Servers() As Object, ByVal Level() As Object, ByVal IncludeOnAllSubFolders() As Object, ByVal IncludeOnLeafsubfolder() As Object, ByVal IncludeOnlyOnStringSearch() As Object, ByVal IncludeSubFolderlevels() As Object, ByVal IncludeOnlyOnLevel() As Object, ByVal strTreatAsMapping() As Object, ByVal blnIncludeErrors As Boolean) As Task
        Dim srvr As String = String.Empty
        Try
            Cursor.Current = Cursors.Arrow
            Me.ReportTable = locMainTable
            Me.ResultTable = locResultTable
            ' The loop ends at GetUpperBound(0) - 1, so for a three-element Servers array only
            ' indices 0 and 1 are processed.
            For i As Integer = 0 To Servers.GetUpperBound(0) - 1
                Me.MultipleSearchRun = False
                ' SearchCancelled is checked before each entry, so a cancel stops the remaining
                ' servers rather than only the current walk.
                If SearchCancelled Then
                    Exit For
                End If
                Me.IncludeUpto = CBool(Level(i))
                Me.IncludeAfter = CBool(IncludeOnAllSubFolders(i))
                Me.IncludeLeaf = CBool(IncludeOnLeafsubfolder(i))
                Me.IncludeOnlyon = CBool(IncludeOnlyOnStringSearch(i))
                Me.Subfolderlevel = CInt(IncludeSubFolderlevels(i))

                srvr = GetServerNameFromUNCPath(CStr(Servers(i)))
                ' The cached domain controller, server, domain and path values are cleared only
                ' when the server differs from the assigned one. Entries on the same server reuse
                ' them, and String.Compare here is case-sensitive.
                If String.Compare(srvr, AssignedServerName) <> 0 Then
                    AssignedDomainController = String.Empty
                    AssignedServerName = String.Empty
                    AssignedDomainName = String.Empty
                    AssignedSrvron = String.Empty
                    AssignedSrvrnPath = String.Empty
                End If
                Me.ReportCodeName = GetReportCodeName(Me.ReportName)
                Await SearchShareFolderPermissionsReport(srvr, CStr(Servers(i)), CBool(IncludeOnlyOnLevel(i)), CLng(IncludeSubFolderlevels(i)), blnIncludeErrors, CStr(strTreatAsMapping(i)))
            Next
        Catch ex As Exception
            ' The exception is logged and not rethrown, so one failing entry ends the loop and the
            ' caller sees a normal completion.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchShareFoldersPermissions")
        End Try

    End Function

    ''' <summary>
    ''' Same per-entry flow as SearchShareFoldersPermissions but for file reports, with no cancel
    ''' check between entries and no cursor change.
    ''' </summary>
    Private Async Function SearchShareFilePermissions(ByVal locMainTable As DataTable, ByVal locResultTable As DataTable, ByVal Servers() As Object, ByVal Level() As Object, ByVal IncludeOnAllSubFolders() As Object, ByVal IncludeOnLeafsubfolder() As Object, ByVal IncludeOnlyOnStringSearch() As Object, ByVal IncludeSubFolderlevels() As Object, ByVal IncludeOnlyOnLevel() As Object, ByVal strTreatAsMapping() As Object, ByVal blnIncludeErrors As Boolean) As Task
        Dim srvr As String = String.Empty
        Try
            Me.ReportTable = locMainTable
            Me.ResultTable = locResultTable
            ' The loop uses the same bound, stopping one short of the upper bound of Servers.
            For i As Integer = 0 To Servers.GetUpperBound(0) - 1
                Me.IncludeUpto = CBool(Level(i))
                Me.IncludeAfter = CBool(IncludeOnAllSubFolders(i))
                Me.IncludeLeaf = CBool(IncludeOnLeafsubfolder(i))
                Me.IncludeOnlyon = CBool(IncludeOnlyOnStringSearch(i))
                Me.Subfolderlevel = CInt(IncludeSubFolderlevels(i))

                srvr = GetServerNameFromUNCPath(CStr(Servers(i)))
                Me.MultipleSearchRun = False
                If String.Compare(srvr, AssignedServerName) <> 0 Then
                    AssignedDomainController = String.Empty
                    AssignedServerName = String.Empty
                    AssignedDomainName = String.Empty
                    AssignedSrvron = String.Empty
                    AssignedSrvrnPath = String.Empty
                End If
                Me.ReportCodeName = GetReportCodeName(Me.ReportName)
                Await SearchShareFilePermissionsReport(srvr, CStr(Servers(i)), CBool(IncludeOnlyOnLevel(i)), CLng(IncludeSubFolderlevels(i)), blnIncludeErrors, CStr(strTreatAsMapping(i)))
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchShareFilePermissions")
            ' Unlike the folder variant, the exception is rethrown after logging, so the caller's
            ' await fails.
            Throw
        End Try


    End Function

    ''' <summary>
    ''' Shuts down the path pipeline: no more items can be posted to InputBlock, and the method
    ''' returns once both InputBlock and ProcessBlock have finished.
    ''' </summary>
    Private Async Function CompletePathBlocks() As Task
        InputBlock.Complete()
        Dim BlockTasks As Task() = {InputBlock.Completion, ProcessBlock.Completion}
        ' Task.WhenAll finishes only after both completion tasks do, and if either faults the
        ' exception surfaces here. ConfigureAwait(False) lets the continuation run off the calling
        ' context.
        Await Task.WhenAll(BlockTasks).ConfigureAwait(False)
    End Function
End Class
