Option Strict Off

Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports NTFSManagerAnalyser
Imports NTFSManagerDataCom
Imports NTFSSecurityManagementSuiteCommon
Imports Xunit

' The permission manager (019 PermissionAnalyser.Collect into 020 PermissionManager) and the share
' permission evaluator (011), through their own code. NTFS ACLs and WMI are absent here, so each job
' is followed to the point where it reads the file system's security and fails there.
Public Class ManagerTests

    Private ReadOnly mDataFolder As String
    Private ReadOnly mShare As String

    Public Sub New()
        Dim strRoot As String = Path.Combine(Path.GetTempPath(), "ManagerTests-" & Guid.NewGuid().ToString("N"))
        mDataFolder = Path.Combine(strRoot, "Pelvera NTFS Security Management Suite")
        Directory.CreateDirectory(mDataFolder)
        mGlob.CommonAppDataPath = strRoot
        mGlob.CommonApplicationPath = Nothing
        ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppPath = mDataFolder
        ProductConfiguration.ConfigurationManager.Serialize()
        mShare = Path.Combine(strRoot, "Share")
        Directory.CreateDirectory(Path.Combine(mShare, "Sub"))
    End Sub

    ' Runs the named job as the wizards do and hands back the manager it filled.
    Private Shared Function Collect(ByVal strTask As String, ByVal objInfo As PermissionManagerinfo) As PermissionManager
        Dim objAnalyser As New PermissionAnalyser
        objAnalyser.BRSelectionInfoObject = objInfo
        objAnalyser.Collect(strTask)
        Return CType(GetType(PermissionAnalyser).GetField("objNTFSPermissionManager", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(objAnalyser), PermissionManager)
    End Function

    Private Function Selection() As PermissionManagerinfo
        Return New PermissionManagerinfo With {
            .SharedFolderList = New List(Of String) From {mShare},
            .SelectedAccounts = New List(Of String) From {"Everyone"},
            .ApplyPermissions = New List(Of String) From {"Modify"},
            .SelectedAceTypes = "Allow", .SelectedApplyonto = "This folder, subfolders and files"}
    End Function

    <Fact>
    Public Sub Grant_HandsTheSelectionToTheManagerAndStopsAtTheAcl()
        Dim objInfo As PermissionManagerinfo = Selection()
        objInfo.AddwithExistAccPermissions = True
        Dim objManager As PermissionManager = Collect("GrantRules", objInfo)

        Assert.Equal(New List(Of String) From {mShare}, objManager.SharedFolderList)
        Assert.Equal(New List(Of String) From {"Everyone"}, objManager.SelectedAccounts)
        Assert.True(objManager.IsGrantActive)
        ' The manager's status lines land in the dialog's text boxes the analyser handed over.
        Assert.Equal("Current folder: " & mShare, objManager.PermissionReportFolderTexboxORG.Text)
        Assert.Equal("This folder, subfolders and files", objManager.SelectedApplyonto)
        Assert.False(objInfo.IsErrorFreeStatus)
        Assert.Contains("Operation is not supported on this platform.", objInfo.ErrorDescription)
    End Sub

    <Fact>
    Public Sub Revoke_MissingPathIsReportedAndTheRestRuns()
        Dim objInfo As PermissionManagerinfo = Selection()
        Dim strMissing As String = Path.Combine(mShare, "Gone")
        objInfo.SharedFolderList = New List(Of String) From {strMissing}
        objInfo.RemoveAllAccount = True
        objInfo.ApplySubDirs = True
        Dim objManager As PermissionManager = Collect("RevokeRules", objInfo)

        Assert.Equal(New List(Of String) From {strMissing}, objManager.SharedFolderList)
        Assert.False(objInfo.IsErrorFreeStatus)
        Assert.Contains(strMissing & " not found", objInfo.ErrorDescription)
    End Sub

    <Fact>
    Public Sub Revoke_SelectedAccountsOverTheSubfoldersReadEachFolder()
        Dim objInfo As PermissionManagerinfo = Selection()
        objInfo.RemoveoptionselectedAccount = True
        objInfo.RemoveallPermissionsEntry = True
        objInfo.ApplySubDirs = True
        objInfo.ApplySubFiles = True
        File.WriteAllText(Path.Combine(mShare, "Sub", "a.txt"), "a")
        Dim objManager As PermissionManager = Collect("RevokeRules", objInfo)

        Assert.Equal(New List(Of String) From {"Everyone"}, objManager.SelectedAccounts)
        Assert.False(objInfo.IsErrorFreeStatus)
        Assert.DoesNotContain(objInfo.ErrorDescription, Function(s) s.EndsWith(" not found"))
        ' The walk reached the file below the subfolder and read its security there.
        Assert.Contains("RemoveselectedfileAccountwithoutpermissionSelection", File.ReadAllText(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)))
    End Sub

    <Fact>
    Public Sub CopyAccount_EmptyAccountListTouchesNoAccount()
        Dim objInfo As PermissionManagerinfo = Selection()
        objInfo.SelectedAccounts = New List(Of String)
        objInfo.SelectedReplaceAccounts = New List(Of String)
        Dim objManager As PermissionManager = Collect("CopyAccountRules", objInfo)

        Assert.Empty(objManager.SelectedReplaceAccounts)
        Assert.DoesNotContain(objInfo.ErrorDescription, Function(s) s.Contains("Unable to replace"))
    End Sub

    <Fact>
    Public Sub CentralAccessPolicy_ApplyIsRecordedAsNotSet()
        Dim objInfo As PermissionManagerinfo = Selection()
        objInfo.PolicyName = "Finance Policy"
        Dim objManager As PermissionManager = Collect("ApplyCAP", objInfo)

        Assert.Equal("Finance Policy", objManager.PolicyName)
        Assert.False(objInfo.IsErrorFreeStatus)
    End Sub

    <Fact>
    Public Sub CopyPermissions_HandsTheSourceFolderToTheManager()
        Dim objInfo As PermissionManagerinfo = Selection()
        objInfo.SourceFolderName = Path.Combine(mShare, "Sub")
        objInfo.Count = New List(Of String) From {"Everyone"}
        objInfo.AddwithExistAccPermissions = True
        Dim objManager As PermissionManager = Collect("CopyRules", objInfo)

        Assert.Equal(objInfo.SourceFolderName, objManager.SourceFolder)
        Assert.Equal(objInfo.Count, objManager.CheckedCount)
        Assert.Contains("Operation is not supported on this platform.", objInfo.ErrorDescription)
    End Sub

    <Fact>
    Public Sub RightsNames_AReadMaskGivesItsNamesWithoutAnError()
        Dim objManager As New PermissionManager With {.IsErrorFreeStatus = True}
        Dim strRights As String = CStr(GetType(PermissionManager).GetMethod("CollectRights", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(objManager, {System.Security.AccessControl.FileSystemRights.Read}))

        Assert.Equal("Read#List Folder / Read Data#Read Attributes#Read Extended Attributes#Read Permissions#", strRights)
        Assert.True(objManager.IsErrorFreeStatus)
        Assert.Empty(objManager.ErrorDescription)
    End Sub

    <Fact>
    Public Sub Modify_BasicAllowRightsOfOneAccountStopAtTheFoldersAcl()
        Dim objInfo As PermissionManagerinfo = Selection()
        objInfo.SharedFolder = mShare
        objInfo.SelectedAccountname = "Everyone"
        objInfo.SelectedAccountsid = New System.Security.Principal.SecurityIdentifier("S-1-1-0")
        objInfo.Basicpermission = True
        objInfo.Allowpermissions = System.Security.AccessControl.FileSystemRights.Modify
        Collect("Updatepermissions", objInfo)

        Assert.False(objInfo.IsErrorFreeStatus)
        Assert.Contains("UpdateBasicAllowpermissionforDir", File.ReadAllText(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)))
    End Sub

    <Fact>
    Public Sub GrantReport_ClearsTheLastReportRowsBeforeReadingTheFolders()
        Dim objData As New DataHandler()
        objData.GStr_Path = mDataFolder & Path.DirectorySeparatorChar
        objData.CheckDb("Permission Manager")
        Dim strFile As String = objData.DbName("Permission Manager")
        Dim cn As Object = Nothing
        Assert.True(mGlob.OpenConnection(cn, strFile))
        cn.Execute("Insert into [tblManagerReports] ([Folder/File Path], [User/Group Name]) values ('\\127.0.0.1\Old', 'Everyone')")
        mGlob.CloseConnection(cn)
        Dim objInfo As PermissionManagerinfo = Selection()
        objInfo.IncludeDescendants = True
        Collect("GrantReport", objInfo)

        Assert.False(mGlob.HasData("Select * from [tblManagerReports]", strFile))
        Assert.Contains("Operation is not supported on this platform.", objInfo.ErrorDescription)
    End Sub

    <Fact>
    Public Sub PowerSearch_ReadsTheFoldersOptionsAndMarksItsRun()
        Dim objData As New DataHandler()
        objData.GStr_Path = mDataFolder & Path.DirectorySeparatorChar
        objData.CheckDb("Manager Power Search")
        objData.GStr_Resource = "Manager Power Search"
        objData.GStr_Tab = "Reports-Report255"
        objData.GGrid = New DataGridView
        Dim strFile As String = objData.DbName(".")
        Dim cn As Object = Nothing
        Assert.True(mGlob.OpenConnection(cn, strFile))
        cn.Execute("Insert into [tblSharedFoldersList] ([ReportID], [Folder Path], [Folder Level], [Include subFolders], [DomainName]) values ('Nightly', '" & mShare & "', 2, True, 'WORKGROUP')")
        mGlob.CloseConnection(cn)
        Dim objReports As New Reports()
        objReports.GObj_DataHandler = objData
        objReports.ReportName = "Nightly"
        objReports.IsSearchReport = True
        objReports.Collect("Report255", 1, True, , , , New Object() {mShare}, , , True)

        ' The run's start row, then the folder's finished row keyed by its options (sub-folders, level).
        Assert.True(mGlob.HasData("Select * from [tblStatus] where [Src] = '" & mShare & "' and [ReportName] = 'Nightly'", strFile))
        Assert.True(mGlob.HasData("Select * from [tblStatus] where [Folder Path] = '" & mShare & "|True|2|False' and [ReportStatus] = 'D'", strFile))
    End Sub

    ' The job file 008 writes for the evaluator, as 015's DataHandler creates it.
    Private Sub WriteShareJob(ByVal strAction As String)
        Dim strFile As String = mGlob.CurrentPath("SharePermissionManager.dat", True)
        Dim objCat As Object = CreateObject("ADOX.Catalog")
        objCat.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source =" & strFile)
        Dim cn As Object = CreateObject("ADODB.Connection")
        Assert.True(mGlob.OpenConnection(cn, strFile))
        cn.Execute("Create table [tblSelectedShare] ([Share Path] Memo,[Server Name] Text(255),[Share Name] Text (255),[Maximum Users] Integer,[Action Performed] Memo,[Domain Name] Text(255), [User Name] Text(255))")
        cn.Execute("Create table [tblAccountsList] ([Task Name] Memo, [Domain Name] TEXT(255),[Server Name] TEXT(255),[Share Name] Memo,[Share Path] Memo, [Account Name] Memo,[Permissions] Memo,[Access Type] Text(50),[Share Local Path] Memo ,[SID] Text(255))")
        cn.Execute("Create table [tblAddedAccountsList] ([Task Name] Memo, [Domain Name] TEXT(255),[Server Name] TEXT(255),[Share Name] Memo,[Share Path] Memo, [Account Name] Memo,[Permissions] Memo,[Access Type] Text(50),[Share Local Path] Memo, [SID] Text(255))")
        cn.Execute("Insert into [tblSelectedShare] values ('\\127.0.0.1\Data', '127.0.0.1', 'Data', 10, '" & strAction & "', 'WORKGROUP', '')")
        cn.Execute("Insert into [tblAddedAccountsList] values ('', 'WORKGROUP', '127.0.0.1', 'Data', '\\127.0.0.1\Data', 'Everyone', 'Read', 'Allow', 'D:\Data', 'S-1-1-0')")
        mGlob.CloseConnection(cn)
    End Sub

    <Fact>
    Public Sub Evaluator_ReadsTheSharesAndActionOfTheJob()
        WriteShareJob("Add New Accounts")
        ' SharePermissionDatabase is a Friend module of the evaluator program.
        Dim objArgs As Object() = {New List(Of ACE_Information), Nothing}
        GetType(NTFS_Permission_Evaluator.FrmPermission).Assembly.GetType("NtfsShareEvaluator.SharePermissionDatabase").GetMethod("ReadSpecifiedSharesFromDB").Invoke(Nothing, objArgs)
        Dim lstShares As List(Of ACE_Information) = CType(objArgs(0), List(Of ACE_Information))

        Assert.Equal("Add New Accounts", objArgs(1))
        Dim objShare As ACE_Information = Assert.Single(lstShares)
        Assert.Equal("\\127.0.0.1\Data", objShare.SharePath)
        Assert.Equal("Data", objShare.ShareName)
        Assert.Equal(10, objShare.Maximumusers)
    End Sub

    <Fact>
    Public Sub Evaluator_RunsTheJobToTheShareCallAndLogsTheOutcome()
        WriteShareJob("Add New Accounts")
        Application.Run(New NTFS_Permission_Evaluator.FrmPermission)

        Dim strLog As String = File.ReadAllText(mGlob.CurrentPath("Activitylog.log", True))
        Assert.Contains("\\127.0.0.1\Data", strLog)
        Assert.Contains("Add new accounts to the share(s) with the above access permissions", strLog)
        Assert.Contains("Task Status:", strLog)
        ' The share's new descriptor goes out through WMI (Win32_Share.SetShareInfo), absent here.
        Assert.Contains("NTFS Share Evaluator-AddNewAccounts", File.ReadAllText(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)))
    End Sub

    ' The manager's local settings file, as the main program's start makes it (CheckDb("Filter")).
    Private Function ManagerTables(ByVal strFile As String) As List(Of String)
        Dim lstNames As New List(Of String)
        Dim objCatalog As Object = CreateObject("ADOX.Catalog")
        objCatalog.ActiveConnection = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strFile
        For Each objTable As Object In objCatalog.Tables
            lstNames.Add(objTable.Name)
        Next
        Return lstNames
    End Function

    <Fact>
    Public Sub CheckDb_CreatesTheManagerSettingsFileAndKeepsItOnTheNextStart()
        Dim objData As New DataHandler()
        objData.GStr_Path = mDataFolder & Path.DirectorySeparatorChar
        Assert.True(objData.CheckDb("Filter"))
        Dim strFile As String = objData.DbName("Filter")
        Assert.Contains("tblManagerSelectedApplyRules", ManagerTables(strFile))
        Assert.Contains("tblRevokeManagerFolderLevels", ManagerTables(strFile))

        Dim cn As Object = Nothing
        Assert.True(mGlob.OpenConnection(cn, strFile))
        cn.Execute("Insert into [tblManagerScheduledReports] ([TaskName], [Report Name]) values ('Nightly', 'Grant')")
        mGlob.CloseConnection(cn)
        ' The second start takes the existing-file path and leaves the saved task in place.
        Assert.True(objData.CheckDb("Filter"))
        Assert.True(mGlob.HasData("Select * from [tblManagerScheduledReports] where [TaskName] = 'Nightly'", strFile))
    End Sub

    <Fact>
    Public Sub Reports_ReportConfigDetailRowsFilterTheAccountsAndServers()
        Dim objData As New DataHandler()
        objData.GStr_Path = mDataFolder & Path.DirectorySeparatorChar
        objData.CheckDb("Reports")
        Dim objReports As New Reports()
        objReports.GObj_DataHandler = objData
        Dim cn As Object = Nothing
        Assert.True(mGlob.OpenConnection(cn, objData.DbName("Reports")))
        cn.Execute("Insert into [tblReportConfig] ([ReportID], [Detail], [Detail1]) values ('Report2', 'alice', 'SRV1')")
        cn.Execute("Insert into [tblReportConfig] ([ReportID], [Detail1]) values ('Report2', 'CORP')")
        cn.Execute("Insert into [tblOSDetails] ([DomainName], [ServerName]) values ('CORP', 'SRV1')")
        cn.Execute("Insert into [tblDomainMaster] ([DomainName], [ServerName]) values ('CORP', 'SRV1')")
        mGlob.CloseConnection(cn)

        Dim strCriteria As Object = GetType(Reports).GetMethod("GetAccountCriteria", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(objReports, Nothing)
        Assert.Equal(" ((AccountName like " & mGlob.Quotes("%\alice") & "))", strCriteria)
        objData.GStr_Tab = "Reports-Report2"
        Dim strFrom As String = String.Empty
        objReports.GetADFromQuery(strFrom)
        Assert.True(mGlob.OpenConnection(cn, objData.DbName("Reports")))
        Assert.Equal(1, CInt(cn.Execute("Select Count(*)" & strFrom).Fields(0).Value))
        ' The report's own query picks the servers of the chosen domains.
        Dim strSql As Object = GetType(Reports).GetMethod("SelectClause", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(objReports, New Object() {""})
        Assert.Equal(1, CInt(cn.Execute("Select Count(*)" & strSql).Fields(0).Value))
        mGlob.CloseConnection(cn)
    End Sub

    <Fact>
    Public Sub CheckDb_MovesAnOldScheduleRowIntoTheReportTables()
        Dim objData As New DataHandler()
        objData.GStr_Path = mDataFolder & Path.DirectorySeparatorChar
        Dim strFile As String = objData.DbName("Filter")
        ' A settings file of the older layout: schedules in tblScheduleMast, scan settings in tblDom*.
        CreateObject("ADOX.Catalog").Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strFile)
        Dim cn As Object = Nothing
        Assert.True(mGlob.OpenConnection(cn, strFile))
        cn.Execute("Create Table [tblScheduleMast]  ([TaskName] Text(255), [Src Name] Text(255), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [Print] Text(1), [Printer] Text(255), [File Name] Text(255), [Report Title] Text(255),[Email] text(6),[Email Format] text(6),[To Address] memo,[From Address] memo,[Mail Subject] Text(255),[Mail Body] memo,[SMTP Server] text(50),[Is Zip] text(6),[Display Name] memo)")
        cn.Execute("Create Table [tblSchedules] ([TaskName] Text(255), [Src Name] Text(255), [RLevel] Text(25), [STab] Text(50), [Option] Text(50))")
        cn.Execute("Create table tblDomSummaryHostsList (TaskName Text(255),[Domain Name] Text(25), [Host Name] Text(25))")
        cn.Execute("Create table tblDomScanOption (TaskName Text(255),[Domain Name] Text(25), [Option Number] Integer)")
        cn.Execute("Insert into [tblScheduleMast] ([TaskName], [Src Name], [Export], [Printer], [File Name], [Report Title]) values ('Weekly', 'Grant', 'Y', 'HP1', 'weekly.htm', 'Weekly grants')")
        mGlob.CloseConnection(cn)

        Assert.True(objData.CheckDb("Filter"))
        Assert.True(mGlob.HasData("Select * from [tblScheduledReports] where [TaskName] = 'Weekly' and [Report Title] = 'Weekly grants'", strFile))
        Assert.True(mGlob.HasData("Select * from [tblManagerScheduledReports] where [TaskName] = 'Weekly'", strFile))
        Assert.Contains("tblCriteria1", ManagerTables(strFile))
    End Sub

    <Fact>
    Public Sub CheckDb_MovesAnOldScheduleRowThatHasNoPrinter()
        Dim objData As New DataHandler()
        objData.GStr_Path = mDataFolder & Path.DirectorySeparatorChar
        Dim strFile As String = objData.DbName("Filter")
        CreateObject("ADOX.Catalog").Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strFile)
        Dim cn As Object = Nothing
        Assert.True(mGlob.OpenConnection(cn, strFile))
        cn.Execute("Create Table [tblScheduleMast]  ([TaskName] Text(255), [Src Name] Text(255), [Export] Text(1), [Export Path] Text(255), [Export Format] Text(25), [Print] Text(1), [Printer] Text(255), [File Name] Text(255), [Report Title] Text(255),[Email] text(6),[Email Format] text(6),[To Address] memo,[From Address] memo,[Mail Subject] Text(255),[Mail Body] memo,[SMTP Server] text(50),[Is Zip] text(6),[Display Name] memo)")
        cn.Execute("Create Table [tblSchedules] ([TaskName] Text(255), [Src Name] Text(255), [RLevel] Text(25), [STab] Text(50), [Option] Text(50))")
        cn.Execute("Create table tblDomSummaryHostsList (TaskName Text(255),[Domain Name] Text(25), [Host Name] Text(25))")
        cn.Execute("Create table tblDomScanOption (TaskName Text(255),[Domain Name] Text(25), [Option Number] Integer)")
        ' A schedule that only exports: no printer was ever chosen.
        cn.Execute("Insert into [tblScheduleMast] ([TaskName], [Src Name], [Export], [Print], [File Name], [Report Title]) values ('Weekly', 'Grant', 'Y', 'N', 'weekly.htm', 'Weekly grants')")
        mGlob.CloseConnection(cn)

        objData.CheckDb("Filter")
        Assert.True(mGlob.HasData("Select * from [tblScheduledReports] where [TaskName] = 'Weekly' and [Report Title] = 'Weekly grants'", strFile))
        Assert.True(mGlob.HasData("Select * from [tblManagerScheduledReports] where [TaskName] = 'Weekly'", strFile))
    End Sub

    <Fact>
    Public Sub Resource_AnErrorLoggedByTheLastCollectionStopsTheNextOne()
        Dim objData As New DataHandler()
        objData.GStr_Path = mDataFolder & Path.DirectorySeparatorChar
        Assert.True(objData.CheckDb("Resources"))
        objData.GStr_Resource = "Resources"
        objData.GStr_Tab = "Resources-Shares"
        objData.GStr_Host = "127.0.0.1"
        objData.GStr_Interactive = "N"
        ' The error row a share collection that failed leaves in the manager's resource file.
        Dim cn As Object = Nothing
        Assert.True(mGlob.OpenConnection(cn, objData.DbName(".")))
        cn.Execute("Insert into [tblError] ([Src], [ReportName], [ErrorNumber], [ErrorItemName], [ErrorMessage]) values ('\\127.0.0.1', 'Resources', 53, 'Data', 'The network path was not found.')")
        mGlob.CloseConnection(cn)

        Dim objResource As New Resource()
        objResource.GObj_DataHandler = objData
        Dim strStatus As String = ""
        ' The status is read back before any collector is started; an error ends the run there.
        Assert.True(objResource.Collect(strStatus, False))
        Assert.Equal("Error", strStatus)
    End Sub

    <Fact>
    Public Sub Resource_AnUnattendedRunKeepsAFinishedCollectionAsItIs()
        Dim objData As New DataHandler()
        objData.GStr_Path = mDataFolder & Path.DirectorySeparatorChar
        Assert.True(objData.CheckDb("Resources"))
        objData.GStr_Resource = "Resources"
        objData.GStr_Tab = "Resources-Shares"
        objData.GStr_Host = "127.0.0.1"
        objData.GStr_Interactive = "N"
        ' The share collection of this host finished earlier and its rows are stored.
        Dim cn As Object = Nothing
        Assert.True(mGlob.OpenConnection(cn, objData.DbName(".")))
        cn.Execute("Insert into [tblStatus] ([Src], [ReportName], [ReportStatus], [ReportDate]) values ('\\127.0.0.1', '" & objData.CollectionKey() & "', 'D', '12-01-2026')")
        cn.Execute("Insert into [tblDisk] ([Host Name], [Share Name], [Path]) values ('\\127.0.0.1', 'Data', 'D:\Data')")
        mGlob.CloseConnection(cn)

        Dim objResource As New Resource()
        objResource.GObj_DataHandler = objData
        Dim strStatus As String = ""
        Dim strDate As String = ""
        ' Without anyone to ask, the finished collection is neither purged nor collected again.
        Assert.True(objResource.Collect(strStatus, False, strDate))
        Assert.Equal("Done", strStatus)
        Assert.Equal("12-01-2026", strDate)
        Assert.True(mGlob.HasData("Select * from [tblDisk] where [Share Name] = 'Data'", objData.DbName(".")))
    End Sub

    ''' <summary>
    ''' Runs act, which opens a dialog from the program's code, and hands that dialog to drive
    ''' inside its modal loop.
    ''' </summary>
    Private Shared Sub DriveDialog(ByVal drive As Action(Of Form), ByVal act As Action)
        Dim tmrDrive As New Timer With {.Interval = 100}
        AddHandler tmrDrive.Tick, Sub()
                                      Dim frmDialog As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal AndAlso f.Visible)
                                      If frmDialog Is Nothing Then Return
                                      tmrDrive.Stop()
                                      drive(frmDialog)
                                  End Sub
        tmrDrive.Start()
        act()
        tmrDrive.Stop()
    End Sub

    Private Shared Function ShellForm(ByVal strName As String) As Form
        Dim objShell As Assembly = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NTFS Security Management Suite.exe"))
        Return CType(Activator.CreateInstance(objShell.GetType("NTFSSECURITYMANAGEMENTSUITE." & strName)), Form)
    End Function

    <Fact>
    Public Sub FolderLevels_CancelKeepsTheAccountSelectionsLevelsAndOkTakesTheNewOnes()
        Using frmSelection As Form = ShellForm("frmAccountSelectionforReplace")
            CObj(frmSelection).ApplyonNlevel = True
            CObj(frmSelection).Subfolderlevel = 2
            ' Up to the 3rd level is picked in the dialog, then Cancel or OK pressed.
            Dim editLevels = Sub(strButton As String) DriveDialog(Sub(frmLevels)
                                                                      CType(ManagerJobsTests.Field(frmLevels, "ApplyUptoRadio"), RadioButton).Checked = True
                                                                      CType(ManagerJobsTests.Field(frmLevels, "UDApplyUpto"), NumericUpDown).Value = 3
                                                                      ManagerJobsTests.Click(frmLevels, strButton)
                                                                  End Sub,
                                                                  Sub() frmSelection.GetType().GetMethod("cmdEditFolderLevels_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmSelection, {Nothing, EventArgs.Empty}))
            editLevels("cmdCancel")
            Assert.True(CObj(frmSelection).ApplyonNlevel)
            Assert.False(CObj(frmSelection).ApplyUptoNlevel)
            Assert.Equal(2, CObj(frmSelection).Subfolderlevel)

            editLevels("cmdOK")
            Assert.False(CObj(frmSelection).ApplyonNlevel)
            Assert.True(CObj(frmSelection).ApplyUptoNlevel)
            Assert.Equal(3, CObj(frmSelection).Subfolderlevel)
        End Using
    End Sub

    <Fact>
    Public Sub SearchPattern_CancelKeepsTheAccountSelectionsPatternsAndOkTakesTheNewOne()
        Using frmSelection As Form = ShellForm("frmAccountSelectionforReplace")
            CObj(frmSelection).SearchStartStringlist = New List(Of String) From {"old"}
            CObj(frmSelection).SearchEndStringlist = New List(Of String)
            ' "tmp" is added as a start pattern in the dialog, then Cancel or OK pressed.
            Dim editPatterns = Sub(strButton As String) DriveDialog(Sub(frmPatterns)
                                                                        CType(ManagerJobsTests.Field(frmPatterns, "StartTextBox"), TextBox).Text = "tmp"
                                                                        ManagerJobsTests.Click(frmPatterns, "AddStartButton")
                                                                        ManagerJobsTests.Click(frmPatterns, strButton)
                                                                    End Sub,
                                                                    Sub() frmSelection.GetType().GetMethod("btnSearchPattern_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmSelection, {Nothing, EventArgs.Empty}))
            editPatterns("cmdCancel")
            Assert.Equal(New String() {"old"}, CType(CObj(frmSelection).SearchStartStringlist, List(Of String)).ToArray())
            editPatterns("cmdOK")
            Assert.Equal(New String() {"old", "tmp"}, CType(CObj(frmSelection).SearchStartStringlist, List(Of String)).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ReplaceFolderLevels_OkGivesTheChosenLevelsSuffix()
        Using frmWizard As Form = ShellForm("frmReplacePermissionsWizard")
            ' The only-on level is set to 3, then the up-to spinner changed, then only-on chosen.
            DriveDialog(Sub(frmLevels)
                            CType(ManagerJobsTests.Field(frmLevels, "UDApplyOnlyon"), NumericUpDown).Value = 3
                            CType(ManagerJobsTests.Field(frmLevels, "UDApplyUpto"), NumericUpDown).Value = 2
                            CType(ManagerJobsTests.Field(frmLevels, "rdoReplaceonlyon"), RadioButton).Checked = True
                            ManagerJobsTests.Click(frmLevels, "cmdOK")
                        End Sub,
                        Sub() frmWizard.GetType().GetMethod("EditFolderLevels", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(frmWizard, {Nothing, EventArgs.Empty}))
            Assert.True(CObj(frmWizard).ReplaceonNlevel)
            Assert.Equal(3, CObj(frmWizard).Subfolderlevel)
            Assert.Equal("rd", CObj(frmWizard).ReplaceSuffix)
        End Using
    End Sub

End Class
