' Walks a folder tree depth-first for owner reports and passes selected folders, and optionally
' their files, to Traversal after updating progress through ShowDetailedProgressTrack. There are
' three ways of choosing what is recorded: one exact depth, every depth past Subfolderlevel, or
' leaf folders only. All three recursive methods have the same shape: a cancel check on entry, a
' first Try that may record the current folder and its files, and a second Try that lists
' subfolders, drops those matching SearchStartStringlist or SearchEndStringlist and recurses one
' level deeper. They share class state: CancelTextBox and mblnStopRequested for stopping,
' Subfolderlevel and mblnIncludeFiles for selection, and the two search lists for pruning. A
' failure to list subfolders is logged and, when IncludeErrorDetails is set, also written as an
' error row into MainTable and mstrPermissionTable.
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Records a folder only when its depth equals Subfolderlevel, plus its files when mblnIncludeFiles
    ''' is set. It still recurses into every subfolder below that level, so the whole tree under the
    ''' start folder is walked. Subfolder calls are awaited one at a time, so report rows come out
    ''' in depth-first order.
    ''' </summary>
    Private Async Function TraverseDirectoryForOwnerOnlyLevels(CurrentLevel As Long, ByVal ParentDirectory As String, targetcomputer As String, sourceFolder As String, currentuser As String, ByVal MaxLevel As Long) As Task
        ' Only non-blank cancel text ends the call here. Because this return comes before either
        ' Try, nothing at or below this folder is listed, and the caller's loop moves on to the
        ' next sibling, which exits the same way.
        If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then
            mblnStopRequested = True
            Exit Function
        End If

        Try
            ' CurrentLevel is the depth of ParentDirectory and grows by one per recursion.
            ' Example: if the first call passes 0 and Subfolderlevel is 2, only the start folder's
            ' grandchildren are recorded.
            If Subfolderlevel = CurrentLevel Then
                ' The folder is recorded before its files and before any subfolder is visited, so
                ' a folder's row always comes before the rows beneath it.
                If Not mblnStopRequested Then
                    Call ShowDetailedProgressTrack(mstrRootFolder, ParentDirectory, "", False, False)
                    Await Traversal(targetcomputer, ParentDirectory, sourceFolder, currentuser)
                End If
                ' Exit Try skips only the file listing. The subfolder Try below still runs, so the
                ' walk continues downward.
                If Not mblnIncludeFiles Then
                    Exit Try
                End If
                ' If this listing or any Traversal call throws, the remaining files of this folder
                ' are abandoned. The catch below only logs, and the subfolder walk is unaffected
                ' because it has its own handler.
                Dim collection1 As String() = Directory.GetFiles(ParentDirectory)
                Dim readFile As String = String.Empty
                If collection1 IsNot Nothing Then
                    For Each readFile In collection1
                        ' A stop request does not break out of this loop. The remaining files are
                        ' still iterated but skipped by the mblnStopRequested check.
                        If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then
                            mblnStopRequested = True
                        End If
                        If String.IsNullOrEmpty(readFile) = False Then
                            If Not mblnStopRequested Then
                                Call ShowDetailedProgressTrack(mstrRootFolder, readFile, "", False, False)
                                Await Traversal(targetcomputer, readFile, sourceFolder, currentuser)
                            End If
                        End If
                    Next
                End If
            End If


        Catch ex As Exception
            ' Errors in the folder and file part produce a log line only and never an error row,
            ' unlike failures in the subfolder listing.
            Call WriteToLog(Err.Number, ex.Message + "for" + ParentDirectory, "Built-in Reports", "TraverseDirectoryWithFile-GetFiles")
        End Try
        Try
            ' A failure of this listing, for example from access being denied, is the case that
            ' reaches the error-row handler below.
            Dim subDirectory1 As String() = Directory.GetDirectories(ParentDirectory)
            If subDirectory1 IsNot Nothing Then
                Dim subDirs As String = String.Empty

                For Each subDirs In subDirectory1
                    ' This check does not return. The flag suppresses further Traversal calls, and
                    ' while the text stays set, each remaining recursive call exits at its own
                    ' entry check.
                    If CancelTextBox IsNot Nothing Then
                        If Not String.IsNullOrEmpty(CancelTextBox.Text) Then
                            mblnStopRequested = True
                        End If
                    End If
                    If String.IsNullOrEmpty(subDirs) Then
                        Continue For
                    End If

                    Dim skipFolder As Boolean = False
                    ' When both lists are empty, no pruning happens. Otherwise each subfolder path
                    ' is passed through GetPathNameFromUNCPath and compared case-insensitively, so
                    ' a start entry matches a path that begins with it in any casing.
                    If Not (SearchStartStringlist.Count = 0 And SearchEndStringlist.Count = 0) Then
                        If SearchStartStringlist.Count <> 0 Then
                            For Each p As String In SearchStartStringlist
                                Dim folderpath As String = GetPathNameFromUNCPath(subDirs)
                                If folderpath.StartsWith(p, StringComparison.InvariantCultureIgnoreCase) Then
                                    skipFolder = True
                                    Exit For
                                End If
                            Next
                        End If

                        ' End patterns are tried only when no start pattern matched, and one hit
                        ' in either list is enough to skip the folder.
                        If Not skipFolder AndAlso SearchEndStringlist.Count <> 0 Then
                            For Each p As String In SearchEndStringlist
                                Dim folderpath As String = GetPathNameFromUNCPath(subDirs)
                                If folderpath.EndsWith(p, StringComparison.InvariantCultureIgnoreCase) Then
                                    skipFolder = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    ' A skipped subfolder is never recursed into, so its whole subtree is left out
                    ' of the report, not just the folder itself.
                    If skipFolder Then Continue For

                    ' Each recursion is awaited before the next sibling starts, which keeps the
                    ' walk sequential and depth-first.
                    Await TraverseDirectoryForOwnerOnlyLevels(CurrentLevel + 1, subDirs, targetcomputer, sourceFolder, currentuser, MaxLevel)

                Next
            End If

        Catch ex As Exception
            ' Err.Description is copied first so that the MS Access shortening below can rewrite
            ' it without changing what is written to the log.
            Dim errorDescription As String = String.Empty
            errorDescription = Err.Description
            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TraverseDirectoryWithFile")
            Call WriteToLog(Err.Number, "Folder Path: " & ParentDirectory, "Built-in Reports", "TraverseDirectoryWithFile")
            ' The three strings start empty and are passed to GetErrorDetailsForSaving along with
            ' the root and the failing folder. Afterwards they supply the path fields of the error
            ' rows.
            If IncludeErrorDetails = True Then
                Dim tpath1 As String = String.Empty
                tpath1 = String.Empty
                Dim txpath As String = String.Empty
                txpath = String.Empty
                Dim nc As String = String.Empty
                nc = String.Empty

                Call GetErrorDetailsForSaving(False, mstrRootFolder, ParentDirectory, tpath1, nc, txpath)

                ' For the MS Access back end, the long-path message is cut to its first sentence,
                ' and paths of 240 or more characters are cut to 200. For example, a 250-character
                ' tpath1 is stored as its first 200 characters, while a 239-character one is kept
                ' whole.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If errorDescription = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then
                        errorDescription = "The specified path, file name, or both are too long."
                    End If
                    If tpath1.Length >= 240 Then
                        tpath1 = tpath1.Substring(0, 200)
                    End If
                    If txpath.Length >= 240 Then
                        txpath = txpath.Substring(0, 200)
                    End If
                    If ParentDirectory.Length >= 240 Then
                        ParentDirectory = ParentDirectory.Substring(0, 170)
                    End If

                End If

                ' Both tables get a row for the failing folder, with " <message> " appended to
                ' each path-like field so the row shows where and why the listing failed.
                Call Me.StoreFileProperties(MainTable, targetcomputer, tpath1 + " <" & errorDescription & "> ", txpath + " <" & errorDescription & "> ", "", nc + " <" & errorDescription & "> ", "", True)
                Call Me.StoreBasicFileSecurity(mstrPermissionTable, targetcomputer, tpath1 + " <" & errorDescription & "> ", txpath + " <" & errorDescription & "> ", nc + " <" & errorDescription & "> ", "", "", "", "", "", "", "", "", "", "", "", True, "")

            End If

        End Try

    End Function

    ''' <summary>
    ''' Records every folder deeper than Subfolderlevel. For example, with Subfolderlevel 2, folders
    ''' at level 3 and below are written. Shallower levels are walked but not written.
    ''' </summary>
    Private Async Function TraverseDirectoryForOwnerAfterLevels(CurrentLevel As Long, ByVal ParentDirectory As String, targetcomputer As String, sourceFolder As String, currentuser As String, ByVal MaxLevel As Long) As Task
        ' This is the same entry cancel check as in the exact-level walk. It runs before any
        ' listing, so a cancelled subtree costs no file system calls.
        If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then
            mblnStopRequested = True
            Exit Function
        End If

        Try
            ' Exit Try skips both the folder row and its files at every level up to and including
            ' Subfolderlevel, but the second Try still recurses. Example: a first call at level 0
            ' with Subfolderlevel 0 records everything below the start folder but not the start
            ' folder itself.
            If Subfolderlevel >= CurrentLevel Then
                Exit Try
            End If

            If Not mblnStopRequested Then
                Call ShowDetailedProgressTrack(mstrRootFolder, ParentDirectory, "", False, False)
                Await Traversal(targetcomputer, ParentDirectory, sourceFolder, currentuser)
            End If
            If Not mblnIncludeFiles Then
                Exit Try
            End If

            ' Files are listed only for folders already past the threshold, so no file at or above
            ' Subfolderlevel is written.
            Dim collection1 As String() = Directory.GetFiles(ParentDirectory)
            Dim readFile As String = String.Empty
            If collection1 IsNot Nothing Then
                For Each readFile In collection1
                    If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then
                        mblnStopRequested = True
                    End If
                    If String.IsNullOrEmpty(readFile) = False Then
                        If Not mblnStopRequested Then
                            Call ShowDetailedProgressTrack(mstrRootFolder, readFile, "", False, False)
                            Await Traversal(targetcomputer, readFile, sourceFolder, currentuser)
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            ' Only a log line is written here. A throwing Traversal call ends this folder's file
            ' loop, but subfolders are still visited.
            Call WriteToLog(Err.Number, ex.Message + "for" + ParentDirectory, "Built-in Reports", "TraverseDirectoryForOwnerAfterLevels-GetFiles")
        End Try
        Try
            ' Subfolders are listed at every depth, including the skipped shallow ones, because
            ' deeper folders can only be reached through them.
            Dim subDirectory1 As String() = Directory.GetDirectories(ParentDirectory)
            If subDirectory1 IsNot Nothing Then
                Dim subDirs As String = String.Empty

                For Each subDirs In subDirectory1
                    If CancelTextBox IsNot Nothing Then
                        If Not String.IsNullOrEmpty(CancelTextBox.Text) Then
                            mblnStopRequested = True
                        End If
                    End If
                    If String.IsNullOrEmpty(subDirs) Then
                        Continue For
                    End If

                    Dim skipFolder As Boolean = False
                    ' Pruning works exactly as in the exact-level walk: start patterns are tried
                    ' first, then end patterns, both case-insensitively on the
                    ' GetPathNameFromUNCPath form.
                    If Not (SearchStartStringlist.Count = 0 And SearchEndStringlist.Count = 0) Then
                        If SearchStartStringlist.Count <> 0 Then
                            For Each p As String In SearchStartStringlist
                                Dim folderpath As String = GetPathNameFromUNCPath(subDirs)
                                If folderpath.StartsWith(p, StringComparison.InvariantCultureIgnoreCase) Then
                                    skipFolder = True
                                    Exit For
                                End If
                            Next
                        End If

                        If Not skipFolder AndAlso SearchEndStringlist.Count <> 0 Then
                            For Each p As String In SearchEndStringlist
                                Dim folderpath As String = GetPathNameFromUNCPath(subDirs)
                                If folderpath.EndsWith(p, StringComparison.InvariantCultureIgnoreCase) Then
                                    skipFolder = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    If skipFolder Then Continue For

                    ' The child is visited at CurrentLevel + 1, so the threshold test in the child
                    ' compares against its true depth.
                    Await TraverseDirectoryForOwnerAfterLevels(CurrentLevel + 1, subDirs, targetcomputer, sourceFolder, currentuser, MaxLevel)

                Next
            End If

        Catch ex As Exception
            ' The message is captured before logging so that only the stored row, and not the log,
            ' gets the shortened MS Access text.
            Dim errorDescription As String = String.Empty
            errorDescription = Err.Description
            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TraverseDirectoryForOwnerAfterLevels")
            Call WriteToLog(Err.Number, "Folder Path: " & ParentDirectory, "Built-in Reports", "TraverseDirectoryForOwnerAfterLevels")
            ' Error rows are written only when IncludeErrorDetails is set. Otherwise the two log
            ' lines are the only trace of the failed folder.
            If IncludeErrorDetails = True Then
                Dim tpath1 As String = String.Empty
                tpath1 = String.Empty
                Dim txpath As String = String.Empty
                txpath = String.Empty
                Dim nc As String = String.Empty
                nc = String.Empty

                Call GetErrorDetailsForSaving(False, mstrRootFolder, ParentDirectory, tpath1, nc, txpath)

                ' These are the same MS Access limits as elsewhere: 240 or more characters is cut
                ' to 200, and the long-path message is cut to its first sentence.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If errorDescription = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then
                        errorDescription = "The specified path, file name, or both are too long."
                    End If
                    If tpath1.Length >= 240 Then
                        tpath1 = tpath1.Substring(0, 200)
                    End If
                    If txpath.Length >= 240 Then
                        txpath = txpath.Substring(0, 200)
                    End If
                    If ParentDirectory.Length >= 240 Then
                        ParentDirectory = ParentDirectory.Substring(0, 170)
                    End If

                End If

                ' The error row is written whatever the folder's depth, so a failure at a shallow
                ' level that is not itself recorded still appears in both tables.
                Call Me.StoreFileProperties(MainTable, targetcomputer, tpath1 + " <" & errorDescription & "> ", txpath + " <" & errorDescription & "> ", "", nc + " <" & errorDescription & "> ", "", True)
                Call Me.StoreBasicFileSecurity(mstrPermissionTable, targetcomputer, tpath1 + " <" & errorDescription & "> ", txpath + " <" & errorDescription & "> ", nc + " <" & errorDescription & "> ", "", "", "", "", "", "", "", "", "", "", "", True, "")

            End If

        End Try

    End Function

    ''' <summary>
    ''' Records only leaf folders, meaning those whose listing returns no subfolders, together with
    ''' their files when mblnIncludeFiles is set. Non-leaf folders are walked but never written.
    ''' </summary>
    Private Async Function TraverseDirectoryForOwnerLeafLevels(CurrentLevel As Long, ByVal ParentDirectory As String, targetcomputer As String, sourceFolder As String, currentuser As String, ByVal MaxLevel As Long) As Task
        ' This is the same entry cancel check. Returning here also skips the leaf test, so a
        ' cancelled leaf is never recorded.
        If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then
            mblnStopRequested = True
            Exit Function
        End If

        Try
            ' The leaf test uses the raw listing before the search filters are applied. A folder
            ' whose subfolders are all pruned below is therefore still non-leaf and is not
            ' recorded.
            Dim subdirs As String() = Directory.GetDirectories(ParentDirectory)
            If subdirs.Count = 0 Then
                ' A leaf is recorded before its files, matching the order used by the other two
                ' walks.
                If Not mblnStopRequested Then
                    Call ShowDetailedProgressTrack(mstrRootFolder, ParentDirectory, "", False, False)
                    Await Traversal(targetcomputer, ParentDirectory, sourceFolder, currentuser)
                End If
                If Not mblnIncludeFiles Then
                    Exit Try
                End If


                ' This is reached only for leaves. If GetDirectories above threw, this whole block
                ' is skipped and only the catch's log line is written.
                Dim collection1 As String() = Directory.GetFiles(ParentDirectory)
                Dim readFile As String = String.Empty
                If collection1 IsNot Nothing Then
                    For Each readFile In collection1
                        If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then
                            mblnStopRequested = True
                        End If
                        If subdirs.Count = 0 Then
                            If String.IsNullOrEmpty(readFile) = False Then
                                If Not mblnStopRequested Then
                                    Call ShowDetailedProgressTrack(mstrRootFolder, readFile, "", False, False)
                                    Await Traversal(targetcomputer, readFile, sourceFolder, currentuser)
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' This handler covers failures of the leaf-test listing as well as of the file listing
            ' and Traversal, even though its log tag names only GetFiles.
            Call WriteToLog(Err.Number, ex.Message + "for" + ParentDirectory, "Built-in Reports", "TraverseDirectoryForOwnerLeafLevels-GetFiles")
        End Try
        Try
            ' The folder is listed a second time, independently of the leaf test. For a leaf this
            ' returns an empty array, so the loop does nothing and recursion stops.
            Dim subDirectory1 As String() = Directory.GetDirectories(ParentDirectory)
            If subDirectory1 IsNot Nothing Then
                Dim subDir As String = String.Empty

                For Each subDir In subDirectory1
                    If CancelTextBox IsNot Nothing Then
                        If Not String.IsNullOrEmpty(CancelTextBox.Text) Then
                            mblnStopRequested = True
                        End If
                    End If
                    If String.IsNullOrEmpty(subDir) Then
                        Continue For
                    End If


                    Dim skipFolder As Boolean = False
                    ' Pruning here also shapes which folders end up as leaves in the report: a
                    ' pruned subfolder's own leaves are never reached.
                    If Not (SearchStartStringlist.Count = 0 And SearchEndStringlist.Count = 0) Then
                        If SearchStartStringlist.Count <> 0 Then
                            For Each p As String In SearchStartStringlist
                                Dim folderpath As String = GetPathNameFromUNCPath(subDir)
                                If folderpath.StartsWith(p, StringComparison.InvariantCultureIgnoreCase) Then
                                    skipFolder = True
                                    Exit For
                                End If
                            Next
                        End If

                        If Not skipFolder AndAlso SearchEndStringlist.Count <> 0 Then
                            For Each p As String In SearchEndStringlist
                                Dim folderpath As String = GetPathNameFromUNCPath(subDir)
                                If folderpath.EndsWith(p, StringComparison.InvariantCultureIgnoreCase) Then
                                    skipFolder = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    ' A skipped subfolder and everything below it are left out, but its parent
                    ' still counts as non-leaf because of the earlier raw listing.
                    If skipFolder Then Continue For

                    ' Children are awaited one at a time, so leaf rows appear in depth-first
                    ' order.
                    Await TraverseDirectoryForOwnerLeafLevels(CurrentLevel + 1, subDir, targetcomputer, sourceFolder, currentuser, MaxLevel)

                Next
            End If

        Catch ex As Exception
            ' The description is held separately so the MS Access branch can shorten the stored
            ' text while the log keeps the full message.
            Dim errorDescription As String = String.Empty
            errorDescription = Err.Description
            Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TraverseDirectoryForOwnerLeafLevels")
            Call WriteToLog(Err.Number, "Folder Path: " & ParentDirectory, "Built-in Reports", "TraverseDirectoryForOwnerLeafLevels")
            If IncludeErrorDetails = True Then
                Dim tpath1 As String = String.Empty
                tpath1 = String.Empty
                Dim txpath As String = String.Empty
                txpath = String.Empty
                Dim nc As String = String.Empty
                nc = String.Empty

                Call GetErrorDetailsForSaving(False, mstrRootFolder, ParentDirectory, tpath1, nc, txpath)

                ' For MS Access, path fields of 240 or more characters are cut to their first 200
                ' characters before the suffix is appended.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If errorDescription = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then
                        errorDescription = "The specified path, file name, or both are too long."
                    End If
                    If tpath1.Length >= 240 Then
                        tpath1 = tpath1.Substring(0, 200)
                    End If
                    If txpath.Length >= 240 Then
                        txpath = txpath.Substring(0, 200)
                    End If
                    If ParentDirectory.Length >= 240 Then
                        ParentDirectory = ParentDirectory.Substring(0, 170)
                    End If

                End If

                ' Error rows are written for any failing folder, leaf or not, since a folder that
                ' cannot be listed cannot be classed either way.
                Call Me.StoreFileProperties(MainTable, targetcomputer, tpath1 + " <" & errorDescription & "> ", txpath + " <" & errorDescription & "> ", "", nc + " <" & errorDescription & "> ", "", True)
                Call Me.StoreBasicFileSecurity(mstrPermissionTable, targetcomputer, tpath1 + " <" & errorDescription & "> ", txpath + " <" & errorDescription & "> ", nc + " <" & errorDescription & "> ", "", "", "", "", "", "", "", "", "", "", "", True, "")

            End If

        End Try

    End Function

End Class
