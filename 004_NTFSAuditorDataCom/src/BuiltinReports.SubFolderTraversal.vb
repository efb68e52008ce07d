' Walks folder trees for the built-in reports in two ways. ProcessDirectoryWithFile visits a
' folder's files and subfolders directly. It hands each path to GetFileObjectPermission for audit
' reports or to GetFileListedAuditPermission for search reports, and stops reporting once the
' cancel box holds text. The other routines only gather paths into lists, either breadth-first by
' a level count or depth-first by an exact-depth, deeper-than or leaf-only test against
' Subfolderlevel. ProcessDirectoryWithFile, CollectFolders and CollectLevelFolderPathWithFile drop
' any subfolder whose path starts with an entry of SearchStartStringlist or ends with an entry of
' SearchEndStringlist. Errors are mostly logged through WriteToLog rather than raised.
Option Explicit On
Imports Pelvera.NTFSSecurityManagementSuite.Common
Imports Pelvera.NTFSAuditor.DynamicAccessControl

Partial Public Class BuiltinReports
    ''' <summary>
    ''' Non-blank text in this box is the cancel signal checked throughout the walk: the
    ''' PermissionReportCancel box the caller hands over.
    ''' </summary>
    Private ReadOnly Property CancelTextBox As System.Windows.Forms.TextBox
        Get
            Return mtxtPermissionReportCancel
        End Get
    End Property

    ''' <summary>
    ''' Name of the report being built; CollectLevelFolderPathWithFile compares it with "Report210"
    ''' to decide whether a folder's files are listed.
    ''' </summary>
    Private mstrCurrentReport As String
    ''' <summary>
    ''' Only consulted for Report210: when True, CollectLevelFolderPathWithFile also lists each
    ''' folder's files for that report.
    ''' </summary>
    Private mblnIncludeFiles As Boolean

    Private mdictDomainControllers As Dictionary(Of String, DomainDCInfo)

    ''' <summary>
    '''  Process directory with file while conducting audit or search for special permission
    ''' </summary>
    ''' <param name="targetDirectory">Path of the folder specified as string</param>
    Public Sub ProcessDirectoryWithFile(ByVal targetDirectory As String, ByVal StrServerName As String,
                                        ByVal lbhidesamperm As Boolean, ByVal blnEnumSubFolders As Boolean,
                                        ByVal StrDomainName As String)

        ' Handles one folder in three stages. It reports each file directly in targetDirectory,
        ' then each subfolder. After each subfolder it either recurses into it when
        ' blnEnumSubFolders is True, or, when False, reports just that subfolder's own files, so a
        ' False flag reaches exactly one level below targetDirectory. targetDirectory itself is
        ' not reported here, only its contents.
        Dim fileEntries() As String
        Dim subdirectoryEntries() As String
        Dim subentry As String
        Dim subtf() As String

        ' Under Resume Next a failed GetFiles or GetDirectories leaves its array Nothing instead
        ' of throwing, which is why each array is tested with IsNot Nothing before its loop and
        ' Err is read afterwards to log the failure.
        On Error Resume Next

        ' Any non-blank text in CancelTextBox means the user cancelled. The flag is set so that callers
        ' and the loops below also stop reporting.
        If String.IsNullOrEmpty(CancelTextBox.Text.Trim()) = False Then
            mblnStopRequested = True
            Exit Sub    'Report Generation Terminated
        End If

        fileEntries = System.IO.Directory.GetFiles(targetDirectory)
        If Err.Number() Then
            Dim strError1 As String = String.Empty
            strError1 = Err.Description
            WriteToLog(Err.Number(), Err.Description(), "Built-in Reports", " ProcessDirectoryWithFile")

            ' When IncludeErrorDetails is set, the unreadable folder is still written to MainTable
            ' and mstrPermissionTable as a row flagged True, so the report shows why it has no
            ' entries.
            If IncludeErrorDetails = True Then
                Dim c1 As String = String.Empty
                Dim c2 As String = String.Empty
                Dim c3 As String = String.Empty
                Call GetErrorDetailsForSaving(False, mstrRootFolder, (targetDirectory), c1, c2, c3)
                ' The error text is appended to each stored name, so a failure with message M on
                ' C:\Data stores the path as "C:\Data <M> ".
                StoreFileProperties(MainTable, StrServerName, c1 & (" <" & strError1 & "> "), c3 & (" <" & strError1 & "> "), TYPE_FILE, targetDirectory & (" <" & strError1 & "> "), "", True)
                StoreFolderSecurity(mstrPermissionTable, StrServerName, c1 & (" <" & strError1 & "> "), c3 & (" <" & strError1 & "> "), targetDirectory & (" <" & strError1 & "> "), "", "", "", "", "", "", "", "", True, "")
            End If
        End If
        If fileEntries IsNot Nothing Then
            For Each objFile In fileEntries

                ' Cancelling mid-loop does not leave the loop; the remaining files are just passed
                ' over because mblnStopRequested is now True.
                If String.IsNullOrEmpty(CancelTextBox.Text.Trim()) = False Then
                    mblnStopRequested = True    'Report Generation Terminated
                End If

                If (Not String.IsNullOrEmpty(objFile)) Then
                    If mblnStopRequested = False Then
                        Call ShowDetailedProgressTrack(mstrRootFolder, objFile, "", False, False)

                        ' Audit reports go through GetFileObjectPermission with the domain name; search reports go
                        ' through GetFileListedAuditPermission, which takes no domain.
                        If IsSearchReport = False Then
                            Call GetFileObjectPermission(StrServerName, objFile, lbhidesamperm, StrDomainName)
                        Else
                            Call GetFileListedAuditPermission(StrServerName, objFile, lbhidesamperm)
                        End If
                    End If
                End If
            Next objFile


        End If

        'Recurse into subdirectories of this directory.
        Err.Clear()    ' A file-listing failure above is already reported; the check below is for this listing.
        subdirectoryEntries = System.IO.Directory.GetDirectories(targetDirectory)
        If Err.Number() Then
            Dim strError3 As String = String.Empty
            strError3 = Err.Description
            WriteToLog(Err.Number(), Err.Description(), "Built-in Reports", " ProcessDirectoryWithFile")

            If IncludeErrorDetails = True Then
                Dim c1 As String = String.Empty
                Dim c2 As String = String.Empty
                Dim c3 As String = String.Empty
                Call GetErrorDetailsForSaving(False, mstrRootFolder, (targetDirectory), c1, c2, c3)
                ' Same error rows as for the file listing, but typed TYPE_FOLDER because it is the
                ' subfolder listing that failed here.
                StoreFileProperties(MainTable, StrServerName, c1 & (" <" & strError3 & "> "), c3 & (" <" & strError3 & "> "), TYPE_FOLDER, targetDirectory & (" <" & strError3 & "> "), "", True)
                StoreFolderSecurity(mstrPermissionTable, StrServerName, c1 & (" <" & strError3 & "> "), c3 & (" <" & strError3 & "> "), targetDirectory & (" <" & strError3 & "> "), "", "", "", "", "", "", "", "", True, "")
            End If
        End If
        If subdirectoryEntries IsNot Nothing Then

            For Each subdirectory In subdirectoryEntries
                ' This check tests CancelTextBox for Nothing and compares the untrimmed text, so
                ' text made only of spaces also counts as a cancel here, unlike the trimmed checks
                ' elsewhere.
                If CancelTextBox IsNot Nothing Then
                    If CancelTextBox.Text <> "" Then
                        mblnStopRequested = True 'Report Generation Terminated
                    End If
                End If

                If subdirectory <> "" Then
                    ' The two lists act as exclusion filters, and both empty means no filtering. A
                    ' subfolder whose path, as returned by GetPathNameFromUNCPath, starts with any
                    ' start entry or ends with any end entry (case ignored) jumps to L300. Neither
                    ' it, its files nor anything below it is then reported. For example an end
                    ' entry "temp" skips a path ending in \Temp and one ending in \OldTemp alike.
                    If (SearchStartStringlist.Count = 0 And SearchEndStringlist.Count = 0) = False Then
                        If (SearchStartStringlist.Count <> 0) = True Then

                            ' One matching entry is enough to skip the subfolder; a non-matching
                            ' entry just moves on to the next entry.
                            For Each StrVal In SearchStartStringlist

                                Dim FilePath = GetPathNameFromUNCPath(subdirectory)
                                If FilePath.StartsWith(StrVal, StringComparison.InvariantCultureIgnoreCase) = False Then
                                    Continue For
                                Else
                                    GoTo L300
                                End If

                            Next
                        End If
                        If (SearchEndStringlist.Count <> 0) = True Then

                            For Each StrVal In SearchEndStringlist
                                Dim FileExt = GetPathNameFromUNCPath(subdirectory)
                                If FileExt.EndsWith(StrVal, StringComparison.InvariantCultureIgnoreCase) = False Then
                                    Continue For
                                Else
                                    GoTo L300
                                End If

                            Next
                        End If
                    End If


                    ' A cancel seen above leaves mblnStopRequested True, so each later subfolder
                    ' falls through without work; the loop itself still runs to its end.
                    If mblnStopRequested = False Then
                        Call ShowDetailedProgressTrack(mstrRootFolder, subdirectory, "", False, False)

                        If IsSearchReport = False Then
                            Call GetFileObjectPermission(StrServerName, subdirectory, lbhidesamperm, StrDomainName)
                        Else
                            Call GetFileListedAuditPermission(StrServerName, subdirectory, lbhidesamperm)
                        End If

                        'if the Enumeratesubfolder option is checked then again the same file should be enumerate to fetch the same files permission.
                        If blnEnumSubFolders Then
                            ' The recursive call repeats this whole procedure, including its
                            ' cancel test and exclusion filters, for every deeper level.
                            ProcessDirectoryWithFile(subdirectory, StrServerName, lbhidesamperm, blnEnumSubFolders, StrDomainName)
                        Else
                            If String.IsNullOrEmpty(CancelTextBox.Text.Trim()) = False Then
                                mblnStopRequested = True
                                Exit Sub    'Report Generation Terminated
                            End If
                            ' Reset first: under Resume Next a failing GetFiles would leave subtf
                            ' holding the previous subfolder's files, which would then be reported
                            ' again under this one.
                            subtf = Nothing
                            subtf = System.IO.Directory.GetFiles(subdirectory)
                            If subtf IsNot Nothing Then
                                For Each subentry In subtf

                                    If String.IsNullOrEmpty(CancelTextBox.Text.Trim()) = False Then
                                        mblnStopRequested = True
                                    End If
                                    If (Not String.IsNullOrEmpty(subentry)) Then
                                        If mblnStopRequested = False Then
                                            Call ShowDetailedProgressTrack(mstrRootFolder, subentry, "", False, False)

                                            If IsSearchReport = False Then
                                                Call GetFileObjectPermission(StrServerName, subentry, lbhidesamperm, StrDomainName)
                                            Else
                                                Call GetFileListedAuditPermission(StrServerName, subentry, lbhidesamperm)
                                            End If
                                        End If
                                    End If
                                Next
                            End If

                        End If
                    End If


                End If
' Target for excluded subfolders; it sits just before Next so an excluded entry moves straight on
' to the next subfolder.
L300:

            Next subdirectory

        End If

    End Sub

    ''' <summary>
    ''' Builds, breadth-first, a list of rootFolder followed by whatever AddSubFolders appends for
    ''' each frontier folder, repeated for level passes.
    ''' </summary>
    Private Sub TraverseSubFoldersLevel(ByVal rootFolder As String, ByVal level As Long, ByVal extraValue As String, ByVal extraFlag As Boolean)

        Dim collectedFolders As New List(Of String)
        Dim subfolderlist1 As New List(Of String)
        Dim subfolder1 As List(Of String)

        Try
            collectedFolders.Add(rootFolder)
            ' subfolderlist1 starts as the same list object as collectedFolders. That is harmless
            ' because CopyItems appends to collectedFolders only after the For Each over the
            ' frontier has ended, and the frontier is then re-pointed at the new list.
            subfolderlist1 = collectedFolders

            ' Each pass expands the current frontier by one level; a level of 0 runs no pass and
            ' leaves just the root.
            For i As Integer = 0 To level - 1
                subfolder1 = New List(Of String)

                For Each subfolder As String In subfolderlist1
                    AddSubFolders(subfolder, subfolder1)
                Next

                CopyItems(subfolder1, collectedFolders)
                subfolderlist1 = subfolder1

            Next
        Catch ex As Exception
            WriteToLog(Err.Number(), Err.Description(), "Built-in Reports", "TraverseSubFoldersLevel")
        End Try
    End Sub
    ''' <summary>
    ''' Same breadth-first walk as TraverseSubFoldersLevel, but the result goes back through
    ''' folderList. Take level 2 and a root R, where AddSubFolders yields A and B for R and A1 for
    ''' A. Pass one gives frontier [A, B] and list [R, A, B]; pass two gives [A1] and [R, A, B, A1],
    ''' so parents always precede their children.
    ''' </summary>
    Private Sub TraverseSubFolders(ByVal rootFolder As String, ByVal level As Long, ByRef folderList As List(Of String))

        Dim collectedFolders As New List(Of String)
        Dim subfolderlist1 As New List(Of String)
        Dim subfolder1 As List(Of String)

        Try
            collectedFolders.Add(rootFolder)
            subfolderlist1 = collectedFolders


            For i As Integer = 0 To level - 1
                subfolder1 = New List(Of String)

                For Each subfolder As String In subfolderlist1
                    AddSubFolders(subfolder, subfolder1)
                Next

                CopyItems(subfolder1, collectedFolders)
                subfolderlist1 = subfolder1

            Next
            ' folderList is replaced only after every pass succeeds; on an exception the caller's
            ' list is left as it was.
            folderList = collectedFolders
        Catch ex As Exception
            WriteToLog(Err.Number(), Err.Description(), "Built-in Reports", "TraverseSubFolders")
        End Try
    End Sub
    ''' <summary>
    ''' Depth-first walk that keeps only folders whose currentLevel equals Subfolderlevel. The
    ''' caller sets the root's depth, so with the root passed as 0 and Subfolderlevel 2 only
    ''' grandchildren are kept. The walk still descends below the target depth and visits the whole
    ''' tree.
    ''' </summary>
    Private Sub TraverseSubFoldersOnlyOn(ByVal targetDirectory As String, ByVal currentLevel As Integer, ByRef folderList As List(Of String))

        Dim subdirectoryEntries() As String
        Dim subdirectory As String

        Try
            If Subfolderlevel = currentLevel Then folderList.Add(targetDirectory)

            ' Each recursive call has its own Try, so an unreadable folder is logged and skipped
            ' while its siblings are still walked; folderList must already exist because this
            ' method only appends.
            subdirectoryEntries = System.IO.Directory.GetDirectories(targetDirectory)
            For Each subdirectory In subdirectoryEntries
                ' Recurse...
                TraverseSubFoldersOnlyOn(subdirectory, currentLevel + 1, folderList)

            Next 'subdirectory
        Catch ex As Exception
            WriteToLog(Err.Number(), ex.Message, "Built-in Reports", "TraverseSubFoldersOnlyOn")
        End Try
    End Sub
    ''' <summary>
    ''' Same depth-first walk, but keeps folders strictly deeper than Subfolderlevel. With the root
    ''' at 0 and Subfolderlevel 1, the root and its children are left out and everything from the
    ''' grandchildren down is kept.
    ''' </summary>
    Private Sub TraverseSubFoldersAfter(ByVal targetDirectory As String, ByVal currentLevel As Integer, ByRef folderList As List(Of String))

        Dim subdirectoryEntries() As String
        Dim subdirectory As String

        Try
            If Subfolderlevel < currentLevel Then folderList.Add(targetDirectory)

            subdirectoryEntries = System.IO.Directory.GetDirectories(targetDirectory)
            For Each subdirectory In subdirectoryEntries
                'Recurse
                TraverseSubFoldersAfter(subdirectory, currentLevel + 1, folderList)

            Next 'subdirectory
        Catch ex As Exception
            WriteToLog(Err.Number(), ex.Message(), "Built-in Reports", "TraverseSubFoldersAfter")
        End Try
    End Sub
    ''' <summary>
    ''' Keeps only leaf folders, those for which GetDirectories returns nothing. A folder whose
    ''' listing throws is neither added nor descended into, because the Add and the loop both follow
    ''' that call inside the same Try.
    ''' </summary>
    Private Sub TraverseSubFoldersOnLeaf(ByVal targetDirectory As String, ByRef folderList As List(Of String))
        Dim subdirectories() As String
        Dim SubData As String

        Try
            subdirectories = System.IO.Directory.GetDirectories(targetDirectory)
            If subdirectories.Count = 0 Then
                folderList.Add(targetDirectory)
            End If

            ' The listing is fetched again for the loop; for a leaf it is empty and the loop does
            ' nothing.
            For Each SubData In System.IO.Directory.GetDirectories(targetDirectory)
                TraverseSubFoldersOnLeaf(SubData, folderList)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number(), ex.Message(), "Built-in Reports", "TraverseSubFoldersOnLeaf")
        End Try
    End Sub
    ''' <summary>
    ''' Breadth-first collection of every folder below rootFolder with no depth limit: rootFolder
    ''' first, then each level in turn. Children come from CollectFolders, so excluded folders are
    ''' neither listed nor expanded. The loop ends after the first round that finds no children;
    ''' statusText and statusFlag are only passed through to CollectFolders.
    ''' </summary>
    Private Sub CollectSubItems(ByVal rootFolder As String, ByRef folderList As List(Of String), ByRef statusText As String, ByRef statusFlag As Boolean)

        Dim processList As List(Of String)
        Dim processChildren As List(Of String)

        Try
            processList = New List(Of String)
            processChildren = New List(Of String)

            folderList.Add(rootFolder)
            processList.Add(rootFolder)
            Do
                ' Cleared each round so it holds only the newly found level; CopyItems copies the
                ' strings into folderList and processList, so clearing it does not empty those
                ' lists.
                processChildren.Clear()

                For Each currentNode As String In processList
                    CollectFolders(currentNode, processChildren, statusText, statusFlag)

                Next currentNode

                CopyItems(processChildren, folderList)
                ' processList must be emptied before the copy, otherwise folders already expanded
                ' would be expanded again every round and the loop would never end.
                processList.Clear()

                CopyItems(processChildren, processList)

            Loop While processChildren.Count <> 0
        Catch ex As Exception
            WriteToLog(Err.Number(), Err.Description(), "Built-in Reports", "CollectSubItems")
        End Try
    End Sub
    ''' <summary>
    ''' Appends to childFolders each immediate subfolder of currentNode that passes the same
    ''' start/end exclusion filters as ProcessDirectoryWithFile; a blank currentNode adds nothing.
    ''' Any error jumps to L1 and is logged, and subfolders added before the error stay in
    ''' childFolders.
    ''' </summary>
    Private Sub CollectFolders(ByVal currentNode As String, ByRef childFolders As List(Of String), ByRef statusText As String, ByRef statusFlag As Boolean)
        'Recurse into subdirectories of this directory.
        On Error GoTo L1

        If currentNode <> "" Then

            Dim subdirectoryEntries() As String
            Dim subdirectory As String
            subdirectoryEntries = System.IO.Directory.GetDirectories(currentNode)
            For Each subdirectory In subdirectoryEntries

                If (SearchStartStringlist.Count = 0 And SearchEndStringlist.Count = 0) = False Then
                    If (SearchStartStringlist.Count <> 0) = True Then

                        For Each StrVal In SearchStartStringlist

                            Dim FilePath = GetPathNameFromUNCPath(subdirectory)
                            If FilePath.StartsWith(StrVal, StringComparison.InvariantCultureIgnoreCase) = False Then
                                Continue For
                            Else
                                GoTo L300
                            End If

                        Next
                    End If
                    If (SearchEndStringlist.Count <> 0) = True Then

                        For Each StrVal In SearchEndStringlist

                            Dim FileExt = GetPathNameFromUNCPath(subdirectory)
                            If FileExt.EndsWith(StrVal, StringComparison.InvariantCultureIgnoreCase) = False Then
                                Continue For
                            Else
                                GoTo L300
                            End If

                        Next
                    End If
                End If

                childFolders.Add(subdirectory)

' Reached for an excluded subfolder so that it is not added.
L300:
            Next
        End If
        ' Keeps the normal path out of the logging at L1.
        Exit Sub
L1:
        WriteToLog(Err.Number(), Err.Description(), "Built-in Reports", "CollectFolders")
    End Sub
    ''' <summary>
    ''' Appends every item of sourceList to targetList in order. ByVal still lets targetList be
    ''' changed in place because List is a reference type. If something fails partway, the items
    ''' already appended remain.
    ''' </summary>
    Private Sub CopyItems(ByVal sourceList As List(Of String), ByVal targetList As List(Of String))
        Dim indiv As Integer

        Try
            For indiv = 0 To sourceList.Count - 1
                targetList.Add(sourceList(indiv))
            Next
        Catch ex As Exception
            WriteToLog(Err.Number(), Err.Description(), "Built-in Reports", "Copyitems")
        End Try
    End Sub
    ''' <summary>
    ''' Appends the immediate entries of targetDirectory to itemList. The subfolders come first and
    ''' must pass the start/end exclusion filters. Then, depending on the report, come its files,
    ''' which are not filtered. If listing the subfolders throws, nothing is added for this folder,
    ''' not even its files.
    ''' </summary>
    Private Sub CollectLevelFolderPathWithFile(ByVal targetDirectory As String, ByRef itemList As List(Of String))

        Dim subdirectoryEntries() As String
        Dim subdirectory As String
        Dim fileEntries() As String
        Dim FileName As String

        Try
            subdirectoryEntries = System.IO.Directory.GetDirectories(targetDirectory)
            For Each subdirectory In subdirectoryEntries

                If (SearchStartStringlist.Count = 0 And SearchEndStringlist.Count = 0) = False Then
                    If (SearchStartStringlist.Count <> 0) = True Then

                        For Each StrVal In SearchStartStringlist

                            Dim FilePath = GetPathNameFromUNCPath(subdirectory)
                            If FilePath.StartsWith(StrVal, StringComparison.InvariantCultureIgnoreCase) = False Then
                                Continue For
                            Else
                                GoTo L300
                            End If

                        Next
                    End If
                    If (SearchEndStringlist.Count <> 0) = True Then

                        For Each StrVal In SearchEndStringlist

                            Dim FileExt = GetPathNameFromUNCPath(subdirectory)
                            If FileExt.EndsWith(StrVal, StringComparison.InvariantCultureIgnoreCase) = False Then
                                Continue For
                            Else
                                GoTo L300
                            End If

                        Next
                    End If
                End If

                itemList.Add(subdirectory)

L300:
            Next 'subdirectory


            ' And binds tighter than Or, so this reads (mblnIncludeFiles And mstrCurrentReport = "Report210") Or mstrCurrentReport <>
            ' "Report210". Files are added for every report except Report210, and for Report210
            ' only when mblnIncludeFiles is True.
            If mblnIncludeFiles = True And mstrCurrentReport = "Report210" Or mstrCurrentReport <> "Report210" Then
                fileEntries = System.IO.Directory.GetFiles(targetDirectory)

                For Each FileName In fileEntries
                    itemList.Add(FileName)
                Next 'FileNames
            End If
        Catch ex As Exception
            WriteToLog(Err.Number(), Err.Description(), "Built-in Reports", "CollectLevelFolderPathwithfile")
        End Try
    End Sub
    ''' <summary>
    ''' Level-limited breadth-first listing like TraverseSubFolders, but each pass also collects
    ''' files through CollectLevelFolderPathWithFile. With level 1 the result is rootFolder, then
    ''' its kept subfolders, then its files (when the report includes them); level 2 adds the same
    ''' for each kept subfolder.
    ''' </summary>
    Private Sub TraverseSubFolderFiles(ByVal rootFolder As String, ByVal level As Long, ByRef itemList As List(Of String))

        Dim collectedItems As New List(Of String)
        Dim subfolderlist1 As New List(Of String)
        Dim subfolder1 As List(Of String)

        Try
            collectedItems.Add(rootFolder)
            subfolderlist1 = collectedItems

            For i As Integer = 0 To level - 1
                subfolder1 = New List(Of String)

                For Each subfolder As String In subfolderlist1
                    ' Frontier entries may be files added in the previous pass; File.Exists keeps
                    ' them from being expanded as if they were folders.
                    If System.IO.File.Exists(subfolder) = False Then
                        CollectLevelFolderPathWithFile(subfolder, subfolder1)
                    End If
                Next
                CopyItems(subfolder1, collectedItems)
                subfolderlist1 = subfolder1

            Next
            ' itemList is replaced only when every pass completes; an exception leaves the
            ' caller's list untouched.
            itemList = collectedItems


        Catch ex As Exception
            WriteToLog(Err.Number(), Err.Description(), "Built-in Reports", "TraverseSubFolderFiles")
        End Try
    End Sub

End Class
