' Walks the folders below a share to collect effective permissions, queuing work into TPL Dataflow
' blocks. Two recursive walkers choose which folders to traverse: one takes folders deeper than a
' parent level, the other takes folders with no subfolders. Each walker filters subfolders by
' start and end path patterns, hands every remaining one to SetupDataFlowSubFolder, and writes an
' error row to both report tables when a folder fails. GetShareFilePermissionsAsync drives shares
' one at a time, and FindSubFilePermissionsAsync picks the level mode for one root.
' TraversalEffectiveFileAsync posts into UserDataBlock, which ProcessAsinc0 completes and drains
' together with ResultBlock, so all posting must finish before ProcessAsinc0 runs.
Imports System.IO
Imports System.Threading.Tasks.Dataflow
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Wordprocessing
Imports DocumentFormat.OpenXml.Spreadsheet
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports System.DirectoryServices
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class BuiltinReports


    ''' <summary>
    ''' Recursive walk that traverses Dir itself only once the walk is deeper than ParentLevel, then
    ''' queues and (when isIncludeMem is set) descends into each subfolder with FolderLevel one
    ''' higher.
    ''' </summary>
    Public Async Function ProcessEffectiveDirectoryAfterLevel(ByVal FolderLevel As Int64, ByVal ParentLevel As Int64, ByVal isIncludeMem As Boolean, ByVal Dir As String, ByVal RootDirectory As Int64, ByVal IncludeSubFolder As Boolean, ByVal SubfolderLevel As Int64) As Task

        Try

            ' For example, with ParentLevel 2, a call at FolderLevel 3 traverses Dir but one at
            ' FolderLevel 2 does not; the server root itself is never traversed here.
            If ParentLevel < FolderLevel AndAlso String.Equals(ServerName, Dir, StringComparison.InvariantCultureIgnoreCase) = False Then
                Await Me.TraversalEffectivePermForFolders(RootDirectory, Dir, IncludeSubFolder, SubfolderLevel)
            End If

            Dim SubDirectories As String()
            ' Throws for access-denied or overlong paths; the Catch below turns that into an error
            ' row instead of ending the caller's walk.
            SubDirectories = System.IO.Directory.GetDirectories(Dir)

            ' The DFS check comes after Dir's own traversal, and it sets the shared blDFSfolder
            ' flag so that other levels of the recursion stop too.
            If (isDfsFolder Is Nothing) = False AndAlso String.IsNullOrEmpty(isDfsFolder.Text.Trim()) = False Then
                blDFSfolder = True
                Exit Function
            End If

            If SubDirectories Is Nothing = False Then

                ' GoTo NextSubFolder acts as a continue, skipping the current subfolder and moving
                ' to the next one.
                For Each SubDirectory As String In SubDirectories

                    If String.IsNullOrEmpty(SubDirectory) Then

                        GoTo NextSubFolder

                    End If
                    ' A subfolder is excluded when its path name starts with any start pattern or
                    ' ends with any end pattern, compared case-insensitively; with both lists
                    ' empty, nothing is filtered.
                    If Me.SearchStartStringlist.Count <> 0 = True Or Me.SearchEndStringlist.Count <> 0 = True Then

                        'Search Start part
                        If Me.SearchStartStringlist.Count <> 0 Then
                            For Each value As String In Me.SearchStartStringlist
                                ' Matching is done on the path name GetPathNameFromUNCPath
                                ' extracts, not on the raw UNC string returned by GetDirectories.
                                Dim StartStr As String = Me.GetPathNameFromUNCPath(SubDirectory)
                                If StartStr.StartsWith(value, StringComparison.InvariantCultureIgnoreCase) Then
                                    GoTo NextSubFolder
                                End If
                            Next
                        End If

                        'Search End Part
                        If Me.SearchEndStringlist.Count <> 0 Then
                            For Each value As String In Me.SearchEndStringlist
                                Dim EndStr As String = Me.GetPathNameFromUNCPath(SubDirectory)
                                If EndStr.EndsWith(value, StringComparison.InvariantCultureIgnoreCase) Then
                                    GoTo NextSubFolder
                                End If
                            Next
                        End If
                    End If


                    ' blDFSfolder is instance state, so once any call sets it, this loop abandons
                    ' the remaining siblings and jumps past the Try to the end of the function.
                    If blDFSfolder = True Then

                        GoTo ExitSub

                    End If

                    ' The subfolder is queued for processing whether or not the walk descends into
                    ' it.
                    Me.SetupDataFlowSubFolder(Me.ServerName, SubDirectory, "", False, False)
                    If isIncludeMem = True Then
                        Await Me.ProcessEffectiveDirectoryAfterLevel(FolderLevel + 1, ParentLevel, isIncludeMem, SubDirectory, RootDirectory, IncludeSubFolder, SubfolderLevel)
                    End If
NextSubFolder:
                    If Not Err.Number = 0 Then
                    End If
                Next
            End If

        Catch e As Exception

            ' The message is copied so that it can be shortened for SQL Server without changing
            ' what is logged.
            Dim ErrorMessage As String
            ErrorMessage = String.Empty
            ErrorMessage = e.Message

            Me.WriteToLog(CInt(Err.Number), e.Message, "Built-in Reports", "ProcessEffectiveDirectoryUptoLevel")
            Me.WriteToLog(CInt(Err.Number), "Folder Path: " & Dir, "Built-in Reports", "ProcessEffectiveDirectoryUptoLevel")

            Dim ResourceName As String = String.Empty
            Dim SamAccountname As String = String.Empty
            Dim DomainName As String = String.Empty
            ' ResourceName and DomainName start empty; whatever this call leaves in them goes into
            ' the error rows below.
            Me.GetErrorDetailsForSaving(False, ServerName, Dir, ResourceName, SamAccountname, DomainName)
            ' Only for the SQL Server backend are values cut down: for example, a 250-character
            ' folder path keeps its first 170 characters and a 245-character resource name keeps
            ' 200, leaving room for the appended message.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.DatabaseType.SqlServer2008 Then
                If ErrorMessage = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then
                    ErrorMessage = "The specified path, file name, or both are too long."
                End If
                If ResourceName.Length >= 240 Then
                    ResourceName = ResourceName.Substring(0, 200)
                End If
                If DomainName.Length >= 240 Then
                    DomainName = DomainName.Substring(0, 200)
                End If
                If Dir.Length >= 240 Then
                    Dir = Dir.Substring(0, 170)
                End If

            End If

            ' The same error row goes to both MainTable and AuditTable, with the message appended
            ' in angle brackets to the name, domain and path fields.
            Me.PrintPermissions(Me.MainTable, RootDirectory, ResourceName & " <" & ErrorMessage & "> ", DomainName & " <" & ErrorMessage & "> ", Dir & " <" & ErrorMessage & "> ", "", "", "", True)
            Me.PrintUserAnalyzerPermissions(Me.AuditTable, RootDirectory, ResourceName & " <" & ErrorMessage & "> ", DomainName & " <" & ErrorMessage & "> ", Dir & " <" & ErrorMessage & "> ", "", "", "", "", "", "", "", "", True, "", "")

        End Try

ExitSub:

    End Function


    ''' <summary>
    ''' Recursive walk that traverses only folders without subfolders, so permissions are reported
    ''' at the leaves while every subfolder is still queued and descended into when isIncludeMem is
    ''' set.
    ''' </summary>
    Public Async Function ProcessEffectiveDirectoryLeafLevel(ByVal FolderLevel As Int64, ByVal ParentLevel As Int64, ByVal isIncludeMem As Boolean, ByVal Dir As String, ByVal RootDirectory As Int64, ByVal IncludeSubFolder As Boolean, ByVal SubfolderLevel As Int64) As Task

        Try

            Dim SubDirectories As String()
            SubDirectories = System.IO.Directory.GetDirectories(Dir)

            ' A folder is a leaf when GetDirectories returns no entries; the server root is
            ' skipped even if it has no subfolders.
            If SubDirectories.Count = 0 = True Then

                If String.Equals(ServerName, Dir, StringComparison.InvariantCultureIgnoreCase) = False Then
                    Await Me.TraversalEffectivePermForFolders(RootDirectory, Dir, IncludeSubFolder, SubfolderLevel)
                End If

            End If

            ' As in the after-level walk, DFS detection sets the shared flag and ends this call
            ' before any subfolder is queued.
            If (isDfsFolder Is Nothing) = False AndAlso String.IsNullOrEmpty(isDfsFolder.Text.Trim()) = False Then
                blDFSfolder = True
                Exit Function
            End If

            If SubDirectories Is Nothing = False Then

                For Each SubDirectory As String In SubDirectories

                    If String.IsNullOrEmpty(SubDirectory) Then

                        GoTo NextSubFolder

                    End If
                    If Me.SearchStartStringlist.Count <> 0 = True Or Me.SearchEndStringlist.Count <> 0 = True Then

                        'Search Start part
                        If Me.SearchStartStringlist.Count <> 0 Then
                            For Each value As String In Me.SearchStartStringlist
                                Dim StartStr As String = Me.GetPathNameFromUNCPath(SubDirectory)
                                If StartStr.StartsWith(value, StringComparison.InvariantCultureIgnoreCase) Then
                                    GoTo NextSubFolder
                                End If
                            Next
                        End If

                        'Search End Part
                        If Me.SearchEndStringlist.Count <> 0 Then
                            For Each value As String In Me.SearchEndStringlist
                                Dim EndStr As String = Me.GetPathNameFromUNCPath(SubDirectory)
                                If EndStr.EndsWith(value, StringComparison.InvariantCultureIgnoreCase) Then

                                    GoTo NextSubFolder

                                End If
                            Next
                        End If
                    End If


                    If blDFSfolder = True Then

                        GoTo ExitSub

                    End If

                    Me.SetupDataFlowSubFolder(Me.ServerName, SubDirectory, "", False, False)


                    If isIncludeMem = True Then
                        ' FolderLevel is passed on one higher, but this walk decides what to
                        ' traverse only by the leaf test above.
                        Await Me.ProcessEffectiveDirectoryLeafLevel(FolderLevel + 1, ParentLevel, isIncludeMem, SubDirectory, RootDirectory, IncludeSubFolder, SubfolderLevel)
                    End If
NextSubFolder:
                    If Not Err.Number = 0 Then
                    End If
                Next
            End If

        Catch e As Exception

            Dim ErrorMessage As String
            ErrorMessage = String.Empty
            ErrorMessage = e.Message

            Me.WriteToLog(CInt(Err.Number), e.Message, "Built-in Reports", "ProcessEffectiveDirectoryUptoLevel")
            Me.WriteToLog(CInt(Err.Number), "Folder Path: " & Dir, "Built-in Reports", "ProcessEffectiveDirectoryUptoLevel")

            Dim ResourceName As String = String.Empty
            Dim SamAccountname As String = String.Empty
            Dim DomainName As String = String.Empty
            ' Error handling matches the after-level walk: SQL Server truncation, then one error
            ' row in each report table.
            Me.GetErrorDetailsForSaving(False, ServerName, Dir, ResourceName, SamAccountname, DomainName)
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.DatabaseType.SqlServer2008 Then
                If ErrorMessage = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then
                    ErrorMessage = "The specified path, file name, or both are too long."
                End If
                If ResourceName.Length >= 240 Then
                    ResourceName = ResourceName.Substring(0, 200)
                End If
                If DomainName.Length >= 240 Then
                    DomainName = DomainName.Substring(0, 200)
                End If
                If Dir.Length >= 240 Then
                    Dir = Dir.Substring(0, 170)
                End If

            End If

            Me.PrintPermissions(Me.MainTable, RootDirectory, ResourceName & " <" & ErrorMessage & "> ", DomainName & " <" & ErrorMessage & "> ", Dir & " <" & ErrorMessage & "> ", "", "", "", True)
            Me.PrintUserAnalyzerPermissions(Me.AuditTable, RootDirectory, ResourceName & " <" & ErrorMessage & "> ", DomainName & " <" & ErrorMessage & "> ", Dir & " <" & ErrorMessage & "> ", "", "", "", "", "", "", "", "", True, "", "")

        End Try

ExitSub:

    End Function


    ''' <summary>
    ''' Marks UserDataBlock as accepting no more input and waits until it and ResultBlock have
    ''' finished everything already posted; the continuation need not resume on the caller's
    ''' context.
    ''' </summary>
    Public Async Function ProcessAsinc0(ByVal source As Queue(Of EligibleUsersData)) As Task
        UserDataBlock.Complete()
        Await Task.WhenAll(UserDataBlock.Completion, ResultBlock.Completion).ConfigureAwait(False)
    End Function
    ''' <summary>
    ''' The ServerName parameter shadows the member of the same name; only the parameter goes into
    ''' the posted record.
    ''' </summary>
    Public Async Function TraversalEffectiveFileAsync(ByVal ServerName As String, ByVal FolderName As String, ByVal DomainName As String, ByVal blnHidePerm As Boolean) As Task
        Try
            Dim myData As New EligibleUsersData
            myData.blnHidePerm = blnHidePerm
            myData.ServerName = ServerName
            myData.DomainName = DomainName
            myData.FolderName = FolderName

            ' SendAsync waits while the block cannot yet accept the item; after ProcessAsinc0 has
            ' called Complete, the block declines new items.
            Await UserDataBlock.SendAsync(myData)

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "TraversalEffectiveFileAsync")
        End Try

    End Function


    ''' <summary>
    ''' The object arrays are parallel, one entry per share, and each must have an element at every
    ''' index the loop reads.
    ''' </summary>
    Public Async Function GetShareFilePermissionsAsync(ByVal ReportTable As DataTable, ByVal AuditTable As DataTable, ByVal SharePE As Object(), ByVal IncludeUpto As Object(), ByVal IncludeAfter As Object(), ByVal IncludeOnlyOn As Object(), ByVal IncWOE As Object(), ByVal Subfolders As Object(), ByVal WScanSubFolders As Object(), ByVal RTDownGradeFolder As Object(), ByVal Input As String) As Task

        Dim strServer As String = String.Empty

        Try

            ' DCName is rebuilt on every run, so domain controller lookups are cached per run.
            Me.ReportTable = ReportTable
            Me.AuditTable = AuditTable
            Me.DatabaseName = "NTFSSABR.ark"
            Me.DCName = New Dictionary(Of String, DomainDCInfo)

            ' The loop's bound is one below SharePE's upper bound; for example, a four-element
            ' array (upper bound 3) processes indices 0, 1 and 2.
            For I = 0 To SharePE.GetUpperBound(0) - 1
                strServer = GetServerNameFromUNCPath(CStr(SharePE(I)))
                ' When the server changes from the previous share (ordinal, case-sensitive
                ' compare), cached server, domain and controller assignments are cleared so they
                ' are resolved again.
                If String.Compare(strServer, Me.AssignedServerName) <> 0 Then
                    Me.AssignedDomainController = String.Empty
                    Me.AssignedServerName = String.Empty
                    Me.AssignedDomainName = String.Empty
                    Me.OrgDCServerName = String.Empty
                    Me.OrgDomainName = String.Empty
                End If
                ' The flags are copied onto the instance because the walkers read them from there;
                ' IncludeOnlyOn feeds IncludeLeaf and IncWOE feeds IncludeOnlyon.
                Me.IncludeUpto = CBool(IncludeUpto(I))
                Me.IncludeAfter = CBool(IncludeAfter(I))
                Me.IncludeLeaf = CBool(IncludeOnlyOn(I))
                Me.IncludeOnlyon = CBool(IncWOE(I))
                Me.Subfolderlevel = CInt(Subfolders(I))
                ' Each share gets a fresh connection, and any earlier stop request is cleared.
                Me.FreeCon = Me.AssignNewConnection()
                Me.blnStopProcess = False

                ' Shares run one after another; an exception from any share ends the loop, so
                ' later shares are not processed.
                Await Me.ProcessShareFilePermission(strServer, CStr(SharePE(I)), CBool(WScanSubFolders(I)), CLng(Subfolders(I)), Input, CStr(RTDownGradeFolder(I)))
            Next



        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetShareFilePermissionsAsync")
        End Try


    End Function

    Public Async Function FindSubFilePermissionsAsync(ByVal ServerName As String, ByVal FolderName As String, ByVal AppendOutputToTable As Boolean, ByVal result As Int64, ByVal RootDirectory As Int64, ByVal Input As String) As Task

        Dim results As New List(Of String)
        Dim RecCollectOn As Boolean = False
        Dim pt As Object = Nothing
        Dim sd As System.Data.DataTable = Nothing
        Dim ObjectDict As Object = Nothing
        Dim DomainName As String = String.Empty
        Dim DCName As String = String.Empty
        Dim UserName As String = String.Empty
        Dim Password As String = String.Empty
        Dim blnControllerHasRights As Boolean

        Try

            ' From here on, Me.ServerName holds the folder path, while the ServerName parameter
            ' still holds the server passed in.
            Me.ServerName = FolderName
            If String.IsNullOrEmpty(Input) = False Then
                ' The controller for the domain named by Input is looked up once and cached under
                ' its upper-cased name; a failed lookup is only logged, and processing continues.
                Me.GetDomainControlerAndDomainName(Input, ObjectDict, DCName, UserName, Password, blnControllerHasRights)
                If DCName = "" Then
                    Me.WriteToLog(0, "Unable to find domain controller for " & Input & " .The reported information may be incorrect", "Built-in Reports", "GetListedSubFilePermissions")
                Else
                    If Me.DCName.ContainsKey(Input.ToUpper) = False Then
                        Me.DCName.Add(Input.ToUpper, New DomainDCInfo With {.DCName = DCName, .DomainName = Input, .UserName = UserName, .Password = Password, .IsHasRights = blnControllerHasRights})
                    End If
                End If
            End If

            Me.AssignedDomainName = Input
            ' The root folder itself is queued, printed and saved before any subfolder walk
            ' starts.
            Me.SetupDataFlowSubFolder(Me.ServerName, Me.ServerName, "", False, False)

            Me.PrintEffectiveFilePermissions(RootDirectory, Me.ServerName, ServerName, Me.AssignedDomainName)
            Me.GetSaveAndClosePreviewData()


            ' VB And and Or evaluate both sides; the full directory walk runs only when output is
            ' appended, no level is given (result 0) and leaf mode is off.
            If AppendOutputToTable And result = 0 And Me.IncludeLeaf = False Then
                Await Me.ProcessDirectoryForEffectiveFile(Me.ServerName, RootDirectory, ServerName, AppendOutputToTable, Me.AssignedDomainName)

            Else

                ' Otherwise the first set flag wins, in the order Upto, Onlyon, After, Leaf; for
                ' example, with result 0, appending off and IncludeLeaf False, no subfolder walk
                ' runs at all.
                If result <> 0 Or Me.IncludeLeaf Then
                    If Me.IncludeUpto Then
                        Await Me.ProcessDirectoryForEffectiveFileUptoLevel(0, result, FolderName, RootDirectory, ServerName, Me.AssignedDomainName)

                    ElseIf Me.IncludeOnlyon Then
                        Await Me.ProcessDirectoryForEffectiveFileOnlyLevel(0, result, FolderName, RootDirectory, ServerName, Me.AssignedDomainName)

                    ElseIf Me.IncludeAfter Then
                        Await Me.ProcessDirectoryForEffectiveFileAfterLevel(0, result, FolderName, RootDirectory, ServerName, Me.AssignedDomainName)

                    ElseIf Me.IncludeLeaf Then

                        Await Me.ProcessDirectoryForEffectiveFileLeafLevel(0, result, FolderName, RootDirectory, ServerName, Me.AssignedDomainName)

                    End If
                End If
            End If
            ' Runs after whichever walk ran, including when none did.
            Await Me.EffectiveFileDetails()

            If Me.IncludeMember Then
                Me.GetSavePrefMemberDetailsInFile(Me.AuditTable)
            End If


        Catch ex As Exception
            ' Access-denied failures get a fixed log message, while all other exceptions log the
            ' Err description.
            If TypeOf ex Is UnauthorizedAccessException Then
                Me.WriteToLog(Err.Number, "Access is denied", "Built-in Reports", "FindSubFilePermissionsAsync")
            Else
                Me.WriteToLog(Err.Number, Err.Description, "Built-in Reports", "FindSubFilePermissionsAsync")
            End If
        Finally

        End Try

    End Function


End Class
