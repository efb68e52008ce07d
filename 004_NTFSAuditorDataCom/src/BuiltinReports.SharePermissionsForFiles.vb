' Builds a permissions report for a list of root folders and their subfolders.
' GetSharePermissionsForFiles copies each root's level options into shared fields and hands the
' root to GetListedSubFilePermissions. That method finds and caches a domain controller, records
' the root's own permissions and creates fresh dataflow blocks. It then picks one traversal
' routine from the level flags and the report name. The leaf-level walker sends each folder that
' has no subfolders to the stage-one buffer through Traversal, and FileWaitAsync completes that
' buffer and waits for both blocks before member and membership data are gathered.
Imports System.DirectoryServices
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.NTFSAuditor.DynamicAccessControl
Imports System.Threading.Tasks.Dataflow
Partial Public Class BuiltinReports
#Region "Main Traversal Functions"
    ''' <summary>
    ''' Walks the tree below strFolderPath depth first and queues only folders that have no
    ''' subfolders. The root is never queued, even when it has no subfolders, because
    ''' GetListedSubFilePermissions records the root directly. lngCurrentLevel only grows by one on
    ''' each recursion and is never compared against a limit here.
    ''' </summary>
    Private Async Function TraverseDirectoryLeafNodeLevelBR(ByVal lngCurrentLevel As Long, ByVal strFolderPath As String, ByVal strServerName As String, ByVal blnHidePerm As Boolean, ByVal strDomainName As String) As Task
        Try
            Dim strErrDesc As String
            Dim dir() As String
            Dim strStartPathName As String
            Dim strEndPathName As String

            ' If this call fails, for example with access denied, control goes to the Catch below,
            ' which records the error against this folder and skips its whole subtree.
            dir = IO.Directory.GetDirectories(strFolderPath)      'set the collection with the list of subfolder names at this level
            If dir.Count = 0 Then
                ShowDetailedProgressTrack(mstrRootFolder, strFolderPath, String.Empty, False, False)
                If Not String.Equals(mstrRootFolder, strFolderPath, StringComparison.InvariantCultureIgnoreCase) Then
                    ' Passes the shared AssignedDomainName, not the strDomainName parameter, into
                    ' the work item.
                    Await Traversal(strServerName, strFolderPath, blnHidePerm, AssignedDomainName)
                End If
            End If
            ' Search text stops the descent here, after this folder's own leaf check.
            ' mblnStopRequested stays set, so the loops in the calling levels also exit at their
            ' next subfolder.
            If Not CancelTextBox Is Nothing Then
                If Not String.IsNullOrEmpty(CancelTextBox.Text.Trim()) Then
                    mblnStopRequested = True
                    Return
                End If
            End If
            If Not dir Is Nothing Then

                For Each s1 As String In dir
                    If Not String.IsNullOrEmpty(s1) Then
                        ' Exclusion filters apply only when at least one start or end pattern
                        ' exists. A subfolder whose path name starts with any start pattern or
                        ' ends with any end pattern is skipped together with everything below it.
                        ' Matching ignores case, so a path name of "TEMP\old" matches a start
                        ' pattern of "temp".
                        If Not SearchStartStringlist.Count = 0 Or Not SearchEndStringlist.Count = 0 Then
                            ' Evaluate the Start search pattern

                            If SearchStartStringlist.Count <> 0 Then

                                For Each tempStartPath As String In SearchStartStringlist
                                    strStartPathName = GetPathNameFromUNCPath(s1)
                                    If strStartPathName.StartsWith(tempStartPath, StringComparison.InvariantCultureIgnoreCase) = True Then
                                        ' Jumps to NextRecord at the end of the loop body, which
                                        ' also bypasses the error check below.
                                        GoTo NextRecord

                                    End If

                                Next

                            End If
                            ' check for the path which is added to search.
                            If SearchEndStringlist.Count <> 0 Then
                                For Each tempEndPath As String In SearchEndStringlist

                                    strEndPathName = GetPathNameFromUNCPath(s1)
                                    If strEndPathName.EndsWith(tempEndPath, StringComparison.InvariantCultureIgnoreCase) = True Then
                                        GoTo NextRecord
                                    End If
                                Next
                            End If
                        End If

                        If Not mblnStopRequested Then

                            Await TraverseDirectoryLeafNodeLevelBR(lngCurrentLevel + 1, s1, strServerName, blnHidePerm, strDomainName)
                        Else
                            Exit For
                        End If

                    End If
                    ' A non-zero Err.Number means the VB error object holds an error. The error is
                    ' logged twice under the name TraverseDirectoryUptoLevel: once with its
                    ' description and once with the subfolder path.
                    If Err.Number Then
                        strErrDesc = String.Empty
                        strErrDesc = Err.Description
                        WriteToLog(Err.Number, Err.Description, "Built-in Reports", "TraverseDirectoryUptoLevel")
                        WriteToLog(Err.Number, "Folder Path: " & s1, "Built-in Reports", "TraverseDirectoryUptoLevel")

                        'Purpose: Log errors regarding folders from which permissions are not able to be retrieved
                        If IncludeErrorDetails = True Then
                            Dim strFullExceptionMessage As String = String.Empty
                            Dim strMessage As String = String.Empty
                            Dim strExceptionSourceName As String = String.Empty


                            GetErrorDetailsForSaving(False, mstrRootFolder, s1, strFullExceptionMessage, strMessage, strExceptionSourceName)
                            'If Connection string is Access then
                            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess AndAlso ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                ' For an Access back end, values are shortened before storing. The
                                ' long .NET path-too-long message is reduced to its first
                                ' sentence, and a message or source name of 240 characters or more
                                ' is cut to 200. A subfolder path of 240 or more is cut to 170, so
                                ' a 250-character path keeps its first 170 characters.
                                If (strErrDesc = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters.") Then
                                    strErrDesc = "The specified path, file name, or both are too long."
                                End If

                                If strFullExceptionMessage.Length >= 240 Then
                                    strFullExceptionMessage = strFullExceptionMessage.Substring(0, 200)
                                End If
                                If strExceptionSourceName.Length >= 240 Then
                                    strExceptionSourceName = strExceptionSourceName.Substring(0, 200)
                                End If
                                If s1.Length >= 240 Then
                                    s1 = s1.Substring(0, 170)
                                End If
                            End If
                            ' Each stored value has the description appended in angle brackets, so
                            ' a path of D:\a with the description "Access denied." becomes "D:\a
                            ' <Access denied.> ". The same error row is written to both tables.
                            StoreFolderProperties(MainTable, strServerName, strFullExceptionMessage & " <" & strErrDesc & "> ", strExceptionSourceName & " <" & strErrDesc & "> ", s1 & " <" & strErrDesc & "> ", "", "", "", True)
                            StoreBasicFileSecurity(mstrPermissionTable, strServerName, strFullExceptionMessage & " <" & strErrDesc & "> ", strExceptionSourceName & " <" & strErrDesc & "> ", s1 & " <" & strErrDesc & "> ", "", "", "", "", "", "", "", "", "", "", "", True, "")
                        End If
                    End If
' Target of the exclusion jumps above; the loop moves on to the next sibling.
NextRecord:
                Next
            End If

        Catch ex As Exception
            ' Handles a failure for this folder itself, mostly from GetDirectories. It logs the
            ' failure and stores it with the same Access shortening and angle-bracket format used
            ' for subfolder errors above.
            Dim strErrorDescription As String = String.Empty
            strErrorDescription = Err.Description
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "TraverseDirectoryUptoLevel")
            WriteToLog(Err.Number, "Folder Path: " & strFolderPath, "Built-in Reports", "TraverseDirectoryUptoLevel")
            If IncludeErrorDetails = True Then
                Dim strFullExceptionMessage As String = String.Empty
                Dim strMessage As String = String.Empty
                Dim strExceptionSourceName As String = String.Empty

                GetErrorDetailsForSaving(False, mstrRootFolder, strFolderPath, strFullExceptionMessage, strMessage, strExceptionSourceName)
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess AndAlso ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If (strErrorDescription = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters.") Then
                        strErrorDescription = "The specified path, file name, or both are too long."
                    End If

                    If strFullExceptionMessage.Length >= 240 Then
                        strFullExceptionMessage = strFullExceptionMessage.Substring(0, 200)
                    End If
                    If strExceptionSourceName.Length >= 240 Then
                        strExceptionSourceName = strExceptionSourceName.Substring(0, 200)
                    End If
                    If strFolderPath.Length >= 240 Then
                        strFolderPath = strFolderPath.Substring(0, 170)
                    End If
                End If

                StoreFolderProperties(MainTable, strServerName, strFullExceptionMessage & " <" & strErrorDescription & "> ", strExceptionSourceName & " <" & strErrorDescription & "> ", strFolderPath & " <" & strErrorDescription & "> ", "", "", "", True)
                StoreBasicFileSecurity(mstrPermissionTable, strServerName, strFullExceptionMessage & " <" & strErrorDescription & "> ", strExceptionSourceName & " <" & strErrorDescription & "> ", strFolderPath & " <" & strErrorDescription & "> ", "", "", "", "", "", "", "", "", "", "", "", True, "")
            End If
        End Try
    End Function


    ''' <summary>
    ''' Entry point. Index i across the parallel arrays describes one root folder: its level mode
    ''' flags, its subfolder depth and, in CollArr, the domain name that is passed on as
    ''' strDomainName. The domain controller cache lives for the whole call, so a controller found
    ''' for one root is reused by later roots.
    ''' </summary>
    Public Async Function GetSharePermissionsForFiles(ByVal strShare As String, ByVal strDatabaseConnectionString As String, ByVal arrFolders() As Object, ByVal arrIncludeUpto() As Object, ByVal arrIncludeAfter() As Object, ByVal arrincludeLeaf() As Object, ByVal arrincludeOnlyon() As Object, ByVal arrNumSubFolderLevels() As Object, ByVal arrIsIncludeSubfolders() As Object, ByVal blnHidePerm As Boolean, ByVal CollArr() As Object) As Task

        Dim i As Integer
        Dim strServerName As String = String.Empty
        Try
            ' These two values become the first argument of the StoreFolderProperties and
            ' StoreBasicFileSecurity calls in this file.
            MainTable = strShare
            mstrPermissionTable = strDatabaseConnectionString
            DatabaseName = "NTFSSABR.ark"
            mdictDomainControllers = New Generic.Dictionary(Of String, DomainDCInfo)()
            ' i runs from 0 to the upper bound minus one, so for arrays whose upper bound is 3,
            ' indexes 0, 1 and 2 are processed.
            For i = 0 To arrFolders.GetUpperBound(0) - 1
                ' Group and membership state is reset for each root, so members gathered for one
                ' root do not carry over into the next.
                mlstPendingGroups.Clear()
                mdictMembershipAccounts.Clear()
                IsCollectionUpdated = False
                IncludeUpto = arrIncludeUpto(i)
                IncludeAfter = arrIncludeAfter(i)
                IncludeLeaf = arrincludeLeaf(i)
                IncludeOnlyon = arrincludeOnlyon(i)
                Subfolderlevel = arrNumSubFolderLevels(i)
                strServerName = GetServerNameFromUNCPath(arrFolders(i))
                ' Awaited before the next index, so shared fields such as IncludeUpto and
                ' mstrRootFolder describe only one root at a time.
                Await GetListedSubFilePermissions(strServerName, arrFolders(i), arrIsIncludeSubfolders(i), arrNumSubFolderLevels(i), blnHidePerm, CollArr(i))
            Next
        Catch ex As Exception
            ' An exception here ends the loop, and any remaining roots are not processed.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetSharePermissionsForFiles")

        Finally
            ' Clears the cache even after a failure, so the next call starts with no controllers.
            mdictDomainControllers.Clear()
        End Try

    End Function

    '******************************************************************************************
    'Routine Name: GetListedSubFilePermissions

    'Purpose: Retrieves permissions for given folder and file
    '******************************************************************************************

    Private Async Function GetListedSubFilePermissions(ByVal strServerName As String, ByVal strFolderPath As String, ByVal blnIncludeSubFolders As Boolean, ByVal lngNumSubFolderLevels As Long, ByVal blnHidePerm As Boolean, ByVal strDomainName As String) As Task
        ' Reports one root folder. Control passes through domain controller lookup, the root's own
        ' permissions, a traversal chosen by the level flags, a wait for the pipeline to drain,
        ' and the optional member and membership queries.
        Dim objCollectionGroups As New List(Of String)
        Dim bGroupChanged As Boolean = False
        Dim objDomainController As Object = Nothing
        Dim strPreviousGroups As String = String.Empty
        Dim objOutputCollectionMembers As List(Of String) = Nothing
        Dim objPreviousMembersCollection As Collections.Generic.Dictionary(Of String, String) = Nothing
        Dim bIsDomainAlreadyAssigned As Boolean = False
        Dim strDCServerName As String = ""
        Dim strDCServerUserName As String = ""
        Dim strDCServerpassword As String = ""
        Dim bIsHasRights As Boolean = False
        Try
            mstrRootFolder = strFolderPath
            ' The controller lookup is skipped when this root's domain equals the previous root's,
            ' compared ignoring case.
            If Not String.IsNullOrEmpty(AssignedDomainName) AndAlso String.Equals(strDomainName, AssignedDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                bIsDomainAlreadyAssigned = True
            End If
            AssignedDomainName = strDomainName
            PreviousOwnerName = String.Empty
            PreviousGroupName = String.Empty
            If Not String.IsNullOrEmpty(strDomainName) AndAlso Not bIsDomainAlreadyAssigned Then
                GetDomainControllerInfo(strDomainName, objDomainController, strDCServerName, strDCServerUserName, strDCServerpassword, bIsHasRights)
                If strDCServerName = "" Then
                    WriteToLog(0, "Unable to find domain controller for " & strDomainName & " .The reported information may be incorrect", "Built-in Reports", "GetListedSubFilePermissions")
                ElseIf Not mdictDomainControllers.ContainsKey(strDomainName.ToUpper()) Then
                    mdictDomainControllers.Add(strDomainName.ToUpper(), New DomainDCInfo With {.DCName = strDCServerName, .DomainName = strDomainName, .UserName = strDCServerUserName, .Password = strDCServerpassword, .IsHasRights = bIsHasRights})
                End If
            End If
            ShowDetailedProgressTrack(mstrRootFolder, mstrRootFolder, "", False, False)
            ' The root's permissions are gathered directly, not through the pipeline.
            GetFileObjectPermission(strServerName, mstrRootFolder, blnHidePerm, strDomainName)
            ' Must come before any traversal. Traversal sends into mbufStage1, and FileWaitAsync
            ' for the previous root has already completed the old buffer.
            CreateDataflowBlocks()
            ' Every level is walked only when subfolders are wanted, the depth is 0 and leaf mode
            ' is off. With a non-zero depth or leaf mode, the first true flag among Upto, Onlyon,
            ' After and Leaf picks the walker, and Report210 uses the owner variants. For example,
            ' subfolders on, depth 2 and IncludeUpto give TraverseDirectoryWithFileUptoLevels with
            ' a limit of 2. With subfolders off, depth 0 and leaf off, only the root is reported.
            If blnIncludeSubFolders And lngNumSubFolderLevels = 0 And Not IncludeLeaf Then
                Await TraverseDirectoryWithFile(mstrRootFolder, strServerName, blnHidePerm, strDomainName)
            ElseIf Not lngNumSubFolderLevels = 0 Or IncludeLeaf Then
                If IncludeUpto Then
                    If ReportName = "Report210" Then
                        Await TraverseDirectoryForOwnerUptoLevels(0, mstrRootFolder, strServerName, blnHidePerm, strDomainName, lngNumSubFolderLevels)
                    Else
                        Await TraverseDirectoryWithFileUptoLevels(0, mstrRootFolder, strServerName, blnHidePerm, strDomainName, lngNumSubFolderLevels)
                    End If
                ElseIf IncludeOnlyon Then
                    If ReportName = "Report210" Then
                        Await TraverseDirectoryForOwnerOnlyLevels(0, mstrRootFolder, strServerName, blnHidePerm, strDomainName, lngNumSubFolderLevels)
                    Else
                        Await TraverseDirectoryWithFileOnlyLevels(0, mstrRootFolder, strServerName, blnHidePerm, strDomainName, lngNumSubFolderLevels)
                    End If
                ElseIf IncludeAfter Then
                    If ReportName = "Report210" Then
                        Await TraverseDirectoryForOwnerAfterLevels(0, mstrRootFolder, strServerName, blnHidePerm, strDomainName, lngNumSubFolderLevels)
                    Else
                        Await TraverseDirectoryWithFileAfterLevels(0, mstrRootFolder, strServerName, blnHidePerm, strDomainName, lngNumSubFolderLevels)
                    End If
                ElseIf IncludeLeaf Then
                    If ReportName = "Report210" Then
                        Await TraverseDirectoryForOwnerLeafLevels(0, mstrRootFolder, strServerName, blnHidePerm, strDomainName, lngNumSubFolderLevels)
                    Else
                        Await TraverseDirectoryWithFileLeafLevels(0, mstrRootFolder, strServerName, blnHidePerm, strDomainName, lngNumSubFolderLevels)
                    End If
                End If
            End If
            ' Waits until every queued folder has been processed, so the member and membership
            ' queries below run only after all traversal output is done.
            Await FileWaitAsync()
            If IncludeMember Then
                GetListedMemberInformation(mstrPermissionTable)
            End If
            If IncludeMembership Then
                GetListedMemberShipInformation(mstrPermissionTable)
            End If
        Catch ex As Exception
            ' Access denied is logged with fixed text and other failures with their description.
            ' Either way, work on this root ends at the point of failure.
            If TypeOf ex Is UnauthorizedAccessException Then
                WriteToLog(Err.Number, "Access is denied", "Built-in Reports", "GetListedSubFilePermissions")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetListedSubFilePermissions")
            End If
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Wraps one folder in a FolderWorkItem and sends it to the stage-one buffer. Awaiting
    ''' SendAsync makes the walker wait until the buffer accepts or declines the item. A failure is
    ''' logged, and the walk continues with the next folder.
    ''' </summary>
    Private Async Function Traversal(ByVal ServerName As String, ByVal FolderName As String, ByVal blnHidePerm As Boolean, ByVal DomainName As String) As Task

        Try
            Dim tempData As New FolderPipeline.FolderWorkItem
            tempData.blnHidePerm = blnHidePerm
            tempData.ServerName = ServerName
            tempData.DomainName = DomainName
            tempData.FolderName = FolderName
            Await mbufStage1.SendAsync(tempData)
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "Traversal")

        End Try

    End Function

    Private Async Function FileWaitAsync() As Task
        ' After Complete, the buffer accepts no new items, which is why CreateDataflowBlocks runs
        ' again for each root.
        mbufStage1.Complete()
        Dim arrTasks(1) As Task
        arrTasks(0) = mbufStage1.Completion
        arrTasks(1) = mactStage1.Completion
        ' Waiting on the action block's completion as well as the buffer's ensures the queued
        ' items have been handled, not merely passed on.
        Await Task.WhenAll(arrTasks).ConfigureAwait(False)
    End Function
#End Region

End Class
