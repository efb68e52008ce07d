' Walks a folder tree depth first for the power search and passes folders and files to
' CheckDirectoryAndFileNameAttributes based on their depth relative to a chosen level: up to it,
' exactly at it, or beyond it. Each of the three walkers calls itself. It adds one to
' _totalFilesProcessed per folder step while _CurrentLevel stays fixed, so the first value acts as
' the current depth and the second as the limit. They share instance state: a non-blank
' grepFileContentTextBox sets fileContentMatched, which stops every walker. SearchStartStringlist
' and SearchEndStringlist prune subfolders, and failures become rows in MainTable and
' DetailsTable. Every call is awaited in turn, so folders are visited one at a time in listing
' order.
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Checks files and folders whose depth is no greater than _CurrentLevel. Example: with a start
    ''' depth of 1 and a limit of 2, the start folder's files and its children (folders and files)
    ''' are checked. Calls for grandchildren arrive with depth 3, fail the test 2 &gt;= 3 and return
    ''' without listing anything, so recursion ends one step past the limit.
    ''' </summary>
    Private Async Function ProcessFilesUptoLevelForPowerSearch(ByVal _totalFilesProcessed As Long, ByVal _CurrentLevel As Long, ByVal _findFiles As Boolean, ByVal _currentFolderPath As String, ByVal _office365Id As String, ByVal _root As String, ByVal isHaisedforPowerSearch As Boolean, _IsAllLevel As Boolean) As Task

        ' When content search text has been entered, this walker checks nothing and only raises
        ' fileContentMatched, which makes every later loop test in the walk skip or stop.
        If (Me.grepFileContentTextBox IsNot Nothing) Then
            If (Not String.IsNullOrEmpty(Me.grepFileContentTextBox.Text.Trim)) Then
                fileContentMatched = True
                Return
            End If
        End If
        Try
            ' The whole body sits inside this depth test, including the descent into subfolders,
            ' so nothing deeper than the limit is ever listed.
            If (_CurrentLevel >= _totalFilesProcessed) Then
                ' Errors while listing or checking the files are caught here, so the folder itself
                ' and its subfolders are still processed below. A file that throws skips the
                ' remaining files of this folder.
                Try
                    Dim MyFilesLevel() As String = IO.Directory.GetFiles(_currentFolderPath)

                    If (MyFilesLevel IsNot Nothing) Then
                        For Each FileNew As String In MyFilesLevel
                            ' Re-reads the search box for each file, so text entered mid-walk
                            ' marks the search as matched and the remaining files are skipped.
                            If (Not String.IsNullOrEmpty(Me.grepFileContentTextBox.Text.Trim)) Then
                                fileContentMatched = True
                            End If
                            If (String.IsNullOrEmpty(FileNew) OrElse fileContentMatched) Then
                                Continue For
                            End If
                            ' Each file is written to the information log, relative to
                            ' RootFolderPath, before its attributes are checked.
                            WriteErrorAndInformationLog(RootFolderPath, FileNew, "", False, False)
                            Await CheckDirectoryAndFileNameAttributes(_office365Id, isHaisedforPowerSearch, FileNew, _root)
                        Next
                    End If
                Catch Exce As Exception
                    ' The failure is always logged. An error row typed TYPE_FILE goes to the grid
                    ' and DetailsTable only when IncludeErrorDetails is set. Each text has the
                    ' message appended as " <message> ", so path C:\A with message Access denied
                    ' becomes "C:\A <Access denied> ".
                    Dim errorMessageStr As String = String.Empty
                    errorMessageStr = Exce.Message
                    WriteToLog(Err.Number, Exce.Message, "Built-in Reports", " ProcessFilesUptoLevelForPowerSearch")

                    If IncludeErrorDetails = True Then
                        Dim sErrDescription As String = String.Empty
                        Dim sErrDescriptionTextfile As String = String.Empty
                        Dim sErrDescriptionWordDoc As String = String.Empty
                        GetErrorDetailsForSaving(False, RootFolderPath, _currentFolderPath, sErrDescription, sErrDescriptionTextfile, sErrDescriptionWordDoc)
                        UpdateUIDataGridView(MainTable, _office365Id, sErrDescription & " " & "<" & errorMessageStr & ">" & " ", sErrDescriptionWordDoc & " " & "<" & errorMessageStr & ">" & " ", TYPE_FILE, _currentFolderPath & " " & "<" & errorMessageStr & ">" & " ", "", True)
                        UpdateTable(DetailsTable, _office365Id, sErrDescription & " " & "<" & errorMessageStr & ">" & " ", sErrDescriptionWordDoc & " " & "<" & errorMessageStr & ">" & " ", _currentFolderPath & " " & "<" & errorMessageStr & ">" & " ", "", "", "", "", "", "", "", "", True, "")
                    End If
                End Try
                ' The start folder itself is not reported, only what lies under it. The comparison
                ' ignores case, so C:\Data and c:\data count as the same root. Here the folder is
                ' checked after its files.
                If Not String.Equals(RootFolderPath, _currentFolderPath, StringComparison.InvariantCultureIgnoreCase) Then
                    Await CheckDirectoryAndFileNameAttributes(_office365Id, isHaisedforPowerSearch, _currentFolderPath, _root)
                End If
                ' A failure to list subfolders, such as access denied, is not caught by the inner
                ' handler. It falls to the outer Catch, which reports this folder as an error row.
                Dim mysubfolders() As String = IO.Directory.GetDirectories(_currentFolderPath)

                If (mysubfolders Is Nothing) Then
                    Return
                End If


                For Each traverseFolder As String In mysubfolders
                    If (String.IsNullOrEmpty(traverseFolder)) Then
                        Continue For
                    End If
                    ' Exclusion filters: a subfolder is skipped, along with everything beneath it,
                    ' if its path (with the UNC part removed by GetPathNameFromUNCPath) starts
                    ' with any SearchStartStringlist entry or ends with any SearchEndStringlist
                    ' entry, ignoring case.
                    If (Me.SearchStartStringlist.Count <> 0 Or Me.SearchEndStringlist.Count <> 0) Then


                        If (Me.SearchStartStringlist.Count <> 0) Then
                            For Each stringPath As String In Me.SearchStartStringlist
                                Dim pathNameWithoutUNC As String = GetPathNameFromUNCPath(traverseFolder)
                                If (pathNameWithoutUNC.StartsWith(stringPath, StringComparison.InvariantCultureIgnoreCase)) Then
                                    ' GoTo jumps to the label just before Next, so it acts as
                                    ' Continue For on the outer loop from inside the inner one.
                                    GoTo nextFolder
                                End If
                            Next
                        End If

                        If (Me.SearchEndStringlist.Count <> 0) Then
                            For Each stringPath As String In Me.SearchEndStringlist
                                Dim pathNameWithoutUNC As String = GetPathNameFromUNCPath(traverseFolder)
                                If (pathNameWithoutUNC.EndsWith(stringPath, StringComparison.InvariantCultureIgnoreCase)) Then
                                    GoTo nextFolder
                                End If
                            Next
                        End If
                    End If
                    ' fileContentMatched is shared by every level of recursion. Once it is set,
                    ' each caller up the chain also leaves its loop here after its awaited child
                    ' returns.
                    If fileContentMatched Then
                        Exit For
                    End If

                    WriteErrorAndInformationLog(RootFolderPath, traverseFolder, "", False, False)

                    ' With _findFiles False, subfolders are only logged and never entered, so only
                    ' the start folder's own files are checked.
                    If (_findFiles = True) Then
                        ' Recursion passes depth + 1 and the same limit; _CurrentLevel never
                        ' changes during a walk.
                        Await ProcessFilesUptoLevelForPowerSearch(_totalFilesProcessed + 1, _CurrentLevel, _findFiles, traverseFolder, _office365Id, _root, isHaisedforPowerSearch, False)
                    End If

nextFolder:
                Next
            End If


        Catch Exc As Exception
            ' Anything not handled above, mainly a failure to list subfolders, is logged twice:
            ' once with the message and once with the folder path. It is then stored as an error
            ' row whatever IncludeErrorDetails says.
            Dim errorMessageStr As String = String.Empty
            errorMessageStr = Exc.Message
            WriteToLog(Err.Number, Exc.Message, "Built-in Reports", "ProcessFilesUptoLevelForPowerSearch")
            WriteToLog(Err.Number, "Folder Path: " & _currentFolderPath, "Built-in Reports", "ProcessFilesUptoLevelForPowerSearch")

            Dim errDescription As String = String.Empty
            Dim errDescriptionTextFile As String = String.Empty
            Dim errDescriptionWordDoc As String = String.Empty

            GetErrorDetailsForSaving(False, RootFolderPath, _currentFolderPath, errDescription, errDescriptionTextFile, errDescriptionWordDoc)

            ' For an MS Access back end the texts are shortened before storing. The long-path
            ' message becomes its 52-character first sentence, descriptions of 240 characters or
            ' more keep their first 200, and a folder path of 240 or more keeps 170. Example: a
            ' 300-character path with the long-path message gives 170 + 2 + 52 + 2 = 226
            ' characters of stored text, while a 239-character path is kept whole.
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                If (errorMessageStr = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters.") Then
                    errorMessageStr = "The specified path, file name, or both are too long."
                End If
                If (errDescription.Length >= 240) Then
                    errDescription = errDescription.Substring(0, 200)
                End If
                If (errDescriptionWordDoc.Length >= 240) Then
                    errDescriptionWordDoc = errDescriptionWordDoc.Substring(0, 200)
                End If
                If (_currentFolderPath.Length >= 240) Then
                    _currentFolderPath = _currentFolderPath.Substring(0, 170)
                End If
            End If


            ' The same appended texts go to MainTable through StoreFolderProperties and to
            ' DetailsTable through UpdateUIListViewWithStatus. The shortened _currentFolderPath
            ' stays local because it is passed ByVal.
            StoreFolderProperties(MainTable, _office365Id, errDescription & " " & "<" & errorMessageStr & ">" & " ", errDescriptionWordDoc & " " & "<" & errorMessageStr & ">" & " ", _currentFolderPath & " " & "<" & errorMessageStr & ">" & " ", "", "", "", True)
            UpdateUIListViewWithStatus(DetailsTable, _office365Id, errDescription & " " & "<" & errorMessageStr & ">" & " ", errDescriptionWordDoc & " " & "<" & errorMessageStr & ">" & " ", _currentFolderPath & " " & "<" & errorMessageStr & ">" & " ", "", "", "", "", "", "", "", "", "", "", "", True, "")
        End Try

    End Function


    ''' <summary>
    ''' Checks only folders exactly at depth _CurrentLevel, plus their files. Traversal continues
    ''' past that depth, so the rest of the tree below is still listed even though nothing deeper is
    ''' checked. Example: with a start depth of 1 and a limit of 2, depth 1 is passed through, depth
    ''' 2 folders and files are checked, and depth 3 and below are walked without checks.
    ''' </summary>
    Private Async Function ProcessFilesOnlyLevelForPowerSearch(ByVal _totalFilesProcessed As Long, ByVal _CurrentLevel As Long, ByVal _findFiles As Boolean, ByVal _currentFolderPath As String, ByVal _office365Id As String, ByVal _root As String, ByVal isHaisedforPowerSearch As Boolean, _IsAllLevel As Boolean) As Task

        If (Me.grepFileContentTextBox IsNot Nothing) Then
            If (Not String.IsNullOrEmpty(Me.grepFileContentTextBox.Text.Trim)) Then
                fileContentMatched = True
                Return
            End If
        End If
        Try
            ' Here the folder is checked before its files, and the start folder is included when
            ' it sits at the chosen level.
            If (_CurrentLevel = _totalFilesProcessed) Then
                If Not fileContentMatched Then
                    WriteErrorAndInformationLog(RootFolderPath, _currentFolderPath, "", False, False)
                    Await CheckDirectoryAndFileNameAttributes(_office365Id, isHaisedforPowerSearch, _currentFolderPath, _root)
                End If

                ' A failure here skips only this folder's remaining files; the subfolder walk
                ' below still runs. Its log entry carries the up-to walker's method name.
                Try
                    Dim MyFilesLevel() As String = IO.Directory.GetFiles(_currentFolderPath)

                    If (MyFilesLevel IsNot Nothing) Then
                        For Each FileNew As String In MyFilesLevel
                            If (Not String.IsNullOrEmpty(Me.grepFileContentTextBox.Text.Trim)) Then
                                fileContentMatched = True
                            End If
                            If (String.IsNullOrEmpty(FileNew) OrElse fileContentMatched) Then
                                Continue For
                            End If
                            WriteErrorAndInformationLog(RootFolderPath, FileNew, "", False, False)
                            Await CheckDirectoryAndFileNameAttributes(_office365Id, isHaisedforPowerSearch, FileNew, _root)
                        Next
                    End If
                Catch Exce As Exception
                    Dim errorMessageStr As String = String.Empty
                    errorMessageStr = Exce.Message
                    WriteToLog(Err.Number, Exce.Message, "Built-in Reports", " ProcessFilesUptoLevelForPowerSearch")

                    If IncludeErrorDetails = True Then
                        Dim sErrDescription As String = String.Empty
                        Dim sErrDescriptionTextfile As String = String.Empty
                        Dim sErrDescriptionWordDoc As String = String.Empty
                        GetErrorDetailsForSaving(False, RootFolderPath, _currentFolderPath, sErrDescription, sErrDescriptionTextfile, sErrDescriptionWordDoc)
                        UpdateUIDataGridView(MainTable, _office365Id, sErrDescription & " " & "<" & errorMessageStr & ">" & " ", sErrDescriptionWordDoc & " " & "<" & errorMessageStr & ">" & " ", TYPE_FILE, _currentFolderPath & " " & "<" & errorMessageStr & ">" & " ", "", True)
                        UpdateTable(DetailsTable, _office365Id, sErrDescription & " " & "<" & errorMessageStr & ">" & " ", sErrDescriptionWordDoc & " " & "<" & errorMessageStr & ">" & " ", _currentFolderPath & " " & "<" & errorMessageStr & ">" & " ", "", "", "", "", "", "", "", "", True, "")
                    End If
                End Try
            End If


            ' This sits outside the level test, so descent happens at every depth; without it the
            ' chosen level could not be reached from a shallower start.
            Dim mysubfolders() As String = IO.Directory.GetDirectories(_currentFolderPath)

            If (mysubfolders Is Nothing) Then
                Return
            End If

            For Each traverseFolder As String In mysubfolders
                If (String.IsNullOrEmpty(traverseFolder)) Then
                    Continue For
                End If
                ' Excluded subfolders are skipped at every depth, even above the chosen level, so
                ' nothing beneath them is reached or checked.
                If (Me.SearchStartStringlist.Count <> 0 Or Me.SearchEndStringlist.Count <> 0) Then


                    If (Me.SearchStartStringlist.Count <> 0) Then
                        For Each stringPath As String In Me.SearchStartStringlist
                            Dim pathNameWithoutUNC As String = GetPathNameFromUNCPath(traverseFolder)
                            If (pathNameWithoutUNC.StartsWith(stringPath, StringComparison.InvariantCultureIgnoreCase)) Then
                                GoTo nextFolder
                            End If
                        Next
                    End If

                    If (Me.SearchEndStringlist.Count <> 0) Then
                        For Each stringPath As String In Me.SearchEndStringlist
                            Dim pathNameWithoutUNC As String = GetPathNameFromUNCPath(traverseFolder)
                            If (pathNameWithoutUNC.EndsWith(stringPath, StringComparison.InvariantCultureIgnoreCase)) Then
                                GoTo nextFolder
                            End If
                        Next
                    End If
                End If

                ' Stops visiting sibling folders once the shared flag is set.
                If fileContentMatched Then
                    Exit For
                End If

                WriteErrorAndInformationLog(RootFolderPath, traverseFolder, "", False, False)

                If (_findFiles = True) Then
                    ' Each call passes depth + 1, so exactly one ring of folders meets the
                    ' equality test.
                    Await ProcessFilesOnlyLevelForPowerSearch(_totalFilesProcessed + 1, _CurrentLevel, _findFiles, traverseFolder, _office365Id, _root, isHaisedforPowerSearch, False)
                End If

nextFolder:
            Next


        Catch Exc As Exception
            ' Outer failures are reported as in the up-to walker, under the same log label and
            ' with the same Access shortening.
            Dim errorMessageStr As String = String.Empty
            errorMessageStr = Exc.Message
            WriteToLog(Err.Number, Exc.Message, "Built-in Reports", "ProcessFilesUptoLevelForPowerSearch")
            WriteToLog(Err.Number, "Folder Path: " & _currentFolderPath, "Built-in Reports", "ProcessFilesUptoLevelForPowerSearch")

            Dim errDescription As String = String.Empty
            Dim errDescriptionTextFile As String = String.Empty
            Dim errDescriptionWordDoc As String = String.Empty

            GetErrorDetailsForSaving(False, RootFolderPath, _currentFolderPath, errDescription, errDescriptionTextFile, errDescriptionWordDoc)

            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                If (errorMessageStr = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters.") Then
                    errorMessageStr = "The specified path, file name, or both are too long."
                End If
                If (errDescription.Length >= 240) Then
                    ' Example: a 250-character description keeps its first 200 characters, while
                    ' one of 239 is stored whole.
                    errDescription = errDescription.Substring(0, 200)
                End If
                If (errDescriptionWordDoc.Length >= 240) Then
                    errDescriptionWordDoc = errDescriptionWordDoc.Substring(0, 200)
                End If
                If (_currentFolderPath.Length >= 240) Then
                    _currentFolderPath = _currentFolderPath.Substring(0, 170)
                End If
            End If


            StoreFolderProperties(MainTable, _office365Id, errDescription & " " & "<" & errorMessageStr & ">" & " ", errDescriptionWordDoc & " " & "<" & errorMessageStr & ">" & " ", _currentFolderPath & " " & "<" & errorMessageStr & ">" & " ", "", "", "", True)
            UpdateUIListViewWithStatus(DetailsTable, _office365Id, errDescription & " " & "<" & errorMessageStr & ">" & " ", errDescriptionWordDoc & " " & "<" & errorMessageStr & ">" & " ", _currentFolderPath & " " & "<" & errorMessageStr & ">" & " ", "", "", "", "", "", "", "", "", "", "", "", True, "")
        End Try

    End Function


    ''' <summary>
    ''' Checks folders deeper than _CurrentLevel together with their files and walks through
    ''' shallower ones unchecked. Example: with a start depth of 1 and a limit of 2, depths 1 and 2
    ''' are only traversed, and every folder from depth 3 down is checked with its files. A limit
    ''' below the start depth checks the whole tree, including the start folder, since no root
    ''' exclusion applies here.
    ''' </summary>
    Private Async Function ProcessFilessAfterLevelForPowerSearch(ByVal _totalFilesProcessed As Long, ByVal _CurrentLevel As Long, ByVal _findFiles As Boolean, ByVal _currentFolderPath As String, ByVal _office365Id As String, ByVal _root As String, ByVal isHaisedforPowerSearch As Boolean, _IsAllLevel As Boolean) As Task

        If (Me.grepFileContentTextBox IsNot Nothing) Then
            If (Not String.IsNullOrEmpty(Me.grepFileContentTextBox.Text.Trim)) Then
                fileContentMatched = True
                Return
            End If
        End If
        Try
            ' Strict test: a folder exactly at the limit is not checked here.
            If (_CurrentLevel < _totalFilesProcessed) Then
                If Not fileContentMatched Then
                    WriteErrorAndInformationLog(RootFolderPath, _currentFolderPath, "", False, False)
                    Await CheckDirectoryAndFileNameAttributes(_office365Id, isHaisedforPowerSearch, _currentFolderPath, _root)
                End If

                ' As in the other walkers, a listing or checking failure skips this folder's
                ' remaining files but not its subfolders.
                Try
                    Dim MyFilesLevel() As String = IO.Directory.GetFiles(_currentFolderPath)

                    If (MyFilesLevel IsNot Nothing) Then
                        For Each FileNew As String In MyFilesLevel
                            If (Not String.IsNullOrEmpty(Me.grepFileContentTextBox.Text.Trim)) Then
                                fileContentMatched = True
                            End If
                            If (String.IsNullOrEmpty(FileNew) OrElse fileContentMatched) Then
                                Continue For
                            End If
                            WriteErrorAndInformationLog(RootFolderPath, FileNew, "", False, False)
                            Await CheckDirectoryAndFileNameAttributes(_office365Id, isHaisedforPowerSearch, FileNew, _root)
                        Next
                    End If
                Catch Exce As Exception
                    Dim errorMessageStr As String = String.Empty
                    errorMessageStr = Exce.Message
                    WriteToLog(Err.Number, Exce.Message, "Built-in Reports", " ProcessFilesUptoLevelForPowerSearch")

                    If IncludeErrorDetails = True Then
                        Dim sErrDescription As String = String.Empty
                        Dim sErrDescriptionTextfile As String = String.Empty
                        Dim sErrDescriptionWordDoc As String = String.Empty
                        GetErrorDetailsForSaving(False, RootFolderPath, _currentFolderPath, sErrDescription, sErrDescriptionTextfile, sErrDescriptionWordDoc)
                        UpdateUIDataGridView(MainTable, _office365Id, sErrDescription & " " & "<" & errorMessageStr & ">" & " ", sErrDescriptionWordDoc & " " & "<" & errorMessageStr & ">" & " ", TYPE_FILE, _currentFolderPath & " " & "<" & errorMessageStr & ">" & " ", "", True)
                        UpdateTable(DetailsTable, _office365Id, sErrDescription & " " & "<" & errorMessageStr & ">" & " ", sErrDescriptionWordDoc & " " & "<" & errorMessageStr & ">" & " ", _currentFolderPath & " " & "<" & errorMessageStr & ">" & " ", "", "", "", "", "", "", "", "", True, "")
                    End If
                End Try
            End If


            ' Descent runs at every depth, so checking reaches the bottom of the tree unless a
            ' filter, the shared flag or a failure cuts a branch short.
            Dim mysubfolders() As String = IO.Directory.GetDirectories(_currentFolderPath)

            If (mysubfolders Is Nothing) Then
                Return
            End If


            For Each traverseFolder As String In mysubfolders
                If (String.IsNullOrEmpty(traverseFolder)) Then
                    Continue For
                End If
                ' A filter match prunes the branch before its depth is tested, so deep folders
                ' under an excluded path are never checked.
                If (Me.SearchStartStringlist.Count <> 0 Or Me.SearchEndStringlist.Count <> 0) Then


                    If (Me.SearchStartStringlist.Count <> 0) Then
                        For Each stringPath As String In Me.SearchStartStringlist
                            Dim pathNameWithoutUNC As String = GetPathNameFromUNCPath(traverseFolder)
                            If (pathNameWithoutUNC.StartsWith(stringPath, StringComparison.InvariantCultureIgnoreCase)) Then
                                GoTo nextFolder
                            End If
                        Next
                    End If

                    If (Me.SearchEndStringlist.Count <> 0) Then
                        For Each stringPath As String In Me.SearchEndStringlist
                            Dim pathNameWithoutUNC As String = GetPathNameFromUNCPath(traverseFolder)
                            If (pathNameWithoutUNC.EndsWith(stringPath, StringComparison.InvariantCultureIgnoreCase)) Then
                                GoTo nextFolder
                            End If
                        Next
                    End If
                End If
                ' Once a content search is flagged, the remaining siblings are abandoned.
                If fileContentMatched Then
                    Exit For
                End If

                WriteErrorAndInformationLog(RootFolderPath, traverseFolder, "", False, False)

                If (_findFiles = True) Then
                    ' Once past the limit, every deeper call passes the depth test too, because
                    ' depth only grows.
                    Await ProcessFilessAfterLevelForPowerSearch(_totalFilesProcessed + 1, _CurrentLevel, _findFiles, traverseFolder, _office365Id, _root, isHaisedforPowerSearch, False)
                End If

nextFolder:
            Next


        Catch Exc As Exception
            ' Reported with the same log label, the same two log lines and the same row layout as
            ' the other walkers.
            Dim errorMessageStr As String = String.Empty
            errorMessageStr = Exc.Message
            WriteToLog(Err.Number, Exc.Message, "Built-in Reports", "ProcessFilesUptoLevelForPowerSearch")
            WriteToLog(Err.Number, "Folder Path: " & _currentFolderPath, "Built-in Reports", "ProcessFilesUptoLevelForPowerSearch")

            Dim errDescription As String = String.Empty
            Dim errDescriptionTextFile As String = String.Empty
            Dim errDescriptionWordDoc As String = String.Empty

            GetErrorDetailsForSaving(False, RootFolderPath, _currentFolderPath, errDescription, errDescriptionTextFile, errDescriptionWordDoc)

            ' The Access shortening keeps the trimmed path plus the appended message well under
            ' 240 characters in the common long-path case.
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                If (errorMessageStr = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters.") Then
                    errorMessageStr = "The specified path, file name, or both are too long."
                End If
                If (errDescription.Length >= 240) Then
                    errDescription = errDescription.Substring(0, 200)
                End If
                If (errDescriptionWordDoc.Length >= 240) Then
                    errDescriptionWordDoc = errDescriptionWordDoc.Substring(0, 200)
                End If
                If (_currentFolderPath.Length >= 240) Then
                    _currentFolderPath = _currentFolderPath.Substring(0, 170)
                End If
            End If


            ' Error rows are written even when IncludeErrorDetails is off, unlike the file-listing
            ' handler above.
            StoreFolderProperties(MainTable, _office365Id, errDescription & " " & "<" & errorMessageStr & ">" & " ", errDescriptionWordDoc & " " & "<" & errorMessageStr & ">" & " ", _currentFolderPath & " " & "<" & errorMessageStr & ">" & " ", "", "", "", True)
            UpdateUIListViewWithStatus(DetailsTable, _office365Id, errDescription & " " & "<" & errorMessageStr & ">" & " ", errDescriptionWordDoc & " " & "<" & errorMessageStr & ">" & " ", _currentFolderPath & " " & "<" & errorMessageStr & ">" & " ", "", "", "", "", "", "", "", "", "", "", "", True, "")
        End Try

    End Function
End Class
