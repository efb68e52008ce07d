' Runs the folder, file and share built-in audit reports over the configured root paths. Each
' entry loop copies one path's options from parallel per-path lists into shared class-level
' settings. It clears cached credentials when the server changes, then awaits a per-root search.
' The per-root search registers the root, sets audit filters and initialization, picks a traversal
' from the hide flag and subfolder level, and finally awaits PowerSearchDetails. The traversal
' helpers only wrap a folder into an AuditItem and post it to the AuditItemBlock dataflow block,
' so the actual auditing happens in whatever consumes that block.
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Security.AccessControl
Imports System.Threading.Tasks.Dataflow

Partial Public Class BuiltinReports

#Region "Common for Folder and Share Audit Reports"
    ''' <summary>
    ''' Share-permission pass: ShareList is emptied before each path, so its contents always belong
    ''' to the path being searched.
    ''' </summary>
    Async Function GetSharePermissionsForFolders(Text As String) As Task
        Dim strServerName As String = String.Empty
        Try
            Cursor.Current = Cursors.Arrow
            ReportCategory = SelectedReportCategory
            ReportSubCategory = SelectedReportSubCategory
            DatabaseName = "NTFSSABR.ark"
            ' Each run starts with an empty domain-controller dictionary, so entries collected by
            ' an earlier run are not reused.
            DomainControllers = New Dictionary(Of String, DomainDCInfo)
            Dim i As Integer
            ' The loop stops at GetUpperBound(0) - 1. With five paths the upper bound is 4, so
            ' indices 0 to 3 are visited and index 4 is not.
            For i = 0 To FolderPaths.GetUpperBound(0) - 1
                ShareList.Clear()
                ' Cancellation is checked only between paths, so a path whose search has started
                ' runs to completion first.
                If IsCancelled Then Exit For
                strServerName = GetServerNameFromUNCPath(FolderPaths(i))
                ' These shared fields are read by the downstream search code. They must be set
                ' from index i before the await, because the search does not receive them as
                ' arguments.
                IncludeUpto = IncludeUptoList(i)
                IncludeAfter = IncludeAfterList(i)
                IncludeLeaf = IncludeLeafList(i)
                IncludeOnlyon = IncludeOnlyonList(i)
                Subfolderlevel = SubFolderLevelList(i)
                Await SearchSharePermissionsForFolder(strServerName, FolderPaths(i), HidePermissionList(i), SubFolderLevelList(i), SelectedAuditRights, SignDenyList(i))
            Next
        Catch ex As Exception
            ' An exception here leaves the loop, so the remaining paths are not searched. It is
            ' only logged and never rethrown to the caller.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "GetSharePermissionsForFolders")
        End Try
    End Function
#End Region

#Region "Folder Audit Built-in Report"

    ''' <summary>
    ''' Packs one folder's hide flag, server, domain and path into an AuditItem and hands it to the
    ''' pipeline. Awaiting SendAsync pauses the caller while the block postpones the message, which
    ''' gives back-pressure when the block is busy.
    ''' </summary>
    Async Function TraversalFoldersForAuditDetails(ByVal blnHidePerm As Boolean, ByVal ServerName As String, ByVal DomainName As String, ByVal ParentDirectory As String) As Task
        Try
            Dim folderItem As New AuditWorker.Data.AuditItem
            folderItem.blnHidePerm = blnHidePerm
            folderItem.ServerName = ServerName
            folderItem.DomainName = DomainName
            folderItem.FolderName = ParentDirectory
            Await AuditItemBlock.SendAsync(folderItem)
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "TraversalFoldersForAuditDetails")
        End Try
    End Function

    ''' <summary>
    ''' Per-root folder audit. RootFolderPath is shared state that is overwritten for each root, so
    ''' roots must be searched one at a time, as the awaiting callers do.
    ''' </summary>
    Async Function SearchSubFolderAuditPermissions(ByVal strServerName As String, ByVal ParentDirectory As String, ByVal blnhidediablepermssion As Boolean, ByVal SubFolderLevel As Long, ByVal selectAuditRightsPermission As String, ByVal SignDeny As String) As Task
        Dim GlobalFolderFilesCollection As New List(Of String)
        Dim blnFolderSuccessfull As Boolean = Nothing
        Dim AbortedBy As String = Nothing
        Dim SubFolderHeader As String = Nothing
        Dim FolderPercentageHeader As String = Nothing
        Dim strFolderStatus As String = String.Empty
        Try
            RootFolderPath = ParentDirectory

            ' The root is registered as a folder entry before any filtering or traversal, so it is
            ' listed even when no subfolders are walked.
            AddFolderEntry(RootFolderPath, RootFolderPath, "", False, False)

            ' The filter is set up from the deny and rights selections before the audit is
            ' initialized and before any directory is processed.
            SetFolderAuditFilter(SignDeny, RootFolderPath, selectAuditRightsPermission)
            InitializeFolderAudit()

            ' Example: hide = True, level = 0, leaf = False audits only the root. Level 3 with
            ' IncludeUpto walks depths 0 to 3. Hide = False with level 0 and no leaf walks nothing
            ' and goes straight to PowerSearchDetails.
            If blnhidediablepermssion And SubFolderLevel = 0L And IncludeLeaf = False Then

                'traverse only parent folder
                Await ProcessDirectoryForAudit(blnhidediablepermssion, RootFolderPath, SignDeny, selectAuditRightsPermission)

            ElseIf SubFolderLevel <> 0L Or IncludeLeaf Then

                If IncludeUpto Then
                    ' AssignedDomainName may be an empty string here, because the caller clears it
                    ' whenever the server changes.
                    Await ProcessDirectoryAuditUptoLevel(0, SubFolderLevel, blnhidediablepermssion, RootFolderPath, SignDeny, selectAuditRightsPermission, AssignedDomainName)
                ElseIf IncludeOnlyon Then
                ElseIf IncludeAfter Then
                ElseIf IncludeLeaf Then
                End If

            End If
            ' Runs after any traversal in every branch, unless an exception was thrown first.
            Await PowerSearchDetails()

        Catch ex As Exception

            ' An access-denied error gets a fixed access-denied message. All other errors keep their own
            ' description.
            If TypeOf ex Is UnauthorizedAccessException Then
                WriteToLog(Err.Number, "Acess is denied", "Built-in Reports", "SearchSubFolderAuditPermissions")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchSubFolderAuditPermissions")
            End If

        End Try
    End Function
    ''' <summary>
    ''' Folder-audit entry. It marks the run as an audit report and processes each configured path
    ''' in turn, using the per-path lists rather than its own parameters.
    ''' </summary>
    Async Function SearchShareFoldersAuditPermissions(ByVal ParentDirectory As String, ByVal blnhidediablepermssion As Boolean, ByVal SubFolderLevel As Long, ByVal selectAuditRightsPermission As String, ByVal SignDeny As String) As Task
        Dim strServerName As String = String.Empty
        Try
            Cursor.Current = Cursors.Arrow
            ReportCategory = SelectedReportCategory
            ReportSubCategory = SelectedReportSubCategory
            IsAuditReport = True
            Dim i As Integer
            For i = 0 To FolderPaths.GetUpperBound(0) - 1
                If IsCancelled Then Exit For
                IncludeUpto = IncludeUptoList(i)
                IncludeAfter = IncludeAfterList(i)
                IncludeLeaf = IncludeLeafList(i)
                IncludeOnlyon = IncludeOnlyonList(i)
                Subfolderlevel = SubFolderLevelList(i)
                strServerName = GetServerNameFromUNCPath(FolderPaths(i))

                ' String.Compare is case-sensitive, so "SERVER1" against "server1" is counted as a
                ' different server and clears every cached credential field.
                If String.Compare(strServerName, AssignedServerName) <> 0 Then

                    AssignedDomainController = String.Empty
                    AssignedServerName = String.Empty
                    AssignedDomainName = String.Empty
                    AssignedUserName = String.Empty
                    AssignedPassword = String.Empty

                End If

                ' The report id is looked up again for every path, before that path's search
                ' starts.
                ReportId = GetReportId(ReportName)
                Await SearchSubFolderAuditPermissions(strServerName, FolderPaths(i), HidePermissionList(i), SubFolderLevelList(i), SelectedAuditRights, SignDenyList(i))
            Next
        Catch ex As Exception
            ' The inner search catches its own errors, so this handler sees only failures in the
            ' loop itself, such as index errors in the per-path lists.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchShareFoldersAuditPermissions")
        End Try
    End Function

#End Region

#Region "File Audit Built-in Report"

    ''' <summary>
    ''' Same packing and posting as the folder version. It sends to the same AuditItemBlock, so
    ''' files and folders share one pipeline.
    ''' </summary>
    Async Function TraversalFileForAuditDetails(ByVal blnHidePerm As Boolean, ByVal ServerName As String, ByVal DomainName As String, ByVal ParentDirectory As String) As Task
        Try
            Dim fileItem As New AuditWorker.Data.AuditItem
            fileItem.blnHidePerm = blnHidePerm
            fileItem.ServerName = ServerName
            fileItem.DomainName = DomainName
            fileItem.FolderName = ParentDirectory
            Await AuditItemBlock.SendAsync(fileItem)
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "TraversalFileForAuditDetails")
        End Try
    End Function

    ''' <summary>
    ''' File variant of the per-root search. Unlike the folder version it ignores IncludeLeaf and
    ''' the Include* modes: level 0 with hide audits the root with its files, and any nonzero level
    ''' walks up to that level.
    ''' </summary>
    Private Async Function SearchSubFilePermissions(ByVal strServerName As String, ByVal ParentDirectory As String, ByVal blnhidediablepermssion As Boolean, ByVal SubFolderLevel As Long, ByVal selectAuditRightsPermission As String, ByVal SignDeny As String) As Task
        Dim GlobalFileFilesCollection As New List(Of String)
        Dim blnFileSuccessfull As Boolean = Nothing
        Dim GlobalFileRootFilesCollection As List(Of String) = Nothing
        Dim FileSubFolderHeader As String = Nothing
        Dim FilePercentageHeader As String = Nothing
        Dim strFileStatus As String = String.Empty
        Try
            RootFolderPath = ParentDirectory
            AddFolderEntry(RootFolderPath, RootFolderPath, "", False, False)
            SetFileAuditFilter(SignDeny, RootFolderPath, selectAuditRightsPermission)
            InitializeFileAudit()

            If blnhidediablepermssion And SubFolderLevel = 0L Then
                Await ProcessDirectoryWithFileForAudit(RootFolderPath, SignDeny, selectAuditRightsPermission, blnhidediablepermssion)
            ElseIf SubFolderLevel <> 0L Then
                Await ProcessAuditFileUptoLevel(0, SubFolderLevel, RootFolderPath, SignDeny, selectAuditRightsPermission, AssignedDomainName)
            End If

            ' As in the folder search, details are gathered after traversal in every branch that
            ' did not throw.
            Await PowerSearchDetails()

        Catch ex As Exception
            If TypeOf ex Is UnauthorizedAccessException Then
                WriteToLog(Err.Number, "Access is denied", "Built-in Reports", "SearchSubFilePermissions")
            Else
                WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchSubFilePermissions")
            End If

        End Try
    End Function
    ''' <summary>
    ''' File-audit entry. It sets the report category and the audit flag, but it does not assign the
    ''' Include* settings or Subfolderlevel, which keep whatever values they last held.
    ''' </summary>
    Async Function SearchShareFilePermissions(ByVal ParentDirectory As String, ByVal blnhidediablepermssion As Boolean, ByVal SubFolderLevel As Long, ByVal selectAuditRightsPermission As String, ByVal SignDeny As String) As Task
        Dim strServerName As String = String.Empty
        Try

            ReportCategory = SelectedReportCategory
            ReportSubCategory = SelectedReportSubCategory
            IsAuditReport = True
            For i = 0 To FolderPaths.GetUpperBound(0) - 1
                If IsCancelled Then Exit For
                strServerName = GetServerNameFromUNCPath(FolderPaths(i))

                ' The same case-sensitive server comparison as the folder entry decides when the
                ' cached credentials are discarded.
                If String.Compare(strServerName, AssignedServerName) <> 0 Then

                    AssignedDomainController = String.Empty
                    AssignedServerName = String.Empty
                    AssignedDomainName = String.Empty
                    AssignedUserName = String.Empty
                    AssignedPassword = String.Empty

                End If

                ReportId = GetReportId(ReportName)
                Await SearchSubFilePermissions(strServerName, FolderPaths(i), HidePermissionList(i), SubFolderLevelList(i), SelectedAuditRights, SignDenyList(i))
            Next
        Catch ex As Exception
            ' Only the loop's own failures reach this handler, because each per-root search logs
            ' and swallows its own exceptions.
            WriteToLog(Err.Number, Err.Description, "Built-in Reports", "SearchShareFilePermissions")
        End Try
    End Function

#End Region

End Class
