Imports System.IO
Imports Xunit
Imports NTFSSecurityManagementSuiteCommon

''' <summary>004's collectors (file permissions reports 212/223, power search, compare) as 015 starts them.</summary>
Public Class AuditorCollectorTests

    ''' <summary>
    ''' Runs 015's Collect of strReportID as its report window does (interactive, with the
    ''' program's connection manager) on two folders made for the test; returns the error log.
    ''' </summary>
    Private Function CollectTwoFolders(ByVal strReportID As String, ByVal blnSearch As Boolean, Optional ByVal blnIncludeErrors As Boolean = False) As String
        Dim strDataFolder As String = TestData.NewSuiteDataFolder("collector")
        ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
        Dim objData As New NTFSAuditorManager.DataHandler()
        objData.GStr_Path = strDataFolder & Path.DirectorySeparatorChar
        objData.GGrid = New Windows.Forms.DataGridView()
        objData.GStr_Resource = "Reports"
        objData.GStr_Tab = "Reports-" & strReportID
        objData.CheckDb("Reports")
        Dim objReports As New NTFSAuditorManager.Reports()
        objReports.GObj_DataHandler = objData
        objReports.ConnectionMGRObject = New ConnectionManager()
        objReports.IsSearchReport = blnSearch
        objReports.IncludeErrorDetails = blnIncludeErrors
        objReports.ReportName = "Two folders"
        Directory.CreateDirectory(Path.Combine(strDataFolder, "one"))
        Directory.CreateDirectory(Path.Combine(strDataFolder, "two"))

        ' The connect-as dialog (no rights check here) is cancelled as it opens.
        Dim tmrCancel As New Windows.Forms.Timer With {.Interval = 300}
        AddHandler tmrCancel.Tick, Sub()
                                       For Each frmOpen As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToList()
                                           frmOpen.Visible = False
                                       Next
                                   End Sub
        tmrCancel.Start()
        objReports.Collect(strReportID, 1, True, , , , New Object() {Path.Combine(strDataFolder, "one"), Path.Combine(strDataFolder, "two"), ""}, , , blnSearch)
        tmrCancel.Dispose()

        Return File.ReadAllText(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"))
    End Function

    ''' <summary>Counts the error log's entries of a function.</summary>
    Private Shared Function Entries(ByVal strLog As String, ByVal strFunction As String) As Integer
        Return strLog.Split({vbCrLf, vbLf}, StringSplitOptions.None).Count(Function(l) l.Contains(strFunction & " "))
    End Function

    ''' <summary>The power search (255) hands 015's per-folder lists to 004, which reads the ACL of both folders.</summary>
    <Fact>
    Public Sub PowerSearchReadsTheAclOfBothFolders()
        Dim strLog As String = CollectTwoFolders("Report255", True)
        Assert.DoesNotContain("cast", strLog)
        Assert.Equal(2, Entries(strLog, "SearchFileObjectPermission"))
    End Sub

    ''' <summary>The compare (257) hands the window's connection manager on, and reads the ACL of both folders.</summary>
    <Fact>
    Public Sub CompareReadsTheAclOfBothFolders()
        Dim strLog As String = CollectTwoFolders("Report257", False)
        Assert.DoesNotContain("GetFoldersPermissionsForCompareACLs", strLog)
        Assert.Equal(2, Entries(strLog, "GetFolderObjectPermissionsForCompareACLs"))
    End Sub

    <Fact>
    Public Sub FileCollectorWalksUpToTheChosenLevelAndLogsTheFailedAclRead()
        Dim strRoot As String = IO.Path.Combine(IO.Path.GetTempPath(), "collector" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(IO.Path.Combine(strRoot, "a", "a1", "a2"))
        IO.Directory.CreateDirectory(IO.Path.Combine(strRoot, "b"))
        IO.File.WriteAllText(IO.Path.Combine(strRoot, "f1.txt"), "x")
        IO.File.WriteAllText(IO.Path.Combine(strRoot, "a", "f2.txt"), "x")
        IO.File.WriteAllText(IO.Path.Combine(strRoot, "a", "a1", "f3.txt"), "x")

        Dim objReports As New NTFSAuditorDataCom.BuiltinReports()
        ' The log's folder, as 015 hands it on (a data folder of the test's own, outside the walk).
        objReports.ErrorLogFileName = IO.Path.Combine(TestData.NewSuiteDataFolder("collector"), "PelveraNTFSSecurityManagementSuiteErrorLog.Log")
        Dim strLog As String = objReports.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")
        Dim lstVisited As New List(Of String)
        Dim rtbProcessing As New Windows.Forms.RichTextBox()
        AddHandler rtbProcessing.TextChanged, Sub() lstVisited.Add(rtbProcessing.Text)
        objReports.PermissionReportFolderProcessingTexboxORG = rtbProcessing

        ' One share (the arrays carry a trailing empty slot, as 015 builds them), sub-folders up
        ' to level 1. Run off this thread: the report's text boxes gave it a WinForms context
        ' with no message loop to resume on.
        Task.Run(Function() objReports.GetSharePermisisonsForFiles({strRoot, Nothing}, {True, Nothing}, {1, Nothing}, "tblMain", "tblPermissions", False, {"", Nothing}, {True, Nothing}, {False, Nothing}, {False, Nothing}, {False, Nothing})).Wait()

        Dim lstExpected As New List(Of String) From {strRoot, IO.Path.Combine(strRoot, "f1.txt"), IO.Path.Combine(strRoot, "a"), IO.Path.Combine(strRoot, "b"), IO.Path.Combine(strRoot, "a", "f2.txt"), IO.Path.Combine(strRoot, "a", "a1")}
        lstExpected.Sort()
        lstVisited.Sort()
        Assert.Equal(lstExpected, lstVisited)
        ' Each item's ACL read fails here (no NTFS ACLs): the item step logs it and goes on.
        Assert.Contains("GetFileObjectPermission", IO.File.ReadAllText(strLog))
        IO.Directory.Delete(strRoot, True)
    End Sub

    ''' <summary>
    ''' The folder permissions report (211) with error details stores each folder's error row (its
    ''' ACL read refused here) in the report database, NTFSSABR.ark, in its main and permission tables.
    ''' </summary>
    <Fact>
    Public Sub FolderReportStoresTheErrorRowOfEachFolderInItsDatabase()
        Dim strLog As String = CollectTwoFolders("Report211", False, True)
        Assert.DoesNotContain("SwapDatabase", strLog)
        Dim objConnection As Object = CreateObject("ADODB.Connection")
        objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & mGlob.CurrentPath("NTFSSABR.ark"))
        Assert.Equal(2, CInt(objConnection.Execute("Select Count(*) from [tblFolders-UserGroups]").Fields(0).Value))
        ' Its permission-table row too, joined to the folder row as the report window joins them, with the full path.
        Assert.Equal(2, CInt(objConnection.Execute("Select Count(*) From [tblFolders-UserGroups], [tblFolders-UserGroups-FolderSecurity] Where [tblFolders-UserGroups].[Host Name] = [tblFolders-UserGroups-FolderSecurity].[Host Name]  And [Sub-Folders]=SecFolderName And [Folder Path]=SecFolderPath And [Share Name]=SecShareName And [Full Path]=[FullFolderPath]").Fields(0).Value))
        objConnection.Close()
    End Sub

End Class
