' Walks a folder tree recursively and hands selected folders and files to Traversal, using one of
' three selection rules: only below a depth set by Subfolderlevel, only in folders that have no
' subfolders, or down to MaxLevels with each subfolder scanned from its parent's loop. All three
' follow the same pattern. Each item is shown through ShowDetailedProgressTrack before it is
' scanned, and text in CancelTextBox sets the shared mblnStopRequested flag. Subfolders matching
' SearchStartStringlist or SearchEndStringlist are pruned along with their whole subtree, and each
' recursive call is awaited before the next sibling, so the walk is sequential and depth first. A
' failure in the file part is only logged, while a failure in the subfolder loop is logged and,
' when IncludeErrorDetails is set, also stored as an error row in both MainTable and
' mstrPermissionTable.
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon


Partial Public Class BuiltinReports

    ''' <summary>
    ''' Walks the tree below path and scans a folder and its files only once SearchLevels is deeper
    ''' than Subfolderlevel. Subfolders are walked at every depth, so shallow levels are passed
    ''' through without being scanned.
    ''' </summary>
    Private Async Function TraverseDirectoryWithFileAfterLevels(SearchLevels As Long, path As String, sourceName As String, sACTrustee As String, scanOptions As String, MaxLevels As Long) As Task

        ' Any non-blank text in CancelTextBox ends this call before any work is done. Because
        ' every recursive call checks this first, a stop request also ends the walk of deeper
        ' folders.
        If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim) Then mblnStopRequested = True : Exit Function

        ' And binds tighter than Or, so this reads (mblnIncludeFiles And Report210) Or not Report210.
        ' Every other report always scans here, and Report210 scans only when mblnIncludeFiles is set.
        If mblnIncludeFiles = True And mstrCurrentReport = "Report210" Or mstrCurrentReport <> "Report210" Then

            ' This Try is separate from the subfolder walk below, so a folder whose files cannot
            ' be listed or scanned is still descended into.
            Try

                ' Example: with Subfolderlevel 2 and a first call made with SearchLevels 1, the
                ' starting folder (1) and its children (2) leave here unscanned, and only the
                ' grandchildren (3) and deeper are scanned.
                If Subfolderlevel >= SearchLevels Then Exit Try

                ' mblnStopRequested is shared across the whole walk, so a flag set while handling
                ' an earlier folder suppresses this scan, yet the files are still listed and
                ' looped over.
                If Not mblnStopRequested Then
                    ShowDetailedProgressTrack(mstrRootFolder, path, "", False, False)
                    Await Traversal(sourceName, path, sACTrustee, scanOptions)
                End If

                Dim Files() As String = Directory.GetFiles(path)
                Dim FileName As String = String.Empty
                If Files IsNot Nothing Then

                    For Each FileName In Files
                        ' Checked again for each file, so a stop entered in the middle of a folder
                        ' skips the remaining files; Continue For keeps looping without scanning
                        ' rather than leaving the loop.
                        If If(CancelTextBox.Text.Trim, String.Empty) <> String.Empty Then mblnStopRequested = True
                        If FileName <> String.Empty Then

                            If mblnStopRequested Then Continue For

                            ShowDetailedProgressTrack(mstrRootFolder, FileName, "", False, False)
                            Await Traversal(sourceName, FileName, sACTrustee, scanOptions)

                        End If
                    Next
                End If

            Catch ex As Exception
                ' Covers failures from GetFiles and from either Traversal call above, and records
                ' them only in the log.
                WriteToLog(Err.Number, ex.Message & "for" & path, "Built-in Reports", "TraverseDirectoryWithFile-GetFiles")
            End Try

        End If

        Try

            ' If the subfolders cannot be listed, for example because access is denied or the path
            ' is too long, control goes to the Catch below, which logs the folder and may store it
            ' as an error row.
            Dim dirs() As String = Directory.GetDirectories(path)
            If dirs Is Nothing Then Exit Function

            For Each dir As String In dirs
                ' Unlike the trimmed checks above, any non-empty text sets the flag here,
                ' including whitespace only; that text does not end the recursive call at its
                ' first line, but the flag still stops its scans.
                If CancelTextBox IsNot Nothing AndAlso If(CancelTextBox.Text, String.Empty) <> String.Empty Then mblnStopRequested = True
                If dir <> String.Empty Then
                    ' A subfolder is skipped, with everything below it, when the value
                    ' GetPathNameFromUNCPath returns for it starts with any entry in the start
                    ' list or ends with any entry in the end list, ignoring case; with "temp" in
                    ' the start list, a value of "Temp2" is skipped.
                    If SearchStartStringlist.Count <> 0 Or SearchEndStringlist.Count <> 0 Then
                        If SearchStartStringlist.Count <> 0 Then
                            For Each m As String In SearchStartStringlist
                                Dim j = GetPathNameFromUNCPath(dir)
                                ' GoTo NextDirectory is needed here because Continue For would
                                ' only move on to the next prefix in the inner loop, not the next
                                ' subfolder.
                                If j.StartsWith(m, StringComparison.InvariantCultureIgnoreCase) Then GoTo NextDirectory
                            Next
                        End If
                        If SearchEndStringlist.Count <> 0 Then
                            For Each n As String In SearchEndStringlist
                                Dim j = GetPathNameFromUNCPath(dir)
                                If j.EndsWith(n, StringComparison.InvariantCultureIgnoreCase) Then GoTo NextDirectory
                            Next
                        End If
                    End If
                    ' The depth rises by one for each level, which Subfolderlevel is compared
                    ' against.
                    Await TraverseDirectoryWithFileAfterLevels(SearchLevels + 1, dir, sourceName, sACTrustee, scanOptions, MaxLevels)
                End If
NextDirectory:
            Next
        Catch ex As Exception
            ' The message is copied into a local so that it can be shortened for Access before it
            ' is stored.
            Dim errDescofVista As String = String.Empty
            errDescofVista = Err.Description
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TraverseDirectoryWithFile")
            WriteToLog(Err.Number, "Folder Path: " & path, "Built-in Reports", "TraverseDirectoryWithFile")

            If IncludeErrorDetails = True Then

                Dim RES As String = String.Empty
                Dim SID As String = String.Empty
                Dim ProcName = String.Empty
                ' RES, SID and ProcName start empty and are passed in for GetErrorDetailsForSaving
                ' to fill from the root folder and the failing path.
                GetErrorDetailsForSaving(False, mstrRootFolder, path, RES, SID, ProcName)

                ' Shortening is done only for the Access back end. A 250-character RES is cut to
                ' its first 200 characters, while a 239-character one is kept whole, and the long
                ' .NET path-too-long message is replaced by its first sentence.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If errDescofVista = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then
                        errDescofVista = "The specified path, file name, or both are too long."
                    End If
                    If RES.Length >= 240 Then
                        RES = RES.Substring(0, 200)
                    End If
                    If ProcName.Length >= 240 Then
                        ProcName = ProcName.Substring(0, 200)
                    End If
                    If path.Length >= 240 Then
                        path = path.Substring(0, 170)
                    End If
                End If

                ' The error message is appended in angle brackets to RES, ProcName and SID, so a
                ' stored value can run past 200 characters by the message length plus four. The
                ' same error is written to both the properties table and the permission table.
                StoreFileProperties(MainTable, sourceName, RES & " <" & errDescofVista & "> ", ProcName & " <" & errDescofVista & "> ", "", SID & " <" & errDescofVista & "> ", "", True)
                StoreBasicFileSecurity(mstrPermissionTable, sourceName, RES & " <" & errDescofVista & "> ", ProcName & " <" & errDescofVista & "> ", SID & " <" & errDescofVista & "> ", "", "", "", "", "", "", "", "", "", "", "", True, "")

            End If

        End Try

    End Function



    ''' <summary>
    ''' Scans a folder and its files only when the folder has no subfolders, and walks every
    ''' subfolder at every depth to reach such leaf folders.
    ''' </summary>
    Private Async Function TraverseDirectoryWithFileLeafLevels(SearchLevels As Long, path As String, sourceName As String, sACTrustee As String, scanOptions As String, MaxLevels As Long) As Task

        If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim) Then mblnStopRequested = True : Exit Function

        If mblnIncludeFiles = True And mstrCurrentReport = "Report210" Or mstrCurrentReport <> "Report210" Then

            Try

                Dim chkdir() As String = Directory.GetDirectories(path)
                ' Example: for C:\A containing B, which holds only files, C:\A is passed over here
                ' while C:\A\B and its files are scanned when the walk reaches them.
                If chkdir.Count <> 0 Then Exit Try

                If Not mblnStopRequested Then
                    ShowDetailedProgressTrack(mstrRootFolder, path, "", False, False)
                    Await Traversal(sourceName, path, sACTrustee, scanOptions)
                End If

                Dim Files() As String = Directory.GetFiles(path)
                Dim FileName As String = String.Empty
                If Files IsNot Nothing Then

                    For Each FileName In Files

                        If If(CancelTextBox.Text.Trim, String.Empty) <> String.Empty Then mblnStopRequested = True
                        If chkdir.Count = 0 Then
                            If FileName <> String.Empty Then

                                If mblnStopRequested Then Continue For

                                ShowDetailedProgressTrack(mstrRootFolder, FileName, "", False, False)
                                Await Traversal(sourceName, FileName, sACTrustee, scanOptions)

                            End If
                        End If
                    Next
                End If

            Catch ex As Exception
                WriteToLog(Err.Number, ex.Message & "for" & path, "Built-in Reports", "TraverseDirectoryWithFile-GetFiles")
            End Try

        End If

        Try

            Dim dirs() As String = Directory.GetDirectories(path)
            If dirs Is Nothing Then Exit Function

            For Each dir As String In dirs
                ' This loop does not test mblnStopRequested before recursing; the recursive call's
                ' first-line check ends it when the trimmed cancel text is non-blank.
                If CancelTextBox IsNot Nothing AndAlso Not String.IsNullOrEmpty(CancelTextBox.Text) Then mblnStopRequested = True
                If Not String.IsNullOrEmpty(dir) Then
                    If SearchStartStringlist.Count <> 0 Or SearchEndStringlist.Count <> 0 Then
                        If SearchStartStringlist.Count <> 0 Then
                            For Each m As String In SearchStartStringlist
                                Dim j = GetPathNameFromUNCPath(dir)
                                If j.StartsWith(m, StringComparison.InvariantCultureIgnoreCase) Then GoTo NextDirectory
                            Next
                        End If
                        If SearchEndStringlist.Count <> 0 Then
                            For Each n As String In SearchEndStringlist
                                Dim j = GetPathNameFromUNCPath(dir)
                                If j.EndsWith(n, StringComparison.InvariantCultureIgnoreCase) Then GoTo NextDirectory
                            Next
                        End If
                    End If
                    ' SearchLevels rises by one per level but does not affect which folders are
                    ' scanned; that depends only on whether a folder has subfolders.
                    Await TraverseDirectoryWithFileLeafLevels(SearchLevels + 1, dir, sourceName, sACTrustee, scanOptions, MaxLevels)
                End If
NextDirectory:
            Next
        Catch ex As Exception

            Dim errDescofVista As String = String.Empty

            errDescofVista = Err.Description
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TraverseDirectoryWithFile")
            WriteToLog(Err.Number, "Folder Path: " & path, "Built-in Reports", "TraverseDirectoryWithFile")

            If IncludeErrorDetails = True Then

                Dim RES As String = String.Empty
                Dim SID As String = String.Empty
                Dim ProcName = String.Empty
                GetErrorDetailsForSaving(False, mstrRootFolder, path, RES, SID, ProcName)

                ' Same Access-only shortening as in TraverseDirectoryWithFileAfterLevels, applied
                ' before the error rows are stored.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If errDescofVista = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then
                        errDescofVista = "The specified path, file name, or both are too long."
                    End If
                    If RES.Length >= 240 Then
                        RES = RES.Substring(0, 200)
                    End If
                    If ProcName.Length >= 240 Then
                        ProcName = ProcName.Substring(0, 200)
                    End If
                    If path.Length >= 240 Then
                        path = path.Substring(0, 170)
                    End If
                End If

                StoreFileProperties(MainTable, sourceName, RES & " <" & errDescofVista & "> ", ProcName & " <" & errDescofVista & "> ", "", SID & " <" & errDescofVista & "> ", "", True)
                StoreBasicFileSecurity(mstrPermissionTable, sourceName, RES & " <" & errDescofVista & "> ", ProcName & " <" & errDescofVista & "> ", SID & " <" & errDescofVista & "> ", "", "", "", "", "", "", "", "", "", "", "", True, "")

            End If

        End Try

    End Function

    ''' <summary>
    ''' Scans files and subfolders down to MaxLevels levels below the starting folder, but never the
    ''' folder passed in itself; each subfolder is scanned by its parent's loop just before the walk
    ''' descends into it.
    ''' </summary>
    Private Async Function TraverseDirectoryForOwnerUptoLevels(SearchLevels As Long, path As String, sourceName As String, sACTrustee As String, scanOptions As String, MaxLevels As Long) As Task

        If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim) Then mblnStopRequested = True : Exit Function

        ' Example: started with SearchLevels 0 and MaxLevels 2, the starting folder's files and
        ' subfolders are scanned, then at level 1 each subfolder's files and subfolders are
        ' scanned, and the level 2 calls return at once, so the files of those deepest folders are
        ' not scanned.
        If SearchLevels >= MaxLevels Then Exit Function

        ' Files are scanned only when mblnIncludeFiles is set, whatever the report.
        If mblnIncludeFiles Then

            Try

                ' Listing or scanning failures for files are caught just below and logged, and the
                ' subfolder walk still runs.
                Dim Files() As String = Directory.GetFiles(path)
                Dim FileName As String = String.Empty
                If Files IsNot Nothing Then
                    For Each FileName In Files
                        If If(CancelTextBox.Text.Trim, String.Empty) <> String.Empty Then mblnStopRequested = True
                        If FileName <> String.Empty Then
                            If mblnStopRequested Then Continue For
                            ShowDetailedProgressTrack(mstrRootFolder, FileName, "", False, False)
                            Await Traversal(sourceName, FileName, sACTrustee, scanOptions)
                        End If
                    Next
                End If

            Catch ex As Exception
                WriteToLog(Err.Number, ex.Message & "for" & path, "Built-in Reports", "TraverseDirectoryForOwnerUptoLevels-GetFiles")
            End Try

        End If

        Try

            Dim dirs() As String = Directory.GetDirectories(path)
            If dirs Is Nothing Then Exit Function

            For Each dir As String In dirs
                If CancelTextBox IsNot Nothing AndAlso Not String.IsNullOrEmpty(CancelTextBox.Text) Then mblnStopRequested = True
                If Not String.IsNullOrEmpty(dir) Then
                    If SearchStartStringlist.Count <> 0 Or SearchEndStringlist.Count <> 0 Then
                        If SearchStartStringlist.Count <> 0 Then
                            For Each m As String In SearchStartStringlist
                                Dim j = GetPathNameFromUNCPath(dir)
                                If j.StartsWith(m, StringComparison.InvariantCultureIgnoreCase) Then GoTo NextDirectory
                            Next
                        End If
                        If SearchEndStringlist.Count <> 0 Then
                            For Each n As String In SearchEndStringlist
                                Dim j = GetPathNameFromUNCPath(dir)
                                If j.EndsWith(n, StringComparison.InvariantCultureIgnoreCase) Then GoTo NextDirectory
                            Next
                        End If
                    End If
                    ' Here a stop request skips both the scan and the descent for every remaining
                    ' subfolder, whereas the other two walks still recurse into them.
                    If mblnStopRequested Then Continue For
                    ShowDetailedProgressTrack(mstrRootFolder, dir, "", False, False)
                    ' A failure in this Traversal call goes straight to the Catch below, which
                    ' ends the loop, so the remaining sibling subfolders are not walked.
                    Await Traversal(sourceName, dir, sACTrustee, scanOptions)
                    ' Recursing after the scan keeps each subfolder's entry ahead of its contents
                    ' in the order of scanning.
                    Await TraverseDirectoryForOwnerUptoLevels(SearchLevels + 1, dir, sourceName, sACTrustee, scanOptions, MaxLevels)
                End If
NextDirectory:
            Next

        Catch ex As Exception
            Dim errDescofVista As String = String.Empty
            errDescofVista = Err.Description
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TraverseDirectoryForOwnerUptoLevels")
            WriteToLog(Err.Number, "Folder Path: " & path, "Built-in Reports", "TraverseDirectoryForOwnerUptoLevels")


            If IncludeErrorDetails = True Then

                Dim RES As String = String.Empty
                Dim SID As String = String.Empty
                Dim ProcName = String.Empty
                ' The path passed here is the folder whose subfolders could not be listed or
                ' walked.
                GetErrorDetailsForSaving(False, mstrRootFolder, path, RES, SID, ProcName)

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If errDescofVista = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then
                        errDescofVista = "The specified path, file name, or both are too long."
                    End If
                    If RES.Length >= 240 Then
                        RES = RES.Substring(0, 200)
                    End If
                    If ProcName.Length >= 240 Then
                        ProcName = ProcName.Substring(0, 200)
                    End If
                    If path.Length >= 240 Then
                        path = path.Substring(0, 170)
                    End If
                End If

                StoreFileProperties(MainTable, sourceName, RES & " <" & errDescofVista & "> ", ProcName & " <" & errDescofVista & "> ", "", SID & " <" & errDescofVista & "> ", "", True)
                StoreBasicFileSecurity(mstrPermissionTable, sourceName, RES & " <" & errDescofVista & "> ", ProcName & " <" & errDescofVista & "> ", SID & " <" & errDescofVista & "> ", "", "", "", "", "", "", "", "", "", "", "", True, "")

            End If

        End Try

    End Function



End Class
