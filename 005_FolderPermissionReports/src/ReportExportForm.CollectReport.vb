Partial Friend Class ReportExportForm

    ''' <summary>
    ''' Collects the built-in report of the current task row (its "Report Name") into the task
    ''' database for the domains and servers read from the schedule; a criteria row's target is
    ''' already written to tblReportConfig by the caller.
    ''' </summary>
    Private Sub CollectReport(ByVal objReports As Object, ByVal blnCriteria As Boolean, ByVal varDomains As Object, ByVal varServers As Object, ByVal varCriteria As Object)
        objReports.CollectBuiltinReports(_reportSource("Report Name").value, Me.Handle.ToInt32(), True, varDomains, Nothing, Nothing, varServers)
    End Sub

End Class
