Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports NTFSSecurityManagementSuiteCommon
Imports Xunit

' 013 (About dialog and its evaluation) and 014 (report mail).
Public Class FoundationTests

    Private Shared Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
    End Function

    Private Shared Function NewFolderWithFirstRun(ByVal daysAgo As Integer) As String
        Dim folder As String = NewFolder()
        File.WriteAllText(Path.Combine(folder, "FirstRun.lic"), Date.Today.AddDays(-daysAgo).ToString("yyyy-MM-dd"))
        Return folder
    End Function

    <Fact>
    Public Sub AboutDialog_ShowsTheEvaluationDayCountedFromTheFirstRun()
        Dim folder As String = NewFolderWithFirstRun(5)
        Dim objEval As New ZalvaVik.vVs0A1
        objEval.CmpnyName(folder)
        objEval.AppName("NTFS Security Management Suite")
        objEval.AppVersion("4.1")
        objEval.ModuleVersionList.Add("NTFS Security Auditor", "4.1.3")
        Dim strDay As String = Nothing, strLeft As String = Nothing
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick, Sub()
                                 For Each frm As Form In Application.OpenForms
                                     If TypeOf frm Is ZalvaVik.AboutDialog Then
                                         strDay = frm.Controls.Find("txtCurrentDay", True)(0).Text
                                         strLeft = frm.Controls.Find("txtEvalRemainingDays", True)(0).Text
                                         tmr.Stop()
                                         frm.Close()
                                         Exit For
                                     End If
                                 Next
                             End Sub
        tmr.Start()
        objEval.ShowDialog(Nothing, False, Nothing, "", folder, folder, "Suite", False, Nothing, Nothing, Nothing)
        Assert.Equal("6", strDay)
        Assert.Equal("24", strLeft)
    End Sub

    <Fact>
    Public Sub Evaluation_ExpiresAfterItsThirtiethDay()
        Assert.False(New ZalvaVikLib.VerifyLicense(NewFolderWithFirstRun(29)).islicExpired)
        Assert.True(New ZalvaVikLib.VerifyLicense(NewFolderWithFirstRun(30)).islicExpired)
    End Sub

    ' A one-connection SMTP responder on this machine; gives back the lines the client sent.
    Friend Shared Function StartSmtpResponder(ByVal listener As TcpListener, ByVal rcptReply As String) As Task(Of String)
        Return Task.Run(Function()
                            Dim log As New StringBuilder
                            Using client As TcpClient = listener.AcceptTcpClient()
                                Dim reader As New StreamReader(client.GetStream(), Encoding.ASCII)
                                Dim writer As New StreamWriter(client.GetStream(), Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
                                Dim inData As Boolean = False
                                writer.WriteLine("220 localhost")
                                Do
                                    Dim line As String = reader.ReadLine()
                                    If line Is Nothing Then Exit Do
                                    log.AppendLine(line)
                                    If inData Then
                                        If line = "." Then inData = False : writer.WriteLine("250 OK")
                                    ElseIf line.StartsWith("DATA") Then
                                        inData = True : writer.WriteLine("354 Go ahead")
                                    ElseIf line.StartsWith("RCPT") Then
                                        writer.WriteLine(rcptReply)
                                    ElseIf line.StartsWith("QUIT") Then
                                        writer.WriteLine("221 Bye") : Exit Do
                                    Else
                                        writer.WriteLine("250 OK")
                                    End If
                                Loop
                            End Using
                            listener.Stop()
                            Return log.ToString()
                        End Function)
    End Function

    ' The mailer as 008 builds it: server and sender from the program's e-mail settings file.
    Private Shared Function MailerFromEmailSettings(ByVal port As Integer) As Pelvera.DirectoryServices.Mailer
        Dim strSettings As String = Path.Combine(mGlob.CurrentPath("Settings"), "EmailSettings.xml")
        Directory.CreateDirectory(mGlob.CurrentPath("Settings"))
        Dim objSerializer As New XmlSerializer(GetType(EmailSettings))
        Using objWriter As New StreamWriter(strSettings, False)
            objSerializer.Serialize(objWriter, New EmailSettings With {.SMTPServer = "127.0.0.1:" & port, .FromAddress = "auditor@example.test"})
        End Using
        Dim objSettings As EmailSettings
        Using objReader As New StreamReader(strSettings)
            objSettings = CType(objSerializer.Deserialize(objReader), EmailSettings)
        End Using
        Dim strExport As String = NewFolder()
        Return New Pelvera.DirectoryServices.Mailer("NTFS Security Auditor", "NTFSSecurityAuditor", "4.1.3", "Share Permissions", strExport,
                                                    Path.Combine(strExport, "mailer.log"), True, 10, objSettings.SMTPServer, objSettings.FromAddress)
    End Function

    ' Sends the report to a local SMTP server answering RCPT with rcptReply; received is what it read.
    Private Shared Function SendReport(ByVal rcptReply As String, ByRef received As Task(Of String)) As Boolean
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        received = StartSmtpResponder(listener, rcptReply)
        Dim objMailer As Pelvera.DirectoryServices.Mailer = MailerFromEmailSettings(CType(listener.LocalEndpoint, IPEndPoint).Port)
        objMailer.AddReportHeader("Report Name", "Share Permissions")
        Return objMailer.SendMailInScheduleModeUsingMDB("admin@example.test", "Scheduled report", "The report is attached.", "CSV", False, "SELECT * FROM Shares",
                                                        Path.Combine(Path.GetTempPath(), "reports.mdb"), "", False, Nothing, "", Nothing, Nothing, Nothing, False, Nothing,
                                                        "", "", Nothing, "Evaluation", True)
    End Function

    <Fact>
    Public Sub Mailer_SendsTheReportToTheServerOfTheEmailSettings()
        Dim received As Task(Of String) = Nothing
        Assert.True(SendReport("250 OK", received))
        Assert.True(received.Wait(30000))
        Assert.Contains("MAIL FROM:<auditor@example.test>", received.Result)
        Assert.Contains("RCPT TO:<admin@example.test>", received.Result)
        Assert.Contains("Share Permissions.csv", received.Result)
    End Sub

    <Fact>
    Public Sub Mailer_ReportsFailureWhenTheServerRefusesTheRecipient()
        Dim received As Task(Of String) = Nothing
        Assert.False(SendReport("550 No such user", received))
        Assert.True(received.Wait(30000))
    End Sub

End Class
