' Runs report collection asynchronously behind a cancellable processing dialog that shows no
' progress bar, then closes the dialog and repaints Grd1.
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPowerSearchReports
    Inherits System.Windows.Forms.Form

#Region "Fetch Collected Data into Datagrid"

    ''' <summary>
    ''' Collects the report data while the processing dialog is shown.
    ''' </summary>
    Private Async Function CollectAndDisplayReportAsync() As Task
        objProcessingDlg.ShowProgressBar(False)
        objProcessingDlg.ShowCancelButton(True)
        objProcessingDlg.SetTitle("Collecting data...")
        Dim strReportKey As String
        strReportKey = String.Empty
        strReportKey = gobjBuiltinReportSelectionInfo.ReportKey
        ' Awaiting here keeps the dialog open until collection completes, so the grid repaints
        ' only after the data has arrived.
        Await CollectReport(isReferesh)
        objProcessingDlg.CloseDialog()
        Grd1.Refresh()
    End Function

#End Region

End Class
End Namespace
