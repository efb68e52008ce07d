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

    <Fact>
    Public Sub ManagerScheduler_RevokeTaskAppliesTheStoredPermissionsAndReportsOnlyItsRun()
        Dim strHome As String = Nothing
        Dim strData As String = NewDataFolder(strHome)
        Dim strExport As String = Path.Combine(strHome, "Export")
        Dim strFolder As String = Directory.CreateDirectory(Path.Combine(strHome, "Shares", "HR")).FullName
        mGlob.CheckandCreateTaskSettings(Path.Combine(strData, "Schedules.XML"), "Revoke HR", "MDB", True)
        Dim objSchedule As New NTFSManagerAnalyser.DataHandler
        objSchedule.GStr_Path = strData & Path.DirectorySeparatorChar
        objSchedule.CheckDb("Schedule")
        Execute(objSchedule.DbName("Schedule"),
                "Insert into [tblScheduleMain] ([TaskName], [TaskType]) values ('Revoke HR', 'Revoke Permissions')",
                "Insert into [tblManagerScheduledReports] ([TaskName], [Report Name], [Export], [Export Path], [Export Format]) values ('Revoke HR', 'Report211', 'Y', '" & strExport & "', 'CSV')",
                "Insert into [tblRevokeManagerSharedFoldersList] ([TaskName], [ReportID], [ServerName], [Folder Path], [Folder Level], [Include subFolders], [Include Files]) values ('Revoke HR', 'Report211', 'SRV', '" & strFolder & "', 0, True, False)",
                "Insert into [tblRevokeManagerAccountsList] ([TaskName], [ReportID], [ServerName], [Account Name]) values ('Revoke HR', 'Report211', 'SRV', 'CORP\hr-staff')",
                "Insert into [tblRevokeManageroptions] ([TaskName], [RevokeAllAccount], [RevokeSelectedAccount], [RevokeAllAccountsoption], [RevokeSelectedAccountsoption], [RevokeAllpermissions], [RevokeSelectedpermissions], [ExactPermissionMode], [RevokeOrphanedAccount]) values ('Revoke HR', 'N', 'Y', 'N', 'Y', 'N', 'Y', 'N', 'N')",
                "Insert into [tblRevokeManagerPermissions] ([TaskName], [Permissions]) values ('Revoke HR', 'Modify')",
                "Insert into [tblRevokeManagerAceTypes] ([TaskName], [Name]) values ('Revoke HR', 'Allow')")
        ' An earlier run's change, kept in the change history the runner reports from.
        Dim objHistory As New NTFSAuditorManager.DataHandler
        objHistory.GStr_Path = strData & Path.DirectorySeparatorChar
        objHistory.CheckDb("ViewReport")
        Execute(objHistory.DbName("ViewReport"), "Insert into [tblViewReport] ([TaskName], [Account Name], [Date]) values ('<Revoke permissions>', 'CORP\earlier-run', #01/01/2020 10:00:00#)")

        RunScheduler("NTFSManagerSchedule.exe", "Revoke HR", strHome)

        Dim strRun As String = Directory.GetDirectories(Path.Combine(strExport, "Revoke HR")).Single()
        Assert.Contains("Allow permission:" & Environment.NewLine & "   Modify", File.ReadAllText(Path.Combine(strRun, "TaskStatus.txt")))
        Dim strReport As String = File.ReadAllText(Path.Combine(strRun, "Revoke HR.CSV"))
        Assert.Contains("New Permission(s): Modify"",""Allow""", strReport)
        Assert.DoesNotContain("earlier-run", strReport)
    End Sub

End Class
