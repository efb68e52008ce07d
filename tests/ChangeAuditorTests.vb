Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.ServiceModel
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.Channel
Imports NTFSChangeAuditorAnalyser
Imports Xunit

' Change auditor parts (016, 017, 012, 001) through their own code, on a temporary data folder named
' by the configuration file the program reads.
Public Class ChangeAuditorTests

    Private ReadOnly mDataFolder As String = NewSuiteDataFolder("ChangeAuditorTests")

    ' Alert settings as the main program writes them (EventLogAlertSettings.xml).
    Private Sub WriteAlertSettings(ByVal strSMTPServer As String)
        Dim lstEvents As New List(Of EventInfoSpecification)
        lstEvents.Add(New EventInfoSpecification("4663", "\\HOST1", "True", "Yes", strSMTPServer, "listener@example.com", "admin@example.com; audit@example.com", 1, "File accessed"))
        Dim lstMissions As New List(Of ListenerMissionSettings)
        lstMissions.Add(New ListenerMissionSettings("HOST1", "DOMAIN1", "", lstEvents))
        Using stream As New FileStream(Path.Combine(mDataFolder, "Settings", "EventLogAlertSettings.xml"), FileMode.Create)
            Call New Xml.Serialization.XmlSerializer(GetType(List(Of ListenerMissionSettings))).Serialize(stream, lstMissions)
        End Using
    End Sub

    <Fact>
    Public Sub ServiceRestartSentByTheAnalyserIsTheOneTheHelperRuns()
        ' The message Audit.PerformAction(Restart, True) hands to NTFSTokenEvaluator.exe.
        Dim tInterpreter As Type = GetType(Audit).Assembly.GetType("NTFSChangeAuditorAnalyser.WindowServiceMessageInterpreter")
        Dim objInterpreter As ObjectToMessageInterpreter = CType(Activator.CreateInstance(tInterpreter, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing,
            New Object() {ConsoleMessageInterpreterSupportedAreas.Service, Chr(34) & "NTFS Listener Service" & Chr(34), ConsoleMessageInterpreterSupportedMethods.PerformAction, New Object() {WindowServiceAction.Restart, True}}, Nothing), ObjectToMessageInterpreter)
        Dim strArguments As String = objInterpreter.Interpret()
        Assert.Equal("1|""NTFS Listener Service""|1|5|True", strArguments)

        Dim objProcess As New Process()
        objProcess.StartInfo.FileName = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NTFSTokenEvaluator.exe")
        objProcess.StartInfo.Arguments = strArguments
        objProcess.StartInfo.UseShellExecute = False
        objProcess.StartInfo.RedirectStandardOutput = True
        objProcess.Start()
        Dim strOutput As String = objProcess.StandardOutput.ReadToEnd()
        objProcess.WaitForExit()

        ' The helper read area, service name, method, action and wait flag: a restart stops first.
        Assert.Contains("Restarting the service - NTFS Listener Service", strOutput)
        Assert.Contains("Stopping the service - NTFS Listener Service", strOutput)
        ' No Windows service control here, so the helper reports failure.
        Assert.Equal(1, objProcess.ExitCode)
    End Sub

    <Fact>
    Public Sub AuditCreatesTheListenerTablesInTheLocalDatabase()
        ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
        Dim objAudit As New Audit()
        Assert.True(objAudit.CheckForMDB("ChangeAuditor.dat"))
        ' Listening checks the tables first; reading the event logs (Windows only) then fails and
        ' is logged.
        objAudit.StartListeningForEvents()

        Dim strDatabase As String = mGlob.CurrentPath("ChangeAuditor.dat", True)
        For Each strTable As String In {"NTFS_Listener_Change_Events", "NTFS_Listener_File_Events", "NTFS_Listener_Share_Events", "NTFS_Listener_Info", "NTFS_Listener_Alerts"}
            Assert.True(DataHandler.TableExists(strDatabase, strTable), strTable)
        Next
    End Sub

    <Fact>
    Public Sub AlertMailGoesToTheSMTPServerOfTheAlertSettings()
        Dim objServer As New TcpListener(IPAddress.Loopback, 25)
        objServer.Start()
        Dim strReceived As String = Nothing
        Dim objThread As New Threading.Thread(Sub() strReceived = AnswerOneMail(objServer))
        objThread.Start()
        WriteAlertSettings("127.0.0.1")

        ' The batch EmailAlerts sends for one queued event of this host.
        Dim objSpec As EventInfoForAlerts = Utilities.GetEmailAlertSettingsFromXML()(0).EventIDInfo(0)
        Dim strBody As String = NTFSChangeAuditorUtility.HTMLStyles.Bold("Record Number") & " #" & NTFSChangeAuditorUtility.HTMLStyles.Bold("1") & NTFSChangeAuditorUtility.HTMLStyles.HorizontalHTMLLine & "Event ID:      4663"
        Dim strError As String = String.Empty
        Dim blnSent As Boolean = NTFSChangeAuditorDataCom.mFunctions.SendEmailInNonInteractiveMode(objSpec.Sender, objSpec.Recipients.Trim(), "NTFS Listener Service-HOST1-4663(File accessed)", strBody, objSpec.SMTPServerName, strError)
        objThread.Join(10000)
        objServer.Stop()

        Assert.True(blnSent, strError)
        Assert.Contains("RCPT TO:<admin@example.com>", strReceived)
        Assert.Contains("RCPT TO:<audit@example.com>", strReceived)
        Assert.Contains("Subject: NTFS Listener Service-HOST1-4663(File accessed)", strReceived)
        Assert.Contains("Event ID:", strReceived)
    End Sub

    ' A minimal SMTP server: accepts one mail and returns the whole conversation the client sent.
    Private Shared Function AnswerOneMail(ByVal objServer As TcpListener) As String
        Dim sb As New Text.StringBuilder()
        Using objClient As TcpClient = objServer.AcceptTcpClient()
            Dim objStream As NetworkStream = objClient.GetStream()
            Dim objReader As New StreamReader(objStream)
            Dim objWriter As New StreamWriter(objStream) With {.AutoFlush = True, .NewLine = vbCrLf}
            objWriter.WriteLine("220 localhost SMTP")
            Dim blnData As Boolean = False
            Do
                Dim strLine As String = objReader.ReadLine()
                If strLine Is Nothing Then Exit Do
                sb.AppendLine(strLine)
                If blnData Then
                    If strLine = "." Then blnData = False : objWriter.WriteLine("250 OK")
                ElseIf strLine.StartsWith("DATA", StringComparison.OrdinalIgnoreCase) Then
                    blnData = True : objWriter.WriteLine("354 End data with <CR><LF>.<CR><LF>")
                ElseIf strLine.StartsWith("QUIT", StringComparison.OrdinalIgnoreCase) Then
                    objWriter.WriteLine("221 Bye") : Exit Do
                Else
                    objWriter.WriteLine("250 OK")
                End If
            Loop
        End Using
        Return sb.ToString()
    End Function

    Private Class MonitorCallback
        Implements IMonitorServiceCallback
        Public ReadOnly Received As New Threading.ManualResetEvent(False)
        Public Message As String
        Public Sub NotifyClient(ByVal message As String) Implements IMonitorServiceCallback.NotifyClient
            Me.Message = message
            Received.Set()
        End Sub
    End Class

    <Fact>
    Public Sub ConsoleLoggedInToTheStartedServiceHearsFromIt()
        ' Mono's WCF dispatcher leaves a completed TransactionScope on the pool threads it used
        ' (thread statics), which breaks later SQLite opens, so the round trip runs in its own
        ' application domain. It is not unloaded: Mono 6.8 crashed (SIGSEGV) in the whole run when
        ' this domain and ChangeAuditorJobsTests' were both unloaded.
        Dim objDomain As AppDomain = AppDomain.CreateDomain("MonitorService", Nothing, AppDomain.CurrentDomain.SetupInformation)
        objDomain.DoCallBack(AddressOf LoginToTheStartedService)
        Assert.Equal("Started Processing..." & vbCrLf, CStr(objDomain.GetData("Message")))
    End Sub

    Private Shared Sub LoginToTheStartedService()
        Dim objTest As New ChangeAuditorTests()
        Dim objProbe As New TcpListener(IPAddress.Loopback, 0)
        objProbe.Start()
        Dim iPort As Integer = CType(objProbe.LocalEndpoint, IPEndPoint).Port
        objProbe.Stop()
        Channel.Operations.ListenerStatusInfo.WritePortSettingintoXML(iPort)

        ' The service controller's start and stop, as mono-service calls them.
        Dim objService As New NTFSEventListenerService.ListenerService()
        Dim tService As Type = GetType(NTFSEventListenerService.ListenerService)
        tService.GetMethod("OnStart", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(objService, New Object() {New String() {}})
        Try
            Dim objCallback As New MonitorCallback()
            Dim objFactory As New DuplexChannelFactory(Of IMonitorService)(New InstanceContext(objCallback), New NetTcpBinding(SecurityMode.None), New EndpointAddress(String.Format("net.tcp://localhost:{0}/MonitorService", iPort)))
            Dim objMonitor As IMonitorService = objFactory.CreateChannel()
            objMonitor.Login()
            If objCallback.Received.WaitOne(10000) Then AppDomain.CurrentDomain.SetData("Message", objCallback.Message)
            objMonitor.Logout()
            objFactory.Close()
        Finally
            tService.GetMethod("OnStop", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(objService, Nothing)
        End Try
    End Sub

End Class
