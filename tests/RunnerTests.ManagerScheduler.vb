Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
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

    <Fact>
    Public Sub ManagerScheduler_CsvReportRowsHaveTheHeadersFields()
        Dim strFolder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "runner-" & Guid.NewGuid().ToString("N"))).FullName
        Dim dtReport As New System.Data.DataTable("ViewReport")
        dtReport.Columns.Add("TaskName")
        dtReport.Columns.Add("Account Name")
        dtReport.Rows.Add("<Revoke permissions>", "CORP\hr-staff")
        Dim tForm As Type = GetType(NTFSManagerSchedule.FennodexProgressControl).Assembly.GetType("NTFSManagerSchedule.frmManagerExport")
        Using frmExport As Form = CType(Activator.CreateInstance(tForm, True), Form)
            Assert.True(CBool(tForm.GetMethod("ExportasCSVUsingdatatable").Invoke(frmExport, New Object() {"Revoke HR", strFolder, dtReport})))
        End Using

        Dim strLines() As String = File.ReadAllLines(Path.Combine(strFolder, "Revoke HR.CSV"))
        Assert.Equal({"""TaskName"",""Account Name""", """<Revoke permissions>"",""CORP\hr-staff"""}, strLines.Skip(strLines.Length - 2))
    End Sub

    <Fact>
    Public Sub ManagerScheduler_EachReportOfATaskTakesItsOwnReportName()
        Dim strHome As String = Nothing
        Dim strData As String = NewDataFolder(strHome)
        Dim strExport As String = Path.Combine(strHome, "Export")
        Dim objSchedule As New NTFSManagerAnalyser.DataHandler
        objSchedule.GStr_Path = strData & Path.DirectorySeparatorChar
        objSchedule.CheckDb("Schedule")
        Execute(objSchedule.DbName("Schedule"),
                "Insert into [tblManagerScheduledReports] ([TaskName], [Report Name], [Export], [Export Path], [Export Format]) values ('Revoke HR', 'Report211', 'Y', '" & strExport & "', 'CSV')",
                "Insert into [tblManagerScheduledReports] ([TaskName], [Report Name], [Export], [Export Path], [Export Format]) values ('Revoke HR', 'Report222', 'Y', '" & strExport & "', 'CSV')")
        Dim objConnection As Object = CreateObject("ADODB.Connection")
        objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objSchedule.DbName("Schedule"))
        Dim objReports As Object = CreateObject("ADODB.Recordset")
        objReports.Open("Select * From tblManagerScheduledReports Where TaskName = 'Revoke HR'", objConnection, 0, 1)
        Dim objRun As New NTFSManagerAnalyser.DataHandler

        ' The task's run over its two report rows, as the runner's window starts it.
        Dim tForm As Type = GetType(NTFSManagerSchedule.FennodexProgressControl).Assembly.GetType("NTFSManagerSchedule.frmManagerExport")
        Using frmExport As Form = CType(Activator.CreateInstance(tForm, True), Form)
            tForm.GetField("objExport", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(frmExport, objRun)
            tForm.GetField("objADORecordsetExport", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(frmExport, objReports)
            tForm.GetField("strTaskName", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(frmExport, "Revoke HR")
            tForm.GetMethod("RunRevokePermissionsTask", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(frmExport, Nothing)
        End Using
        objConnection.Close()

        ' The second report is named after its own report, not after the first one.
        Assert.Equal("Revoke Permissions", objRun.GStr_FileName)
    End Sub

    ''' <summary>
    ''' The main program's start on the data folder (its task databases and My.Forms), the Revoke
    ''' wizard's steps up to Run later, then Run later as task "Revoke HR" (run as CORP\admin, under a
    ''' Task Scheduler of the test's own: no task of the name exists, registering succeeds) and the
    ''' task's run by NTFSManagerSchedule.exe. Returns the run's export folder. With strTemplate, the
    ''' wizard is the one Saved Templates' Edit opens on that template.
    ''' </summary>
    Private Function RunRevokeTaskStoredWithRunLater(ByVal strHome As String, ByVal strData As String, ByVal objSteps As Action(Of Form), Optional ByVal strTemplate As String = Nothing) As String
        Dim objShell As Assembly = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NTFS Security Management Suite.exe"))
        Dim objStartup As Type = objShell.GetType("NtfsSecurityReports.StartupModule")
        mGlob.CommonApplicationPath = Nothing
        mGlob.GStr_AppPath = mGlob.CurrentPath("", True)
        Dim objAuditorData As Object = objStartup.GetField("GObj_DataHandler").GetValue(Nothing)
        Dim objManagerData As Object = objStartup.GetField("Gobj_Manager_DataHandler").GetValue(Nothing)
        objAuditorData.GStr_Path = mGlob.GStr_AppPath
        objAuditorData.CheckDb("TempScheduleInfo")
        objManagerData.GStr_Path = mGlob.GStr_AppPath
        objManagerData.CheckDb("Filter")
        objShell.GetType("My.MyProject").GetProperty("Forms", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing)
        Dim strBin As String = Directory.CreateDirectory(Path.Combine(strHome, "bin")).FullName
        File.WriteAllText(Path.Combine(strBin, "schtasks.exe"), "#!/bin/sh" & vbLf & "[ ""$1"" != /Query ]" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(strBin, "schtasks.exe") & """").WaitForExit()
        Dim strPath As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", strBin & Path.PathSeparator & strPath)

        Dim objRevoke As New Dictionary(Of String, Action(Of Form)) From {
            {"RevokePermissionWizard", Sub(frmWizard As Form)
                                           objSteps(frmWizard)
                                           CType(ManagerJobsTests.Field(frmWizard, "OptPrimary"), RadioButton).Checked = True
                                           CType(ManagerJobsTests.Field(frmWizard, "TxtTaskName"), TextBox).Text = "Revoke HR"
                                           CType(ManagerJobsTests.Field(frmWizard, "txtRunas"), TextBox).Text = "CORP\admin"
                                           ManagerJobsTests.NextToFinish(frmWizard, "cmdCancel")
                                       End Sub},
            {"frmPassword", Sub(frmPassword As Form)
                                CType(ManagerJobsTests.Field(frmPassword, "txtUser"), TextBox).Text = "CORP\admin"
                                CType(ManagerJobsTests.Field(frmPassword, "txtPassword"), TextBox).Text = "secret"
                                CType(ManagerJobsTests.Field(frmPassword, "txtConfirm"), TextBox).Text = "secret"
                                ManagerJobsTests.Click(frmPassword, "cmdOK")
                            End Sub},
            {"frmPermissionsTemplate", Sub(frmTemplates As Form)
                                           CType(ManagerJobsTests.Field(frmTemplates, "lstSavedReports"), ListView).Items(strTemplate).Selected = True
                                           ManagerJobsTests.Click(frmTemplates, "EditButton")
                                           frmTemplates.Visible = False
                                       End Sub}}
        Try
            ManagerJobsTests.RunTask(If(strTemplate Is Nothing, "RevokePermissions", "SavedTemplates"), objRevoke)
        Finally
            Environment.SetEnvironmentVariable("PATH", strPath)
            DisposeOpenForms(objShell)
        End Try
        RunScheduler("NTFSManagerSchedule.exe", "Revoke HR", strHome)
        Return Directory.GetDirectories(Path.Combine(strData, "Export", "Revoke HR")).Single()
    End Function

    <Fact>
    Public Sub ManagerScheduler_RunsTheRevokeTaskTheWizardStoredWithRunLater()
        Dim strHome As String = Nothing
        Dim strData As String = NewDataFolder(strHome)
        Dim strHR As String = Directory.CreateDirectory(Path.Combine(strHome, "Shares", "HR")).FullName
        Dim strSales As String = Directory.CreateDirectory(Path.Combine(strHome, "Shares", "Sales")).FullName

        ' Revoke of two accounts' Allow Full Control on two folders and their sub-folders, Run later.
        Dim strRun As String = RunRevokeTaskStoredWithRunLater(strHome, strData,
            Sub(frmWizard As Form)
                CType(ManagerJobsTests.Field(frmWizard, "AccountModeRadioButton"), RadioButton).Checked = True
                ManagerJobsTests.Click(frmWizard, "cmdCancel")
                CType(ManagerJobsTests.Field(frmWizard, "SourceGrid"), DataGridView).Rows.Add(strHR, "", "")
                CType(ManagerJobsTests.Field(frmWizard, "SourceGrid"), DataGridView).Rows.Add(strSales, "", "")
                CType(ManagerJobsTests.Field(frmWizard, "ReadOnlyCheckBox"), CheckBox).Checked = True
                ManagerJobsTests.Click(frmWizard, "cmdCancel")
                CType(ManagerJobsTests.Field(frmWizard, "DailyRadioButton"), RadioButton).Checked = True
                CType(ManagerJobsTests.Field(frmWizard, "TargetGrid"), DataGridView).Rows.Add("CORP\hr-staff")
                CType(ManagerJobsTests.Field(frmWizard, "TargetGrid"), DataGridView).Rows.Add("CORP\temps")
                ManagerJobsTests.Click(frmWizard, "cmdCancel")
                CType(ManagerJobsTests.Field(frmWizard, "MonthlyRadioButton"), RadioButton).Checked = True
                CType(ManagerJobsTests.Field(frmWizard, "CheckableFolderTree"), TreeView).Nodes(0).Checked = True
                CType(ManagerJobsTests.Field(frmWizard, "IncludeSubfoldersCheckBox"), CheckBox).Checked = True
                ManagerJobsTests.Click(frmWizard, "cmdCancel")
            End Sub)

        Dim strStatus As String = File.ReadAllText(Path.Combine(strRun, "TaskStatus.txt"))
        Assert.Contains("Apply to sub-folders" & Environment.NewLine & "Folder/File Path:" & Environment.NewLine & "   " & strHR & Environment.NewLine & "   " & strSales & Environment.NewLine & "Accounts:" & Environment.NewLine & "   CORP\hr-staff" & Environment.NewLine & "   CORP\temps" & Environment.NewLine & "Allow permission:" & Environment.NewLine & "   Full Control", strStatus)
        Dim strReport As String = File.ReadAllText(Path.Combine(strRun, "Revoke HR.CSV"))
        Assert.Contains("""CORP\hr-staff  CORP\temps""", strReport)
        Assert.Contains("New Permission(s): Full Control"",""Allow""", strReport)
        ' The two accounts' removal reached both folders (and their sub-folders), refused at the ACL.
        Dim strErrors As String = File.ReadAllText(Path.Combine(strData, "PelveraNTFSSecurityManagementSuiteErrorLog.Log"))
        Assert.True(Text.RegularExpressions.Regex.Matches(strErrors, "RemoveDirectorySelectedAccounts\t\d+\tOperation is not supported on this platform").Count >= 2)
    End Sub

    <Fact>
    Public Sub ManagerScheduler_RunsTheRevokeTaskWithTheScopeChosenInTheWizard()
        Dim strHome As String = Nothing
        Dim strData As String = NewDataFolder(strHome)
        Dim strHR As String = Directory.CreateDirectory(Path.Combine(strHome, "Shares", "HR")).FullName
        Dim strSales As String = Directory.CreateDirectory(Path.Combine(strHome, "Shares", "Sales")).FullName

        ' CORP\alice's and Everyone's Allow Modify on two folders, their sub-folders and files.
        Dim strRun As String = RunRevokeTaskStoredWithRunLater(strHome, strData,
            Sub(frmWizard As Form)
                CType(ManagerJobsTests.Field(frmWizard, "AccountModeRadioButton"), RadioButton).Checked = True
                ManagerJobsTests.Click(frmWizard, "cmdCancel")
                CType(ManagerJobsTests.Field(frmWizard, "SourceGrid"), DataGridView).Rows.Add(strHR, "", "")
                CType(ManagerJobsTests.Field(frmWizard, "SourceGrid"), DataGridView).Rows.Add(strSales, "", "")
                CType(ManagerJobsTests.Field(frmWizard, "ReadOnlyCheckBox"), CheckBox).Checked = True
                CType(ManagerJobsTests.Field(frmWizard, "AuditCheckBox"), CheckBox).Checked = True
                ManagerJobsTests.Click(frmWizard, "cmdCancel")
                CType(ManagerJobsTests.Field(frmWizard, "DailyRadioButton"), RadioButton).Checked = True
                CType(ManagerJobsTests.Field(frmWizard, "TargetGrid"), DataGridView).Rows.Add("CORP\alice")
                CType(ManagerJobsTests.Field(frmWizard, "TargetGrid"), DataGridView).Rows.Add("Everyone")
                ManagerJobsTests.Click(frmWizard, "cmdCancel")
                CType(ManagerJobsTests.Field(frmWizard, "MonthlyRadioButton"), RadioButton).Checked = True
                CType(ManagerJobsTests.Field(frmWizard, "CheckableFolderTree"), TreeView).Nodes(1).Checked = True
                CType(ManagerJobsTests.Field(frmWizard, "IncludeSubfoldersCheckBox"), CheckBox).Checked = True
                ManagerJobsTests.Click(frmWizard, "cmdCancel")
            End Sub)

        Assert.Contains("Applyonto type: This folder, subfolders and files", File.ReadAllText(Path.Combine(strRun, "TaskStatus.txt")))
        ' The CSV writes the commas inside a value as spaces.
        Assert.Contains("""Allow"",""This folder  subfolders and files""", File.ReadAllText(Path.Combine(strRun, "Revoke HR.CSV")))
    End Sub

    <Fact>
    Public Sub ManagerScheduler_RunsTheReplaceTaskStoredFromTheWizardOfASavedTemplate()
        Dim strHome As String = Nothing
        Dim strData As String = NewDataFolder(strHome)
        Dim strHR As String = Directory.CreateDirectory(Path.Combine(strHome, "Shares", "HR")).FullName
        Dim strSales As String = Directory.CreateDirectory(Path.Combine(strHome, "Shares", "Sales")).FullName
        ' A saved Revoke template and the entries stored under its name (CORP\alice's Read on one
        ' folder, Everyone's on the other).
        Dim objTemplates As New NTFSAuditorManager.DataHandler
        objTemplates.GStr_Path = strData & Path.DirectorySeparatorChar
        objTemplates.CheckDb("Permission Manager")
        Execute(objTemplates.DbName("Permission Manager"),
                "Insert into [tblRevokeSearchReports] ([TaskName], [Description]) values ('HR entries', 'HR')",
                "Insert into [tblReplaceSelectedEntries] ([TaskName], [User Name], [Share Path], [Old Permissions]) values ('HR entries', 'CORP\alice', '" & strHR & "', 'Read')",
                "Insert into [tblReplaceSelectedEntries] ([TaskName], [User Name], [Share Path], [Old Permissions]) values ('HR entries', 'Everyone', '" & strSales & "', 'Read')")

        ' Saved Templates, Edit: the third option on both folders, Allow Modify, Run later.
        Dim strRun As String = RunRevokeTaskStoredWithRunLater(strHome, strData,
            Sub(frmWizard As Form)
                CType(ManagerJobsTests.Field(frmWizard, "OptInherit"), RadioButton).Checked = True
                ManagerJobsTests.Click(frmWizard, "cmdCancel")
                CType(ManagerJobsTests.Field(frmWizard, "SourceGrid"), DataGridView).Rows.Add(strHR, "", "")
                CType(ManagerJobsTests.Field(frmWizard, "SourceGrid"), DataGridView).Rows.Add(strSales, "", "")
                ManagerJobsTests.Click(frmWizard, "cmdCancel")
                ManagerJobsTests.Click(frmWizard, "cmdCancel")
                CType(ManagerJobsTests.Field(frmWizard, "FolderTree"), TreeView).Nodes(1).Checked = True
                ' The designer's OptDenyAccess is the "Allow" button.
                CType(ManagerJobsTests.Field(frmWizard, "OptDenyAccess"), RadioButton).Checked = True
                ManagerJobsTests.Click(frmWizard, "cmdCancel")
            End Sub, "HR entries")

        Assert.Contains("Folder/File Path:" & Environment.NewLine & "   " & strHR & Environment.NewLine & "   " & strSales & Environment.NewLine & "Selected Account(s):" & Environment.NewLine & "   CORP\alice" & Environment.NewLine & "   Everyone" & Environment.NewLine & "Allow Permissions:" & Environment.NewLine & "   Modify", File.ReadAllText(Path.Combine(strRun, "TaskStatus.txt")))
        Assert.Contains("""Old Permission(s): Read --> New Permission(s): Modify"",""Allow""", File.ReadAllText(Path.Combine(strRun, "Revoke HR.CSV")))
    End Sub

End Class
