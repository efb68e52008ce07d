' Walks a folder tree depth-first for the built-in reports in three depth modes: every folder down
' to a depth limit, only folders at exactly that depth, or only folders deeper than it. Each
' method calls itself with level raised by one while CurrentLevel, the limit, is passed on
' unchanged. Each child subtree is awaited to completion before the next one starts. Chosen
' folders go to ShowDetailedProgressTrack and then Traversal. All three methods share the stop
' flag mblnStopRequested, the cancel text box, the start and end exclusion lists, and the same
' error handling, which logs failures and can store an error row in the main and permission
' tables.
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon


Partial Public Class BuiltinReports

    ''' <summary>
    ''' Reports every folder from the starting depth down to CurrentLevel. level is the depth of
    ''' _folderpath. It grows by one per recursive call, so the walk ends when it passes
    ''' CurrentLevel. SrNo and ObjNetworkCred are handed unchanged to Traversal at each depth.
    ''' </summary>
    Private Async Function TraverseDirectoryUptoLevel(ByVal level As Long, ByVal _folderpath As String, ByVal SrNo As String, ByVal ObjNetworkCred As Boolean, ByVal CurrentLevel As Long) As Task

        Dim Str As String = String.Empty

        Dim StrArray() As String

        Try

            ' Depth cap. Called with level 1 and CurrentLevel 3, folders at levels 1, 2 and 3 are
            ' processed. Their children are entered with level 4, and 3 < 4 makes each of those
            ' calls return here at once.
            If CurrentLevel < level Then

                Exit Function

            End If


            ' Progress is shown for every folder reached, including the root. The root itself is
            ' not handed to Traversal here, because of the case-insensitive comparison with
            ' mstrRootFolder.
            Call Me.ShowDetailedProgressTrack(Me.mstrRootFolder, _folderpath, String.Empty, False, False)

            If Not String.Equals(Me.mstrRootFolder, _folderpath, StringComparison.InvariantCultureIgnoreCase) Then
                Await Me.Traversal(SrNo, _folderpath, ObjNetworkCred, Me.AssignedDomainName)
            End If


            Str = ""


            ' Only the immediate subfolders are listed. If listing fails, for example on a missing
            ' or denied path, control jumps to the Catch block and no child of this folder is
            ' visited.
            StrArray = Directory.GetDirectories(_folderpath)

            ' Any non-blank text in the stop box counts as a stop request. Setting mblnStopRequested
            ' makes every caller still in its loop return before starting its next child, so the
            ' whole walk unwinds.
            If Me.CancelTextBox IsNot Nothing AndAlso Not String.IsNullOrEmpty(Me.CancelTextBox.Text.Trim()) Then
                mblnStopRequested = True
                Exit Function
            End If

            If StrArray Is Nothing Then

                Exit Function
            End If


            For Each Str In StrArray

                If Not String.IsNullOrEmpty(Str) Then

                    ' Exclusion filter, applied only when at least one list has entries. A child
                    ' is skipped if its path name begins with any entry of SearchStartStringlist
                    ' or ends with any entry of SearchEndStringlist, ignoring case. Both empty
                    ' lists mean every child is walked.
                    If Not (Me.SearchStartStringlist.Count = 0) Or Not (Me.SearchEndStringlist.Count = 0) Then
                        If Not (Me.SearchStartStringlist.Count = 0) Then
                            For Each _Item As String In Me.SearchStartStringlist
                                ' The comparison uses the name returned by GetPathNameFromUNCPath
                                ' for the child, not the raw path from GetDirectories.
                                Dim tmp As String = Me.GetPathNameFromUNCPath(Str)
                                If tmp.StartsWith(_Item, StringComparison.InvariantCultureIgnoreCase) Then
                                    ' Jumping to ContinueLabel skips both the recursion into this
                                    ' child and the Err check below, so an excluded folder's whole
                                    ' subtree is left out.
                                    GoTo ContinueLabel
                                End If
                            Next
                        End If
                        If Not (Me.SearchEndStringlist.Count = 0) Then
                            For Each _Item As String In Me.SearchEndStringlist
                                Dim tmp As String = Me.GetPathNameFromUNCPath(Str)
                                If tmp.EndsWith(_Item, StringComparison.InvariantCultureIgnoreCase) Then
                                    GoTo ContinueLabel
                                End If
                            Next
                        End If
                    End If

                    ' The flag is read before each child. Once any call at any depth sets it, this
                    ' loop returns at its next child and so does every caller above it.
                    If mblnStopRequested Then

                        Exit Function

                    Else

                        ' Awaiting here keeps the walk sequential, because the whole subtree of
                        ' one child finishes before the next sibling is listed.
                        Await TraverseDirectoryUptoLevel(level + 1, Str, SrNo, ObjNetworkCred, CurrentLevel)

                    End If

                End If

                ' This reads the Visual Basic Err object rather than a caught exception. When its
                ' number is non-zero after a child is handled, the error is logged against the
                ' child path Str, not against this folder.
                If Err.Number <> 0 Then

                    Dim ErrorString As String

                    ErrorString = String.Empty

                    ErrorString = Err.Description
                    Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TraverseDirectoryUptoLevel")
                    Call WriteToLog(Err.Number, "Folder Path: " & Str, "Built-in Reports", "TraverseDirectoryUptoLevel")

                    ' ''Writing in to Logger
                    If Me.IncludeErrorDetails = True Then

                        ' The three detail strings start empty and are handed to
                        ' GetErrorDetailsForSaving, together with the root and the failing path.
                        ' Whatever they hold afterwards is what gets stored. ExcelErrdetail is not
                        ' stored by this block.
                        Dim ErroDetails, ExcelErrdetail, HtmlErrDetail As String
                        ErroDetails = String.Empty
                        ExcelErrdetail = String.Empty
                        HtmlErrDetail = String.Empty
                        GetErrorDetailsForSaving(False, mstrRootFolder, Str, ErroDetails, ExcelErrdetail, HtmlErrDetail)

                        ' The shortening below runs only when both comparisons on BackEndDatabase
                        ' hold. In every other case the full message, details and path are stored
                        ' as they are.
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess AndAlso ADConnectionManager.BackEndDatabase = Nothing Then
                            ' The standard path-too-long message is replaced by its first
                            ' sentence, which keeps the stored text shorter.
                            If ErrorString = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then

                                ErrorString = "The specified path, file name, or both are too long."
                            End If

                            ' The detail text is cut only once it reaches 240 characters, and then
                            ' to its first 200. A 239-character detail is kept whole, while a
                            ' 240-character one becomes 200.
                            If ErroDetails.Length >= 240 Then
                                ErroDetails = ErroDetails.Substring(0, 200)
                            End If

                            If HtmlErrDetail.Length >= 240 Then
                                HtmlErrDetail = HtmlErrDetail.Substring(0, 200)
                            End If

                            ' A path of 250 characters is cut to its first 170. Str is the loop
                            ' variable, so this changes only the text that is stored, not which
                            ' folders the loop visits.
                            If Str.Length >= 240 Then
                                Str = Str.Substring(0, 170)
                            End If

                        End If

                        ' The same error text goes to the main table and, below, to the permission
                        ' table, so the failed folder appears in both. Each text field gets "
                        ' <message> " appended. For example, a path of C:\Data with the message
                        ' "Access denied." is stored as "C:\Data <Access denied.> ".
                        Call StoreFolderProperties(Me.MainTable, SrNo, ErroDetails & " <" & ErrorString & "> ", HtmlErrDetail & " <" & ErrorString & "> ", Str & " <" & ErrorString & "> ", "", "", "", True)

                        Call StoreBasicFileSecurity(Me.mstrPermissionTable, SrNo, ErroDetails & " <" & ErrorString & "> ", HtmlErrDetail & " <" & ErrorString & "> ", Str & " <" & ErrorString & "> ", "", "", "", "", "", "", "", "", "", "", "", True, "")

                    End If

                End If

' Excluded children land here, so the loop moves straight on to the next subfolder.
ContinueLabel:

            Next


        Catch ex As Exception

            ' The Catch covers failures in this folder's own work, such as listing, progress
            ' display or Traversal. It ends this call, so any remaining children of this folder
            ' are not walked. The caller carries on with its next sibling, because the exception
            ' is handled here and not passed up.
            Dim ErrorString As String

            ErrorString = String.Empty

            ErrorString = Err.Description
            ' Here the log records the folder being walked, _folderpath, instead of a child path.
            Call WriteToLog(Err.Number, ex.Message, "Built-in Reports", "TraverseDirectoryUptoLevel")
            Call WriteToLog(Err.Number, "Folder Path: " & _folderpath, "Built-in Reports", "TraverseDirectoryUptoLevel")

            ' ''Writing in to Logger
            If Me.IncludeErrorDetails = True Then

                Dim ErroDetails, ExcelErrdetail, HtmlErrDetail As String
                ErroDetails = String.Empty
                ExcelErrdetail = String.Empty
                HtmlErrDetail = String.Empty
                GetErrorDetailsForSaving(False, mstrRootFolder, _folderpath, ErroDetails, ExcelErrdetail, HtmlErrDetail)

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess AndAlso ADConnectionManager.BackEndDatabase = Nothing Then
                    If ErrorString = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then

                        ErrorString = "The specified path, file name, or both are too long."
                    End If

                    If ErroDetails.Length >= 240 Then
                        ErroDetails = ErroDetails.Substring(0, 200)
                    End If

                    If HtmlErrDetail.Length >= 240 Then
                        HtmlErrDetail = HtmlErrDetail.Substring(0, 200)
                    End If

                    ' Same cut as in the loop, applied to this folder's own path before it is
                    ' stored with the message.
                    If _folderpath.Length >= 240 Then
                        _folderpath = _folderpath.Substring(0, 170)
                    End If

                End If

                Call StoreFolderProperties(Me.MainTable, SrNo, ErroDetails & " <" & ErrorString & "> ", HtmlErrDetail & " <" & ErrorString & "> ", _folderpath & " <" & ErrorString & "> ", "", "", "", True)
                Call StoreBasicFileSecurity(Me.mstrPermissionTable, SrNo, ErroDetails & " <" & ErrorString & "> ", HtmlErrDetail & " <" & ErrorString & "> ", _folderpath & " <" & ErrorString & "> ", "", "", "", "", "", "", "", "", "", "", "", True, "")

            End If

        End Try

    End Function

    ''' <summary>
    ''' Reports only the folders whose depth equals CurrentLevel. Shallower folders are still listed
    ''' and descended into so that the walk can reach the target depth, but they are not passed to
    ''' Traversal.
    ''' </summary>
    Private Async Function TraverseDirectoryExactLevelBR(ByVal level As Long, ByVal _folderpath As String, ByVal SrNo As String, ByVal ObjNetworkCred As Boolean, ByVal CurrentLevel As Long) As Task

        Dim Str As String = String.Empty

        Dim StrArray() As String

        Try

            If CurrentLevel < level Then

                Exit Function

            End If

            ' Worked example: starting at level 1 with CurrentLevel 3, the folders at levels 1 and
            ' 2 are only descended through. Progress display and Traversal happen only at level 3.
            If level = CurrentLevel Then

                Call Me.ShowDetailedProgressTrack(Me.mstrRootFolder, _folderpath, String.Empty, False, False)

                If Not String.Equals(Me.mstrRootFolder, _folderpath, StringComparison.InvariantCultureIgnoreCase) Then
                    Await Me.Traversal(SrNo, _folderpath, ObjNetworkCred, Me.AssignedDomainName)
                End If

            End If


            Str = ""

            ' Folders at the target depth are still listed, and each child is entered with level
            ' CurrentLevel + 1. That call returns at the first check, so no deeper folder is
            ' processed.
            StrArray = Directory.GetDirectories(_folderpath)

            If Me.CancelTextBox IsNot Nothing AndAlso Not String.IsNullOrEmpty(Me.CancelTextBox.Text.Trim()) Then
                mblnStopRequested = True
                Exit Function
            End If

            If StrArray Is Nothing Then

                Exit Function
            End If


            For Each Str In StrArray

                If Not String.IsNullOrEmpty(Str) Then

                    ''FilterLogic
                    If Not (Me.SearchStartStringlist.Count = 0) Or Not (Me.SearchEndStringlist.Count = 0) Then
                        If Not (Me.SearchStartStringlist.Count = 0) Then
                            For Each _Item As String In Me.SearchStartStringlist
                                Dim tmp As String = Me.GetPathNameFromUNCPath(Str)
                                If tmp.StartsWith(_Item, StringComparison.InvariantCultureIgnoreCase) Then
                                    GoTo ContinueLabel
                                End If
                            Next
                        End If
                        If Not (Me.SearchEndStringlist.Count = 0) Then
                            For Each _Item As String In Me.SearchEndStringlist
                                Dim tmp As String = Me.GetPathNameFromUNCPath(Str)
                                If tmp.EndsWith(_Item, StringComparison.InvariantCultureIgnoreCase) Then
                                    GoTo ContinueLabel
                                End If
                            Next
                        End If
                    End If

                    ' The stop flag is checked before each child, so a stop at any depth unwinds
                    ' this walk as well.
                    If mblnStopRequested Then

                        Exit Function

                    Else

                        ' The recursion passes CurrentLevel through unchanged, so every call
                        ' compares its own depth against the same target.
                        Await TraverseDirectoryExactLevelBR(level + 1, Str, SrNo, ObjNetworkCred, CurrentLevel)

                    End If

                End If

                ' Logged and stored against the child path, as in the up-to-level walk. The log
                ' entries use the same method label as that walk.
                If Err.Number <> 0 Then

                    Dim ErrorString As String

                    ErrorString = String.Empty

                    ErrorString = Err.Description
                    Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TraverseDirectoryUptoLevel")
                    Call WriteToLog(Err.Number, "Folder Path: " & Str, "Built-in Reports", "TraverseDirectoryUptoLevel")

                    ' ''Writing in to Logger
                    If Me.IncludeErrorDetails = True Then

                        Dim ErroDetails, ExcelErrdetail, HtmlErrDetail As String
                        ErroDetails = String.Empty
                        ExcelErrdetail = String.Empty
                        HtmlErrDetail = String.Empty
                        GetErrorDetailsForSaving(False, mstrRootFolder, Str, ErroDetails, ExcelErrdetail, HtmlErrDetail)

                        ' The trimming conditions and lengths match the up-to-level walk: 240
                        ' characters or more cut to 200 for the details and to 170 for the path.
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess AndAlso ADConnectionManager.BackEndDatabase = Nothing Then
                            If ErrorString = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then

                                ErrorString = "The specified path, file name, or both are too long."
                            End If

                            If ErroDetails.Length >= 240 Then
                                ErroDetails = ErroDetails.Substring(0, 200)
                            End If

                            If HtmlErrDetail.Length >= 240 Then
                                HtmlErrDetail = HtmlErrDetail.Substring(0, 200)
                            End If

                            If Str.Length >= 240 Then
                                Str = Str.Substring(0, 170)
                            End If

                        End If

                        ' The error text with " <message> " appended is written to both the main
                        ' and the permission table.
                        Call StoreFolderProperties(Me.MainTable, SrNo, ErroDetails & " <" & ErrorString & "> ", HtmlErrDetail & " <" & ErrorString & "> ", Str & " <" & ErrorString & "> ", "", "", "", True)
                        Call StoreBasicFileSecurity(Me.mstrPermissionTable, SrNo, ErroDetails & " <" & ErrorString & "> ", HtmlErrDetail & " <" & ErrorString & "> ", Str & " <" & ErrorString & "> ", "", "", "", "", "", "", "", "", "", "", "", True, "")

                    End If

                End If

ContinueLabel:

            Next

        Catch ex As Exception

            ' A failure in this folder's listing or processing ends this call and skips its
            ' children. The caller's loop continues with the next sibling.
            Dim ErrorString As String

            ErrorString = String.Empty

            ErrorString = Err.Description
            Call WriteToLog(Err.Number, ex.Message, "Built-in Reports", "TraverseDirectoryUptoLevel")
            Call WriteToLog(Err.Number, "Folder Path: " & _folderpath, "Built-in Reports", "TraverseDirectoryUptoLevel")

            ' ''Writing in to Logger
            If Me.IncludeErrorDetails = True Then

                Dim ErroDetails, ExcelErrdetail, HtmlErrDetail As String
                ErroDetails = String.Empty
                ExcelErrdetail = String.Empty
                HtmlErrDetail = String.Empty
                ' The detail strings are built for this folder's own path, since the child loop
                ' was not reached or was cut short.
                GetErrorDetailsForSaving(False, mstrRootFolder, _folderpath, ErroDetails, ExcelErrdetail, HtmlErrDetail)

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess AndAlso ADConnectionManager.BackEndDatabase = Nothing Then
                    If ErrorString = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then

                        ErrorString = "The specified path, file name, or both are too long."
                    End If

                    If ErroDetails.Length >= 240 Then
                        ErroDetails = ErroDetails.Substring(0, 200)
                    End If

                    If HtmlErrDetail.Length >= 240 Then
                        HtmlErrDetail = HtmlErrDetail.Substring(0, 200)
                    End If

                    If _folderpath.Length >= 240 Then
                        _folderpath = _folderpath.Substring(0, 170)
                    End If

                End If

                Call StoreFolderProperties(Me.MainTable, SrNo, ErroDetails & " <" & ErrorString & "> ", HtmlErrDetail & " <" & ErrorString & "> ", _folderpath & " <" & ErrorString & "> ", "", "", "", True)
                Call StoreBasicFileSecurity(Me.mstrPermissionTable, SrNo, ErroDetails & " <" & ErrorString & "> ", HtmlErrDetail & " <" & ErrorString & "> ", _folderpath & " <" & ErrorString & "> ", "", "", "", "", "", "", "", "", "", "", "", True, "")

            End If

        End Try


    End Function

    ''' <summary>
    ''' Reports only the folders deeper than CurrentLevel. The walk has no depth cap, so every
    ''' subfolder below that depth is reached unless it is excluded or a stop is requested.
    ''' </summary>
    Private Async Function TraverseDirectoryAfterLevelBR(ByVal level As Long, ByVal _folderpath As String, ByVal SrNo As String, ByVal ObjNetworkCred As Boolean, ByVal CurrentLevel As Long) As Task

        Dim Str As String = String.Empty

        Dim StrArray() As String

        Try

            ' Worked example: with CurrentLevel 2 and a start at level 1, the folders at levels 1
            ' and 2 are only walked through. Every folder at level 3 or deeper is shown and passed
            ' to Traversal, except the root path.
            If CurrentLevel < level Then

                Call Me.ShowDetailedProgressTrack(Me.mstrRootFolder, _folderpath, String.Empty, False, False)

                If Not String.Equals(Me.mstrRootFolder, _folderpath, StringComparison.InvariantCultureIgnoreCase) Then
                    Await Me.Traversal(SrNo, _folderpath, ObjNetworkCred, Me.AssignedDomainName)
                End If

            End If


            Str = ""


            ' Listing happens at every depth, because shallower folders must be crossed to reach
            ' the ones that are reported.
            StrArray = Directory.GetDirectories(_folderpath)

            ' The cancel text box is read after each listing, so a deep walk still notices a stop
            ' request at every folder.
            If Me.CancelTextBox IsNot Nothing AndAlso Not String.IsNullOrEmpty(Me.CancelTextBox.Text.Trim()) Then
                mblnStopRequested = True
                Exit Function
            End If

            If StrArray Is Nothing Then

                Exit Function
            End If


            For Each Str In StrArray

                If Not String.IsNullOrEmpty(Str) Then

                    ' An exclusion here skips the matched folder and all of its descendants,
                    ' including those past the depth threshold.
                    If Not (Me.SearchStartStringlist.Count = 0) Or Not (Me.SearchEndStringlist.Count = 0) Then
                        If Not (Me.SearchStartStringlist.Count = 0) Then
                            For Each _Item As String In Me.SearchStartStringlist
                                Dim tmp As String = Me.GetPathNameFromUNCPath(Str)
                                If tmp.StartsWith(_Item, StringComparison.InvariantCultureIgnoreCase) Then
                                    GoTo ContinueLabel
                                End If
                            Next
                        End If
                        If Not (Me.SearchEndStringlist.Count = 0) Then
                            For Each _Item As String In Me.SearchEndStringlist
                                Dim tmp As String = Me.GetPathNameFromUNCPath(Str)
                                If tmp.EndsWith(_Item, StringComparison.InvariantCultureIgnoreCase) Then
                                    GoTo ContinueLabel
                                End If
                            Next
                        End If
                    End If

                    If mblnStopRequested Then

                        Exit Function

                    Else

                        ' Each child is walked in full before the next one, so on a large tree the
                        ' stop flag is the only way to end early.
                        Await TraverseDirectoryAfterLevelBR(level + 1, Str, SrNo, ObjNetworkCred, CurrentLevel)

                    End If

                End If

                ' Logged and stored against the child path Str. Any shortening applies to the
                ' stored copy only.
                If Err.Number <> 0 Then

                    Dim ErrorString As String

                    ErrorString = String.Empty

                    ErrorString = Err.Description
                    Call WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TraverseDirectoryUptoLevel")
                    Call WriteToLog(Err.Number, "Folder Path: " & Str, "Built-in Reports", "TraverseDirectoryUptoLevel")

                    ' ''Writing in to Logger
                    If Me.IncludeErrorDetails = True Then

                        Dim ErroDetails, ExcelErrdetail, HtmlErrDetail As String
                        ErroDetails = String.Empty
                        ExcelErrdetail = String.Empty
                        HtmlErrDetail = String.Empty
                        GetErrorDetailsForSaving(False, mstrRootFolder, Str, ErroDetails, ExcelErrdetail, HtmlErrDetail)

                        ' Shortening follows the same rule as the other two walks and runs only
                        ' when both BackEndDatabase comparisons hold.
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess AndAlso ADConnectionManager.BackEndDatabase = Nothing Then
                            If ErrorString = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then

                                ErrorString = "The specified path, file name, or both are too long."
                            End If

                            If ErroDetails.Length >= 240 Then
                                ErroDetails = ErroDetails.Substring(0, 200)
                            End If

                            If HtmlErrDetail.Length >= 240 Then
                                HtmlErrDetail = HtmlErrDetail.Substring(0, 200)
                            End If

                            If Str.Length >= 240 Then
                                Str = Str.Substring(0, 170)
                            End If

                        End If

                        ' Both tables receive the same text with " <message> " appended, with the
                        ' remaining fields left empty and the final flag set to True.
                        Call StoreFolderProperties(Me.MainTable, SrNo, ErroDetails & " <" & ErrorString & "> ", HtmlErrDetail & " <" & ErrorString & "> ", Str & " <" & ErrorString & "> ", "", "", "", True)
                        Call StoreBasicFileSecurity(Me.mstrPermissionTable, SrNo, ErroDetails & " <" & ErrorString & "> ", HtmlErrDetail & " <" & ErrorString & "> ", Str & " <" & ErrorString & "> ", "", "", "", "", "", "", "", "", "", "", "", True, "")

                    End If

                End If

ContinueLabel:
            Next

        Catch ex As Exception

            ' Errors in this folder's own listing or processing end this call. Sibling folders are
            ' still walked by the caller.
            Dim ErrorString As String

            ErrorString = String.Empty

            ErrorString = Err.Description
            Call WriteToLog(Err.Number, ex.Message, "Built-in Reports", "TraverseDirectoryUptoLevel")
            Call WriteToLog(Err.Number, "Folder Path: " & _folderpath, "Built-in Reports", "TraverseDirectoryUptoLevel")

            ' ''Writing in to Logger
            If Me.IncludeErrorDetails = True Then

                Dim ErroDetails, ExcelErrdetail, HtmlErrDetail As String
                ErroDetails = String.Empty
                ExcelErrdetail = String.Empty
                HtmlErrDetail = String.Empty
                ' Details are gathered for _folderpath, the folder whose processing failed.
                GetErrorDetailsForSaving(False, mstrRootFolder, _folderpath, ErroDetails, ExcelErrdetail, HtmlErrDetail)

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess AndAlso ADConnectionManager.BackEndDatabase = Nothing Then
                    If ErrorString = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then

                        ErrorString = "The specified path, file name, or both are too long."
                    End If

                    If ErroDetails.Length >= 240 Then
                        ErroDetails = ErroDetails.Substring(0, 200)
                    End If

                    If HtmlErrDetail.Length >= 240 Then
                        HtmlErrDetail = HtmlErrDetail.Substring(0, 200)
                    End If

                    If _folderpath.Length >= 240 Then
                        _folderpath = _folderpath.Substring(0, 170)
                    End If

                End If

                ' The failed folder is recorded in the main table and then the permission table,
                ' each field carrying the bracketed message.
                Call StoreFolderProperties(Me.MainTable, SrNo, ErroDetails & " <" & ErrorString & "> ", HtmlErrDetail & " <" & ErrorString & "> ", _folderpath & " <" & ErrorString & "> ", "", "", "", True)
                Call StoreBasicFileSecurity(Me.mstrPermissionTable, SrNo, ErroDetails & " <" & ErrorString & "> ", HtmlErrDetail & " <" & ErrorString & "> ", _folderpath & " <" & ErrorString & "> ", "", "", "", "", "", "", "", "", "", "", "", True, "")

            End If

        End Try


    End Function


End Class
