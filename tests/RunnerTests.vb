Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading.Tasks
Imports NTFSSecurityManagementSuiteCommon
Imports Xunit

' 005 and 002_a: the scheduled runners, started as the Task Scheduler starts them (the task name
' as the command line). A started program takes its data folder from the configuration file in
' the common application data folder (where the installer's ProgramData points); each test names
' its own folder there and puts back what was there before.
Partial Public Class RunnerTests
    Implements IDisposable

    Private ReadOnly mConfigFile As String = Path.Combine(mGlob.RetrieveDataFromInstallState("ProgramData"), mGlob.CONFIG_FILE)
    Private ReadOnly mConfigBefore As Byte()

    Public Sub New()
        If File.Exists(mConfigFile) Then mConfigBefore = File.ReadAllBytes(mConfigFile)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If mConfigBefore Is Nothing Then File.Delete(mConfigFile) Else File.WriteAllBytes(mConfigFile, mConfigBefore)
    End Sub

    Private Function NewDataFolder(ByRef strHome As String) As String
        strHome = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "runner-" & Guid.NewGuid().ToString("N"))).FullName
        Dim strData As String = Path.Combine(strHome, "Pelvera NTFS Security Management Suite")
        Directory.CreateDirectory(Path.Combine(strData, "Settings"))
        mGlob.CommonAppDataPath = Path.GetDirectoryName(mConfigFile)
        ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppPath = strData
        ProductConfiguration.ConfigurationManager.Serialize()
        mGlob.CheckandCreateDatabaseSettings(Path.Combine(strData, "Settings", "SQLServerDetails.xml"), "MDB", True)
        Return strData
    End Function

    Private Shared Sub RunScheduler(ByVal strExe As String, ByVal strTaskName As String, ByVal strHome As String)
        Dim objProcess As New Process()
        objProcess.StartInfo.FileName = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, strExe)
        objProcess.StartInfo.Arguments = strTaskName
        objProcess.StartInfo.UseShellExecute = False
        objProcess.StartInfo.EnvironmentVariables("HOME") = strHome
        objProcess.StartInfo.EnvironmentVariables("MONO_IOMAP") = "all"
        objProcess.Start()
        Assert.True(objProcess.WaitForExit(180000), strExe & " did not finish")
    End Sub

    Friend Shared Sub Execute(ByVal strDatabase As String, ByVal ParamArray strStatements() As String)
        Dim objConnection As Object = CreateObject("ADODB.Connection")
        objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDatabase)
        For Each strStatement As String In strStatements
            objConnection.Execute(strStatement)
        Next
        objConnection.Close()
    End Sub

    <Fact>
    Public Sub ReportScheduler_RunsASavedTaskAndWritesItsExport()
        Dim strHome As String = Nothing
        Dim strData As String = NewDataFolder(strHome)
        Dim strExport As String = Path.Combine(strHome, "Export")
        mGlob.CheckandCreateTaskSettings(Path.Combine(strData, "Schedules.XML"), "Servers", "MDB", True)
        Dim objSchedule As New NTFSAuditorManager.DataHandler
        objSchedule.GStr_Path = strData & Path.DirectorySeparatorChar
        objSchedule.CheckDb("Schedule")
        Execute(objSchedule.DbName("Schedule"),
                "Insert into [tblScheduleMain] ([TaskName], [TaskType]) values ('Servers', 'Built-in')",
                "Insert into [tblScheduledReports] ([TaskName], [Report Name], [Export], [Export Path], [Export Format], [Print], [Printer], [Email], [Email Format], [To Address], [From Address], [Mail Subject], [Mail Body], [SMTP Server], [Is Zip]) values ('Servers', 'Report3', 'Y', '" & strExport & "', 'CSV', 'N', '', 'N', '', '', '', '', '', '', 'N')",
                "Insert into [tblSchedules] ([TaskName], [Src Name], [STab]) values ('Servers', '\\SRV1', 'Report3')")

        RunScheduler("NTFSAuditorSchedule.exe", "Servers", strHome)

        Dim strRuns() As String = Directory.GetDirectories(Path.Combine(strExport, "Servers"))
        Assert.Single(strRuns)
        Assert.True(File.Exists(Path.Combine(strRuns(0), "List of Windows Servers.csv")))
        Assert.Contains("Task Name: Servers", File.ReadAllText(Path.Combine(strRuns(0), "TaskInfo(List of Windows Servers).txt")))
    End Sub

    <Fact>
    Public Sub ReportScheduler_CollectsAStoredFolderReportAndExportsIt()
        Dim strHome As String = Nothing
        Dim strData As String = NewDataFolder(strHome)
        Dim strExport As String = Path.Combine(strHome, "Export")
        Dim strFolderA As String = Directory.CreateDirectory(Path.Combine(strHome, "Shares", "A")).FullName
        Dim strFolderB As String = Directory.CreateDirectory(Path.Combine(strHome, "Shares", "B")).FullName
        mGlob.CheckandCreateTaskSettings(Path.Combine(strData, "Schedules.XML"), "Folders", "MDB", True)
        Dim objSmtp As New TcpListener(IPAddress.Loopback, 0)
        objSmtp.Start()
        Dim tskMail As Task(Of String) = FoundationTests.StartSmtpResponder(objSmtp, "250 OK")
        Dim objSchedule As New NTFSAuditorManager.DataHandler
        objSchedule.GStr_Path = strData & Path.DirectorySeparatorChar
        objSchedule.CheckDb("Schedule")
        Execute(objSchedule.DbName("Schedule"),
                "Insert into [tblScheduleMain] ([TaskName], [TaskType]) values ('Folders', 'Built-in')",
                "Insert into [tblScheduledReports] ([TaskName], [Report Name], [Export], [Export Path], [Export Format], [Print], [Printer], [Email], [Email Format], [To Address], [From Address], [Mail Subject], [Mail Body], [SMTP Server], [Is Zip]) values ('Folders', 'Report211', 'Y', '" & strExport & "', 'CSV', 'N', '', 'Y', 'CSV', 'admin@example.test', 'auditor@example.test', 'Folders', 'Attached.', '127.0.0.1:" & CType(objSmtp.LocalEndpoint, IPEndPoint).Port & "', 'N')",
                "Insert into [tblSharedFoldersList] ([TaskName], [ReportID], [ServerName], [Folder Path], [Folder Level], [Include subFolders]) values ('Folders', 'Report211', 'SRV', '" & strFolderA & "', 0, True)",
                "Insert into [tblSharedFoldersList] ([TaskName], [ReportID], [ServerName], [Folder Path], [Folder Level], [Include subFolders]) values ('Folders', 'Report211', 'SRV', '" & strFolderB & "', 0, True)",
                "Insert into [tblFolderPermReportLevelOptions] ([TaskName], [ReportID], [Hide Identical Permissions], [Include Membership], [Include SID], [CanValidate], [SkipCollection], [CanHighlight], [IncludeErrors], [ExcludeInheritance], [Include Member], [Unknown], [Disabled], [Expired], [Include Files]) values ('Folders', 'Report211', 'N', 'N', 'N', 'N', 'N', 'F', 'True', 'F', 'N', False, False, False, 'N')")

        RunScheduler("NTFSAuditorSchedule.exe", "Folders", strHome)

        ' 015 Reports.CollectAsync ran: its folder walk tried each folder's ACL (absent on Mono),
        ' and the report was exported under the product's name and version.
        Dim strRun As String = Directory.GetDirectories(Path.Combine(strExport, "Folders")).Single()
        Assert.Contains("GetFolderObjectPermissions", File.ReadAllText(Path.Combine(strRun, "PelveraNTFSSecurityManagementSuiteErrorLog.Log")))
        Dim strCsv As String = File.ReadAllText(Path.Combine(strRun, "List of permissions for folders.csv"))
        Assert.StartsWith("""NTFS Security Auditor v4.1.3""", strCsv)
        ' With error details on, each folder's error row is listed once, in the export and in the
        ' report mailed to the task's SMTP server (its attachment, base64).
        Assert.True(tskMail.Wait(30000))
        Assert.Contains("RCPT TO:<admin@example.test>", tskMail.Result)
        Dim strMailed As String = Encoding.UTF8.GetString(Convert.FromBase64String(Regex.Match(tskMail.Result, "filename=""List of permissions for folders.csv""\s+([A-Za-z0-9+/=\s]+?)\s+--").Groups(1).Value))
        For Each strFolder As String In {strFolderA, strFolderB}
            Assert.Equal(1, Regex.Matches(strCsv, "^""" & Regex.Escape(strFolder) & " <", RegexOptions.Multiline).Count)
            Assert.Equal(1, Regex.Matches(strMailed, "^""" & Regex.Escape(strFolder) & " <", RegexOptions.Multiline).Count)
        Next
    End Sub

    <Fact>
    Public Sub ReportScheduler_ExportsEveryReportOfAFolderTask()
        Dim strHome As String = Nothing
        Dim strData As String = NewDataFolder(strHome)
        Dim strExport As String = Path.Combine(strHome, "Export")
        Dim strFolder As String = Directory.CreateDirectory(Path.Combine(strHome, "Shares", "A")).FullName
        mGlob.CheckandCreateTaskSettings(Path.Combine(strData, "Schedules.XML"), "Folders", "MDB", True)
        Dim objSchedule As New NTFSAuditorManager.DataHandler
        objSchedule.GStr_Path = strData & Path.DirectorySeparatorChar
        objSchedule.CheckDb("Schedule")
        Execute(objSchedule.DbName("Schedule"), "Insert into [tblScheduleMain] ([TaskName], [TaskType]) values ('Folders', 'Built-in')")
        For Each strReport As String In {"Report211", "Report213"}
            Execute(objSchedule.DbName("Schedule"),
                    "Insert into [tblScheduledReports] ([TaskName], [Report Name], [Export], [Export Path], [Export Format], [Print], [Printer], [Email], [Email Format], [To Address], [From Address], [Mail Subject], [Mail Body], [SMTP Server], [Is Zip]) values ('Folders', '" & strReport & "', 'Y', '" & strExport & "', 'CSV', 'N', '', 'N', '', '', '', '', '', '', 'N')",
                    "Insert into [tblSharedFoldersList] ([TaskName], [ReportID], [ServerName], [Folder Path], [Folder Level], [Include subFolders]) values ('Folders', '" & strReport & "', 'SRV', '" & strFolder & "', 0, True)",
                    "Insert into [tblFolderPermReportLevelOptions] ([TaskName], [ReportID], [Hide Identical Permissions], [Include Membership], [Include SID], [CanValidate], [SkipCollection], [CanHighlight], [IncludeErrors], [ExcludeInheritance], [Include Member], [Unknown], [Disabled], [Expired], [Include Files]) values ('Folders', '" & strReport & "', 'N', 'N', 'N', 'N', 'N', 'F', 'True', 'F', 'N', False, False, False, 'N')")
        Next

        RunScheduler("NTFSAuditorSchedule.exe", "Folders", strHome)

        ' Each report row of the task is collected and exported, the second one too.
        Dim strRun As String = Directory.GetDirectories(Path.Combine(strExport, "Folders")).Single()
        Assert.True(File.Exists(Path.Combine(strRun, "List of permissions for folders.csv")))
        Assert.True(File.Exists(Path.Combine(strRun, "List of all permissions for folders (Inherited & Explicit).csv")))
    End Sub

    <Fact>
    Public Sub ReportScheduler_CollectsAStoredDomainReportIntoItsErrorRowAndExportsIt()
        Dim strHome As String = Nothing
        Dim strData As String = NewDataFolder(strHome)
        Dim strExport As String = Path.Combine(strHome, "Export")
        mGlob.CheckandCreateTaskSettings(Path.Combine(strData, "Schedules.XML"), "DomainServers", "MDB", True)
        Dim objSchedule As New NTFSAuditorManager.DataHandler
        objSchedule.GStr_Path = strData & Path.DirectorySeparatorChar
        objSchedule.CheckDb("Schedule")
        ' The task as the standard reports' wizard (Power Export) stores it.
        Execute(objSchedule.DbName("Schedule"),
                "Insert into [tblScheduleMain] ([TaskName], [TaskType]) values ('DomainServers', 'Standard')",
                "Insert into [tblScheduledReports] ([TaskName], [Report Name], [Export], [Export Path], [Export Format], [Print], [Printer], [Email], [Email Format], [To Address], [From Address], [Mail Subject], [Mail Body], [SMTP Server], [Is Zip]) values ('DomainServers', 'Report3', 'Y', '" & strExport & "', 'CSV', 'N', '', 'N', '', '', '', '', '', '', 'N')",
                "Insert into [tblSchedules] ([TaskName], [Src Name], [STab]) values ('DomainServers', 'CORP', 'Report3')")

        RunScheduler("NTFSAuditorSchedule.exe", "DomainServers", strHome)

        ' 015 Reports.CollectBuiltinReports ran the domain's collector (ARKStandardReports.GetOSType),
        ' whose directory call is absent on Mono: its error row is the export's row.
        Dim strCsv As String = File.ReadAllText(Path.Combine(Directory.GetDirectories(Path.Combine(strExport, "DomainServers")).Single(), "List of Windows Servers.csv"))
        Assert.StartsWith("""NTFS Security Auditor v4.1.3""", strCsv)
        Assert.Matches("""CORP"",.*""Error: ", strCsv)
    End Sub

    <Fact>
    Public Sub ReportScheduler_EachVulnerabilityReportOfATaskTakesItsOwnLevelOptions()
        Dim strHome As String = Nothing
        Dim strData As String = NewDataFolder(strHome)
        Dim strExport As String = Path.Combine(strHome, "Export")
        Dim strFolder As String = Directory.CreateDirectory(Path.Combine(strHome, "Shares", "A")).FullName
        mGlob.CheckandCreateTaskSettings(Path.Combine(strData, "Schedules.XML"), "Vulns", "MDB", True)
        Dim objSchedule As New NTFSAuditorManager.DataHandler
        objSchedule.GStr_Path = strData & Path.DirectorySeparatorChar
        objSchedule.CheckDb("Schedule")
        Execute(objSchedule.DbName("Schedule"), "Insert into [tblScheduleMain] ([TaskName], [TaskType]) values ('Vulns', 'Security Vulnerabilities')")
        ' Two reports of one task: only the first asks for its shares to be validated first.
        For Each strReport As String In {"Report231", "Report232"}
            Execute(objSchedule.DbName("Schedule"),
                    "Insert into [tblScheduledReports] ([TaskName], [Report Name], [Export], [Export Path], [Export Format], [Print], [Printer], [Email], [Email Format], [To Address], [From Address], [Mail Subject], [Mail Body], [SMTP Server], [Is Zip]) values ('Vulns', '" & strReport & "', 'Y', '" & strExport & "', 'CSV', 'N', '', 'N', '', '', '', '', '', '', 'N')",
                    "Insert into [tblSharedFoldersList] ([TaskName], [ReportID], [ServerName], [Folder Path], [Folder Level], [Include subFolders]) values ('Vulns', '" & strReport & "', 'SRV', '" & strFolder & "', 0, True)",
                    "Insert into [tblFolderPermReportLevelOptions] ([TaskName], [ReportID], [Hide Identical Permissions], [Include Membership], [Include SID], [CanValidate], [SkipCollection], [CanHighlight], [IncludeErrors], [ExcludeInheritance], [Include Member], [Unknown], [Disabled], [Expired], [Include Files]) values ('Vulns', '" & strReport & "', 'N', 'N', 'N', '" & If(strReport = "Report231", "Y", "N") & "', 'N', 'F', 'True', 'F', 'N', False, False, False, 'N')")
        Next

        RunScheduler("NTFSAuditorSchedule.exe", "Vulns", strHome)

        ' The task's shares were validated for the first report only.
        Dim strValidation As String = Path.Combine(Directory.GetDirectories(Path.Combine(strExport, "Vulns")).Single(), "Validation Info.txt")
        Assert.Equal(1, Regex.Matches(File.ReadAllText(strValidation), "^Validation started at", RegexOptions.Multiline).Count)
    End Sub

    <Fact>
    Public Sub ReportScheduler_EndsWithoutExportForATaskMissingFromSchedulesXml()
        Dim strHome As String = Nothing
        Dim strData As String = NewDataFolder(strHome)
        mGlob.CheckandCreateTaskSettings(Path.Combine(strData, "Schedules.XML"), "Servers", "MDB", True)

        RunScheduler("NTFSAuditorSchedule.exe", "Shares", strHome)

        Assert.False(Directory.Exists(Path.Combine(strHome, "Export")))
        Assert.False(File.Exists(Path.Combine(strData, "PelveraNTFSSecurityManagementSuiteErrorLog.Log")) AndAlso File.ReadAllText(Path.Combine(strData, "PelveraNTFSSecurityManagementSuiteErrorLog.Log")).Contains("Schedule Start"))
    End Sub

End Class
