Imports System.IO
Imports Xunit
Imports NTFSAuditorManager

''' <summary>015/004: the auditor's schema, report SQL and permission rules.</summary>
Public Class AuditorTests

    Private Shared Function NewDataFolder() As String
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), "auditor-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(strFolder)
        Return strFolder
    End Function

    Private Shared Function TableNames(ByVal strDbFile As String) As List(Of String)
        Dim lstNames As New List(Of String)
        Dim objCatalog As Object = CreateObject("ADOX.Catalog")
        objCatalog.ActiveConnection = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDbFile
        For Each objTable As Object In objCatalog.Tables
            lstNames.Add(objTable.Name)
        Next
        Return lstNames
    End Function

    <Fact>
    Public Sub CheckDbCreatesTheReportsDatabase()
        NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess
        Dim objData As New DataHandler()
        objData.GStr_Path = NewDataFolder()

        Assert.True(objData.CheckDb("Reports"))

        Dim lstTables As List(Of String) = TableNames(objData.DbName("Reports"))
        Assert.Contains("tblUserGroups-Folders", lstTables)
        Assert.Contains("tblStatus", lstTables)
    End Sub

    <Fact>
    Public Sub ReportQueryRunsAgainstTheCheckDbSchema()
        NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess
        Dim objData As New DataHandler()
        objData.GStr_Path = NewDataFolder()
        objData.CheckDb("Reports")
        objData.GStr_Tab = "Reports-Report211"
        Dim objReports As New Reports()
        objReports.GObj_DataHandler = objData

        Dim objConnection As Object = CreateObject("ADODB.Connection")
        objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objData.DbName("Reports"))
        objConnection.Execute("Insert into [tblFolders-UserGroups] ([Host Name], [Share Name], [Sub-Folders], [Folder Path], [Owner], [Full Path]) values ('SRV', 'data', 'hr', '\\SRV\data', 'admin', '\\SRV\data\hr')")
        objConnection.Execute("Insert into [tblFolders-UserGroups-FolderSecurity] ([Host Name], [SecShareName], [SecFolderName], [SecFolderPath], [User Name], [Security], [Access Type]) values ('SRV', 'data', 'hr', '\\SRV\data', 'Everyone', 'Read', 'Allow')")
        Dim objRecords As Object = objConnection.Execute(objReports.Query)
        Assert.False(objRecords.EOF)
        Assert.Equal("Read", objRecords.Fields("Security").Value)
        objConnection.Close()
    End Sub

    <Fact>
    Public Sub ReportCatalogueSortsPermissionReportsIntoTheirCategory()
        Dim objReports As New Reports()
        Assert.Equal(2S, objReports.GetReportCategoryIDForReport("Report222"))
        Assert.Equal(1S, objReports.GetReportCategoryIDForReport("Report300"))
        Assert.Equal(New String() {"Permissions"}, objReports.GetReportCategoryNamesForID(2))
    End Sub

End Class
