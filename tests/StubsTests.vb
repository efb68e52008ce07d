Option Strict Off

Imports NTFSSecurityManagementSuiteCommon
Imports Xunit

' The local Jet database as the program reaches it: 021's mGlob helpers over the ADODB/ADOX
' stand-in (stubs/), late-bound through CreateObject.
Public Class StubsTests
    Private Shared Function NewDatabase() As String
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        IO.Directory.CreateDirectory(dir)
        ' The program joins its folder and file with a backslash (mGlob.CurrentPath).
        Dim path As String = dir & "\Test.mdb"
        ' Created as StartupModule.CheckMDAC creates its test database.
        Dim lCat As Object = CreateObject("ADOX.Catalog")
        lCat.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source =" & path)
        Return path
    End Function

    <Fact>
    Public Sub LocalDatabase_RowsWrittenAreReadBack()
        Dim path As String = NewDatabase()
        Dim lConn As Object = CreateObject("ADODB.Connection")
        Assert.True(mGlob.OpenConnection(lConn, path))
        lConn.Execute("Create table [test table] ([field one] text(12), [field two] integer, [field three] logical, [field four] Memo)")
        lConn.Execute("insert into [test table] values ('one', 2, true,'Test')")

        Dim rs As Object = Nothing
        Assert.True(mGlob.OpenRecordSet(rs, "SELECT * FROM [test table] WHERE 1=2", lConn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockOptimistic, mGlob.CursorLocationEnum.adUseClient))
        rs.AddNew()
        rs("field one") = "Two"
        rs("field two") = 3
        rs.Update()
        mGlob.CloseRecordset(rs)
        mGlob.CloseConnection(lConn)

        Assert.Equal(2, mGlob.GetRecordCount("[test table]", path, ""))
        Assert.True(mGlob.HasData("Select * from [test table] where lcase([field one]) = 'two' and [field two] = 3", path))
        Assert.True(mGlob.Zap("[test table]", path, "[field one] = 'one'"))
        Assert.Equal(1, mGlob.GetRecordCount("[test table]", path, ""))
    End Sub

    <Fact>
    Public Sub Recordset_ExportsToCsvAsAdorRecordsetWithEvaluationCap()
        Dim path As String = NewDatabase()
        Dim cn As Object = CreateObject("ADODB.Connection")
        Assert.True(mGlob.OpenConnection(cn, path))
        cn.Execute("Create Table [tblAccounts] ([Account Name] Text(50), [Account Type] Text(20))")
        For i As Integer = 1 To 12
            cn.Execute("Insert into [tblAccounts] values ('user" & i & "', 'User')")
        Next
        Dim rs As Object = Nothing
        Assert.True(mGlob.OpenRecordSet(rs, "Select * from [tblAccounts]", cn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient))

        Dim csv As New CustomCSVExport() With {.InputFileName = IO.Path.ChangeExtension(path.Replace("\", "/"), ".csv")}
        csv.AppendRecordSet(rs, False, Nothing, Nothing, Nothing)
        mGlob.CloseConnection(cn)

        Dim lines As String() = IO.File.ReadAllLines(csv.InputFileName)
        Assert.Equal("""Account Name"",Account Type (Status)", lines(0))
        Assert.Equal("""user1"",""User""", lines(1))
        Assert.Equal(11, lines.Length)
    End Sub

    <Fact>
    Public Sub MissingDatabase_OpenConnectionFails()
        Dim lConn As Object = CreateObject("ADODB.Connection")
        Assert.False(mGlob.OpenConnection(lConn, IO.Path.GetTempPath() & "\missing-" & IO.Path.GetRandomFileName() & ".mdb"))
    End Sub

    <Fact>
    Public Sub SqlServerBackEnd_OpenFailsWithoutServer()
        Dim backEnd As Integer = ADConnectionManager.BackEndDatabase
        Dim server As String = ADConnectionManager.SQLServerName
        Try
            ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
            ADConnectionManager.SQLServerName = "127.0.0.1"
            Dim cn As Object = Nothing
            Assert.False(mGlob.OpenDBConnectionEx(cn, "Security"))
            Assert.Equal(0, cn.State)
        Finally
            ADConnectionManager.BackEndDatabase = backEnd
            ADConnectionManager.SQLServerName = server
        End Try
    End Sub
    <Fact>
    Public Sub OleDb_AlertQueueReadAndWrittenBackOverTheFileAdoWrites()
        ' The listener queues its e-mail alerts through ADO; 017's alert dispatch reads them
        ' through OleDb (DataBaseUpdationUsingDatatable) and writes their status back.
        Dim path As String = NewDatabase()
        Dim lConn As Object = CreateObject("ADODB.Connection")
        Assert.True(mGlob.OpenConnection(lConn, path))
        lConn.Execute("CREATE TABLE [NTFS_Listener_Alerts] ([Record Number] AUTOINCREMENT PRIMARY KEY, [Event ID] Text(20), [Mail Alert Status] Text(255), [ReportGenerated Date] DateTime)")
        lConn.Execute("INSERT INTO [NTFS_Listener_Alerts] ([Event ID], [Mail Alert Status], [ReportGenerated Date]) VALUES ('4663', 'Queued', #12/01/2026 11:00:00#)")
        lConn.Execute("INSERT INTO [NTFS_Listener_Alerts] ([Event ID], [Mail Alert Status], [ReportGenerated Date]) VALUES ('4663', 'Queued', #12/01/2026 10:00:00#)")

        Dim objQueue As New NTFSChangeAuditorDataCom.DataBaseUpdationUsingDatatable(path, "SELECT * FROM [NTFS_Listener_Alerts] WHERE [Event ID] = '4663' ORDER BY [ReportGenerated Date] ASC")
        Dim tblAlerts As Data.DataTable = objQueue.GetDataTable()
        Assert.Equal({#12/01/2026 10:00:00#, #12/01/2026 11:00:00#}, tblAlerts.Rows.Cast(Of Data.DataRow).Select(Function(r) r("ReportGenerated Date")))
        tblAlerts.Rows(0)("Mail Alert Status") = "Sent"
        Assert.True(objQueue.SendChangesToDatabase())

        Dim rs As Object = lConn.Execute("SELECT [Mail Alert Status] FROM [NTFS_Listener_Alerts] ORDER BY [Record Number]")
        Dim lstStatus As New List(Of String)
        Do While Not rs.EOF
            lstStatus.Add(rs.Fields(0).Value)
            rs.MoveNext()
        Loop
        mGlob.CloseConnection(lConn)
        Assert.Equal({"Queued", "Sent"}, lstStatus)
    End Sub
End Class
