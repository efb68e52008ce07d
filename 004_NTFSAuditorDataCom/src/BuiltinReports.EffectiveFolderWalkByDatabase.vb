Imports System.Threading.Tasks.Dataflow
Imports System.Windows.Forms
Imports NTFSSecurityManagementSuiteCommon

Partial Public Class BuiltinReports

#Region " Get Share Folders Permissions "
    Public Async Function GetShareFoldersPermissions(ByVal DatabasePath As String, ByVal TableName As String, ByVal ExportTableName As String, ByVal ComputerList() As Object, ByVal IncludeSubFolder() As Object, ByVal IncludeLeafLevelAlone() As Object, ByVal IncludeUptolevel() As Object, ByVal IncludeOnlyonlevel() As Object, ByVal SubfolderLevelList() As Object, ByVal SearchMode() As Object, ByVal SearchString() As Object, ByVal SearchOption As Object) As Task

        Dim sServerName As String = String.Empty
        Try
            Cursor.Current = Cursors.Arrow

            MainTableName = TableName
            ExportTable = ExportTableName
            DatabaseName = "NTFSSABR.ark"

            ' Create Share Folders for the given List of Servers
            cDomainDCInfo = New Dictionary(Of String, DomainDCInfo)
            cGroupMemberS = New List(Of GroupMemeberInfo)

            For iLoop = 0 To ComputerList.GetUpperBound(0) - 1
                If Me.CancelLoop = True Then
                    Exit For
                End If

                sServerName = GetServerNameFromUNCPath(CStr(ComputerList(iLoop)))
                cGroupMemberS.Clear()

                If String.Compare(sServerName, AssignedServerName) <> 0 Then
                    AssignedDomainController = String.Empty
                    AssignedServerName = String.Empty
                    AssignedDomainName = String.Empty
                    ConnectedDomain = String.Empty
                    ConnectedDomainController = String.Empty
                End If

                IncludeUpto = CBool(IncludeUptolevel(iLoop))
                IncludeAfter = CBool(IncludeSubFolder(iLoop))
                IncludeLeaf = CBool(IncludeLeafLevelAlone(iLoop))
                IncludeOnlyon = CBool(IncludeOnlyonlevel(iLoop))
                Subfolderlevel = CInt(SubfolderLevelList(iLoop))

                FullControlPermission = GetPermissionTypeSelected()
                LoadDacl = False

                Await GetShareFolderPermissions(sServerName, CStr(ComputerList(iLoop)), CBool(SearchMode(iLoop)), _
                                                CLng(SubfolderLevelList(iLoop)), SearchOption, CStr(SearchString(iLoop)))
            Next

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetShareFoldersPermissions")
        End Try

    End Function
#End Region

#Region " Complete Folder Traversal "
    Public Async Function CompleteFolderTraversal() As Task

        fnFolderTraversal.Complete()
        Dim TaskList(1) As Task
        TaskList(0) = fnFolderTraversal.Completion
        TaskList(1) = fnFolderPermissions.Completion
        Await Task.WhenAll(TaskList).ConfigureAwait(False)

    End Function
#End Region

#Region " Get Folder Permissions "
    Private Async Function TraversalEffectivePermForFolders(ByVal ServerName As String, ByVal FolderPath As String, ByVal DomainName As String, ByVal blnHidePerm As Boolean) As Task

        Try

            ' Process the Main Folder...
            Dim FolderItem As New FP()
            FolderItem.blnHidePerm = blnHidePerm
            FolderItem.ServerName = ServerName
            FolderItem.DomainName = DomainName
            FolderItem.FolderName = FolderPath
            Await fnFolderTraversal.SendAsync(FolderItem)

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "TraversalEffectivePermForFolders")
            ' Continue processing
        End Try

    End Function

#End Region

#Region " Process Only Directory "
    Private Async Function ProcessEffectiveDirectory(ByVal LoadDacl As Boolean, ByVal sRootFolderPath As String, ByVal ServerName As String, ByVal DomainName As String, ByVal bFullControlPermission As Boolean) As Task

        Dim Directories() As String = Nothing

        Try

            Directories = System.IO.Directory.GetDirectories(sRootFolderPath)

            If txtStopRequest IsNot Nothing AndAlso Not String.IsNullOrEmpty(txtStopRequest.Text.Trim) Then
                CancelLoop = True
                Exit Try

            End If

            If Directories Is Nothing Then Exit Try
            For Each DirName As String In Directories
                '  If search mode is on then this sub directory is processed only if it is matched with search string
                If String.IsNullOrEmpty(DirName) Then Continue For

                If SearchStartStringlist.Count <> 0 Or SearchEndStringlist.Count <> 0 Then
                    If SearchStartStringlist.Count <> 0 Then
                        For Each strSearch In SearchStartStringlist
                            Dim sPath As String = GetPathNameFromUNCPath(DirName)
                            If sPath.StartsWith(strSearch, StringComparison.InvariantCultureIgnoreCase) Then
                                GoTo ContinueLoop
                            End If

                        Next
                    End If

                    If SearchEndStringlist.Count <> 0 Then
                        For Each strSearch In SearchEndStringlist
                            Dim ssiiii As String = GetPathNameFromUNCPath(DirName)
                            If ssiiii.EndsWith(strSearch, StringComparison.InvariantCultureIgnoreCase) Then
                                GoTo ContinueLoop
                            End If

                        Next
                    End If
                End If

                ' -------------------------------------
                ' Process the Sub folders...
                If CancelLoop Then Exit For
                DisplayStatusMessage(CurrentRootPath, DirName, "", False, False)

                Await TraversalEffectivePermForFolders(ServerName, DirName, DomainName, bFullControlPermission)


                ' Get Dacl for only ProcessEffectivePermThoroughOrCurrentPerm

                If LoadDacl = True Then

                    Await ProcessEffectiveDirectory(LoadDacl, DirName, ServerName, DomainName, bFullControlPermission)

                End If


ContinueLoop:
                If Err.Number <> 0 Then
                    ' Log into the Error file
                End If
            Next DirName ' Go for next level folder...
Exit_Try:
        Catch ex As Exception
            Dim ErrorDesc As String = String.Empty
            ErrorDesc = ex.Message
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ProcessDirectory")
            WriteToLog(Err.Number, "Folder Path: " & sRootFolderPath, "Built-in Reports", "ProcessDirectory")
            Dim MessageLevel As String = String.Empty
            Dim ExceptionReason As String = String.Empty
            Dim Consequences As String = String.Empty
            GetErrorDetailsForSaving(False, CurrentRootPath, sRootFolderPath, MessageLevel, ExceptionReason, Consequences)
            If ADConnectionManager.BackEndDatabase = enumDataBaseOption.AuditorSqlServer Then

                If ErrorDesc = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then
                    ErrorDesc = "The specified path, file name, or both are too long."
                End If

                If MessageLevel.Length >= 240 Then
                    MessageLevel = MessageLevel.Substring(0, 200)
                End If

                If Consequences.Length >= 240 Then
                    Consequences = Consequences.Substring(0, 200)
                End If

                If sRootFolderPath.Length >= 240 Then
                    sRootFolderPath = sRootFolderPath.Substring(0, 170)
                End If

            End If

            StoreFolderProperties(MainTable, ServerName, MessageLevel & " <" & ErrorDesc & "> ", Consequences & " <" & ErrorDesc & "> ", sRootFolderPath & " <" & ErrorDesc & "> ", String.Empty, String.Empty, String.Empty, True)


            AddExportDirectPermissionDetails(ExportTable, ServerName, MessageLevel & " <" & ErrorDesc & "> ", Consequences & " <" & ErrorDesc & "> ", sRootFolderPath & " <" & ErrorDesc & "> ", String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, True, String.Empty, String.Empty)

        End Try

    End Function

#End Region
#Region " Process Effective Directory "
    Private Async Function ProcessEffectiveDirectoryUptoLevel(ByVal fromlevel As Long, ByVal uptolevel As Int32, ByVal LoadDacl As Boolean, ByVal sFolderPath As String,
                                                            ByVal ServerName As String, ByVal DomainName As String, ByVal bFullControlPermission As Boolean) As Task

        Dim Directories() As String = Nothing

        Try
            If fromlevel > uptolevel Then Exit Try
            If String.Equals(CurrentRootPath, sFolderPath, StringComparison.InvariantCultureIgnoreCase) = False Then
                Await TraversalEffectivePermForFolders(ServerName, sFolderPath, DomainName, bFullControlPermission)
            End If

            Directories = System.IO.Directory.GetDirectories(sFolderPath)

            If txtStopRequest IsNot Nothing AndAlso Not String.IsNullOrEmpty(txtStopRequest.Text.Trim) Then
                CancelLoop = True
                Exit Try

            End If

            If Directories Is Nothing Then Exit Try

            ' Call again and again until we reach allowed level..
            Dim sDirName As String = Nothing


            For Each sDirName In Directories
                If String.IsNullOrEmpty(sDirName) Then Continue For

                If SearchStartStringlist.Count <> 0 Or SearchEndStringlist.Count <> 0 Then


                    If SearchStartStringlist.Count <> 0 Then
                        For Each strSearch In SearchStartStringlist
                            Dim sPath As String = GetPathNameFromUNCPath(sDirName)
                            If sPath.StartsWith(strSearch, StringComparison.InvariantCultureIgnoreCase) Then
                                GoTo ContinueLoop
                            End If

                        Next
                    End If

                    If SearchEndStringlist.Count <> 0 Then
                        For Each strSearch In SearchEndStringlist
                            Dim ssiiii As String = GetPathNameFromUNCPath(sDirName)
                            If ssiiii.EndsWith(strSearch, StringComparison.InvariantCultureIgnoreCase) Then
                                GoTo ContinueLoop
                            End If


                        Next
                    End If

                End If

                ' -------------------------------------
                If CancelLoop Then Exit For
                DisplayStatusMessage(CurrentRootPath, sDirName, "", False, False)

                ' -------------------------------------

                ' Call again and again for its subfolders
                If LoadDacl = True Then
                    Await ProcessEffectiveDirectoryUptoLevel(fromlevel + 1, uptolevel, LoadDacl, sDirName, ServerName, DomainName, bFullControlPermission)
                End If
ContinueLoop:
                If Err.Number <> 0 Then
                    ' Log into the Error file
                End If
            Next sDirName ' Go for next level folder...
Exit_Try:
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ProcessEffectiveDirectoryUptoLevel")
            WriteToLog(Err.Number, "Folder Path: " & sFolderPath, "Built-in Reports", "ProcessEffectiveDirectoryUptoLevel")
            Dim ErrorDesc As String = String.Empty
            Dim MessageLevel As String = String.Empty
            Dim ExceptionReason As String = String.Empty
            Dim Consequences As String = String.Empty
            ErrorDesc = ex.Message
            GetErrorDetailsForSaving(False, CurrentRootPath, sFolderPath, MessageLevel, ExceptionReason, Consequences)
            If ADConnectionManager.BackEndDatabase = enumDataBaseOption.AuditorSqlServer Then
                If ErrorDesc = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then
                    ErrorDesc = "The specified path, file name, or both are too long."
                End If

                If MessageLevel.Length >= 240 Then
                    MessageLevel = MessageLevel.Substring(0, 200)
                End If

                If Consequences.Length >= 240 Then
                    Consequences = Consequences.Substring(0, 200)
                End If

                If sFolderPath.Length >= 240 Then
                    sFolderPath = sFolderPath.Substring(0, 170)
                End If

            End If
            StoreFolderProperties(MainTable, ServerName, MessageLevel & " <" & ErrorDesc & "> ", Consequences & " <" & ErrorDesc & "> ", sFolderPath & " <" & ErrorDesc & "> ", String.Empty, String.Empty, String.Empty, True)
            AddExportDirectPermissionDetails(ExportTable, ServerName, MessageLevel & " <" & ErrorDesc & "> ", Consequences & " <" & ErrorDesc & "> ", sFolderPath & " <" & ErrorDesc & "> ", String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, True, String.Empty, String.Empty)


        End Try

    End Function

#End Region
#Region " Process Effective Directory For Only Level "
    Private Async Function ProcessEffectiveDirectoryOnlyLevel(ByVal fromlevel As Long, ByVal Onlylevel As Int32, ByVal LoadDacl As Boolean, ByVal sFolderPath As String,
                                                            ByVal ServerName As String, ByVal DomainName As String, ByVal bFullControlPermission As Boolean) As Task

        Dim Directories() As String = Nothing
        Try
            If fromlevel = Onlylevel Then
                If (String.Equals(CurrentRootPath, sFolderPath, StringComparison.InvariantCultureIgnoreCase)) = False Then
                    Await TraversalEffectivePermForFolders(ServerName, sFolderPath, DomainName, bFullControlPermission)
                End If
            End If
            Directories = System.IO.Directory.GetDirectories(sFolderPath)

            If txtStopRequest IsNot Nothing AndAlso Not String.IsNullOrEmpty(txtStopRequest.Text.Trim) Then
                CancelLoop = True
                Exit Try

            End If

            If Directories Is Nothing Then Exit Try

            Dim dirName As String
            ' Call again and again until we reach allowed level..

            For Each dirName In Directories
                If String.IsNullOrEmpty(dirName) Then Continue For

                If SearchStartStringlist.Count <> 0 Or SearchEndStringlist.Count <> 0 Then


                    If SearchStartStringlist.Count <> 0 Then
                        For Each strSearch In SearchStartStringlist
                            Dim sPath As String = GetPathNameFromUNCPath(dirName)
                            If sPath.StartsWith(strSearch, StringComparison.InvariantCultureIgnoreCase) Then
                                GoTo ContinueLoop
                            End If

                        Next
                    End If

                    If SearchEndStringlist.Count <> 0 Then
                        For Each strSearch In SearchEndStringlist
                            Dim ssiiii As String = GetPathNameFromUNCPath(dirName)
                            If ssiiii.EndsWith(strSearch, StringComparison.InvariantCultureIgnoreCase) Then
                                GoTo ContinueLoop
                            End If


                        Next
                    End If

                End If

                If CancelLoop Then Exit For
                DisplayStatusMessage(CurrentRootPath, dirName, "", False, False)

                If LoadDacl = True Then

                    ' Call again and again for its subfolders
                    Await ProcessEffectiveDirectoryOnlyLevel(fromlevel + 1, Onlylevel, LoadDacl, dirName, ServerName, DomainName, bFullControlPermission)
                End If
ContinueLoop:
                If Err.Number <> 0 Then
                    ' Log into the Error file
                End If
            Next ' Go for next level folder...
Exit_Try:
        Catch ex As Exception

            Dim ErrorDesc As String = String.Empty
            Dim MessageLevel As String = String.Empty
            Dim ExceptionReason As String = String.Empty
            Dim Consequences As String = String.Empty
            ErrorDesc = ex.Message
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ProcessEffectiveDirectoryUptoLevel")
            WriteToLog(Err.Number, "Folder Path: " & sFolderPath, "Built-in Reports", "ProcessEffectiveDirectoryUptoLevel")

            GetErrorDetailsForSaving(False, CurrentRootPath, sFolderPath, MessageLevel, ExceptionReason, Consequences)
            If ADConnectionManager.BackEndDatabase = enumDataBaseOption.AuditorSqlServer Then
                If ErrorDesc = "The specified path, file name, or both are too long. The fully qualified file name must be less than 260 characters, and the directory name must be less than 248 characters." Then
                    ErrorDesc = "The specified path, file name, or both are too long."
                End If

                If MessageLevel.Length >= 240 Then
                    MessageLevel = MessageLevel.Substring(0, 200)
                End If

                If Consequences.Length >= 240 Then
                    Consequences = Consequences.Substring(0, 200)
                End If

                If sFolderPath.Length >= 240 Then
                    sFolderPath = sFolderPath.Substring(0, 170)
                End If

            End If
            StoreFolderProperties(MainTable, ServerName, MessageLevel & " <" & ErrorDesc & "> ", Consequences & " <" & ErrorDesc & "> ", sFolderPath & " <" & ErrorDesc & "> ", String.Empty, String.Empty, String.Empty, True)
            AddExportDirectPermissionDetails(ExportTable, ServerName, MessageLevel & " <" & ErrorDesc & "> ", Consequences & " <" & ErrorDesc & "> ", sFolderPath & " <" & ErrorDesc & "> ", String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, True, String.Empty, String.Empty)


        End Try

    End Function

#End Region

End Class
