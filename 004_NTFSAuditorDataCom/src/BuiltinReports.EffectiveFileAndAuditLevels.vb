' Walks folder trees recursively to produce two kinds of report: effective-permission entries for
' folders and their files, written through TraversalEffectiveFileAsync, and folder audit entries,
' written through AuditFolderAsync. The effective-permission walk is a chain: UptoLevel reports a
' folder and its files and hands each subfolder to AfterLevel, which hands each of its subfolders
' to LeafLevel, adding 1 to TotalLevel at each step. Every method shares class state: the cancel
' text box and the StopTraversal flag, the start and end exclusion lists, RootFolderPath, and the
' report tables. Failures are caught and logged per folder instead of being thrown, so one
' unreadable folder does not end the walk. Option Strict Off lets the audit walk test Err.Number
' directly as a Boolean.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Security.AccessControl
Imports System.IO
Imports System.Data.OleDb
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Windows.Forms
Partial Public Class BuiltinReports

#Region " Effective midpoint Reports "

    ''' <summary>
    ''' First step of the effective-permission chain: reports FolderPath and its direct files when
    ''' CurrentLevel is below TotalLevel, then passes every subfolder that is not excluded to
    ''' ProcessDirectoryForEffectiveFileAfterLevel. The two Try blocks are separate, so a failure
    ''' while listing or reporting files still lets the subfolder pass run.
    ''' </summary>
    Private Async Function ProcessDirectoryForEffectiveFileUptoLevel(ByVal TotalLevel As Long, ByVal CurrentLevel As Long, ByVal FolderPath As String, ByVal zipReportName As String, ByVal databaseReportName As String, ByVal csvReportName As String) As Task

        ' Any non-blank text in the cancel box stops the walk before anything is read; text made
        ' only of spaces does not cancel here because it is trimmed first.
        If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then
            StopTraversal = True
            Exit Function
        End If

        Try

            ' Leaves only the first Try, so the subfolders are still visited. With CurrentLevel 2
            ' and TotalLevel 2 the test is 2 >= 2 and this folder and its files are skipped; with
            ' CurrentLevel 1 they are reported.
            If CurrentLevel >= TotalLevel Then
                Exit Try
            End If

            ' StopTraversal may already have been set by an earlier folder; the folder is then not
            ' reported, and the file loop below skips every file as well.
            If Not StopTraversal Then
                ctrlTraverseInfo(RootFolderPath, FolderPath, "", False, False)

                Await TraversalEffectiveFileAsync(zipReportName, FolderPath, databaseReportName, csvReportName)
            End If

            Dim files() As String = Directory.GetFiles(FolderPath)

            If files Is Nothing Then
                Exit Try
            End If
            For Each filePath As String In files
                ' The cancel box is checked again before each file, so a cancel typed during a
                ' long file list takes effect at the next file instead of at the next folder.
                If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then
                    StopTraversal = True
                End If

                If String.IsNullOrEmpty(filePath) OrElse StopTraversal Then
                    Continue For
                Else

                    ctrlTraverseInfo(RootFolderPath, filePath, "", False, False)

                    Await TraversalEffectiveFileAsync(zipReportName, filePath, databaseReportName, csvReportName)

                End If
            Next filePath
        Catch excpError As Exception
            ' The message is copied before reporting because it is appended to every field of the
            ' error row. For a FolderPath of "D:\Data" and the message "Access denied", the path
            ' column becomes "D:\Data <Access denied> ".
            Dim tempError As String = String.Empty
            tempError = excpError.Message
            WriteToLog(Err.Number, excpError.Message, "Built-in Reports", " ProcessDirectoryForEffectiveFileUptoLevel")
            If (IncludeErrorDetails = True) Then
                Dim xlsErrorMessage As String = String.Empty
                Dim sheetName As String = String.Empty
                Dim csvErrorMessage As String = String.Empty
                GetErrorDetailsForSaving(False, RootFolderPath, FolderPath, xlsErrorMessage, sheetName, csvErrorMessage)
                ' The same error row goes into both MainTable and ReportTable; this catch marks it
                ' TYPE_FILE, while the subfolder catch below marks it TYPE_FOLDER.
                AddToMainTableReportExcel(MainTable, zipReportName, xlsErrorMessage & " <" & tempError & "> ", csvErrorMessage & " <" & tempError & "> ", TYPE_FILE, FolderPath & " <" & tempError & "> ", "", True)
                AddToReportTable(ReportTable, zipReportName, xlsErrorMessage & " <" & tempError & "> ", csvErrorMessage & " <" & tempError & "> ", FolderPath & " <" & tempError & "> ", "", "", "", "", "", "", "", "", True, "")
            End If

        End Try

        Try

            Dim subFolders() As String = Directory.GetDirectories(FolderPath)
            If subFolders Is Nothing Then
                Exit Function
            End If
            For Each subFolderPath As String In subFolders
                ' Cancel only sets the flag here and the loop goes on; each callee then returns at
                ' once through its own cancel check on entry.
                If (Not CancelTextBox Is Nothing) AndAlso CancelTextBox.Text <> "" Then
                    StopTraversal = True
                End If
                If subFolderPath = "" Then
                    Continue For
                End If

                ' Exclusion filter: a subfolder is skipped, together with everything beneath it,
                ' when its path name starts with any start string or ends with any end string. The
                ' comparison ignores case, so an end string "bak" also matches a name ending in
                ' "BAK".
                If (SearchStartStringlist.Count <> 0) Or (SearchEndStringlist.Count <> 0) Then
                    If (SearchStartStringlist.Count <> 0) Then
                        For Each startString As String In SearchStartStringlist
                            Dim startPathName As String = GetPathNameFromUNCPath(subFolderPath)
                            If startPathName.StartsWith(startString, StringComparison.InvariantCultureIgnoreCase) Then
                                ' GoTo is used because Continue For inside the inner loop would
                                ' continue only the inner loop; jumping to NextFolder skips the
                                ' whole outer iteration.
                                GoTo NextFolder
                            End If
                        Next
                    End If
                    If (SearchEndStringlist.Count <> 0) Then
                        For Each endString As String In SearchEndStringlist
                            Dim endPathName As String = GetPathNameFromUNCPath(subFolderPath)
                            If endPathName.EndsWith(endString, StringComparison.InvariantCultureIgnoreCase) Then
                                GoTo NextFolder
                            End If
                        Next
                    End If

                End If
                ' TotalLevel grows by 1 while CurrentLevel is passed unchanged. AfterLevel does
                ' not test either value; it only adds 1 again for LeafLevel, so a TotalLevel of 3
                ' here reaches LeafLevel as 5.
                Await ProcessDirectoryForEffectiveFileAfterLevel(TotalLevel + 1, CurrentLevel, subFolderPath, zipReportName, databaseReportName, csvReportName)
NextFolder:
            Next subFolderPath
        Catch folderError As Exception
            Dim tempError As String = String.Empty
            tempError = folderError.Message
            WriteToLog(Err.Number, folderError.Message, "Built-in Reports", " ProcessDirectoryForEffectiveFileAfterLevel")
            If (IncludeErrorDetails = True) Then
                Dim xlsErrorMessage As String = String.Empty
                Dim sheetName As String = String.Empty
                Dim csvErrorMessage As String = String.Empty
                GetErrorDetailsForSaving(False, RootFolderPath, FolderPath, xlsErrorMessage, sheetName, csvErrorMessage)
                AddToMainTableReportExcel(MainTable, zipReportName, xlsErrorMessage & " <" & tempError & "> ", csvErrorMessage & " <" & tempError & "> ", TYPE_FOLDER, FolderPath & " <" & tempError & "> ", "", True)
                AddToReportTable(ReportTable, zipReportName, xlsErrorMessage & " <" & tempError & "> ", csvErrorMessage & " <" & tempError & "> ", FolderPath & " <" & tempError & "> ", "", "", "", "", "", "", "", "", True, "")
            End If

        End Try

    End Function
    ''' <summary>
    ''' Second step of the chain: reports a folder and its files only when the folder has no
    ''' subfolders, then passes each subfolder that is not excluded to
    ''' ProcessDirectoryForEffectiveFileLeafLevel.
    ''' </summary>
    Private Async Function ProcessDirectoryForEffectiveFileAfterLevel(ByVal TotalLevel As Long, ByVal CurrentLevel As Long, ByVal FolderPath As String, ByVal zipReportName As String, ByVal databaseReportName As String, ByVal csvReportName As String) As Task

        If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then
            StopTraversal = True
            Exit Function
        End If

        Try

            Dim childFolders() As String = Directory.GetDirectories(FolderPath)
            ' A folder with any child folder leaves this Try at once, so its own entry and its
            ' files are never reported at this step; only folders with no subfolders get past this
            ' test.
            If childFolders.Count <> 0 Then
                Exit Try
            End If

            If Not StopTraversal Then
                ctrlTraverseInfo(RootFolderPath, FolderPath, "", False, False)

                Await TraversalEffectiveFileAsync(zipReportName, FolderPath, databaseReportName, csvReportName)
            End If

            Dim files() As String = Directory.GetFiles(FolderPath)

            If files Is Nothing Then
                Exit Try
            End If
            For Each filePath As String In files
                If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then
                    StopTraversal = True
                End If
                If childFolders.Count <> 0 OrElse String.IsNullOrEmpty(filePath) OrElse StopTraversal Then
                    Continue For
                Else

                    ctrlTraverseInfo(RootFolderPath, filePath, "", False, False)

                    Await TraversalEffectiveFileAsync(zipReportName, filePath, databaseReportName, csvReportName)
                End If
            Next filePath

        Catch excpError As Exception
            Dim tempError As String = String.Empty
            tempError = excpError.Message
            ' A failure while listing the folder can be logged twice, once by this catch as
            ' TYPE_FILE and again by the catch of the second block, which calls GetDirectories
            ' again.
            WriteToLog(Err.Number, excpError.Message, "Built-in Reports", " ProcessDirectoryForEffectiveFileUptoLevel")
            If (IncludeErrorDetails = True) Then
                Dim xlsErrorMessage As String = String.Empty
                Dim sheetName As String = String.Empty
                Dim csvErrorMessage As String = String.Empty
                GetErrorDetailsForSaving(False, RootFolderPath, FolderPath, xlsErrorMessage, sheetName, csvErrorMessage)
                AddToMainTableReportExcel(MainTable, zipReportName, xlsErrorMessage & " <" & tempError & "> ", csvErrorMessage & " <" & tempError & "> ", TYPE_FILE, FolderPath & " <" & tempError & "> ", "", True)
                AddToReportTable(ReportTable, zipReportName, xlsErrorMessage & " <" & tempError & "> ", csvErrorMessage & " <" & tempError & "> ", FolderPath & " <" & tempError & "> ", "", "", "", "", "", "", "", "", True, "")
            End If

        End Try
        ' Subfolders are listed again instead of reusing childFolders, because childFolders
        ' belongs to the first Try block and is not in scope here.
        Try


            Dim subFolders() As String = Directory.GetDirectories(FolderPath)
            If subFolders Is Nothing Then
                Exit Function
            End If
            For Each subFolderPath As String In subFolders
                If (Not CancelTextBox Is Nothing) AndAlso CancelTextBox.Text <> "" Then
                    StopTraversal = True
                End If
                If subFolderPath = "" Then
                    Continue For
                End If
                If (SearchStartStringlist.Count <> 0) Or (SearchEndStringlist.Count <> 0) Then
                    If (SearchStartStringlist.Count <> 0) Then
                        For Each startString As String In SearchStartStringlist
                            Dim startPathName As String = GetPathNameFromUNCPath(subFolderPath)
                            If startPathName.StartsWith(startString, StringComparison.InvariantCultureIgnoreCase) Then
                                GoTo NextFolder
                            End If
                        Next
                    End If
                    If (SearchEndStringlist.Count <> 0) Then
                        For Each endString As String In SearchEndStringlist
                            Dim endPathName As String = GetPathNameFromUNCPath(subFolderPath)
                            If endPathName.EndsWith(endString, StringComparison.InvariantCultureIgnoreCase) Then
                                GoTo NextFolder
                            End If
                        Next
                    End If

                End If
                ' Same filtering and argument pattern as the step above, with TotalLevel raised
                ' again and CurrentLevel unchanged.
                Await ProcessDirectoryForEffectiveFileLeafLevel(TotalLevel + 1, CurrentLevel, subFolderPath, zipReportName, databaseReportName, csvReportName)
NextFolder:
            Next subFolderPath

        Catch folderError As Exception
            Dim tempError As String = String.Empty
            tempError = folderError.Message
            WriteToLog(Err.Number, folderError.Message, "Built-in Reports", " ProcessDirectoryForEffectiveFileAfterLevel")
            If (IncludeErrorDetails = True) Then
                Dim xlsErrorMessage As String = String.Empty
                Dim sheetName As String = String.Empty
                Dim csvErrorMessage As String = String.Empty
                GetErrorDetailsForSaving(False, RootFolderPath, FolderPath, xlsErrorMessage, sheetName, csvErrorMessage)
                AddToMainTableReportExcel(MainTable, zipReportName, xlsErrorMessage & " <" & tempError & "> ", csvErrorMessage & " <" & tempError & "> ", TYPE_FOLDER, FolderPath & " <" & tempError & "> ", "", True)
                AddToReportTable(ReportTable, zipReportName, xlsErrorMessage & " <" & tempError & "> ", csvErrorMessage & " <" & tempError & "> ", FolderPath & " <" & tempError & "> ", "", "", "", "", "", "", "", "", True, "")
            End If

        End Try
    End Function
#End Region

#Region " Audit Reports "

    ''' <summary>
    ''' Audits every direct subfolder of FolderPath and, when auditif is True, recurses into each
    ''' one, so the whole tree below FolderPath is covered. FolderPath itself is never audited by
    ''' this call.
    ''' </summary>
    Private Async Function ProcessDirectoryForAudit(ByVal auditif As Boolean, ByVal FolderPath As String, ByVal zRptName As String, ByVal auditFileName As String) As Task
        Try
            ' Subfolders are listed before the cancel test, so a folder that cannot be listed is
            ' logged by the catch even when the walk has been cancelled.
            Dim subFolders() As String = Directory.GetDirectories(FolderPath)
            If (Not CancelTextBox Is Nothing) AndAlso (Not String.IsNullOrEmpty(CancelTextBox.Text.Trim())) Then
                StopTraversal = True
            ElseIf subFolders IsNot Nothing Then
                For Each subFolderPath As String In subFolders
                    ' The exclusion test runs before the empty-path test here, so a subfolder that
                    ' matches a start or end string is skipped before its path is checked.
                    If (SearchStartStringlist.Count <> 0) Or (SearchEndStringlist.Count <> 0) Then
                        If (SearchStartStringlist.Count <> 0) Then
                            For Each startString As String In SearchStartStringlist
                                Dim startPathName As String = GetPathNameFromUNCPath(subFolderPath)
                                If startPathName.StartsWith(startString, StringComparison.InvariantCultureIgnoreCase) Then
                                    GoTo NextFolder
                                End If
                            Next
                        End If
                        If (SearchEndStringlist.Count <> 0) Then
                            For Each endString As String In SearchEndStringlist
                                Dim endPathName As String = GetPathNameFromUNCPath(subFolderPath)
                                If endPathName.EndsWith(endString, StringComparison.InvariantCultureIgnoreCase) Then
                                    GoTo NextFolder
                                End If
                            Next
                        End If
                    End If
                    If Not String.IsNullOrEmpty(subFolderPath) Then
                        ' Exit For ends only this level's loop; the calling levels finish their
                        ' own loops by hitting this same test on their next subfolder.
                        If (StopTraversal = True) Then
                            Exit For
                        End If

                        ctrlTraverseInfo(RootFolderPath, subFolderPath, "", False, False)
                        ' The child is audited before the recursion into it, so entries come out
                        ' in pre-order: a parent folder always precedes its descendants.
                        Await AuditFolderAsync(zRptName, AssignedDomainName, subFolderPath, auditFileName)
                        ' With auditif False only the direct subfolders are audited, one level
                        ' deep.
                        If (auditif = True) Then
                            Await ProcessDirectoryForAudit(auditif, subFolderPath, zRptName, auditFileName)
                        End If
                    End If
                    ' With Option Strict Off the integer converts to Boolean, so any nonzero Err
                    ' number writes the Err description to the log; the loop goes on either way.
                    If (VB.Err.Number) Then
                        WriteToLog(VB.Err.Number, VB.Err.Description, "Built-in Reports", "ProcessDirectoryForAudit")
                    End If
NextFolder:
                Next subFolderPath
            End If
        Catch ex As Exception
            ' Any exception ends the loop at this level only; every recursive call catches its own
            ' exceptions, so a failure deep in the tree does not stop its siblings higher up.
            WriteToLog(VB.Err.Number, ex.Message, "Built-in Reports", "ProcessDirectoryForAudit")
        End Try
    End Function
    ''' <summary>
    ''' Depth-limited audit walk; note that the parameter order puts CurrentLevel before TotalLevel,
    ''' unlike the effective-permission methods. A folder is audited at the start of its own call,
    ''' and each subfolder is audited only by the recursive call made for it.
    ''' </summary>
    Private Async Function ProcessDirectoryAuditUptoLevel(ByVal CurrentLevel As Long, ByVal TotalLevel As Long, ByVal auditif As Boolean, ByVal FolderPath As String, ByVal zRptName As String, ByVal databaseReportName As String, ByVal csvReportName As String) As Task
        Try
            ' The depth limit is inclusive. Starting at the root with CurrentLevel 1 and
            ' TotalLevel 2, the root's children at level 2 are audited, and the calls for
            ' grandchildren at level 3 return here at once.
            If CurrentLevel > TotalLevel Then
                Exit Function
            End If
            ' The root is compared case-insensitively and is never audited by this method, so a
            ' call on the root audits only descendants.
            If Not String.Equals(RootFolderPath, FolderPath, StringComparison.InvariantCultureIgnoreCase) Then
                ' databaseReportName is passed in the position that ProcessDirectoryForAudit fills
                ' with auditFileName.
                Await AuditFolderAsync(zRptName, AssignedDomainName, FolderPath, databaseReportName)
            End If
            Dim subFolders() As String = Directory.GetDirectories(FolderPath)
            ' Listing happens before the cancel test, as in ProcessDirectoryForAudit; once
            ' cancelled, no subfolder at this level is visited.
            If Not (CancelTextBox Is Nothing) AndAlso Not (String.IsNullOrEmpty(CancelTextBox.Text.Trim())) Then
                StopTraversal = True
            ElseIf subFolders IsNot Nothing Then
                For Each subFolderPath As String In subFolders
                    If Not String.IsNullOrEmpty(subFolderPath) Then
                        If (SearchStartStringlist.Count <> 0) Or (SearchEndStringlist.Count <> 0) Then
                            If (SearchStartStringlist.Count <> 0) Then
                                For Each startString As String In SearchStartStringlist
                                    Dim startPathName As String = GetPathNameFromUNCPath(subFolderPath)
                                    If startPathName.StartsWith(startString, StringComparison.InvariantCultureIgnoreCase) Then
                                        GoTo NextFolder
                                    End If
                                Next
                            End If
                            If (SearchEndStringlist.Count <> 0) Then
                                For Each endString As String In SearchEndStringlist
                                    Dim endPathName As String = GetPathNameFromUNCPath(subFolderPath)
                                    If endPathName.EndsWith(endString, StringComparison.InvariantCultureIgnoreCase) Then
                                        GoTo NextFolder
                                    End If
                                Next
                            End If
                        End If
                        If (StopTraversal = True) Then
                            Exit For
                        End If
                        ctrlTraverseInfo(RootFolderPath, subFolderPath, "", False, False)

                        ' When auditif is False no recursive call is made, so the subfolders
                        ' appear in ctrlTraverseInfo but are not audited, and a call on the root
                        ' then audits nothing.
                        If (auditif = True) Then
                            Await ProcessDirectoryAuditUptoLevel(CurrentLevel + 1, TotalLevel, auditif, subFolderPath, zRptName, databaseReportName, csvReportName)
                        End If
                    End If
NextFolder:
                Next subFolderPath
            End If
        Catch ex As Exception
            ' Two log entries are written, the message and the failing folder path, because the
            ' message alone does not say which folder failed.
            WriteToLog(VB.Err.Number, ex.Message, "Built-in Reports", "ProcessDirectoryAuditUptoLevel")
            WriteToLog(VB.Err.Number, "Folder Path: " & FolderPath, "Built-in Reports", "ProcessDirectoryAuditUptoLevel")
        End Try
    End Function
#End Region

End Class
