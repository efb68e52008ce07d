Partial Public Class Reports

    ''' <summary>
    ''' The report windows' single entry (the manager's twin Reports.Collect takes the same
    ''' arguments): the security-vulnerability reports (231-240) go to
    ''' VulnerabilitiesSharedFolderPermissions, the compare reports (257 two folders, 258 against an
    ''' exported report file, varReserved) to the compare-ACL collectors of Reports.CompareAcls, the other folder permission and search reports (2xx)
    ''' to CollectAsync, whose end is waited for while the window keeps painting, and the rest
    ''' (domains, users and groups, shares and resources) to CollectBuiltinReports.
    ''' </summary>
    Public Sub Collect(ByVal strReportID As String, ByRef WndHandle As Integer, ByVal ABForced As Boolean, Optional ByRef varDomains As Object = Nothing, Optional ByRef varServers As Object = Nothing, Optional ByRef varGroups As Object = Nothing, Optional ByRef varSharedFolders As Object = Nothing, Optional ByRef collectionstatus As String = Nothing, Optional ByVal TaskName As String = Nothing, Optional ByVal IsPowerSearch As Boolean = False, Optional ByVal varReserved As Object = Nothing)
        Dim intReport As Integer = CInt(Val(Replace(strReportID, "Report", "")))
        Dim objCollection As System.Threading.Tasks.Task
        If intReport >= 231 And intReport <= 240 Then
            VulnerabilitiesSharedFolderPermissions(strReportID, WndHandle, ABForced, varSharedFolders, collectionstatus)
        ElseIf intReport = 257 Then
            GetShareFoldersPermissionsForCompareACLsReport(strReportID, WndHandle, ABForced, ObjectTypeEnum.ObjectTypeFolders, varSharedFolders)
        ElseIf intReport = 258 Then
            GetSharePermissionsForCompareACLsExportReport(strReportID, WndHandle, ABForced, ObjectTypeEnum.ObjectTypeFolders, varSharedFolders, varReserved)
        ElseIf intReport > 200 And intReport < 300 Then
            objCollection = CollectAsync(strReportID, WndHandle, ABForced, varSharedFolders, False, IsPowerSearch)
            Do Until objCollection.IsCompleted
                System.Windows.Forms.Application.DoEvents()
            Loop
        Else
            CollectBuiltinReports(strReportID, WndHandle, ABForced, varDomains, , , varServers)
        End If
    End Sub

End Class
