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
    Public Sub FileOwnershipReportListsTheStoredFiles()
        NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess
        Dim objData As New DataHandler()
        objData.GStr_Path = NewDataFolder()
        objData.CheckDb("Reports")
        objData.GStr_Tab = "Reports-Report210"
        Dim objReports As New Reports()
        objReports.GObj_DataHandler = objData

        Dim objConnection As Object = CreateObject("ADODB.Connection")
        objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objData.DbName("Reports"))
        objConnection.Execute("Insert into [tblFiles-UserGroups] ([Full Path], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner]) values ('\\SRV\data\hr', '\\SRV\data\hr', 'plan.txt', 'File', 'admin')")
        Dim objRecords As Object = objConnection.Execute(objReports.Query)
        Assert.False(objRecords.EOF)
        Assert.Equal("plan.txt", objRecords.Fields("Folder/File Name").Value)
        objConnection.Close()
    End Sub

    <Fact>
    Public Sub ReportConfigDetailRowsFilterTheAccountsAndServers()
        NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess
        Dim objData As New DataHandler()
        objData.GStr_Path = NewDataFolder()
        objData.CheckDb("Reports")
        Dim objReports As New Reports()
        objReports.GObj_DataHandler = objData

        Dim objConnection As Object = CreateObject("ADODB.Connection")
        objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objData.DbName("Reports"))
        objConnection.Execute("Insert into [tblReportConfig] ([ReportID], [Detail], [Detail1]) values ('Report2', 'alice', 'SRV1')")
        objConnection.Execute("Insert into [tblReportConfig] ([ReportID], [Detail1]) values ('Report2', 'CORP')")
        objConnection.Execute("Insert into [tblOSDetails] ([DomainName], [ServerName]) values ('CORP', 'SRV1')")
        objConnection.Execute("Insert into [tblDomainMaster] ([DomainName], [ServerName]) values ('CORP', 'SRV1')")
        objConnection.Close()

        Dim strFilter As Object = GetType(Reports).GetMethod("GetAccountFilter", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objReports, Nothing)
        Assert.Equal(" ((AccountName like " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("%\alice") & "))", strFilter)
        objData.GStr_Tab = "Reports-Report2"
        Dim strFrom As String = String.Empty
        objReports.GetADFromQuery(strFrom)
        objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objData.DbName("Reports"))
        Assert.Equal(1, CInt(objConnection.Execute("Select Count(*)" & strFrom).Fields(0).Value))
        ' The report's own query picks the servers of the chosen domains.
        Dim strSql As Object = GetType(Reports).GetMethod("GetSQL", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objReports, New Object() {""})
        Assert.Equal(1, CInt(objConnection.Execute("Select Count(*)" & strSql).Fields(0).Value))
        objConnection.Close()
    End Sub

    <Fact>
    Public Sub ReportCatalogueSortsPermissionReportsIntoTheirCategory()
        Dim objReports As New Reports()
        Assert.Equal(2S, objReports.GetReportCategoryIDForReport("Report222"))
        Assert.Equal(1S, objReports.GetReportCategoryIDForReport("Report300"))
        Assert.Equal(New String() {"Permissions"}, objReports.GetReportCategoryNamesForID(2))
    End Sub

    <Fact>
    Public Sub RightsMaskMapsToItsBasicPermissionName()
        Dim objReports As New NTFSAuditorDataCom.BuiltinReports()
        Dim blnSpecial As Boolean
        Dim strSpecial As String = String.Empty
        Dim enRights As System.Security.AccessControl.FileSystemRights = NTFSAuditorDataCom.BuiltinReports.MapGenericRightsToFileSystemRights(CType(&H80000000, System.Security.AccessControl.FileSystemRights))

        Assert.Equal(System.Security.AccessControl.FileSystemRights.Read Or System.Security.AccessControl.FileSystemRights.Synchronize, enRights)
        Assert.Equal("Read", objReports.GetBasicCategory("List Folder / Read Data#Read Attributes#Read Extended Attributes#Read Permissions#", blnSpecial, strSpecial))
        Assert.False(blnSpecial)
        Assert.Equal("", objReports.GetBasicCategory("Read Attributes#Delete#", blnSpecial, strSpecial))
        Assert.True(blnSpecial)
        Assert.Equal("Read Attributes#Delete#", strSpecial)
    End Sub

    <Fact>
    Public Sub InheritableRuleAppliesToFolderSubfoldersAndFiles()
        Dim objReports As New NTFSAuditorDataCom.BuiltinReports()
        Dim strAppliesTo As String = String.Empty
        Dim objRule As New System.Security.AccessControl.FileSystemAccessRule(New System.Security.Principal.SecurityIdentifier("S-1-1-0"), System.Security.AccessControl.FileSystemRights.Modify, System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit, System.Security.AccessControl.PropagationFlags.None, System.Security.AccessControl.AccessControlType.Allow)

        objReports.GetObjectNameToWhichACLApplies(objRule, strAppliesTo)

        Assert.Equal("This folder, subfolders and files", strAppliesTo)
    End Sub

    <Fact>
    Public Sub InheritOnlyRuleAppliesToSubfoldersAndFilesOnly()
        Dim objReports As New NTFSAuditorDataCom.BuiltinReports()
        Dim strAppliesTo As String = String.Empty
        Dim objRule As New System.Security.AccessControl.FileSystemAccessRule(New System.Security.Principal.SecurityIdentifier("S-1-1-0"), System.Security.AccessControl.FileSystemRights.Modify, System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit, System.Security.AccessControl.PropagationFlags.InheritOnly, System.Security.AccessControl.AccessControlType.Allow)

        objReports.GetObjectNameToWhichACLApplies(objRule, strAppliesTo)

        Assert.Equal("subfolders and files only", strAppliesTo)
    End Sub

    <Fact>
    Public Sub GuestAccountsTakeNothingFromAuthenticatedUsers()
        Dim objReports As New NTFSAuditorDataCom.BuiltinReports()

        Assert.True(objReports.IsGuestAccount("S-1-5-21-100-200-300-501"))
        Assert.False(objReports.IsGuestAccount("S-1-5-21-100-200-300-1105"))
    End Sub

    <Fact>
    Public Sub AccountIsAGuestOnlyByItsWholeRelativeId()
        Dim objReports As New NTFSAuditorDataCom.BuiltinReports()

        Assert.False(objReports.IsGuestAccount("S-1-5-21-100-200-300-1501"))
        Assert.False(objReports.IsGuestAccount("S-1-5-21-100-200-300-2514"))
        Assert.True(objReports.IsGuestAccount("S-1-5-21-100-200-300-514"))
    End Sub

    <Fact>
    Public Sub ExactSearchMatchesSelectedRightsAndListsTheExtraOnes()
        Dim objReports As New NTFSAuditorDataCom.BuiltinReports()
        Dim blnExtra As Boolean
        Dim lstExtra As New List(Of String)

        Assert.True(objReports.IsListMatchesExactly(New List(Of String) From {"Read", "Write", "Delete"}, New List(Of String) From {"Read", "Write"}, blnExtra, lstExtra))
        Assert.True(blnExtra)
        Assert.Equal(New List(Of String) From {"Delete"}, lstExtra)
        Assert.False(objReports.IsListMatchesExactly(New List(Of String) From {"Read"}, New List(Of String) From {"Read", "Write"}, blnExtra, New List(Of String)))
    End Sub

    <Fact>
    Public Sub VulnerabilityRowsNameWhereARuleApplies()
        Dim objReports As New NTFSAuditorDataCom.BuiltinReports()
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), "sv-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strFolder)

        Assert.Equal("This folder only", objReports.GetApplyTo(0, 0, strFolder))
        Assert.Equal("This file only", objReports.GetApplyTo(0, 0, Path.Combine(strFolder, "gone")))
        Assert.Equal("Subfolders and files only", objReports.GetApplyTo(3, 2, strFolder))
        Assert.Equal("This folder and subfolders", objReports.GetApplyTo(1, 1, strFolder))
    End Sub

    Private Shared Function CompareRows(ByVal intColumns As Integer, ParamArray arrRows As String()()) As DataTable
        Dim dtRows As New DataTable
        For intColumn As Integer = 1 To intColumns
            dtRows.Columns.Add("C" & intColumn, GetType(String))
        Next
        For Each arrRow As String() In arrRows
            dtRows.Rows.Add(arrRow)
        Next
        Return dtRows
    End Function

    ''' <summary>Runs 004's compare step strMethod on the two tables into strTable of the Comparison database CheckDb makes; returns three columns of its rows joined with "|".</summary>
    Private Shared Function RunCompare(ByVal strMethod As String, ByVal strTableField As String, ByVal strTable As String, ByVal dtFirst As DataTable, ByVal dtSecond As DataTable, ByVal strColumns As String) As List(Of String)
        NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess
        Dim objData As New DataHandler()
        objData.GStr_Path = NewDataFolder()
        objData.CheckDb("Comparison")
        Dim objReports As New NTFSAuditorDataCom.BuiltinReports()
        objReports.ErrorLogFileName = objData.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
        objReports.DatabaseName = "NTFSSACR.ark"
        Dim enFlags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        GetType(NTFSAuditorDataCom.BuiltinReports).GetField(strTableField, enFlags).SetValue(objReports, "[" & strTable & "]")
        GetType(NTFSAuditorDataCom.BuiltinReports).GetMethod(strMethod, enFlags).Invoke(objReports, New Object() {dtFirst, dtSecond})

        Dim lstRows As New List(Of String)
        Dim objConnection As Object = CreateObject("ADODB.Connection")
        objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objData.DbName("Comparison"))
        Dim objRecords As Object = objConnection.Execute("Select " & strColumns & " from [" & strTable & "] order by " & strColumns)
        Do Until objRecords.EOF
            lstRows.Add(objRecords.Fields(0).Value & "|" & objRecords.Fields(1).Value & "|" & objRecords.Fields(2).Value)
            objRecords.MoveNext()
        Loop
        objConnection.Close()
        Return lstRows
    End Function

    <Fact>
    Public Sub CompareWithAnExportedReportMarksWhatChanged()
        Dim dtNow As DataTable = CompareRows(7, {"\\SRV\data", "hr", "Everyone", "Allow", "No", "Read", "This folder only"}, {"\\SRV\data", "hr", "Admins", "Allow", "No", "Full Control", "This folder only"})
        Dim dtExported As DataTable = CompareRows(7, {"\\SRV\data", "hr", "Everyone", "Allow", "No", "Modify", "This folder only"})

        Assert.Equal(New List(Of String) From {"\\SRV\data(B)|Admins|", "\\SRV\data(B)|Everyone|Modified [Permissions]", "\\SRV\data(C)|Everyone|Modified [Permissions]"},
                     RunCompare("CompareExportAndSharedFolderDataTables", "mstrPermissionTable", "tblCompareExportFile-FolderSecurity", dtNow, dtExported, "[Folder Path], [User Name], [Change Type]"))
    End Sub

    <Fact>
    Public Sub CompareWithAnExportedReportKeepsItsRowsWhenTheFolderHasNone()
        Dim dtExported As DataTable = CompareRows(7, {"\\SRV\data", "hr", "Everyone", "Allow", "No", "Modify", "This folder only"})

        Assert.Equal(New List(Of String) From {"\\SRV\data(C)|Everyone|"},
                     RunCompare("CompareExportAndSharedFolderDataTables", "mstrPermissionTable", "tblCompareExportFile-FolderSecurity", CompareRows(7), dtExported, "[Folder Path], [User Name], [Change Type]"))
    End Sub

    <Fact>
    Public Sub ExportedCsvWithOneHeaderLineKeepsItsFirstRow()
        Dim strFile As String = Path.Combine(NewDataFolder(), "export.csv")
        File.WriteAllLines(strFile, {"""NTFS Security Auditor v5"",""1/1/2024""", "", """Report Name"",""List of permissions for folders""", "",
                                     """Folder Path"",""Sub-Folders"",""User Name"",""Access Type"",""Inherited"",""Security"",""Apply To""",
                                     """\\SRV\data"",""hr"",""Everyone"",""Allow"",""No"",""Read"",""This folder only""",
                                     """\\SRV\data"",""hr"",""Admins"",""Allow"",""No"",""Full Control"",""This folder only"""})
        Dim objReports As New NTFSAuditorDataCom.BuiltinReports()
        ' Its temporary copy goes to the log's folder, as 015 hands it on.
        objReports.ErrorLogFileName = Path.Combine(Path.GetDirectoryName(strFile), "PelveraNTFSSecurityManagementSuiteErrorLog.Log")
        Dim enFlags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        GetType(NTFSAuditorDataCom.BuiltinReports).GetMethod("ConvertCSVToDataTable", enFlags).Invoke(objReports, New Object() {strFile})

        Dim dtRows As DataTable = CType(GetType(NTFSAuditorDataCom.BuiltinReports).GetField("dtCSVSource", enFlags).GetValue(objReports), DataTable)
        Assert.Equal(New String() {"Everyone", "Admins"}, dtRows.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("User Name"))).ToArray())
    End Sub

    <Fact>
    Public Sub CompareOfTwoFoldersMatchesAccountsAndKeepsOnlyTheNewOnesUnmarked()
        Dim dtSource As DataTable = CompareRows(9, {"SRC", "data", "hr", "\\SRC\data", "Everyone", "Read", "Allow", "No", "This folder only"})
        Dim dtTarget As DataTable = CompareRows(9, {"DST", "data", "hr", "\\DST\data", "Everyone", "Read", "Allow", "No", "This folder only"}, {"DST", "data", "hr", "\\DST\data", "Admins", "Full Control", "Allow", "No", "This folder only"})

        Assert.Equal(New List(Of String) From {"DST|Admins|", "DST|Everyone|Matched", "SRC|Everyone|Matched"},
                     RunCompare("ComparisonTable", "strCompResultTableName", "tblCompare-FolderSecurity", dtSource, dtTarget, "[Host Name], [User Name], [Change Type]"))
    End Sub

    ''' <summary>
    ''' The audit search (power search on audit entries) with Failure and All chosen, for an account
    ''' that has an inherited failure entry only: one row, labelled Failure, and no All row made
    ''' from the failure rights.
    ''' </summary>
    <Fact>
    Public Sub AuditSearchWritesAFailureEntryOnceAsFailure()
        NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess
        Dim objData As New DataHandler()
        objData.GStr_Path = NewDataFolder()
        objData.CheckDb("Power Search")
        Dim objReports As New NTFSAuditorDataCom.BuiltinReports()
        objReports.ErrorLogFileName = objData.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
        objReports.ReportName = "Audit"
        objReports.BasicPermissions = New List(Of String) From {"Read", "Write"}
        objReports.AdvancedPermissions = New List(Of String)
        objReports.AuditReportInfoSelection = New NTFSSecurityManagementSuiteCommon.AuditInfoSelection With {.IsFailure = True, .IsAll = True, .InheritanceMode = 0}
        GetType(NTFSAuditorDataCom.BuiltinReports).GetField("SearchResultTableName", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(objReports, "[tblFolders-AuditPowerSearch-Security]")

        objReports.SearchAllItemsForAuditPrincipalPermissions(New Dictionary(Of String, String) From {{"S-1-1-0$Failure", "Write#"}}, New Dictionary(Of String, String), False, True, "S-1-1-0", "Everyone", "\\SRV\data\hr", "data", "hr", "SRV", "Folder", True)

        Dim lstRows As New List(Of String)
        Dim objConnection As Object = CreateObject("ADODB.Connection")
        objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objData.DbName("Power Search"))
        Dim objRecords As Object = objConnection.Execute("Select [User/Group Name], [Access Control Type], [Inherited] from [tblFolders-AuditPowerSearch-Security]")
        Do Until objRecords.EOF
            lstRows.Add(objRecords.Fields(0).Value & "|" & objRecords.Fields(1).Value & "|" & objRecords.Fields(2).Value)
            objRecords.MoveNext()
        Loop
        objConnection.Close()
        Assert.Equal(New List(Of String) From {"Everyone|Failure|Yes"}, lstRows)
    End Sub

    <Fact>
    Public Sub CompareOfTwoFoldersKeepsTheTargetsRowsWhenTheSourceHasNone()
        Dim dtTarget As DataTable = CompareRows(9, {"DST", "data", "hr", "\\DST\data", "Everyone", "Read", "Allow", "No", "This folder only"})

        Assert.Equal(New List(Of String) From {"DST|Everyone|"},
                     RunCompare("ComparisonTable", "strCompResultTableName", "tblCompare-FolderSecurity", CompareRows(9), dtTarget, "[Host Name], [User Name], [Change Type]"))
    End Sub

    <Fact>
    Public Sub GridHeaderShowsOnlyTheChosenCriteriaColumns()
        NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess
        Dim objData As New DataHandler()
        objData.GStr_Path = NewDataFolder()
        objData.GStr_Resource = "Reports"
        objData.CheckDb("Reports")
        objData.GStr_Tab = "Reports-Report2"
        Dim objReports As New Reports()
        objReports.GObj_DataHandler = objData
        Dim objConnection As Object = CreateObject("ADODB.Connection")
        objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objData.DbName("Reports"))
        objConnection.Execute("Insert into tblReportConfig (ReportID, Name) values ('Report2', 'Service Pack')")
        objConnection.Close()

        Assert.Equal(vbTab & "Domain" & vbTab & "Server Name" & vbTab & "Service Pack", objReports.GetGridHeader)
    End Sub

    ''' <summary>
    ''' The effective file permissions of an account that is left with none (Access back end): one
    ''' row for it, with empty permissions.
    ''' </summary>
    <Fact>
    Public Sub EffectiveFilePermissionsWriteOneRowForAnAccountWithNone()
        NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess
        Dim objData As New DataHandler()
        objData.GStr_Path = NewDataFolder()
        objData.CheckDb("Reports")
        Dim objReports As New NTFSAuditorDataCom.BuiltinReports()
        objReports.ErrorLogFileName = objData.GStr_Path & "PelveraNTFSSecurityManagementSuiteErrorLog.Log"
        objReports.DatabaseName = Path.GetFileName(objData.DbName("Reports"))
        Dim enFlags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        GetType(NTFSAuditorDataCom.BuiltinReports).GetField("mstrPermissionTable", enFlags).SetValue(objReports, "[tblFiles-User-EffectivePermissionsSecurity]")

        GetType(NTFSAuditorDataCom.BuiltinReports).GetMethod("StoreEffectivePermissionForUser_File", enFlags).Invoke(objReports, New Object() {New Dictionary(Of String, String), "S-1-5-32-545", "", "data", "plan.txt", "\\SRV\data\plan.txt", "Explicitly assigned", "admin"})

        Dim lstRows As New List(Of String)
        Dim objConnection As Object = CreateObject("ADODB.Connection")
        objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objData.DbName("Reports"))
        Dim objRecords As Object = objConnection.Execute("Select [SecFolder/FileName], [Effective Permissions] from [tblFiles-User-EffectivePermissionsSecurity]")
        Do Until objRecords.EOF
            lstRows.Add(objRecords.Fields(0).Value & "|" & objRecords.Fields(1).Value)
            objRecords.MoveNext()
        Loop
        objConnection.Close()
        Assert.Equal(New List(Of String) From {"plan.txt|"}, lstRows)
    End Sub

End Class
