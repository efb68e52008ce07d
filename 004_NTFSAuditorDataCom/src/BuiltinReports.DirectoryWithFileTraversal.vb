' Walks a folder tree depth-first for a built-in report, handing each file and subfolder path to
' Traversal after updating the progress display through ShowDetailedProgressTrack. Three variants
' share one shape: an unlimited walk, a walk capped at a depth, and a walk that reports only the
' folders found at depth Subfolderlevel, together with their files. Each call lists the folder's
' files first, then its subfolders. It skips any subfolder whose name matches the start or end
' filter lists and recurses into each remaining one. The shared mblnStopRequested flag is set at
' several checkpoints when CancelTextBox holds text, and it halts further reporting across the
' recursion. Listing and reporting failures are logged and, when IncludeErrorDetails is on, also
' written as error rows into MainTable and mstrPermissionTable.
Imports System.ComponentModel
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Windows.Forms
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.NTFSAuditor.DynamicAccessControl
Imports Pelvera.NTFSSecurityManagementSuite.Common
Imports System.Runtime.CompilerServices

Partial Public Class BuiltinReports

    ''' <summary>
    ''' Reports in pre-order: a subfolder goes to Traversal before the recursive call lists its own
    ''' files. For C:\A holding a.txt and a subfolder B holding b.txt, the order is a.txt, then B,
    ''' then b.txt. The path itself is not passed to Traversal by this method.
    ''' </summary>
    Private Async Function TraverseDirectoryWithFile(ByVal path As String, _
                                          ByVal Reportname As String, _
                                          ByVal ExportType As Boolean, 
                                          ByVal bw As String) As Task
        ' Non-blank text in CancelTextBox ends this call before anything in path is listed. The
        ' caller's loop then finds mblnStopRequested set when it reaches its next subfolder.
        If Not String.IsNullOrEmpty((CancelTextBox.Text.Trim)) Then
            Me.mblnStopRequested = True
            Exit Function
        End If
        ' The file step is skipped only when mstrCurrentReport is "Report210" and mblnIncludeFiles is False. Subfolders
        ' below are walked in every case.
        If (mblnIncludeFiles And mstrCurrentReport = "Report210") Or Not (mstrCurrentReport = "Report210") Then
            ' This Try covers only the file listing and the file reporting. A failure here is
            ' logged, and the subfolder walk below still runs.
            Try
                ' GetFiles returns only the files directly in path. Deeper files are reached
                ' through the recursive call further down.
                Dim fileobjectSumColl As String() = Directory.GetFiles(path)

                Dim fileObj As String = String.Empty
                If fileobjectSumColl IsNot Nothing Then
                    For Each fileObj In fileobjectSumColl

                        ' Once CancelTextBox holds non-blank text, mblnStopRequested stays set and every remaining
                        ' file in this folder is passed over without processing.
                        If Not String.IsNullOrEmpty((CancelTextBox.Text.Trim)) Then
                            Me.mblnStopRequested = True
                        End If
                        If Not String.IsNullOrEmpty(fileObj) Then
                            If Not Me.mblnStopRequested Then
                                ' The progress display is updated before Traversal, so it shows
                                ' the file being worked on. Both calls receive the full file path.
                                ShowDetailedProgressTrack(mstrRootFolder, fileObj, "", False, False)
                                ' Each file is awaited in turn, so files are reported one at a
                                ' time in the order GetFiles returned them.
                                Await Traversal(Reportname, fileObj, ExportType, bw)
                            End If
                        End If

                    Next

                End If
            Catch ex As Exception
                ' The logged text is ex.Message joined to "for" and path. Any subfolder walk for
                ' this path still follows.
                WriteToLog(Err.Number, ex.Message + "for" + path, "Built-in Reports", "TraverseDirectoryWithFile-GetFiles")
            End Try
        End If
        ' This Try wraps the whole subfolder loop. An exception from GetDirectories, or from
        ' Traversal or ShowDetailedProgressTrack for one subfolder, ends the loop, so later
        ' siblings are not walked, and the failure is logged against path. Deeper failures stay
        ' inside the recursive call's own Try.
        Try
            Dim directorySumColl As String() = Directory.GetDirectories(path)
            If directorySumColl IsNot Nothing Then
                For Each folderObj As String In directorySumColl
                    ' This check tests Text without trimming, unlike the checks above, so text
                    ' made only of spaces also sets mblnStopRequested here.
                    If CancelTextBox IsNot Nothing Then
                        If Not String.IsNullOrEmpty(CancelTextBox.Text) Then
                            Me.mblnStopRequested = True
                        End If

                    End If

                    If Not String.IsNullOrEmpty(folderObj) Then


                        ' Both lists are compared, ignoring case, with the name that
                        ' GetPathNameFromUNCPath returns for the subfolder. One match in either
                        ' list skips the subfolder and its whole subtree. With "temp" in
                        ' SearchStartStringlist, a name of "TempFiles" is dropped; with "bak" in
                        ' SearchEndStringlist, "Old.BAK" is dropped.
                        If (SearchStartStringlist.Count <> 0) Or (SearchEndStringlist.Count <> 0) Then
                            If SearchStartStringlist.Count <> 0 Then
                                For Each TempSearchItem In Me.SearchStartStringlist
                                    Dim strTempFolderName As String = String.Empty
                                    strTempFolderName = GetPathNameFromUNCPath(folderObj)
                                    If strTempFolderName.StartsWith(TempSearchItem, StringComparison.InvariantCultureIgnoreCase) Then
                                        ' GoTo NextFolder jumps to the label just before Next.
                                        ' This leaves the inner filter loop and moves on to the
                                        ' next subfolder in one step.
                                        GoTo NextFolder
                                    End If

                                Next
                            End If

                            If SearchEndStringlist.Count <> 0 Then
                                For Each TempSearchItem In Me.SearchEndStringlist
                                    Dim strTempFolderName As String = String.Empty
                                    strTempFolderName = GetPathNameFromUNCPath(folderObj)
                                    If strTempFolderName.EndsWith(TempSearchItem, StringComparison.InvariantCultureIgnoreCase) Then
                                        GoTo NextFolder
                                    End If
                                Next
                            End If
                        End If
                        ' The name filters run before this check, so after mblnStopRequested is set each
                        ' remaining folder is still compared, then passed over.
                        If Me.mblnStopRequested Then
                            Continue For
                        End If

                        ' The subfolder is reported as an entry of its own before its contents are
                        ' walked.
                        ShowDetailedProgressTrack(mstrRootFolder, folderObj, "", False, False)

                        Await Traversal(Reportname, folderObj, ExportType, bw)

                        ' Recursion depth follows folder depth with no limit. Each level keeps its
                        ' own awaited call open until its subtree is finished.
                        Await TraverseDirectoryWithFile(folderObj, Reportname, ExportType, bw)

                    End If
NextFolder:
                Next

            End If


        Catch ex As Exception
            ' Exception starts as Err.Description and may be shortened below before it is written
            ' into the error rows.
            Dim Exception As String = String.Empty
            Exception = Err.Description
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TraverseDirectoryWithFile")
            WriteToLog(Err.Number, "Folder Path: " + path, "Built-in Reports", "TraverseDirectoryWithFile")
            ' With IncludeErrorDetails off, the failure reaches only the log.
            If Me.IncludeErrorDetails Then

                Dim ErrorFolder As String = String.Empty
                Dim ErrorFile As String = String.Empty
                Dim ErrorProperty As String = String.Empty
                ' The three strings passed here after mstrRootFolder and path are then used as the
                ' folder, file and property texts of the error rows.
                GetErrorDetailsForSaving(False, mstrRootFolder, path, ErrorFolder, ErrorFile, ErrorProperty)
                ' For the MS Access back end, ErrorFolder or ErrorProperty of 240 characters or
                ' more is cut to its first 200 characters. A 239-character folder text is kept
                ' whole, while a 250-character one becomes 200 characters before the message is
                ' appended.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' The long-path message is replaced with its first sentence only when the text
                    ' matches exactly. Any other message is kept as it is.
                    If Exception = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then
                        Exception = "The specified path, file name, or both are too long."
                    End If
                    If ErrorFolder.Length >= 240 Then
                        ErrorFolder = ErrorFolder.Substring(0, 200)
                    End If
                    If ErrorProperty.Length >= 240 Then
                        ErrorProperty = ErrorProperty.Substring(0, 200)
                    End If

                    If path.Length >= 240 Then
                        path = path.Substring(0, 170)
                    End If

                End If


                ' Each of the three text columns gets the message appended, as in "C:\Data <Access
                ' is denied.> ". The row is written to both MainTable and mstrPermissionTable.
                StoreFileProperties(MainTable, Reportname, ErrorFolder + " " + "<" + Exception + "> ", ErrorProperty + " " + "<" + Exception + "> ", "", ErrorFile + " " + "<" + Exception + "> ", "", True)
                ' The permission row gets the same three tagged texts, with its other columns left
                ' empty.
                StoreBasicFileSecurity(mstrPermissionTable, Reportname, ErrorFolder + " " + "<" + Exception + "> ", ErrorProperty + " " + "<" + Exception + "> ", ErrorFile + " " + "<" + Exception + "> ", "", "", "", "", "", "", "", "", "", "", "", True, "")

            End If
        End Try


    End Function
    ''' <summary>
    ''' Does the same walk as TraverseDirectoryWithFile, with a depth cap. TotalSubLevels is the
    ''' current depth, raised by one per recursion, and levels is the deepest depth whose contents
    ''' are listed. Called with TotalSubLevels 1 and levels 2, depths 1 and 2 have their files and
    ''' subfolders reported. Folders at depth 3 are reported as entries, but the calls made for them
    ''' return at once.
    ''' </summary>
    Private Async Function TraverseDirectoryWithFileUptoLevels(ByVal TotalSubLevels As Long, ByVal Path As String, ByVal ReportName As String, ByVal ExportType As Boolean, ByVal bw As String, ByVal levels As Long) As Task

        If Not String.IsNullOrEmpty((CancelTextBox.Text.Trim)) Then
            Me.mblnStopRequested = True
            Exit Function
        End If
        ' The cap is checked after the cancel check and before any listing. A call past the limit
        ' therefore lists, reports and logs nothing.
        If levels < TotalSubLevels Then
            Exit Function
        End If
        ' Same rule as the unlimited walk: files are skipped only when mstrCurrentReport is "Report210" and
        ' mblnIncludeFiles is False.
        If (mblnIncludeFiles And mstrCurrentReport = "Report210") Or Not (mstrCurrentReport = "Report210") Then
            Try
                ' Files are listed at every depth up to levels, including the starting folder.
                Dim FileobjectSumColl As String() = Directory.GetFiles(Path)

                Dim JFolder As String = String.Empty
                If FileobjectSumColl IsNot Nothing Then
                    For Each JFolder In FileobjectSumColl
                        If Not String.IsNullOrEmpty((CancelTextBox.Text.Trim)) Then
                            Me.mblnStopRequested = True
                        End If
                        If Not String.IsNullOrEmpty(JFolder) Then
                            If Not Me.mblnStopRequested Then
                                ShowDetailedProgressTrack(mstrRootFolder, JFolder, "", False, False)
                                Await Traversal(ReportName, JFolder, ExportType, bw)

                            End If
                        End If

                    Next

                End If
            Catch EX As Exception
                ' Uses the same log source names as the unlimited walk, so its log entries look
                ' the same as that method's entries.
                WriteToLog(Err.Number, EX.Message + "for" + Path, "Built-in Reports", "TraverseDirectoryWithFile-GetFiles")
            End Try
        End If
        Try
            Dim DirectorySumColl As String() = Directory.GetDirectories(Path)
            If DirectorySumColl IsNot Nothing Then
                For Each FolderObj As String In DirectorySumColl
                    If CancelTextBox IsNot Nothing Then
                        If Not String.IsNullOrEmpty(CancelTextBox.Text) Then
                            Me.mblnStopRequested = True
                        End If

                    End If

                    If Not String.IsNullOrEmpty(FolderObj) Then
                        If (SearchStartStringlist.Count <> 0) Or (SearchEndStringlist.Count <> 0) Then
                            If SearchStartStringlist.Count <> 0 Then
                                For Each TempSearchItem In Me.SearchStartStringlist
                                    Dim strTempFolderName As String = String.Empty
                                    strTempFolderName = GetPathNameFromUNCPath(FolderObj)
                                    If strTempFolderName.StartsWith(TempSearchItem, StringComparison.InvariantCultureIgnoreCase) Then
                                        GoTo NextFolder
                                    End If

                                Next
                            End If

                            If SearchEndStringlist.Count <> 0 Then
                                For Each TempSearchItem In Me.SearchEndStringlist
                                    Dim strTempFolderName As String = String.Empty
                                    strTempFolderName = GetPathNameFromUNCPath(FolderObj)
                                    If strTempFolderName.EndsWith(TempSearchItem, StringComparison.InvariantCultureIgnoreCase) Then
                                        GoTo NextFolder
                                    End If
                                Next
                            End If
                        End If
                        ' As in the unlimited walk, the name filters run first and a stop then
                        ' skips the subfolder without recursing.
                        If Me.mblnStopRequested Then
                            Continue For
                        End If

                        ShowDetailedProgressTrack(mstrRootFolder, FolderObj, "", False, False)
                        Await Traversal(ReportName, FolderObj, ExportType, bw)

                        ' TotalSubLevels + 1 passes the child's depth, while levels is passed
                        ' unchanged as the fixed limit.
                        Await TraverseDirectoryWithFileUptoLevels(TotalSubLevels + 1, FolderObj, ReportName, ExportType, bw, levels)

                    End If
NextFolder:
                Next
            End If
        Catch ex As Exception

            Dim Exception As String = String.Empty
            Exception = Err.Description
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TraverseDirectoryWithFile")
            WriteToLog(Err.Number, "Folder Path: " + Path, "Built-in Reports", "TraverseDirectoryWithFile")
            If Me.IncludeErrorDetails Then

                Dim ErrorFolder As String = String.Empty
                Dim ErrorFile As String = String.Empty
                Dim ErrorProperty As String = String.Empty
                GetErrorDetailsForSaving(False, mstrRootFolder, Path, ErrorFolder, ErrorFile, ErrorProperty)
                ' Applies the same MS Access shortening as in TraverseDirectoryWithFile: folder
                ' and property texts of 240 characters or more are cut to 200.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If Exception = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then
                        Exception = "The specified path, file name, or both are too long."
                    End If
                    If ErrorFolder.Length >= 240 Then
                        ErrorFolder = ErrorFolder.Substring(0, 200)
                    End If

                    If ErrorProperty.Length >= 240 Then
                        ErrorProperty = ErrorProperty.Substring(0, 200)
                    End If

                    If Path.Length >= 240 Then
                        Path = Path.Substring(0, 170)
                    End If

                End If

                ' The message is appended after the 200-character cut, so a stored column can
                ' still exceed 200 characters by the length of " <message> ".
                StoreFileProperties(MainTable, ReportName, ErrorFolder + " " + "<" + Exception + "> ", ErrorProperty + " " + "<" + Exception + "> ", "", ErrorFile + " " + "<" + Exception + "> ", "", True)
                StoreBasicFileSecurity(mstrPermissionTable, ReportName, ErrorFolder + " " + "<" + Exception + "> ", ErrorProperty + " " + "<" + Exception + "> ", ErrorFile + " " + "<" + Exception + "> ", "", "", "", "", "", "", "", "", "", "", "", True, "")

            End If
        End Try


    End Function
    ''' <summary>
    ''' Only folders whose CurrentLevel equals Subfolderlevel are reported, together with their files. Other
    ''' depths are walked through without producing entries.
    ''' </summary>
    Private Async Function TraverseDirectoryWithFileOnlyLevels(ByVal CurrentLevel As Long, ByVal Path As String, ByVal ReportName As String, ByVal ExportType As Boolean, ByVal bw As String, ByVal levels As Long) As Task

        ' A cancel at entry returns before the depth test. Once CancelTextBox holds text, no later
        ' folder at Subfolderlevel is reported.
        If Not String.IsNullOrEmpty((CancelTextBox.Text.Trim)) Then
            Me.mblnStopRequested = True
            Exit Function
        End If
        ' This gate covers the folder's own entry as well as its files. For Report210 with
        ' mblnIncludeFiles False, even a folder at depth Subfolderlevel is not reported.
        If (mblnIncludeFiles And mstrCurrentReport = "Report210") Or Not (mstrCurrentReport = "Report210") Then
            Try
                ' At the matching depth the folder itself is processed before its files. Folders
                ' above or below Subfolderlevel report nothing.
                If Subfolderlevel = CurrentLevel Then
                    If Not Me.mblnStopRequested Then
                        ShowDetailedProgressTrack(mstrRootFolder, Path, "", False, False)
                        Await Traversal(ReportName, Path, ExportType, bw)
                    End If

                    ' GetFiles is reached only at the matching depth, so folders above or below
                    ' Subfolderlevel never list their files. If the listing fails, the folder
                    ' entry has already been written.
                    Dim FileobjectSumColl As String() = Directory.GetFiles(Path)

                    Dim FileObj As String = String.Empty
                    If FileobjectSumColl IsNot Nothing Then
                        For Each FileObj In FileobjectSumColl
                            If Not String.IsNullOrEmpty((CancelTextBox.Text.Trim)) Then
                                Me.mblnStopRequested = True
                            End If
                            If Not String.IsNullOrEmpty(FileObj) Then
                                If Not Me.mblnStopRequested Then
                                    ShowDetailedProgressTrack(mstrRootFolder, FileObj, "", False, False)
                                    Await Traversal(ReportName, FileObj, ExportType, bw)
                                End If
                            End If
                        Next
                    End If
                End If
            Catch EX As Exception
                ' Catches failures in the folder entry and in the file loop alike. The subfolder
                ' walk below still follows.
                WriteToLog(Err.Number, EX.Message + "for" + Path, "Built-in Reports", "TraverseDirectoryWithFile-GetFiles")
            End Try
        End If
        ' Example: with Subfolderlevel 2 and a first call at CurrentLevel 1, the starting folder
        ' reports nothing. Each child at level 2 is reported with its files, and folders at level
        ' 3 and below are walked but report nothing.
        Try
            ' Subfolders are listed at every depth, including below Subfolderlevel. Only the Subfolderlevel check above
            ' decides whether anything is reported.
            Dim DirectorySumColl As String() = Directory.GetDirectories(Path)
            If DirectorySumColl IsNot Nothing Then
                For Each FolderObj As String In DirectorySumColl
                    If CancelTextBox IsNot Nothing Then
                        If Not String.IsNullOrEmpty(CancelTextBox.Text) Then
                            Me.mblnStopRequested = True
                        End If

                    End If

                    If Not String.IsNullOrEmpty(FolderObj) Then
                        ' A filtered folder is dropped together with everything beneath it, even
                        ' if deeper folders would sit at depth Subfolderlevel.
                        If (SearchStartStringlist.Count <> 0) Or (SearchEndStringlist.Count <> 0) Then
                            If SearchStartStringlist.Count <> 0 Then
                                For Each TempSearchItem In Me.SearchStartStringlist
                                    Dim strTempFolderName As String = String.Empty
                                    strTempFolderName = GetPathNameFromUNCPath(FolderObj)
                                    If strTempFolderName.StartsWith(TempSearchItem, StringComparison.InvariantCultureIgnoreCase) Then
                                        GoTo NextFolder
                                    End If
                                Next
                            End If

                            If SearchEndStringlist.Count <> 0 Then
                                For Each TempSearchItem In Me.SearchEndStringlist
                                    Dim strTempFolderName As String = String.Empty
                                    strTempFolderName = GetPathNameFromUNCPath(FolderObj)
                                    If strTempFolderName.EndsWith(TempSearchItem, StringComparison.InvariantCultureIgnoreCase) Then
                                        GoTo NextFolder
                                    End If
                                Next
                            End If
                        End If

                        ' There is no mblnStopRequested check before this call. Instead, each nested call
                        ' returns at its own CancelTextBox check.
                        Await TraverseDirectoryWithFileOnlyLevels(CurrentLevel + 1, FolderObj, ReportName, ExportType, bw, levels)

                    End If
NextFolder:
                Next
            End If
        Catch ex As Exception

            ' Error rows are written for a failed subfolder listing at any depth, not only at
            ' Subfolderlevel.
            Dim Exception As String = String.Empty
            Exception = Err.Description
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TraverseDirectoryWithFile")
            WriteToLog(Err.Number, "Folder Path: " + Path, "Built-in Reports", "TraverseDirectoryWithFile")
            If Me.IncludeErrorDetails Then

                Dim ErrorFolder As String = String.Empty
                Dim ErrorFile As String = String.Empty
                Dim ErrorProperty As String = String.Empty
                GetErrorDetailsForSaving(False, mstrRootFolder, Path, ErrorFolder, ErrorFile, ErrorProperty)
                ' Uses the same MS Access shortening as the other two walks before the error rows
                ' are stored.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If Exception = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then
                        Exception = "The specified path, file name, or both are too long."
                    End If
                    If ErrorFolder.Length >= 240 Then
                        ErrorFolder = ErrorFolder.Substring(0, 200)
                    End If

                    If ErrorProperty.Length >= 240 Then
                        ErrorProperty = ErrorProperty.Substring(0, 200)
                    End If

                    If Path.Length >= 240 Then
                        Path = Path.Substring(0, 170)
                    End If

                End If

                ' The error rows use the same three tagged texts as in the other walks, so all
                ' three variants store errors in one layout.
                StoreFileProperties(MainTable, ReportName, ErrorFolder + " " + "<" + Exception + "> ", ErrorProperty + " " + "<" + Exception + "> ", "", ErrorFile + " " + "<" + Exception + "> ", "", True)
                StoreBasicFileSecurity(mstrPermissionTable, ReportName, ErrorFolder + " " + "<" + Exception + "> ", ErrorProperty + " " + "<" + Exception + "> ", ErrorFile + " " + "<" + Exception + "> ", "", "", "", "", "", "", "", "", "", "", "", True, "")

            End If
        End Try


    End Function
End Class
