Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.ServiceModel
Imports System.Windows.Forms
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.Channel
Imports NTFSSECURITYMANAGEMENTSUITE
Imports Xunit

' 008's change-auditor jobs through the program's own forms and classes, on a temporary data
' folder named by the configuration file the program reads.
Public Class ChangeAuditorJobsTests

    Private Shared ReadOnly mShell As Assembly = GetType(frmEveConfigSettings).Assembly
    Private ReadOnly mDataFolder As String

    Public Sub New()
        mDataFolder = NewSuiteDataFolder("ChangeAuditorJobsTests")
        ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
    End Sub

    <Fact>
    Public Sub AccessShareReportMovesTheChosenHostsListenerRowsThatPassTheQuickFilter()
        Dim strDatabase As String = NewListenerDatabase()
        ' The report tables are the event search's.
        NewReportSearch(strDatabase, Nothing)

        ' Three shares accessed, as the listener records them.
        Dim objConnection As Object = AddShareEvents(strDatabase, {"HOST1|alice|5140|12/01/2026", "HOST1|bob|5140|12/01/2026", "HOST2|alice|5140|12/01/2026"})

        ' The Access Share report of HOST1 with the quick filter [Change made by] = alice, as the
        ' report window hands them to the status updater; it reads the report table back through
        ' OleDb into the table the window's grid shows.
        Dim objFilter As Object = Activator.CreateInstance(mShell.GetType("NtfsSecurityReports.QuickFilterBuilder"), True)
        Dim objUpdater As New NTFSChangeAuditorDataCom.ReportStatusupdater()
        Dim tblReport As New DataTable()
        Dim strQuery As String = ""
        With objUpdater
            .EventID = "5140"
            .IsEntireDB = True
            .ShareSettingsCollection = New List(Of NTFSChangeAuditorDataCom.HostShareSettings) From {New NTFSChangeAuditorDataCom.HostShareSettings With {.HostName = "HOST1", .DomainName = "DOMAIN1", .ShareList = "\\HOST1"}}
            .MDBName = strDatabase
            .SourceTable = "NTFS_Listener_Share_Events"
            .TargetTable = "NTFS_Share_Events_Dumps"
            .ReportName = "Share Activity Reports - (Shares Accessed)"
            .QuickFilterQuery = CStr(objFilter.GetType().GetMethod("GetFilterCriteria").Invoke(objFilter, New Object() {"[Change made by]", "=", "alice", [Enum].ToObject(mShell.GetType("NtfsSecurityReports.ReportHelpers+AuditReportType"), 1)}))
            .CollectDataTable(Nothing, Nothing, tblReport, strQuery)
        End With

        Assert.Equal({"HOST1|alice"}, tblReport.Rows.Cast(Of DataRow).Select(Function(r) r("Host Name") & "|" & r("Change made by")))
        Assert.Equal({"HOST1|alice"}, ReadRows(objConnection, "NTFS_Share_Events_Dumps"))
        Assert.Equal({"HOST1|bob", "HOST2|alice"}, ReadRows(objConnection, "NTFS_Listener_Share_Events"))
        objConnection.Close()
    End Sub

    <Fact>
    Public Sub AccessAllShareChangesReportOfAChosenShareMovesOnlyThatSharesRows()
        Dim strDatabase As String = NewListenerDatabase()
        NewReportSearch(strDatabase, Nothing)
        Dim objConnection As Object = AddShareEvents(strDatabase, {"HOST1|alice|5140|12/01/2026", "HOST1|bob|5142|12/01/2026", "HOST2|carol|5143|12/01/2026"})
        objConnection.Execute("UPDATE [NTFS_Listener_Share_Events] SET [Share Name] = '\\HOST1\Public' WHERE [Change made by] = 'bob'", , 128)

        ' The All Changes share report of HOST1's share Docs only, as the report window hands it to
        ' the status updater.
        Dim objUpdater As New NTFSChangeAuditorDataCom.ReportStatusupdater()
        Dim tblReport As New DataTable()
        Dim strQuery As String = ""
        With objUpdater
            .EventID = "5140, 5142, 5143, 5144"
            .IsEntireDB = True
            .ShareSettingsCollection = New List(Of NTFSChangeAuditorDataCom.HostShareSettings) From {New NTFSChangeAuditorDataCom.HostShareSettings With {.HostName = "HOST1", .DomainName = "DOMAIN1", .ShareList = "\\HOST1\Docs"}}
            .MDBName = strDatabase
            .SourceTable = "NTFS_Listener_Share_Events"
            .TargetTable = "NTFS_Share_Events_Dumps"
            .ReportName = "Share Activity Reports - (All Changes)"
            .CollectDataTable(Nothing, Nothing, tblReport, strQuery)
        End With

        Assert.Equal({"HOST1|alice"}, tblReport.Rows.Cast(Of DataRow).Select(Function(r) r("Host Name") & "|" & r("Change made by")))
        Assert.Equal({"HOST1|alice"}, ReadRows(objConnection, "NTFS_Share_Events_Dumps"))
        Assert.Equal({"HOST1|bob", "HOST2|carol"}, ReadRows(objConnection, "NTFS_Listener_Share_Events"))
        objConnection.Close()
    End Sub

    <Fact>
    Public Sub AccessShareReportShowsItsRowsOnANewDataFolderBeforeAnySearch()
        AddShareEvents(NewListenerDatabase(), {"HOST1|alice|5140|12/01/2026"}).Close()

        ' HOST1's Access Share report, opened as the main window opens it after its criteria dialog.
        Dim objSelection As New EventsReportSelectionInfo With {.EventID = "5140", .SearchEntireDB = True, .FromDate = "11/30/2026", .ToDate = "12/01/2026"}
        objSelection.HostShareSettings.Add(New NTFSChangeAuditorDataCom.HostShareSettings With {.HostName = "HOST1", .DomainName = "DOMAIN1", .ShareList = "\\HOST1"})
        Dim frmReport As Object = Activator.CreateInstance(mShell.GetType("NtfsSecurityReports.EventsReportForm"), BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {"Share Activity Reports - (Shares Accessed)", [Enum].ToObject(mShell.GetType("NtfsSecurityReports.ReportHelpers+AuditReportType"), 1)}, Nothing)
        Try
            frmReport.EveReportSelectionInfo = objSelection
            frmReport.Show()
            frmReport.CollectData(False)
            Assert.Equal({"HOST1|alice"}, CType(frmReport.grdReportData, DataGridView).Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells("Host Name").Value & "|" & r.Cells("Change made by").Value))
        Finally
            DisposeOpenForms(mShell)
        End Try
    End Sub

    <Fact>
    Public Sub EventDetailsOfAnAfternoonEventAreFoundWhereTheCultureHasNoAMPMDesignators()
        Dim objConnection As Object = AddShareEvents(NewListenerDatabase(), {"HOST1|alice|5140|12/01/2026"})
        objConnection.Execute("UPDATE [NTFS_Listener_Share_Events] SET [Change made on] = #12/01/2026 14:00:00#", , 128)
        objConnection.Close()

        ' HOST1's Access Share report; then its event chosen in the grid on a machine whose culture
        ' has no AM/PM designators.
        Dim objSelection As New EventsReportSelectionInfo With {.EventID = "5140", .SearchEntireDB = True, .FromDate = "11/30/2026", .ToDate = "12/01/2026"}
        objSelection.HostShareSettings.Add(New NTFSChangeAuditorDataCom.HostShareSettings With {.HostName = "HOST1", .DomainName = "DOMAIN1", .ShareList = "\\HOST1"})
        Dim objReportType As Object = [Enum].ToObject(mShell.GetType("NtfsSecurityReports.ReportHelpers+AuditReportType"), 1)
        Dim frmReport As Object = Activator.CreateInstance(mShell.GetType("NtfsSecurityReports.EventsReportForm"), BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {"Share Activity Reports - (Shares Accessed)", objReportType}, Nothing)
        Dim objCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            frmReport.EveReportSelectionInfo = objSelection
            frmReport.Show()
            frmReport.CollectData(False)
            Dim objNoDesignators As Globalization.CultureInfo = CType(Globalization.CultureInfo.InvariantCulture.Clone(), Globalization.CultureInfo)
            objNoDesignators.DateTimeFormat.AMDesignator = ""
            objNoDesignators.DateTimeFormat.PMDesignator = ""
            Threading.Thread.CurrentThread.CurrentCulture = objNoDesignators
            frmReport.GetType().GetMethod("LoadEventLogsinGUI", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmReport, {"DOMAIN1", "HOST1", "\\HOST1\Docs", "C:\Docs", "5140", "12/01/2026 14:00:00", objReportType})
            Assert.Contains("User: alice", CType(frmReport.GetType().GetProperty("EventInfoText", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frmReport), RichTextBox).Text)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = objCulture
            DisposeOpenForms(mShell)
        End Try
    End Sub

    <Fact>
    Public Sub UserActivityCriteriaHandOnlyTheAddedAccountToTheReport()
        ' The user-activity report's criteria as the main window shows them: the "Click here to
        ' add" row opens the account dialog, one typed account is added there, then OK twice.
        Dim objSelection As New EventsReportSelectionInfo With {.IsDialogCancelled = True}
        Dim tmrDialog As New Timer With {.Interval = 50}
        AddHandler tmrDialog.Tick, Sub()
                                       Dim frmDialog As Form = Application.OpenForms.OfType(Of frmUserSelection)().FirstOrDefault(Function(f) f.Visible)
                                       If frmDialog Is Nothing Then Exit Sub
                                       tmrDialog.Stop()
                                       CType(ManagerJobsTests.Field(frmDialog, "AccountNameTextBox"), TextBox).Text = "DOMAIN1\alice"
                                       ManagerJobsTests.Click(frmDialog, "AddAccountButton")
                                       ManagerJobsTests.Click(frmDialog, "OkButton")
                                   End Sub
        Using frmCriteria As New frmUserAccRptCriteria()
            frmCriteria.ReportSelectionInfoObject = objSelection
            frmCriteria.Show()
            tmrDialog.Start()
            GetType(frmUserAccRptCriteria).GetMethod("grdSelectedAccounts_CellClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmCriteria, {Nothing, New DataGridViewCellEventArgs(0, 0)})
            ManagerJobsTests.Click(frmCriteria, "OkButton")
        End Using
        Assert.False(objSelection.IsDialogCancelled)
        Assert.Equal({"domain1\alice"}, objSelection.UsersList)
    End Sub

    <Fact>
    Public Sub EventSearchMovesTheChosenHostsEventsOfTheDateRangeIntoTheReportTables()
        Dim strDatabase As String = NewListenerDatabase()
        Dim objConnection As Object = AddShareEvents(strDatabase, {"HOST1|alice|5140|12/01/2026", "HOST1|bob|5142|12/01/2026", "HOST1|carol|5143|12/01/2026", "HOST1|dave|5140|11/20/2026", "HOST2|alice|5140|12/01/2026"})

        ' A New Search for HOST1's accessed and added shares of two days, as the search window
        ' hands it on; the search moves the events, then reads the report tables through OleDb into
        ' the table its grid shows.
        Dim objSearch As Object = NewReportSearch(strDatabase, New SearchEventsSettings With {.ReportName = "HOST1 shares", .HostNames = "HOST1;DOMAIN1", .EventIDs = "5140,5142", .SelectEntireDB = False, .StartDate = #11/30/2026#, .ToDate = #12/01/2026#})
        Dim tblFound As New DataTable()
        objSearch.CollectTable(Nothing, tblFound, Nothing)

        Assert.Equal({"HOST1|alice", "HOST1|bob"}, tblFound.Rows.Cast(Of DataRow).Select(Function(r) r("Host Name") & "|" & r("Change made by")).OrderBy(Function(x) x))
        Assert.Equal({"HOST1|alice", "HOST1|bob"}, ReadRows(objConnection, "NTFS_Share_Events_Dumps"))
        Assert.Equal({"HOST1|carol", "HOST1|dave", "HOST2|alice"}, ReadRows(objConnection, "NTFS_Listener_Share_Events"))
        objConnection.Close()
    End Sub

    <Fact>
    Public Sub SavedFilterEditedOnTheAccessBackEndIsStored()
        ' A saved filter of the Access Share report; the filter dialog saves its edit.
        NewListenerDatabase()
        Dim objFilter As Object = Activator.CreateInstance(mShell.GetType("NtfsSecurityReports.SavedFilter2"), True)
        objFilter.FilterTable = "NTFS_Saved_Filters"
        objFilter.ReportID = [Enum].ToObject(mShell.GetType("NtfsSecurityReports.ReportHelpers+AuditReportType"), 1)
        Dim objConnection As Object = CreateObject("ADODB.Connection")
        Assert.True(mGlob.OpenConnection(objConnection, objFilter.MDBFileName))
        objConnection.Execute("INSERT INTO [NTFS_Saved_Filters] VALUES ('HOST1 filter', '" & objFilter.ReportID.ToString() & "', '[Host Name]', '[Host Name] = HOST1')", , 128)
        objFilter.Mode = [Enum].ToObject(mShell.GetType("NtfsSecurityReports.SavedFilter2+FilterMode"), 2)
        Dim lstConditions As New ListBox()
        lstConditions.Items.Add("[Change made by] = alice")
        ' Its "saved" message is closed.
        Dim tmrClose As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler tmrClose.Tick, Sub()
                                      For Each frmOpen As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList()
                                          frmOpen.Visible = False
                                      Next
                                  End Sub
        tmrClose.Start()
        Try
            Assert.True(objFilter.SaveFilter("HOST1 filter", lstConditions, New ComboBox(), "[Change made by]"))
        Finally
            tmrClose.Stop()
        End Try

        Dim objRows As Object = objConnection.Execute("SELECT [Field] FROM [NTFS_Saved_Filters] WHERE [Filter Name] = 'HOST1 filter'")
        Dim lstFields As New List(Of String)
        Do Until objRows.EOF
            lstFields.Add(objRows.Fields(0).Value)
            objRows.MoveNext()
        Loop
        objConnection.Close()
        Assert.Equal({"[Change made by]"}, lstFields)
    End Sub

    ' The listener tables (the analyser's) in the data folder's ChangeAuditor.dat.
    Private Shared Function NewListenerDatabase() As String
        ' As at the program's start, My.Forms is made before the shell's other types are touched.
        mShell.GetType("My.MyProject").GetProperty("Forms", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing)
        Dim objAudit As New NTFSChangeAuditorAnalyser.Audit()
        Assert.True(objAudit.CheckForMDB("ChangeAuditor.dat"))
        objAudit.StartListeningForEvents()
        Return mGlob.CurrentPath("ChangeAuditor.dat", True)
    End Function

    ' The event search on the database, with the report tables it creates.
    Private Shared Function NewReportSearch(ByVal strDatabase As String, ByVal objSettings As SearchEventsSettings) As Object
        Dim objSearch As Object = Activator.CreateInstance(mShell.GetType("NtfsSecurityReports.ReportSearchControl"), True)
        objSearch.GetType().GetProperty("MDBFullPath").SetValue(objSearch, strDatabase)
        objSearch.GetType().GetProperty("SearchSettingsObject").SetValue(objSearch, objSettings)
        objSearch.GetType().GetMethod("CheckAndCreateDumpTables", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(objSearch, Nothing)
        Return objSearch
    End Function

    ' Share events ("host|user|event ID|date"), as the listener records them.
    Private Shared Function AddShareEvents(ByVal strDatabase As String, ByVal arrRows() As String) As Object
        Dim objConnection As Object = CreateObject("ADODB.Connection")
        Assert.True(mGlob.OpenConnection(objConnection, strDatabase))
        For Each strRow As String In arrRows
            Dim arrRow() As String = strRow.Split("|"c)
            objConnection.Execute(String.Format("INSERT INTO [NTFS_Listener_Share_Events] ([Host Name], [Domain Name], [ReportGenerated Date], [Change made by], [Change made on], [Share Name], [Local Path], [Object Type], [Change Type], [Client Address], [Property Name], [Old Value], [New Value], [Source], [Category], [Event ID], [Computer], [Description]) " &
                                                "VALUES ('{0}', 'DOMAIN1', #{3} 10:00:00#, '{1}', #{3} 10:00:00#, '\\{0}\Docs', 'C:\Docs', 'File', 'Accessed', '10.0.0.5', '-', '-', '-', 'Security', 'File Share', '{2}', '{0}', 'A network share object was accessed.')", arrRow(0), arrRow(1), arrRow(2), arrRow(3)), , 128)
        Next
        Return objConnection
    End Function

    Private Shared Function ReadRows(ByVal objConnection As Object, ByVal strTable As String) As String()
        Dim lstRows As New List(Of String)
        Dim objRecordset As Object = CreateObject("ADODB.Recordset")
        objRecordset.Open("SELECT [Host Name], [Change made by] FROM [" & strTable & "] ORDER BY [Host Name], [Change made by]", objConnection)
        Do While Not objRecordset.EOF
            lstRows.Add(objRecordset.Fields(0).Value & "|" & objRecordset.Fields(1).Value)
            objRecordset.MoveNext()
        Loop
        objRecordset.Close()
        Return lstRows.ToArray()
    End Function

    <Fact>
    Public Sub EventSettingsAreWrittenAndReadBackByTheService()
        Dim tOperations As Type = mShell.GetType("NTFSSECURITYMANAGEMENTSUITE.AlertOperations")
        Dim objHost As Object = Activator.CreateInstance(mShell.GetType("NtfsSecurityReports.Domain"), True)
        objHost.GetType().GetProperty("DomainName").SetValue(objHost, "DOMAIN1")
        objHost.GetType().GetProperty("HostName").SetValue(objHost, "HOST1")
        Dim objEvent As New EventInfoForAlerts("4663", "\\HOST1\Docs", "Yes", "127.0.0.1", "listener@example.com", "admin@example.com", 2, "File accessed")

        ' The settings dialog (no settings yet) with the host and event its Add dialog hands on,
        ' then its OK.
        Using frmSettings As New frmEveConfigSettings()
            Assert.True(CBool(tOperations.GetMethod("AddOrUpdateOrDeleteAlertSettings", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, New Object() {objHost, objEvent, NtfsSecurityReports.AppConstants.EntryAction.Add, "HOST1", True})))
            Assert.True(CBool(tOperations.GetMethod("NotifySettingsChanged", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)))
        End Using

        ' The listener service reads them back.
        Dim lstMissions As List(Of ListenerMissionSettings) = Utilities.GetEmailAlertSettingsFromXML()
        Assert.Equal("HOST1", lstMissions.Single().HostName)
        Assert.Equal("DOMAIN1", lstMissions(0).DomainName)
        Dim objSpec As EventInfoSpecification = lstMissions(0).EventIDInfo.Single()
        Assert.Equal({"4663", "\\HOST1\Docs", "Yes", "127.0.0.1", "admin@example.com"}, {objSpec.EventID, objSpec.ShareName, objSpec.EmailAlertConfigured, objSpec.SMTPServerName, objSpec.Recipients})
        Assert.Equal(2, objSpec.AlertThreshold)
        ' A host was added, so the settings watcher asked the analyser to restart the service
        ' (there is no Windows service here: logged).
        Dim strLog As String = File.ReadAllText(Path.Combine(mDataFolder, "PelveraNTFSSecurityManagementSuiteErrorLog.Log"))
        Assert.Contains("Hosts added or removed", strLog)
        Assert.Contains("SynchronizeService", strLog)
    End Sub

    ''' <summary>
    ''' The event dialog (Add, e-mail off, as the host dialog opens it) checks every ID of its list:
    ''' one that is no number keeps it open with the event unchanged; a list of numbers is taken.
    ''' </summary>
    <Fact>
    Public Sub EventSettingsTakeAnEventIdListOnlyWhenEachIdIsANumber()
        Dim objEvent As New EventInfoForAlerts("", "", "No", "", "", "", 0, "")
        Using frmEvent As Form = CType(Activator.CreateInstance(GetType(frmAddEventID), BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Object() {NtfsSecurityReports.AppConstants.EntryAction.Add, "DOMAIN1", "HOST1", "", "", objEvent}, Nothing), Form)
            frmEvent.Show()
            CType(ManagerJobsTests.Field(frmEvent, "ShareListBox"), ListBox).Items.Add("\\HOST1\Docs")
            Dim txtEventIds As TextBox = ManagerJobsTests.Field(frmEvent, "EventIdTextBox")
            Dim pressOk As Action = Sub() GetType(frmAddEventID).GetMethod("btnOK_Click", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(frmEvent, New Object() {Nothing, EventArgs.Empty})

            txtEventIds.Text = "4663,abc"
            pressOk()
            Assert.Equal(DialogResult.None, frmEvent.DialogResult)
            Assert.Equal("", objEvent.EventID)

            txtEventIds.Text = "4663,4670"
            pressOk()
            Assert.Equal(DialogResult.OK, frmEvent.DialogResult)
            Assert.Equal("4663,4670", objEvent.EventID)
        End Using
    End Sub

    <Fact>
    Public Sub RealTimeViewerShowsTheMessageOfTheStartedService()
        ' As in ChangeAuditorTests, the WCF round trip runs in its own application domain (not unloaded).
        Dim objDomain As AppDomain = AppDomain.CreateDomain("EventViewer", Nothing, AppDomain.CurrentDomain.SetupInformation)
        objDomain.DoCallBack(AddressOf ViewTheStartedService)
        Assert.Contains("Started Processing...", CStr(objDomain.GetData("Viewer")))
    End Sub

    Private Shared Sub ViewTheStartedService()
        Dim objTest As New ChangeAuditorJobsTests()
        Dim objProbe As New TcpListener(IPAddress.Loopback, 0)
        objProbe.Start()
        Dim iPort As Integer = CType(objProbe.LocalEndpoint, IPEndPoint).Port
        objProbe.Stop()
        Operations.ListenerStatusInfo.WritePortSettingintoXML(iPort)

        Dim objService As New NTFSEventListenerService.ListenerService()
        Dim tService As Type = GetType(NTFSEventListenerService.ListenerService)
        tService.GetMethod("OnStart", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(objService, New Object() {New String() {}})
        Try
            Using frmViewer As New frmEventViewer("NTFS Listener Service")
                Dim hWnd As IntPtr = frmViewer.Handle
                ' The viewer reads the port at load and opens its channel (binding, callback) once
                ' it sees the Windows service running, which this platform cannot tell.
                Dim tViewer As Type = GetType(frmEventViewer)
                tViewer.GetMethod("Form_Load", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmViewer, New Object() {frmViewer, EventArgs.Empty})
                Dim objPort As Object = tViewer.GetProperty("IsMonitorPortChanged", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frmViewer)
                Dim objBinding As NetTcpBinding = CType(tViewer.GetMethod("GetMonitorsBinding", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmViewer, Nothing), NetTcpBinding)
                Dim objFactory As New DuplexChannelFactory(Of IMonitorService)(New InstanceContext(New MonitorServiceCallback(frmViewer)), objBinding, New EndpointAddress(String.Format("net.tcp://localhost:{0}/MonitorService", objPort)))
                Dim objMonitor As IMonitorService = objFactory.CreateChannel()
                objMonitor.Login()
                Dim txtEvents As Control = frmViewer.Controls.Find("rtxtEventVwr", True).Single()
                Dim dtEnd As Date = Now.AddSeconds(10)
                Do While txtEvents.Text = String.Empty AndAlso Now < dtEnd
                    Application.DoEvents()
                    Threading.Thread.Sleep(50)
                Loop
                AppDomain.CurrentDomain.SetData("Viewer", txtEvents.Text)
                objMonitor.Logout()
                objFactory.Close()
            End Using
        Finally
            tService.GetMethod("OnStop", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(objService, Nothing)
        End Try
    End Sub

End Class
