Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Imports Xunit

' 002_a, the scheduled Grant/Revoke runner (helpers in RunnerTests.vb).
Partial Public Class RunnerTests

    <Fact>
    Public Sub ManagerScheduler_ReadsTheSavedGrantTaskAndRunsItThroughPermissionAnalyser()
        Dim strHome As String = Nothing
        Dim strData As String = NewDataFolder(strHome)
        Dim strExport As String = Path.Combine(strHome, "Export")
        Dim strFolder As String = Directory.CreateDirectory(Path.Combine(strHome, "Shares", "HR")).FullName
        mGlob.CheckandCreateTaskSettings(Path.Combine(strData, "Schedules.XML"), "Grant HR", "MDB", True)
        Dim objSchedule As New NTFSManagerAnalyser.DataHandler
        objSchedule.GStr_Path = strData & Path.DirectorySeparatorChar
        objSchedule.CheckDb("Schedule")
        Execute(objSchedule.DbName("Schedule"),
                "Insert into [tblScheduleMain] ([TaskName], [TaskType]) values ('Grant HR', 'Grant Permissions')",
                "Insert into [tblManagerScheduledReports] ([TaskName], [Report Name], [Export], [Export Path], [Export Format]) values ('Grant HR', 'Report211', 'Y', '" & strExport & "', 'CSV')",
                "Insert into [tblManagerSharedFoldersList] ([TaskName], [ReportID], [ServerName], [Folder Path]) values ('Grant HR', 'Report211', 'SRV', '" & strFolder & "')",
                "Insert into [tblManagerAccountsList] ([TaskName], [ReportID], [ServerName], [Account Name]) values ('Grant HR', 'Report211', 'SRV', 'CORP\hr-staff')",
                "Insert into [tblManagerAceTypes] ([TaskName], [Name]) values ('Grant HR', 'Allow')")

        RunScheduler("NTFSManagerSchedule.exe", "Grant HR", strHome)

        Dim strRuns() As String = Directory.GetDirectories(Path.Combine(strExport, "Grant HR"))
        Assert.Single(strRuns)
        Dim strStatus As String = File.ReadAllText(Path.Combine(strRuns(0), "TaskStatus.txt"))
        Assert.Contains("Task Name: Grant HR", strStatus)
        Assert.Contains(strFolder, strStatus)
        Assert.Contains("CORP\hr-staff", strStatus)
        ' Written after PermissionAnalyser.Collect("GrantRulesTaskScheduler") has returned.
        Assert.Contains("Task Status:", strStatus)
    End Sub

End Class
