' Queues folders for nested-group traversal by posting request items to a dataflow buffer, then
' later closes that buffer and waits for both the buffer and the action block to complete.
Imports System.DirectoryServices
Imports Pelvera.NTFSAuditor.AuditType
Imports DocumentFormat.OpenXml.Wordprocessing
Imports DocumentFormat.OpenXml.PowerPoint
Imports Pelvera.NTFSSecurityManagementSuite.Common
Imports System.Threading.Tasks.Dataflow

Partial Public Class BuiltinReports
    Private Async Function CompleteNestedGroupsTraversal() As Task
        ' Once Complete is called the buffer accepts no new items, so every queuing call must
        ' finish before this runs.
        mNestedGroupFolderBuffer.Complete()
        Dim completionTasks(1) As Task
        completionTasks(0) = mNestedGroupFolderBuffer.Completion
        completionTasks(1) = mNestedGroupFolderAction.Completion
        Await Task.WhenAll(completionTasks).ConfigureAwait(False)
    End Function

    Private Async Function TraversalNestedGroupsFolders(folderName As String, hidePermissions As Boolean, domainName As String, serverName As String) As Task
        Try
            Dim folderItem As New NestedGroupFolderItem
            folderItem.blnHidePerm = hidePermissions
            folderItem.ServerName = serverName
            folderItem.DomainName = domainName
            folderItem.FolderName = folderName
            ' An exception while posting is logged below rather than rethrown, so the caller's
            ' task still finishes normally.
            Await mNestedGroupFolderBuffer.SendAsync(folderItem)
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "TraversalNestedGroupsFolders")
        End Try
    End Function

End Class
