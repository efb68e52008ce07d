' Walks a directory tree and passes file and folder paths, one at a time, to
' TraversalEffectiveFileAsync, always with the same GroupUserUniqueKey, UserName and StepNumber.
' There are three walks: a full walk with optional recursion, a walk limited to a maximum depth,
' and a walk that reports only items at SelectedLevel. All three share the IsCancelled flag, set
' from CancelRequestTextBox, and the SearchStartStringlist and SearchEndStringlist name filters
' for subdirectories. Each call is awaited before the next, so report rows follow walk order. When
' listing a folder fails, the walks log it and, if IncludeErrorDetails is set, add marked rows to
' MainTable and StatusSummaryTable.
Partial Public Class BuiltinReports

#Region "traversal"

#Region "Effective Files"

    ''' <summary>
    ''' Lists the files of sPath first, then its subdirectories, and gives each one to
    ''' TraversalEffectiveFileAsync. When recurse is True it descends depth-first into each
    ''' subdirectory right after reporting it. When recurse is False it covers only the immediate
    ''' children.
    ''' </summary>
    Private Async Function ProcessDirectoryForEffectiveFile(ByVal sPath As String, GroupUserUniqueKey As String, UserName As String, recurse As Boolean, StepNumber As Boolean) As Task
        ' Any non-blank text in CancelRequestTextBox counts as a cancel request; it sets the
        ' shared flag and skips this whole folder.
        If (Not String.IsNullOrEmpty(CancelRequestTextBox.Text.Trim())) Then
            IsCancelled = True
        Else
            Try
                ' GetFiles throws if the folder is missing or unreadable. The Catch below then
                ' ends the file pass, but the subdirectory pass in the second Try still runs.
                Dim Files() As String = System.IO.Directory.GetFiles(sPath)
                If Not Files Is Nothing Then
                    For Each FilePath As String In Files
                        ' Once cancelled, the loop keeps iterating but skips every remaining file,
                        ' because IsCancelled is never reset here.
                        If (Not String.IsNullOrEmpty(CancelRequestTextBox.Text.Trim())) Then
                            IsCancelled = True
                        End If
                        If String.IsNullOrEmpty(FilePath) OrElse IsCancelled Then
                            Continue For
                        End If
                        ' The status label shows the current path before the awaited check, so the
                        ' label names the item being worked on.
                        UpdateProgressStatus(StatusLabel, FilePath, "", False, False)
                        Await TraversalEffectiveFileAsync(GroupUserUniqueKey, FilePath, UserName, StepNumber)
                    Next
                End If
            Catch ex As Exception
                Dim ErrorMessage As String = String.Empty
                ErrorMessage = ex.Message
                ' Err.Number reflects the caught exception inside this Catch block, so the log
                ' gets that number with the message.
                WriteToLog(Err.Number, ex.Message, "Built-in Reports", " ProcessDirectoryForEffectiveFile")
                If IncludeErrorDetails = True Then
                    Dim SID As String = String.Empty
                    Dim NTAccount As String = String.Empty
                    Dim Type As String = String.Empty
                    GetErrorDetailsForSaving(False, StatusLabel, sPath, SID, NTAccount, Type)
                    ' The exception message is wrapped as " <message> " and appended to the SID,
                    ' the type and the path. For example, a failure "Access denied" on D:\Data
                    ' gives the path column "D:\Data <Access denied> ". TYPE_FILE marks a failure
                    ' in the file pass.
                    AddReportRow(MainTable, GroupUserUniqueKey, SID & " <" & ErrorMessage & "> ", Type & " <" & ErrorMessage & "> ", PathType.TYPE_FILE, sPath & " <" & ErrorMessage & "> ", "", True)
                    AddStatusSummaryRow(StatusSummaryTable, GroupUserUniqueKey, SID & " <" & ErrorMessage & "> ", Type & " <" & ErrorMessage & "> ", sPath & " <" & ErrorMessage & "> ", "", "", "", "", "", "", "", "", True, "")
                End If
            End Try
            ' Kept apart from the file pass, so a folder whose files cannot be listed still has
            ' its subdirectories walked, and the reverse.
            Try
                Dim subdirectoryEntries() As String = System.IO.Directory.GetDirectories(sPath)
                If Not subdirectoryEntries Is Nothing Then
                    For Each Subdirectory As String In subdirectoryEntries
                        ' This cancel check also guards against a missing textbox and compares the
                        ' raw text without trimming.
                        If (Not Me.CancelRequestTextBox Is Nothing) AndAlso (Not Me.CancelRequestTextBox.Text = "") Then
                            IsCancelled = True
                        End If
                        If Not Subdirectory = "" Then
                            ' A subdirectory is skipped, together with everything beneath it, when
                            ' the name from GetPathNameFromUNCPath starts with any entry of
                            ' SearchStartStringlist or ends with any entry of SearchEndStringlist,
                            ' ignoring case. For example, the entry "temp" in the start list skips
                            ' "TempFiles". Files are not filtered.
                            If SearchStartStringlist.Count <> 0 Or SearchEndStringlist.Count <> 0 Then
                                If SearchStartStringlist.Count <> 0 Then
                                    For Each _endstring As String In SearchStartStringlist
                                        Dim _itemName = GetPathNameFromUNCPath(Subdirectory)
                                        If _itemName.StartsWith(_endstring, StringComparison.InvariantCultureIgnoreCase) Then
                                            ' GoTo leaves both the inner filter loop and the rest
                                            ' of this iteration; Continue For would only advance
                                            ' the inner loop.
                                            GoTo NextSubdirectory
                                        End If
                                    Next
                                End If

                                If SearchEndStringlist.Count <> 0 Then
                                    For Each _endstring As String In SearchEndStringlist
                                        Dim _itemName = GetPathNameFromUNCPath(Subdirectory)
                                        If _itemName.EndsWith(_endstring, StringComparison.InvariantCultureIgnoreCase) Then
                                            GoTo NextSubdirectory
                                        End If
                                    Next
                                End If

                            End If
                            ' Filters run before this check, but once cancelled no further
                            ' subdirectory is reported or descended into.
                            If IsCancelled Then
                                Continue For
                            End If
                            UpdateProgressStatus(StatusLabel, Subdirectory, "", False, False)
                            ' Each folder is reported before its contents, so its row comes ahead
                            ' of the rows for its files and children.
                            Await TraversalEffectiveFileAsync(GroupUserUniqueKey, Subdirectory, UserName, StepNumber)
                            If (recurse) Then
                                Await ProcessDirectoryForEffectiveFile(Subdirectory, GroupUserUniqueKey, UserName, recurse, StepNumber)
                            End If
                        End If
NextSubdirectory:
                    Next
                End If
            Catch ex As Exception
                Dim ErrorMessage As String = String.Empty
                ErrorMessage = ex.Message
                WriteToLog(Err.Number, ex.Message, "Built-in Reports", " ProcessDirectoryForEffectiveFile")
                If IncludeErrorDetails = True Then
                    Dim SID As String = String.Empty
                    Dim NTAccount As String = String.Empty
                    Dim Type As String = String.Empty
                    GetErrorDetailsForSaving(False, StatusLabel, sPath, SID, NTAccount, Type)
                    ' TYPE_FOLDER marks a failure while listing or walking subdirectories. An
                    ' exception raised by a nested call also ends here and stops the remaining
                    ' siblings at this level.
                    AddReportRow(MainTable, GroupUserUniqueKey, SID & " <" & ErrorMessage & "> ", Type & " <" & ErrorMessage & "> ", PathType.TYPE_FOLDER, sPath & " <" & ErrorMessage & "> ", "", True)
                    AddStatusSummaryRow(StatusSummaryTable, GroupUserUniqueKey, SID & " <" & ErrorMessage & "> ", Type & " <" & ErrorMessage & "> ", sPath & " <" & ErrorMessage & "> ", "", "", "", "", "", "", "", "", True, "")
                End If
            End Try
        End If
    End Function

    ''' <summary>
    ''' Does the same work as the full walk but always recurses, and stops once depth exceeds
    ''' howFar. Each call passes depth + 1 to its children.
    ''' </summary>
    Private Async Function ProcessDirectoryForEffectiveFileUptoLevel(ByVal depth As Long, ByVal howFar As Long, sPath As String, GroupUserUniqueKey As String, UserName As String, StepNumber As Boolean) As Task
        If (Not String.IsNullOrEmpty(CancelRequestTextBox.Text.Trim())) Then
            IsCancelled = True
        ElseIf depth <= howFar Then
            Try
                Dim Files() As String = System.IO.Directory.GetFiles(sPath)
                If Not Files Is Nothing Then
                    For Each FilePath As String In Files
                        If (Not String.IsNullOrEmpty(CancelRequestTextBox.Text.Trim())) Then
                            IsCancelled = True
                        End If
                        If String.IsNullOrEmpty(FilePath) OrElse IsCancelled Then
                            Continue For
                        End If
                        UpdateProgressStatus(StatusLabel, FilePath, "", False, False)
                        ' Sequential awaits keep report order matching the walk.
                        Await TraversalEffectiveFileAsync(GroupUserUniqueKey, FilePath, UserName, StepNumber)
                    Next
                End If
            Catch ex As Exception
                Dim ErrorMessage As String = String.Empty
                ErrorMessage = ex.Message
                WriteToLog(Err.Number, ex.Message, "Built-in Reports", " ProcessDirectoryForEffectiveFileUptoLevel")
                If IncludeErrorDetails = True Then
                    Dim SID As String = String.Empty
                    Dim NTAccount As String = String.Empty
                    Dim Type As String = String.Empty
                    GetErrorDetailsForSaving(False, StatusLabel, sPath, SID, NTAccount, Type)
                    AddReportRow(MainTable, GroupUserUniqueKey, SID & " <" & ErrorMessage & "> ", Type & " <" & ErrorMessage & "> ", PathType.TYPE_FILE, sPath & " <" & ErrorMessage & "> ", "", True)
                    AddStatusSummaryRow(StatusSummaryTable, GroupUserUniqueKey, SID & " <" & ErrorMessage & "> ", Type & " <" & ErrorMessage & "> ", sPath & " <" & ErrorMessage & "> ", "", "", "", "", "", "", "", "", True, "")
                End If
            End Try
            Try
                Dim subdirectoryEntries() As String = System.IO.Directory.GetDirectories(sPath)
                If Not subdirectoryEntries Is Nothing Then
                    For Each Subdirectory As String In subdirectoryEntries
                        If (Not Me.CancelRequestTextBox Is Nothing) AndAlso (Not Me.CancelRequestTextBox.Text = "") Then
                            IsCancelled = True
                        End If
                        If Not Subdirectory = "" Then
                            ' Same name filters as the full walk; an excluded folder is neither
                            ' reported nor descended into.
                            If SearchStartStringlist.Count <> 0 Or SearchEndStringlist.Count <> 0 Then
                                If SearchStartStringlist.Count <> 0 Then
                                    For Each _endstring As String In SearchStartStringlist
                                        Dim _itemName = GetPathNameFromUNCPath(Subdirectory)
                                        If _itemName.StartsWith(_endstring, StringComparison.InvariantCultureIgnoreCase) Then
                                            GoTo NextSubdirectory
                                        End If
                                    Next
                                End If

                                If SearchEndStringlist.Count <> 0 Then
                                    For Each _endstring As String In SearchEndStringlist
                                        Dim _itemName = GetPathNameFromUNCPath(Subdirectory)
                                        If _itemName.EndsWith(_endstring, StringComparison.InvariantCultureIgnoreCase) Then
                                            GoTo NextSubdirectory
                                        End If
                                    Next
                                End If

                            End If
                            If IsCancelled Then
                                Continue For
                            End If
                            UpdateProgressStatus(StatusLabel, Subdirectory, "", False, False)
                            Await TraversalEffectiveFileAsync(GroupUserUniqueKey, Subdirectory, UserName, StepNumber)
                            ' The recursive call is made even at the depth limit, and the depth
                            ' check at the top of the nested call ends it.
                            Await ProcessDirectoryForEffectiveFileUptoLevel(depth + 1, howFar, Subdirectory, GroupUserUniqueKey, UserName, StepNumber)
                        End If
NextSubdirectory:
                    Next
                End If
            Catch ex As Exception
                Dim ErrorMessage As String = String.Empty
                ErrorMessage = ex.Message
                WriteToLog(Err.Number, ex.Message, "Built-in Reports", " ProcessDirectoryForEffectiveFileUptoLevel")
                If IncludeErrorDetails = True Then
                    Dim SID As String = String.Empty
                    Dim NTAccount As String = String.Empty
                    Dim Type As String = String.Empty
                    GetErrorDetailsForSaving(False, StatusLabel, sPath, SID, NTAccount, Type)
                    AddReportRow(MainTable, GroupUserUniqueKey, SID & " <" & ErrorMessage & "> ", Type & " <" & ErrorMessage & "> ", PathType.TYPE_FOLDER, sPath & " <" & ErrorMessage & "> ", "", True)
                    AddStatusSummaryRow(StatusSummaryTable, GroupUserUniqueKey, SID & " <" & ErrorMessage & "> ", Type & " <" & ErrorMessage & "> ", sPath & " <" & ErrorMessage & "> ", "", "", "", "", "", "", "", "", True, "")
                End If
            End Try
        End If
    End Function

    ''' <summary>
    ''' Reports only the folders that sit exactly at SelectedLevel, each followed by its files. It
    ''' still descends into every subdirectory that passes the filters, whatever its depth, so the
    ''' whole tree below the start is listed.
    ''' </summary>
    Private Async Function ProcessDirectoryForEffectiveFileOnlyLevel(ByVal depth As Long, ByVal howFar As Long, sPath As String, GroupUserUniqueKey As String, UserName As String, StepNumber As Boolean) As Task
        If (Not String.IsNullOrEmpty(CancelRequestTextBox.Text.Trim())) Then
            IsCancelled = True
        Else
            Try
                ' With a start depth of 0 and SelectedLevel 2, the root and its children produce
                ' no calls. Each grandchild folder is reported, then its files. Deeper folders are
                ' listed but produce nothing.
                If SelectedLevel = depth Then
                    If Not IsCancelled Then
                        UpdateProgressStatus(StatusLabel, sPath, "", False, False)
                        ' Unlike the other two walks, the folder passed in is reported itself
                        ' here, not by its parent's loop.
                        Await TraversalEffectiveFileAsync(GroupUserUniqueKey, sPath, UserName, StepNumber)
                    End If
                    ' Files are read only at the selected level, so an unreadable folder at
                    ' another depth fails only in the subdirectory pass below.
                    Dim Files() As String = System.IO.Directory.GetFiles(sPath)
                    If Not Files Is Nothing Then
                        For Each FilePath As String In Files
                            If (Not String.IsNullOrEmpty(CancelRequestTextBox.Text.Trim())) Then
                                IsCancelled = True
                            End If
                            If SelectedLevel = depth Then
                                If String.IsNullOrEmpty(FilePath) OrElse IsCancelled Then
                                    Continue For
                                End If
                                UpdateProgressStatus(StatusLabel, FilePath, "", False, False)
                                Await TraversalEffectiveFileAsync(GroupUserUniqueKey, FilePath, UserName, StepNumber)
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
                Dim ErrorMessage As String = String.Empty
                ErrorMessage = ex.Message
                WriteToLog(Err.Number, ex.Message, "Built-in Reports", " ProcessDirectoryForEffectiveFileUptoLevel")
                If IncludeErrorDetails = True Then
                    Dim SID As String = String.Empty
                    Dim NTAccount As String = String.Empty
                    Dim Type As String = String.Empty
                    GetErrorDetailsForSaving(False, StatusLabel, sPath, SID, NTAccount, Type)
                    AddReportRow(MainTable, GroupUserUniqueKey, SID & " <" & ErrorMessage & "> ", Type & " <" & ErrorMessage & "> ", PathType.TYPE_FILE, sPath & " <" & ErrorMessage & "> ", "", True)
                    AddStatusSummaryRow(StatusSummaryTable, GroupUserUniqueKey, SID & " <" & ErrorMessage & "> ", Type & " <" & ErrorMessage & "> ", sPath & " <" & ErrorMessage & "> ", "", "", "", "", "", "", "", "", True, "")
                End If
            End Try
            Try
                Dim subdirectoryEntries() As String = System.IO.Directory.GetDirectories(sPath)
                If Not subdirectoryEntries Is Nothing Then
                    For Each Subdirectory As String In subdirectoryEntries
                        If (Not Me.CancelRequestTextBox Is Nothing) AndAlso (Not Me.CancelRequestTextBox.Text = "") Then
                            IsCancelled = True
                        End If
                        If Not Subdirectory = "" Then
                            ' Filters apply at every depth, so excluding a folder above
                            ' SelectedLevel also hides all selected-level folders beneath it.
                            If SearchStartStringlist.Count <> 0 Or SearchEndStringlist.Count <> 0 Then
                                If SearchStartStringlist.Count <> 0 Then
                                    For Each _endstring As String In SearchStartStringlist
                                        Dim _itemName = GetPathNameFromUNCPath(Subdirectory)
                                        If _itemName.StartsWith(_endstring, StringComparison.InvariantCultureIgnoreCase) Then
                                            GoTo NextSubdirectory
                                        End If
                                    Next
                                End If

                                If SearchEndStringlist.Count <> 0 Then
                                    For Each _endstring As String In SearchEndStringlist
                                        Dim _itemName = GetPathNameFromUNCPath(Subdirectory)
                                        If _itemName.EndsWith(_endstring, StringComparison.InvariantCultureIgnoreCase) Then
                                            GoTo NextSubdirectory
                                        End If
                                    Next
                                End If

                            End If
                            ' This pass has no IsCancelled check; cancellation is caught by the
                            ' textbox check at the top of the nested call.
                            Await ProcessDirectoryForEffectiveFileOnlyLevel(depth + 1, howFar, Subdirectory, GroupUserUniqueKey, UserName, StepNumber)
                        End If
NextSubdirectory:
                    Next
                End If
            Catch ex As Exception
                Dim ErrorMessage As String = String.Empty
                ErrorMessage = ex.Message
                WriteToLog(Err.Number, ex.Message, "Built-in Reports", " ProcessDirectoryForEffectiveFileUptoLevel")
                If IncludeErrorDetails = True Then
                    Dim SID As String = String.Empty
                    Dim NTAccount As String = String.Empty
                    Dim Type As String = String.Empty
                    GetErrorDetailsForSaving(False, StatusLabel, sPath, SID, NTAccount, Type)
                    ' A listing failure at any depth is recorded with TYPE_FOLDER, even where that
                    ' depth produces no normal rows.
                    AddReportRow(MainTable, GroupUserUniqueKey, SID & " <" & ErrorMessage & "> ", Type & " <" & ErrorMessage & "> ", PathType.TYPE_FOLDER, sPath & " <" & ErrorMessage & "> ", "", True)
                    AddStatusSummaryRow(StatusSummaryTable, GroupUserUniqueKey, SID & " <" & ErrorMessage & "> ", Type & " <" & ErrorMessage & "> ", sPath & " <" & ErrorMessage & "> ", "", "", "", "", "", "", "", "", True, "")
                End If
            End Try
        End If
    End Function

#End Region

#End Region

End Class
