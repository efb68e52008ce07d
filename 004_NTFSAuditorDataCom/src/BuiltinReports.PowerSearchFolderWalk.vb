' Walks a folder tree for the subfolder-permission and power-search reports. It lists files and
' subfolders with Directory.GetFiles and Directory.GetDirectories, and awaits each recursive call,
' so folders are handled one at a time in listing order. SearchSubFolderPermissions sets
' mstrRootFolder, chooses either the full-depth ProcessDirectoryForPowerSearchReports walk or a
' level-based walk, and then awaits PowerSearchDetails. The walkers share mblnStopRequested, which
' is set when CancelTextBox holds text. They skip any subfolder whose path name starts with a
' SearchStartStringlist entry or ends with a SearchEndStringlist entry, ignoring case.
' TraversalFoldersForPowerSearchReports does not walk; it posts a FolderPipeline.FolderWorkItem to
' the mPowerSearchBuffer dataflow block.
Imports System.IO
Imports System.Threading.Tasks.Dataflow
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class BuiltinReports

#Region " SubfolderPermissions Reports "

    ''' <summary>
    ''' Handles the files of RootFolderName first, then each subfolder, and recurses with iLevel +
    ''' 1. Each path goes to ShowDetailedProgressTrack and then to mr. The two Try blocks are
    ''' separate, so a failure while listing files, such as access denied, is logged and the
    ''' subfolder pass still runs. RunAsDomain is only handed down to the recursive call.
    ''' </summary>
    Private Async Function ProcessAuditFileUptoLevel(ByVal iLevel As Long, ByVal MaxLevel As Long, ByVal RootFolderName As String, ByVal ServerName As String, ByVal DomainName As String, ByVal RunAsDomain As String) As Task
        ' Cancellation is checked before anything is listed. Because the flag is shared, setting
        ' it here also makes the loops in every caller up the recursion skip their remaining
        ' entries.
        If String.IsNullOrEmpty(CancelTextBox.Text.Trim()) = False Then
            mblnStopRequested = True
            Exit Function
        End If

        ' Depth rule: with iLevel 0 and MaxLevel 2, files are read in the root and in folders down
        ' to depth 2. Folders down to depth 3 still reach ShowDetailedProgressTrack and mr, because the call for them
        ' returns here at level 3.
        If iLevel > MaxLevel Then
            Exit Function
        End If

        Try
            'Get the list of File under the specific path and perform operation on each File
            Dim strFiles() As String
            Dim strFile As String
            ' GetFiles returns only the files directly inside RootFolderName; files in deeper
            ' folders are reached through the recursion below. A missing or unreadable folder
            ' throws, which lands in the Catch, and the Catch does not stop the subfolder pass.
            strFiles = Directory.GetFiles(RootFolderName)
            If strFiles IsNot Nothing Then
                For Each Folder In strFiles
                    strFile = Folder
                    ' The cancel box is read again for each file, so text entered while a large
                    ' folder is being processed takes effect at the next file.
                    If String.IsNullOrEmpty(CancelTextBox.Text.Trim()) = False Then
                        mblnStopRequested = True
                    End If
                    ' Once mblnStopRequested is set, the remaining files are skipped. Nothing in this file
                    ' clears it.
                    If String.IsNullOrEmpty(strFile) OrElse mblnStopRequested = True Then
                        Continue For

                    End If
                    ShowDetailedProgressTrack(mstrRootFolder, strFile, "", False, False)
                    Await mr(ServerName, AssignedDomainName, strFile, DomainName)

                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", " ProcessAuditFileUptoLevel")

        End Try

        Try
            Dim strFolder As String

            Dim strFolders() As String
            Dim Folderslist() As String
            ' Each subfolder's whole subtree is finished before the next sibling starts, because
            ' both mr and the recursive call are awaited inside the loop.
            strFolders = Directory.GetDirectories(RootFolderName)
            If strFolders IsNot Nothing Then
                Folderslist = strFolders
                For Each Folder In Folderslist
                    strFolder = Folder
                    ' This check does not trim, so text made only of spaces sets the stop flag
                    ' here, while the trimmed checks above ignore it.
                    If Not CancelTextBox Is Nothing Then
                        If CancelTextBox.Text <> "" Then
                            mblnStopRequested = True
                        End If
                    End If
                    If strFolder = "" Then
                        Continue For
                    End If

                    ' Example: if GetPathNameFromUNCPath returns a name beginning with "Temp" and
                    ' SearchStartStringlist holds "temp", the case-insensitive match jumps to
                    ' NextFolder. That folder then gets no progress line, no call to mr and no
                    ' recursion, so its whole subtree is left out.
                    If SearchStartStringlist.Count <> 0 Or SearchEndStringlist.Count <> 0 Then
                        If SearchStartStringlist.Count <> 0 Then
                            For Each strStart As String In SearchStartStringlist

                                Dim strStartPathName As String

                                strStartPathName = GetPathNameFromUNCPath(strFolder)

                                If strStartPathName.StartsWith(strStart, StringComparison.InvariantCultureIgnoreCase) Then
                                    ' GoTo is used because a Continue For here would only move the
                                    ' inner loop to its next entry, not skip the outer folder.
                                    GoTo NextFolder
                                End If
                            Next
                        End If
                        If SearchEndStringlist.Count <> 0 Then
                            For Each strEnd As String In SearchEndStringlist
                                Dim strEndPathName As String

                                strEndPathName = GetPathNameFromUNCPath(strFolder)

                                If strEndPathName.EndsWith(strEnd, StringComparison.InvariantCultureIgnoreCase) Then
                                    GoTo NextFolder
                                End If
                            Next
                        End If
                    End If

                    ' Continue For keeps looping once mblnStopRequested is set, but every remaining folder is
                    ' skipped. The same check in ProcessDirectoryForPowerSearchReports uses Exit
                    ' For instead.
                    If mblnStopRequested = True Then
                        Continue For
                    End If
                    ' The folder is reported and passed to mr before its own contents are walked,
                    ' so its entry comes ahead of everything beneath it.
                    ShowDetailedProgressTrack(mstrRootFolder, strFolder, "", False, False)


                    Await mr(ServerName, AssignedDomainName, strFolder, DomainName)
                    Await ProcessAuditFileUptoLevel(iLevel + 1, MaxLevel, strFolder, ServerName, DomainName, RunAsDomain)

NextFolder:
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", " ProcessAuditFileUptoLevel")

        End Try

    End Function

    ''' <summary>
    ''' Example of the branch choice: with blnIncludeSubFolders True, lngLevelNumber 0 and
    ''' IncludeLeaf False, the full walk runs with PowerSearch False. Otherwise, when lngLevelNumber
    ''' is nonzero or IncludeLeaf is True, IncludeUpto, IncludeOnlyon, IncludeAfter and IncludeLeaf
    ''' are tested in that order, and the first True one wins. With subfolders off, level 0 and no
    ''' leaf option, no walk runs at all.
    ''' </summary>
    Private Async Function SearchSubFolderPermissions(ByVal FolderPath As String, ByVal ServerName As String, ByVal DomainName As String, ByVal blnIncludeSubFolders As Boolean, ByVal lngOpID As Long, ByVal lngLevelNumber As Long) As Task
        Try
            mstrRootFolder = FolderPath
            ' mstrRootFolder is assigned first because every ShowDetailedProgressTrack call during the walk passes it as the root.
            ShowDetailedProgressTrack(mstrRootFolder, mstrRootFolder, "", False, False)
            ' FYB8gZ receives the operation id, the root and the server, and then kj is called.
            ' Both run once, before any subfolder is visited.
            FYB8gZ(lngOpID, mstrRootFolder, ServerName)
            kj()

            If blnIncludeSubFolders And lngLevelNumber = 0L And IncludeLeaf = False Then
                Await ProcessDirectoryForPowerSearchReports(blnIncludeSubFolders, mstrRootFolder, lngOpID, ServerName, DomainName, False)
            Else
                If lngLevelNumber <> 0L Or IncludeLeaf = True Then
                    If IncludeUpto = True Then
                        Await ProcessFoldersUptoLevelForPowerSearch(0L, lngLevelNumber, blnIncludeSubFolders, mstrRootFolder, lngOpID, ServerName, DomainName, False)
                    ElseIf IncludeOnlyon = True Then
                        Await ProcessFoldersOnlyLevelForPowerSearch(0L, lngLevelNumber, blnIncludeSubFolders, mstrRootFolder, lngOpID, ServerName, DomainName, False)
                    ElseIf IncludeAfter = True Then
                        Await ProcessFoldersAfterLevelForPowerSearch(0L, lngLevelNumber, blnIncludeSubFolders, mstrRootFolder, lngOpID, ServerName, DomainName, False)
                    Else
                        If IncludeLeaf = True Then
                            Await ProcessFoldersLeafLevelForPowerSearch(0L, lngLevelNumber, blnIncludeSubFolders, mstrRootFolder, lngOpID, ServerName, DomainName, False)
                        End If
                    End If
                End If
            End If

            ' PowerSearchDetails runs only after the chosen walk has finished. It sits inside the
            ' same Try, so an exception that escapes the walk skips it.
            Await PowerSearchDetails()

        Catch ex As Exception
            ' An access-denied error is logged with fixed text in place of its description.
            If TypeOf ex Is UnauthorizedAccessException Then
                WriteToLog(Err.Number, "Acess is denied", "Built-in Reports", "SearchSubFolderPermissions")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchSubFolderPermissions")
            End If
        End Try
    End Function

    ''' <summary>
    ''' Copies the arguments into a new work item and hands it to mPowerSearchBuffer. The folder
    ''' itself is not read here.
    ''' </summary>
    Private Async Function TraversalFoldersForPowerSearchReports(ByVal blnHidePerm As Boolean, ByVal ServerName As String, ByVal DomainName As String, ByVal FolderName As String) As Task
        Try
            ' A new item is created for each call, so items already posted keep their own values.
            Dim objFolderItem As New FolderPipeline.FolderWorkItem()
            objFolderItem.blnHidePerm = blnHidePerm
            objFolderItem.ServerName = ServerName
            objFolderItem.DomainName = DomainName
            objFolderItem.FolderName = FolderName
            ' SendAsync completes only when mPowerSearchBuffer accepts or declines the item, so if mPowerSearchBuffer has a
            ' bounded capacity, this await holds the caller until there is room.
            Await DataflowBlock.SendAsync(Of FolderPipeline.FolderWorkItem)(mPowerSearchBuffer, objFolderItem)
        Catch ex As Exception
            ' A failure while sending is logged and not rethrown, so the caller goes on to its
            ' next folder.
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "TraversalFoldersForPowerSearchReports")
        End Try
    End Function

    ''' <summary>
    ''' Full-depth walk with no level limit. With PowerSearch True, the files of FolderPath and its
    ''' direct subfolders go to ku. With False, files are not listed and subfolders go to dRzdM. The
    ''' recursion always passes False, so a call made with True sends to ku only the top folder's
    ''' files and its direct subfolders; deeper folders go to dRzdM.
    ''' </summary>
    Private Async Function ProcessDirectoryForPowerSearchReports(ByVal blnIncludeSubFolders As Boolean, ByVal FolderPath As String, ByVal lngOpID As Long, ByVal ServerName As String, ByVal DomainName As String, ByVal PowerSearch As Boolean) As Task
        ' The early exit also covers the file pass, so a stop request prevents both listings for
        ' this folder.
        If Not CancelTextBox Is Nothing AndAlso String.IsNullOrEmpty(CancelTextBox.Text.Trim()) = False Then
            mblnStopRequested = True
            Exit Function
        End If

        If PowerSearch = True Then
            'Look for the files and process them
            Try

                Dim strFiles() As String
                Dim strFile As String

                strFiles = Directory.GetFiles(FolderPath)
                If strFiles IsNot Nothing Then
                    Dim strFlist() As String
                    strFlist = strFiles
                    For Each Folder In strFlist
                        strFile = Folder
                        If String.IsNullOrEmpty(CancelTextBox.Text.Trim()) = False Then
                            mblnStopRequested = True
                        End If
                        ' Blank names and files met after a stop request are passed over, but the
                        ' loop keeps running to the end of the listing.
                        If String.IsNullOrEmpty(strFile) = False AndAlso mblnStopRequested = False Then

                            ShowDetailedProgressTrack(mstrRootFolder, strFile, "", False, False)


                            Await ku(lngOpID, DomainName, strFile, ServerName)
                        End If
                    Next
                End If
            Catch ex As Exception
                ' A failure while listing files is logged. An error row is stored only when
                ' IncludeErrorDetails is True. The message is appended in angle brackets to the
                ' folder, file and path values, for example "D:\Data <message> ", and the row is
                ' typed TYPE_FILE.
                Dim strErrMsg As String = String.Empty
                strErrMsg = ex.Message
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", " ProcessDirectoryForPowerSearchReports-File")
                If IncludeErrorDetails = True Then
                    Dim strInputFolder As String = String.Empty
                    Dim strInputRegistry As String = String.Empty
                    Dim strInputFile As String = String.Empty
                    GetErrorDetailsForSaving(False, mstrRootFolder, FolderPath, strInputFolder, strInputRegistry, strInputFile)
                    StoreFileProperties(MainTable, lngOpID, strInputFolder & " <" & strErrMsg & "> ", strInputFile & " <" & strErrMsg & "> ", TYPE_FILE, FolderPath & " <" & strErrMsg & "> ", "", True)
                    StoreFolderSecurity(mstrPermissionTable, lngOpID, strInputFolder & " <" & strErrMsg & "> ", strInputFile & " <" & strErrMsg & "> ", FolderPath & " <" & strErrMsg & "> ", "", "", "", "", "", "", "", "", True, "")
                End If
            End Try
        End If

        Try
            Dim strFolders() As String
            Dim strFolderslist() As String
            Dim strFolder As String

            ' This subfolder pass runs even when the file listing above failed, because it has its
            ' own Try.
            strFolders = Directory.GetDirectories(FolderPath)
            If strFolders IsNot Nothing Then
                strFolderslist = strFolders
                For Each Folder In strFolderslist
                    strFolder = Folder
                    If strFolder = "" Then
                        Continue For
                    End If

                    ' The same start and end exclusion as in ProcessAuditFileUptoLevel; a matching
                    ' folder's whole subtree is skipped.
                    If SearchStartStringlist.Count <> 0 Or SearchEndStringlist.Count <> 0 Then
                        If SearchStartStringlist.Count <> 0 Then
                            For Each strStart As String In SearchStartStringlist

                                Dim strStartPathName As String

                                strStartPathName = GetPathNameFromUNCPath(strFolder)

                                If strStartPathName.StartsWith(strStart, StringComparison.InvariantCultureIgnoreCase) Then
                                    GoTo NextFolder
                                End If
                            Next
                        End If

                        If SearchEndStringlist.Count <> 0 Then
                            For Each strEnd As String In SearchEndStringlist
                                Dim strEndPathName As String

                                strEndPathName = GetPathNameFromUNCPath(strFolder)

                                If strEndPathName.EndsWith(strEnd, StringComparison.InvariantCultureIgnoreCase) Then
                                    GoTo NextFolder
                                End If
                            Next
                        End If
                    End If

                    ' Exit For stops listing the remaining sibling folders once mblnStopRequested is set.
                    If mblnStopRequested = True Then
                        Exit For
                    Else

                        ' The folder is reported and its entry produced before recursing, so the
                        ' parent's entry precedes its children's.
                        ShowDetailedProgressTrack(mstrRootFolder, strFolder, "", False, False)


                        If PowerSearch = True Then
                            Await ku(lngOpID, DomainName, strFolder, ServerName)
                        Else
                            Await dRzdM(lngOpID, DomainName, strFolder, ServerName)
                        End If
                        If blnIncludeSubFolders = True Then
                            ' The recursion passes PowerSearch False, so deeper levels never list
                            ' files and always use dRzdM.
                            Await ProcessDirectoryForPowerSearchReports(blnIncludeSubFolders, strFolder, lngOpID, ServerName, DomainName, False)
                        End If

                    End If
NextFolder:
                Next
            End If
        Catch ex As Exception
            ' Unlike the file-listing error, a folder-listing error always stores an error row,
            ' whatever IncludeErrorDetails holds. It also writes two log lines, the second one
            ' naming the folder.
            Dim strErrMsg As String = String.Empty
            strErrMsg = ex.Message

            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ProcessDirectory")
            WriteToLog(Err.Number, "Folder Path: " & FolderPath, "Built-in Reports", "ProcessDirectory")
            Dim strInputFolder As String = String.Empty
            Dim strInputRegistry As String = String.Empty
            Dim strInputFile As String = String.Empty
            GetErrorDetailsForSaving(False, mstrRootFolder, FolderPath, strInputFolder, strInputRegistry, strInputFile)
            ' With the Access backend, the stored text is shortened: Access text fields hold at
            ' most 255 characters. Values of 240 characters or more are cut, the folder and file
            ' names to 200 characters and FolderPath to 170. A 239-character value is kept whole;
            ' a 250-character FolderPath keeps its first 170 characters.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' Only this exact message text is shortened; a message with any other wording is
                ' stored unchanged.
                If strErrMsg = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then
                    strErrMsg = "The specified path, file name, or both are too long."
                End If
                If strInputFolder.Length >= 240 Then
                    strInputFolder = strInputFolder.Substring(0, 200)
                End If
                If strInputFile.Length >= 240 Then
                    strInputFile = strInputFile.Substring(0, 200)
                End If
                If FolderPath.Length >= 240 Then
                    FolderPath = FolderPath.Substring(0, 170)
                End If
            End If

            ' PowerSearch True stores the error through StoreFileProperties and
            ' StoreFolderSecurity with TYPE_FOLDER. False uses StoreFolderProperties and rjCYM,
            ' matching the ku and dRzdM split in the loop.
            If PowerSearch = True Then
                StoreFileProperties(MainTable, lngOpID, strInputFolder & " <" & strErrMsg & "> ", strInputFile & " <" & strErrMsg & "> ", TYPE_FOLDER, FolderPath & " <" & strErrMsg & "> ", "", True)
                StoreFolderSecurity(mstrPermissionTable, lngOpID, strInputFolder & " <" & strErrMsg & "> ", strInputFile & " <" & strErrMsg & "> ", FolderPath & " <" & strErrMsg & "> ", "", "", "", "", "", "", "", "", True, "")
            Else
                StoreFolderProperties(MainTable, lngOpID, strInputFolder & " <" & strErrMsg & "> ", strInputFile & " <" & strErrMsg & "> ", FolderPath & " <" & strErrMsg & "> ", "", "", "", True)
                rjCYM(mstrPermissionTable, lngOpID, strInputFolder & " <" & strErrMsg & "> ", strInputFile & " <" & strErrMsg & "> ", FolderPath & " <" & strErrMsg & "> ", "", "", "", "", "", "", "", "", "", "", "", True, "")
            End If
        End Try

    End Function


#End Region

End Class
