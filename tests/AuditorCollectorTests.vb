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

    ''' <summary>
    ''' A 004 collector as 015 makes it (logging into the data folder where CheckDb("Reports") made the
    ''' report database, as the report window does), and the folder a report walks.
    ''' </summary>
    Private Function NewReportCollector(ByRef objData As NTFSAuditorManager.DataHandler, ByRef strFolder As String) As NTFSAuditorDataCom.BuiltinReports
        Dim strDataFolder As String = TestData.NewSuiteDataFolder("collector")
        ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
        objData = New NTFSAuditorManager.DataHandler()
        objData.GStr_Path = strDataFolder & Path.DirectorySeparatorChar
        objData.CheckDb("Reports")
        strFolder = Path.Combine(strDataFolder, "hr")
        Directory.CreateDirectory(strFolder)
        Return New NTFSAuditorDataCom.BuiltinReports() With {.ErrorLogFileName = objData.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"}
    End Function

    ''' <summary>
    ''' What the collector writes for a folder where its ACL read answers (refused here): the folder's
    ''' row (StoreFolderProperties into its main table), then one access rule (Modify for Everyone,
    ''' allowed or denied) handed to strRuleStep, objRuleArgs after it. The report window's query
    ''' (015 Reports.Query of strReportID) reads one row, of that folder: its fields by name.
    ''' </summary>
    Private Shared Function WindowRowOfOneRule(ByVal objCollector As NTFSAuditorDataCom.BuiltinReports, ByVal objData As NTFSAuditorManager.DataHandler, ByVal strFolder As String, ByVal strReportID As String, ByVal enAccess As System.Security.AccessControl.AccessControlType, ByVal strRuleStep As String, ByVal ParamArray objRuleArgs() As Object) As Dictionary(Of String, String)
        Dim enFlags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim objRule As New System.Security.AccessControl.FileSystemAccessRule(New System.Security.Principal.SecurityIdentifier("S-1-1-0"), System.Security.AccessControl.FileSystemRights.Modify, enAccess)
        GetType(NTFSAuditorDataCom.BuiltinReports).GetMethod("StoreFolderProperties", enFlags).Invoke(objCollector, New Object() {objCollector.MainTable, "SRV", "data", "hr", strFolder, "admin", "", "", False})
        GetType(NTFSAuditorDataCom.BuiltinReports).GetMethod(strRuleStep, enFlags).Invoke(objCollector, New Object() {objRule}.Concat(objRuleArgs).ToArray())

        objData.GStr_Tab = "Reports-" & strReportID
        Dim objReports As New NTFSAuditorManager.Reports()
        objReports.GObj_DataHandler = objData
        Dim lstRows As New List(Of Dictionary(Of String, String))
        Dim objConnection As Object = CreateObject("ADODB.Connection")
        objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objData.DbName("Reports"))
        Dim objRecords As Object = objConnection.Execute(objReports.Query)
        Do Until objRecords.EOF
            lstRows.Add(CType(objRecords.Fields, IEnumerable).Cast(Of Object).ToDictionary(Function(f) CStr(f.Name), Function(f) CStr(f.Value & "")))
            objRecords.MoveNext()
        Loop
        objConnection.Close()
        Assert.Equal("hr", Assert.Single(lstRows)("Sub-Folders"))
        Return lstRows(0)
    End Function

    ''' <summary>
    ''' DAC report 216: its collector sets its tables (its ACL read is refused here); the row of a Deny
    ''' Modify rule lands in the 9-column DAC permission table and the report window's query returns it.
    ''' </summary>
    <Fact>
    Public Sub DacReportStoresTheAccessRuleRowTheWindowReads()
        Dim objData As NTFSAuditorManager.DataHandler = Nothing
        Dim strFolder As String = Nothing
        Dim objCollector As NTFSAuditorDataCom.BuiltinReports = NewReportCollector(objData, strFolder)
        objCollector.GetShareDACpermissionsforfolder({strFolder, Nothing}, {False, Nothing}, {0, Nothing}, "[tblFolders-Users-DACFolderPermissions]", "[tblFolders-User-DACFolderPermissionsSecurity]", False, {"", Nothing}, {False, Nothing}, {False, Nothing}, {False, Nothing}, {False, Nothing})

        Dim dicRow As Dictionary(Of String, String) = WindowRowOfOneRule(objCollector, objData, strFolder, "Report216", System.Security.AccessControl.AccessControlType.Deny, "StoreDACAccessRule", "SRV", "data", "hr", strFolder)
        Assert.Equal("Modify", dicRow("Security"))
        Assert.Equal("Deny", dicRow("Access Limited by"))
    End Sub

    ''' <summary>
    ''' The share DAC collector called without its optional include lists: it still reaches the
    ''' share's own ACL read (refused here, logged by that step) instead of ending on the lists.
    ''' </summary>
    <Fact>
    Public Sub ShareDacCollectorWithoutIncludeListsReadsTheShareAcl()
        Dim objData As NTFSAuditorManager.DataHandler = Nothing
        Dim strFolder As String = Nothing
        Dim objCollector As NTFSAuditorDataCom.BuiltinReports = NewReportCollector(objData, strFolder)
        objCollector.GetShareDACPermissions({strFolder, Nothing}, {False, Nothing}, {0, Nothing}, "[tblFolders-Users-DACFolderPermissions]", "[tblFolders-User-DACFolderPermissionsSecurity]", False, {"", Nothing})

        Dim strLog As String = File.ReadAllText(objData.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log")
        Assert.DoesNotContain("GetShareDACPermissions", strLog)
        Assert.Contains("GetACLofDACFolder", strLog)
    End Sub

    ''' <summary>
    ''' Specific-users effective permissions (224): its collector sets its tables (its ACL read is
    ''' refused here); a rule handed to the ACE lister's step lands in the 14-column table's own
    ''' columns and the report window's query returns it.
    ''' </summary>
    <Fact>
    Public Sub SpecificEffectiveReportStoresTheAccessRuleRowTheWindowReads()
        Dim objData As NTFSAuditorManager.DataHandler = Nothing
        Dim strFolder As String = Nothing
        Dim objCollector As NTFSAuditorDataCom.BuiltinReports = NewReportCollector(objData, strFolder)
        objCollector.ReportId = "Report224"
        ' Run off this thread, as the file collector's test does: its awaits need no message loop.
        Task.Run(Function() objCollector.GetShareFolderPermissions({strFolder, Nothing}, {False, Nothing}, {False, Nothing}, "[tblFolders-Specific-EffectivePermissions]", "[tblFolders-Specific-EffectivePermissionsSecurity]", False, {"", Nothing})).Wait()

        Assert.Contains("Modify", WindowRowOfOneRule(objCollector, objData, strFolder, "Report224", System.Security.AccessControl.AccessControlType.Allow, "ProcessUserAndGroupsFromAceList", "data", "data", "hr", strFolder, "SRV", "admin", "")("Effective Permissions"))
    End Sub

    ''' <summary>
    ''' The compare's result rows (ComparisonTable into the compare database): an account with two
    ''' entries that both first pair as "Modified [Permissions]", then the second pairs with its identical
    ''' counterpart. Each source entry keeps one row: the first stays Modified, the second is Matched.
    ''' </summary>
    <Fact>
    Public Sub CompareKeepsEachEntryOfAnAccountOnceWhenOneOfThemMatches()
        Dim strDataFolder As String = TestData.NewSuiteDataFolder("collector")
        ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
        Dim objData As New NTFSAuditorManager.DataHandler()
        objData.GStr_Path = strDataFolder & Path.DirectorySeparatorChar
        objData.CheckDb("Comparison")
        Dim objCollector As New NTFSAuditorDataCom.BuiltinReports() With {.ErrorLogFileName = objData.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log", .DatabaseName = "NTFSSACR.ark"}
        Dim enFlags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        GetType(NTFSAuditorDataCom.BuiltinReports).GetField("strCompResultTableName", enFlags).SetValue(objCollector, "[tblCompare-FolderSecurity]")
        Dim dtSource As New Data.DataTable
        Dim dtTarget As New Data.DataTable
        For intColumn As Integer = 0 To 8
            dtSource.Columns.Add("c" & intColumn, GetType(String))
            dtTarget.Columns.Add("c" & intColumn, GetType(String))
        Next
        dtSource.Rows.Add("SRC", "data", "hr", "\\SRC\data\hr", "DOM\ann", "Read", "Allow", "No", "This folder only")
        dtSource.Rows.Add("SRC", "data", "hr", "\\SRC\data\hr", "DOM\ann", "Write", "Allow", "No", "This folder only")
        dtTarget.Rows.Add("DST", "data", "hr", "\\DST\data\hr", "DOM\ann", "Modify", "Allow", "No", "This folder only")
        dtTarget.Rows.Add("DST", "data", "hr", "\\DST\data\hr", "DOM\ann", "Write", "Allow", "No", "This folder only")
        GetType(NTFSAuditorDataCom.BuiltinReports).GetMethod("ComparisonTable", enFlags).Invoke(objCollector, New Object() {dtSource, dtTarget})

        Dim lstRows As New List(Of String)
        Dim objConnection As Object = CreateObject("ADODB.Connection")
        objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objData.DbName("Comparison"))
        Dim objRecords As Object = objConnection.Execute("Select [Permissions], [Change Type] From [tblCompare-FolderSecurity] Where [Host Name] = 'SRC'")
        Do Until objRecords.EOF
            lstRows.Add(CStr(objRecords.Fields(0).Value) & "|" & CStr(objRecords.Fields(1).Value & ""))
            objRecords.MoveNext()
        Loop
        objConnection.Close()
        lstRows.Sort()
        Assert.Equal(New List(Of String) From {"Read|Modified [Permissions]", "Write|Matched"}, lstRows)
    End Sub

End Class
