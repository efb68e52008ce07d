Imports System.Threading.Tasks.Dataflow

Partial Public Class BuiltinReports

    ''' <summary>Set False as each folder of the file collector starts its member collections.</summary>
    Private IsCollectionUpdated As Boolean
    Private PreviousOwnerName As String = String.Empty
    Private PreviousGroupName As String = String.Empty

    ''' <summary>
    ''' The file collector's pipeline (GetListedSubFilePermissions): the walks send each folder or
    ''' file through Traversal into stage 1's buffer, and its action block writes the item's
    ''' permission rows, as ProcessDirectoryWithFile does for each item it visits.
    ''' </summary>
    Private Sub CreateDataflowBlocks()
        Try
            mbufStage1 = New BufferBlock(Of FolderPipeline.FolderWorkItem)(New DataflowBlockOptions With {.BoundedCapacity = Environment.ProcessorCount})
            mactStage1 = New ActionBlock(Of FolderPipeline.FolderWorkItem)(AddressOf ProcessCollectedItem, New ExecutionDataflowBlockOptions With {.BoundedCapacity = Environment.ProcessorCount, .MaxDegreeOfParallelism = Environment.ProcessorCount})
            mbufStage1.LinkTo(mactStage1, New DataflowLinkOptions With {.PropagateCompletion = True})
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "CreateDataflowBlocks")
        End Try
    End Sub

    Private Sub ProcessCollectedItem(ByVal item As FolderPipeline.FolderWorkItem)
        Try
            If IsNothing(item) Then Exit Sub
            If IsSearchReport = False Then
                GetFileObjectPermission(item.ServerName, item.FolderName, item.blnHidePerm, item.DomainName)
            Else
                GetFileListedAuditPermission(item.ServerName, item.FolderName, item.blnHidePerm)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "Built-in Reports", "ProcessCollectedItem")
        End Try
    End Sub

End Class
