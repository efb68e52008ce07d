Namespace Global.NTFSSecAuditorRPT

    ''' <summary>
    ''' The auditor's resources report component (ProgID NTFSSecAuditorRPT.Resources), created by the
    ''' permission report collectors (015 Reports.CollectAsync, 019 Reports.CollectSharedFolderPermissions/.ValidationAndAuditSearch) with the report's settings.
    ''' GetFolderPermissions and GetFilePermissions collect the given shares' folder or file
    ''' permissions into the report's two tables through BuiltinReports, which computes those rows
    ''' and writes them to the report's store itself; it waits for the collection as the COM call did.
    ''' </summary>
    Public Class Resources

        Public Property WndHandle As Integer
        Public Property ErrorLogFileName As String
        Public Property DBFileName As String
        Public Property ReportID As String
        Public Property IsMDB As Boolean
        Public Property rsShareProp As Object
        Public Property rsShareSecurity As Object
        Public Property ReportStatusWndHandle As Integer
        Public Property FolderNameWndHandle As Integer
        Public Property ReportCancelStatus As Integer

        ''' <summary>The folder permissions of each share (with its level options) into strTableName1/2.</summary>
        Public Sub GetFolderPermissions(ByVal varShareFoldersList As Object, ByVal varEnumShareFolderslevel As Object, ByVal varSubFolderlevelList As Object, ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean)
            Dim varNone() As Object = New Object(UBound(varShareFoldersList)) {}
            Collect(NewBuiltinReports().GetSharesPermissionsForFolders(varShareFoldersList, varEnumShareFolderslevel, varSubFolderlevelList, strTableName1, strTableName2, blnHideIdenticalPermissons, varNone, varNone), "GetFolderPermissions")
        End Sub

        ''' <summary>The file permissions of each share (with its level options) into strTableName1/2.</summary>
        Public Sub GetFilePermissions(ByVal varShareFoldersList As Object, ByVal varEnumShareFolderslevel As Object, ByVal varSubFolderlevelList As Object, ByVal strTableName1 As String, ByVal strTableName2 As String, ByVal blnHideIdenticalPermissons As Boolean)
            Dim varNone() As Object = New Object(UBound(varShareFoldersList)) {}
            Collect(NewBuiltinReports().GetSharePermisisonsForFiles(varShareFoldersList, varEnumShareFolderslevel, varSubFolderlevelList, strTableName1, strTableName2, blnHideIdenticalPermissons, varNone, varNone, varNone, varNone, varNone), "GetFilePermissions")
        End Sub

        Private Function NewBuiltinReports() As NTFSAuditorDataCom.BuiltinReports
            Dim objReports As New NTFSAuditorDataCom.BuiltinReports
            objReports.ErrorLogFileName = ErrorLogFileName
            objReports.ReportId = ReportID
            objReports.MainWindowHandle = FolderNameWndHandle
            objReports.IsInteractive = IIf(WndHandle <> 0, "Y", "N")
            Return objReports
        End Function

        ''' <summary>Waits for the collection while the window keeps painting; its error is logged.</summary>
        Private Sub Collect(ByVal objCollection As Task, ByVal strMethod As String)
            Do Until objCollection.IsCompleted
                System.Windows.Forms.Application.DoEvents()
            Loop
            If objCollection.IsFaulted Then NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, objCollection.Exception.InnerException.Message, "Resources", strMethod)
        End Sub

    End Class

End Namespace
