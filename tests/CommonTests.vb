Imports System.Data
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Imports Xunit

' Tests of the common library (021) through its own code. The data folder is a temporary one,
' named by the configuration file the program reads (ProductConfiguration under CommonAppDataPath).
Public Class CommonTests

    Private ReadOnly mDataFolder As String = NewSuiteDataFolder("CommonTests")

    <Fact>
    Public Sub DatabaseSettingsWrittenAreReadBackAtStart()
        ProfileManagment.AddProfile("sa", "secret")
        Try
            mGlob.CheckandCreateDatabaseSettings(Path.Combine(mGlob.CurrentPath("Settings", True), mGlob.SQL_SERVER_SETTINGS), "SQL", False, "127.0.0.1", "sa", 1, True)
    
            Assert.True(File.Exists(Path.Combine(mDataFolder, "Settings", "SQLServerDetails.xml")))
            Assert.True(Utilities.IsDataBaseSettingsAvailable())
            Assert.Equal(CInt(mGlob.backendDatabase.SQLServer), ADConnectionManager.BackEndDatabase)
            Assert.Equal("127.0.0.1", ADConnectionManager.SQLServerName)
            Assert.Equal(CInt(mGlob.AuthenticationMode.SQLAuthentication), ADConnectionManager.CurrentAuthMode)
            Assert.Equal("secret", ADConnectionManager.SQLServerUserPassword)
            Assert.Equal(mGlob.SQLDatabaseCreation.MultipleDB, ADConnectionManager.SQLDatabaseCreation)
            Assert.Equal(1, ADConnectionManager.EnumerationMode)
        Finally
            ' The back end is process-wide: the other tests work on the local file.
            ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
        End Try
    End Sub

    <Fact>
    Public Sub EvaluationCountsFromTheFirstRunAndExpires()
        mGlob.CheckEval(False, "NTFS Security Auditor", "4.1.0")
        Assert.Equal(mGlob.FENNODEXEvalType.Evaluation, mGlob.gFennodexEvalType)
        Assert.False(mGlob.GB_FullVersion)
        Assert.Equal(1, CInt(mGlob.giNthEvalDay))
        Assert.False(mGlob.gblnEvalExpired)

        File.WriteAllText(Path.Combine(mDataFolder, "FirstRun.lic"), Date.Today.AddDays(-(mGlob.giMaxEvalDays + 1)).ToString("yyyy-MM-dd"))
        mGlob.CheckEval(False, "NTFS Security Auditor", "4.1.0")
        Assert.True(mGlob.gblnEvalExpired)
        Assert.Equal("Evaluation", mGlob.gstrAuditorLicenseType)
    End Sub

    <Fact>
    Public Sub EvaluationExportsStopAfterTenRows()
        Dim dtReport As New DataTable
        dtReport.Columns.Add("Account Name")
        dtReport.Columns.Add("Permissions")
        For i As Integer = 1 To 15
            dtReport.Rows.Add("user" & i, "Full Control")
        Next
        Dim strCsv As String = Path.Combine(mDataFolder, "report.csv")
        Dim objCsv As New CustomCSVExport With {.InputFileName = strCsv}
        objCsv.StartReportProcessing()
        objCsv.AppendDataFromDatatable(dtReport)
        objCsv.EndReportProcessing()
        Dim strHtml As String = Path.Combine(mDataFolder, "report.html")
        Dim objHtml As New CustomHTMLExport With {.InputFileName = strHtml}
        objHtml.StartReportProcessing()
        objHtml.AppendDataFromDataTable(dtReport)
        objHtml.EndReportProcessing()

        Dim strCsvText As String = File.ReadAllText(strCsv)
        Assert.Contains("""user10"",""Full Control""", strCsvText)
        Assert.DoesNotContain("user11", strCsvText)
        Dim strHtmlText As String = File.ReadAllText(strHtml)
        Assert.Contains("user10", strHtmlText)
        Assert.DoesNotContain("user11", strHtmlText)
    End Sub

    <Fact>
    Public Sub StoredComputersOfADomainAreAllReadWhenAHostWasSavedTwice()
        ' The computer cache (tblADServers of NTFSSAMain.lst, as the program's start makes it) holds
        ' the servers of a connected domain, one of them saved twice; the domain scan reads them back.
        Dim objData As New NTFSAuditorManager.DataHandler()
        objData.GStr_Path = mGlob.CurrentPath("", True)
        objData.CheckDb("DomainList")
        Dim blnTypes() As Boolean = {ADConnectionManager.IsADDomainControllers, ADConnectionManager.IsADServers, ADConnectionManager.IsADWorkstations}
        ADConnectionManager.IsADDomainControllers = False
        ADConnectionManager.IsADServers = True
        ADConnectionManager.IsADWorkstations = False
        ADConnectionManager.SaveInConnectionTable(Nothing, "CORP", "corp.example.test", 0, True, "", True, "Connected", "")
        Try
            ADConnectionManager.SaveADComputerListToDB("CORP", New Dictionary(Of String, String) From {{"FS01", "Server"}, {"FS02", "Server"}})
            ADConnectionManager.SaveADComputerListToDB("CORP", New Dictionary(Of String, String) From {{"FS01", "Server"}})

            Dim dctServers As Dictionary(Of String, String) = Nothing
            ADConnectionManager.StoredADComputersForDomain("CORP", dctServers)

            Assert.NotNull(dctServers)
            Assert.Equal({"FS01", "FS02"}, dctServers.Keys.OrderBy(Function(strHost) strHost).ToArray())
        Finally
            ADConnectionManager.ConnectionTable.Rows.Remove(ADConnectionManager.ConnectionTable.Rows.Find("CORP"))
            ADConnectionManager.IsADDomainControllers = blnTypes(0)
            ADConnectionManager.IsADServers = blnTypes(1)
            ADConnectionManager.IsADWorkstations = blnTypes(2)
        End Try
    End Sub

    <Fact>
    Public Sub GridExportsWriteTheRowsAfterAnEmptyCell()
        Dim grdReport As New Windows.Forms.DataGridView
        grdReport.Columns.Add("Account", "Account Name")
        grdReport.Columns.Add("Rights", "Permissions")
        grdReport.Rows.Add("user1", "Read")
        grdReport.Rows.Add("user2", Nothing)
        grdReport.Rows.Add("user3", "Full Control")
        Dim strCsv As String = Path.Combine(mDataFolder, "grid.csv")
        Dim objCsv As New CustomCSVExport With {.InputFileName = strCsv}
        objCsv.StartReportProcessing()
        objCsv.AppendDataFromGridView(grdReport)
        objCsv.EndReportProcessing()
        Dim strHtml As String = Path.Combine(mDataFolder, "grid.html")
        Dim objHtml As New CustomHTMLExport With {.InputFileName = strHtml}
        objHtml.StartReportProcessing()
        objHtml.AppendDataFromGridView(grdReport)
        objHtml.EndReportProcessing()

        Assert.Equal({"""user1"",""Read""", """user2"",""""", """user3"",""Full Control"""}, File.ReadAllLines(strCsv).Where(Function(strLine) strLine.StartsWith("""user")).ToArray())
        Assert.Contains("Full Control", File.ReadAllText(strHtml))
    End Sub

    <Fact>
    Public Sub ListenerStatusIsWrittenAndReadWithoutKeepingTheLocalFileOpen()
        ' The listener table of the local ChangeAuditor.dat, as the analyser makes it.
        Dim strDatabase As String = mGlob.CurrentPath("ChangeAuditor.dat", True)
        Dim objConnection As Object = CreateObject("ADOX.Catalog").Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDatabase)
        objConnection.Execute("Create Table [NTFS_Listener_Info] ([Host Name] Text(255), [Domain Name] Text(255), [Status] Text(255), [Log Path Name] Text(20))")
        objConnection.Close()

        Channel.Operations.ListenerStatusInfo.SetListenerStatusInfo(New List(Of Channel.Operations.ListenerStatusInfo) From {New Channel.Operations.ListenerStatusInfo("FS01", "CORP", "Security", "Running")})
        Channel.Operations.ListenerStatusInfo.SetListenerStatusInfo(New Channel.Operations.ListenerStatusInfo("FS01", "CORP", "Security", "Stopped"))
        Assert.Equal("Stopped", Channel.Operations.ListenerStatusInfo.GetListenerStatusInfo()(0).Status)

        ' The process's open files (Linux): none is the database any more.
        Dim objList As Process = Process.Start(New ProcessStartInfo("ls", "-l /proc/" & Process.GetCurrentProcess().Id & "/fd") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim strOpenFiles As String = objList.StandardOutput.ReadToEnd()
        objList.WaitForExit()
        Assert.DoesNotContain("ChangeAuditor.dat", strOpenFiles)
    End Sub

End Class
