Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.Channel
Imports NTFSSECURITYMANAGEMENTSUITE

Namespace NtfsSecurityReports
''' <summary>
''' The change auditor's ribbon tasks: event reports, the real-time viewer, clearing the listener
''' history and starting/stopping the listener service.
''' </summary>
Partial Friend Class MainForm

    ''' <summary>
    ''' Asks for the report's criteria (users for the user-access report, hosts and shares or
    ''' folders for the others) and opens the events report with them; Cancel opens nothing.
    ''' </summary>
    Private Sub ShowChangeAuditorReport(ByVal ReportName As String, ByVal ReportID As AuditReportType)
        Dim objSelectionInfo As New EventsReportSelectionInfo()
        objSelectionInfo.IsDialogCancelled = True
        Try
            If ReportID = AuditReportType.UserActivity Then
                Using objCriteria As New frmUserAccRptCriteria()
                    objCriteria.ReportSelectionInfoObject = objSelectionInfo
                    objCriteria.ShowDialog(Me)
                End Using
            Else
                Using objCriteria As New frmReportCriteria(ReportID)
                    objCriteria.ReportSelectionInfoObject = objSelectionInfo
                    objCriteria.ShowDialog(Me)
                End Using
            End If
            If objSelectionInfo.IsDialogCancelled Then Exit Sub

            Dim objReport As New EventsReportForm(ReportName, ReportID)
            objReport.EveReportSelectionInfo = objSelectionInfo
            objReport.MdiParent = Me
            objReport.Show()
            objReport.Refresh()
            objReport.BringToFront()
            objReport.CollectData(False)
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "MainForm", "ShowChangeAuditorReport")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the event search window; its New Search button asks for the criteria.
    ''' </summary>
    Private Sub ShowSearchEvents()
        Dim objSearch As New frmSearchEventsReports()
        objSearch.MdiParent = Me
        objSearch.Show()
        objSearch.BringToFront()
    End Sub

    Private Sub ShowEventViewer()
        Using objViewer As New frmEventViewer("NTFS Listener Service")
            objViewer.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' The hosts and events the listener collects and mails alerts for: OK writes them to
    ''' Settings\EventLogAlertSettings.xml and has the service pick them up.
    ''' </summary>
    Private Sub ShowEventSettings()
        Using objSettings As New frmEveConfigSettings()
            objSettings.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Empties the listener's events table through the analyser, after the user agrees.
    ''' </summary>
    Private Sub ClearListenerHistory()
        If MessageBox.Show("Clear the recorded change events?", "NTFS Change Auditor", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
        Dim objManager As IWindowsServiceManager = New NTFSChangeAuditorAnalyser.Audit()
        objManager.TruncateLogsTable()
    End Sub

    ''' <summary>
    ''' Stops the listener service when it runs and starts it otherwise, through the elevated
    ''' helper the analyser calls.
    ''' </summary>
    Private Sub ControlListenerService()
        Dim objManager As IWindowsServiceManager = New NTFSChangeAuditorAnalyser.Audit()
        Dim strStatus As String = objManager.ServiceStatus()
        Dim eAction As WindowServiceAction = If(strStatus = "Running", WindowServiceAction.Stop, WindowServiceAction.Start)
        If MessageBox.Show(String.Format("NTFS Listener Service: {0}. {1} the service?", strStatus, eAction.ToString()), "NTFS Change Auditor", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
        If Not objManager.PerformAction(eAction, True) Then
            MessageBox.Show(String.Format("The service could not be {0}.", If(eAction = WindowServiceAction.Stop, "stopped", "started")), "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

End Class
End Namespace
