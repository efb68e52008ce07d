Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports NTFSSecurityManagementSuiteCommon
Imports Xunit

' 008, the main program's common jobs, each opened as the ribbon's dispatcher opens it and driven
' through its own controls. The data folder is a temporary one, named by the configuration file
' the program reads; the start's database check and initialisation make its databases.
Public Class CommonJobsTests
    Implements IDisposable

    Private Shared ReadOnly mShell As Assembly = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NTFS Security Management Suite.exe"))
    Private Const ANY As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic

    Public Sub New()
        TestData.NewSuiteDataFolder("CommonJobsTests")
        mGlob.CheckandCreateDatabaseSettings(SettingsFile, "MDB", True, "", "", 0, False, ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate, "ShowAll", False, True, False, False)
        ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
        ADConnectionManager.EnumerationMode = 0
        Shell("StartupModule", "CheckMDAC")
        Shell("StartupModule", "Initialize")
    End Sub

    Private ReadOnly Property SettingsFile As String
        Get
            Return Path.Combine(mGlob.CurrentPath("Settings", True), "SQLServerDetails.xml")
        End Get
    End Property

    ''' <summary>A shared method of the program's module (its classes are Friend, so reached by name).</summary>
    Private Shared Function Shell(ByVal strModule As String, ByVal strMethod As String, ByVal ParamArray objArgs() As Object) As Object
        Return mShell.GetType("NtfsSecurityReports." & strModule).GetMethod(strMethod, ANY).Invoke(Nothing, objArgs)
    End Function

    ''' <summary>A control or field of a form by its name in the code.</summary>
    Private Shared Function Field(ByVal objForm As Object, ByVal strName As String) As Object
        Dim objProperty As PropertyInfo = objForm.GetType().GetProperty(strName, ANY)
        If objProperty IsNot Nothing Then Return objProperty.GetValue(objForm)
        Return objForm.GetType().GetField(strName, ANY).GetValue(objForm)
    End Function

    ''' <summary>
    ''' Makes the main window, then runs the job: drive is called once on the first form of the
    ''' given type the job shows (from inside its message loop); every other form shown (message
    ''' boxes) is hidden, which ends its ShowDialog; report windows inside the main window stay.
    ''' </summary>
    Private Shared Function RunJob(ByVal openJob As Action(Of Form), ByVal strFormType As String, ByVal drive As Action(Of Form), Optional ByVal blnDefaultInstance As Boolean = False) As Form
        Dim objForms As Object = mShell.GetType("My.MyProject").GetProperty("Forms", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing)
        Dim frmMain As Form = If(blnDefaultInstance, CType(Field(objForms, "MainForm"), Form), CType(Activator.CreateInstance(mShell.GetType("NtfsSecurityReports.MainForm")), Form))
        frmMain.Show()
        Dim blnDriven As Boolean = False
        Dim tmrDrive As New Timer With {.Interval = 300}
        AddHandler tmrDrive.Tick, Sub()
                                      For Each frmOpen As Form In Application.OpenForms.Cast(Of Form).ToList()
                                          If frmOpen Is frmMain OrElse Not frmOpen.Visible OrElse Not TestData.IsLoaded(frmOpen) Then Continue For
                                          If Not blnDriven AndAlso frmOpen.GetType().Name = strFormType Then
                                              blnDriven = True
                                              drive(frmOpen)
                                          ElseIf frmOpen.GetType().Name = "MessageBoxForm" Then
                                              ' Closed, not hidden: a hidden message box leaves its owner disabled.
                                              frmOpen.Close()
                                          ElseIf frmOpen.GetType().Name <> strFormType AndAlso frmOpen.MdiParent Is Nothing Then
                                              frmOpen.Visible = False
                                          End If
                                      Next
                                  End Sub
        tmrDrive.Start()
        Try
            openJob(frmMain)
        Finally
            tmrDrive.Stop()
        End Try
        Assert.True(blnDriven, strFormType & " was not shown")
        Return frmMain
    End Function

    <Fact>
    Public Sub ConfigurationSettings_AreWrittenAndReadAtTheNextStart()
        RunJob(Sub(frmMain) CObj(frmMain).RunRibbonTask("ConfigurationSettings"), "frmConfigurationSettings",
               Sub(frmConfig)
                   Field(frmConfig, "DisableOptionRadio").Checked = True
                   Field(frmConfig, "DomainControllersCheckBox").Checked = False
                   Field(frmConfig, "ServersCheckBox").Checked = True
                   Field(frmConfig, "WorkstationsCheckBox").Checked = True
                   Field(frmConfig, "ProfilePathTextBox").Text = "127.0.0.1"
                   Field(frmConfig, "ProfileNameTextBox").Text = "auditor@example.test"
                   Field(frmConfig, "SaveButton").PerformClick()
               End Sub)

        ' The next start reads them back.
        Dim objArgs() As Object = {SettingsFile, 0}
        Shell("StartupModule", "FindEnumMode", objArgs)
        Assert.Equal(1, objArgs(1))
        objArgs = {SettingsFile, True, False, False}
        Shell("StartupModule", "FindEnumSettingsforAD", objArgs)
        Assert.Equal({False, True, True}, {objArgs(1), objArgs(2), objArgs(3)})
        Assert.Equal("MDB", Shell("StartupModule", "FindDatabase", SettingsFile, False, Nothing, Nothing, False))
        objArgs = {"", ""}
        Shell("ReportHelpers", "GetPreviousSettings", objArgs)
        Assert.Equal({"127.0.0.1", "auditor@example.test"}, objArgs)
    End Sub

    ''' <summary>A report window as the export reads it: its grid is Grd1.</summary>
    Public Class ReportWindow
        Inherits Form
        Public Grd1 As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False}
    End Class

    <Theory>
    <InlineData("CSV")>
    <InlineData("HTML")>
    <InlineData("XLS")>
    Public Sub GridExport_WritesTheReportAndStopsAtTheEvaluationCap(ByVal strFormat As String)
        Dim strExportFolder As String = mGlob.CurrentPath("Export", True)
        Directory.CreateDirectory(strExportFolder)
        mGlob.CheckEval(False, "NTFS Security Auditor", "4.1.0")
        RunJob(Sub(frmMain)
                   Dim frmReport As New ReportWindow With {.Text = "Share Permissions", .MdiParent = frmMain}
                   frmReport.Grd1.Columns.Add("Account", "Account Name")
                   frmReport.Grd1.Columns.Add("Rights", "Permissions")
                   For i As Integer = 1 To 15
                       frmReport.Grd1.Rows.Add("user" & i, "Full Control")
                   Next
                   frmReport.Show()
                   frmMain.GetType().GetMethod("Export", ANY).Invoke(frmMain, Nothing)
               End Sub, "ExportOptions",
               Sub(frmOptions)
                   Field(frmOptions, "cmbFileType").Text = strFormat
                   Field(frmOptions, "txtPath").Text = strExportFolder
                   Field(frmOptions, "txtFileName").Text = "Shares"
                   Field(frmOptions, "chkExporttoTimeStampFolder").Checked = False
                   Field(frmOptions, "cmdOk").PerformClick()
               End Sub)

        Dim strFile As String = Path.Combine(strExportFolder, "Shares." & strFormat)
        Dim strText As String
        If strFormat = "XLS" Then
            Using objBook As DocumentFormat.OpenXml.Packaging.SpreadsheetDocument = DocumentFormat.OpenXml.Packaging.SpreadsheetDocument.Open(strFile, False)
                strText = String.Join("|", objBook.WorkbookPart.WorksheetParts.SelectMany(Function(w) w.Worksheet.Descendants(Of DocumentFormat.OpenXml.Spreadsheet.Cell)()).Select(Function(c) c.InnerText))
            End Using
        Else
            strText = File.ReadAllText(strFile)
        End If
        Assert.Contains("Account Name", strText)
        Assert.Contains("user10", strText)
        Assert.DoesNotContain("user11", strText)
    End Sub

    <Fact>
    Public Sub GridExport_OfPermissionsHistoryWritesItsRows()
        ' 15 recorded changes (tblViewReport of ViewReport.dat), as the manager's jobs record them.
        Dim objHandler As Object = mShell.GetType("NtfsSecurityReports.StartupModule").GetField("GObj_DataHandler", ANY).GetValue(Nothing)
        objHandler.GStr_Path = mGlob.CurrentPath("", True)
        objHandler.CheckDb("ViewReport")
        Dim objConn As Object = Nothing
        Assert.True(mGlob.OpenConnection(objConn, objHandler.DbName("ViewReport")))
        For i As Integer = 1 To 15
            objConn.Execute("INSERT INTO [tblViewReport] ([TaskName], [Account Name], [Date], [Share Path]) VALUES ('<Grant Permissions> Task', 'user" & i & "', #" & Now.ToString("G", Globalization.CultureInfo.InvariantCulture) & "#, '\\srv\share')")
        Next
        objConn.Close()
        Dim strExportFolder As String = mGlob.CurrentPath("Export", True)
        Directory.CreateDirectory(strExportFolder)
        mGlob.CheckEval(False, "NTFS Security Auditor", "4.1.0")

        For Each strFormat As String In {"CSV", "HTML"}
            RunJob(Sub(frmMain)
                       CObj(frmMain).RunRibbonTask("PermissionsHistory")
                       frmMain.GetType().GetMethod("Export", ANY).Invoke(frmMain, Nothing)
                   End Sub, "ExportOptions",
                   Sub(frmOptions)
                       Field(frmOptions, "cmbFileType").Text = strFormat
                       Field(frmOptions, "txtPath").Text = strExportFolder
                       Field(frmOptions, "txtFileName").Text = "History"
                       Field(frmOptions, "chkExporttoTimeStampFolder").Checked = False
                       Field(frmOptions, "cmdOk").PerformClick()
                   End Sub)
            Dim strText As String = File.ReadAllText(Path.Combine(strExportFolder, "History." & strFormat))
            Assert.Contains("Account Name", strText)
            Assert.Equal(10, Text.RegularExpressions.Regex.Matches(strText, "user\d+").Count)
        Next
    End Sub

    ''' <summary>A domain report window as the filter reads it: its tree (the domain chosen) and grid.</summary>
    Public Class DomainWindow
        Inherits Form
        Public tvwEnterprise As New TreeView With {.Dock = DockStyle.Left, .HideSelection = False}
        Public Grd1 As New DataGridView With {.Dock = DockStyle.Fill}
    End Class

    ''' <summary>A domain's trusts report (Domains-Trust) over rows made for the run; returns the data handler.</summary>
    Private Shared Function TrustsReport() As Object
        Dim objHandler As Object = mShell.GetType("NtfsSecurityReports.StartupModule").GetField("GObj_DataHandler", ANY).GetValue(Nothing)
        objHandler.GStr_Resource = "Domains"
        objHandler.GStr_Tab = "Domains-Trust"
        objHandler.GStr_Domain = "test.local"
        objHandler.GStr_Host = ""
        objHandler.CheckDb("Domains")
        Dim objConn As Object = Nothing
        Assert.True(mGlob.OpenConnection(objConn, objHandler.DbName("Domains")))
        objConn.Execute("CREATE TABLE [tblTrust] ([Domain Name] Text(255), [Domain Names] Text(255), [Trusted] Text(10), [Trusting] Text(10))")
        objConn.Execute("INSERT INTO [tblTrust] VALUES ('test.local', 'corp.local', 'Yes', 'No')")
        objConn.Execute("INSERT INTO [tblTrust] VALUES ('test.local', 'lab.local', 'No', 'Yes')")
        objConn.Close()
        Return objHandler
    End Function

    ''' <summary>The report window inside the main window, its domain chosen in its tree.</summary>
    Private Shared Sub OpenReportWindow(ByVal frmMain As Form)
        Dim frmWindow As New DomainWindow With {.MdiParent = frmMain}
        frmWindow.Controls.AddRange({frmWindow.Grd1, frmWindow.tvwEnterprise})
        frmWindow.Show()
        frmWindow.tvwEnterprise.SelectedNode = frmWindow.tvwEnterprise.Nodes.Add("test.local")
    End Sub

    <Fact>
    Public Sub Filter_AppliedToReportData()
        Dim objHandler As Object = TrustsReport()

        ' The grid menu's Filter on the report window: [Trusted] = 'Yes'.
        RunJob(Sub(frmMain)
                   OpenReportWindow(frmMain)
                   frmMain.GetType().GetMethod("MnuPopupFilter_Click", ANY).Invoke(frmMain, {Nothing, EventArgs.Empty})
               End Sub, "FilterForm",
               Sub(frmFilter)
                   GetType(Form).GetMethod("OnActivated", ANY).Invoke(frmFilter, {EventArgs.Empty})
                   Field(frmFilter, "cbField").SelectedIndex = 1 ' [Trusted]
                   Field(frmFilter, "cbValues").SelectedItem = "Yes"
                   Field(frmFilter, "cbnAdd0").PerformClick()
                   Field(frmFilter, "OkButton").PerformClick()
               End Sub, True)

        ' The report's query now carries the saved filter.
        Dim objDomain As Object = Shell("ReportHelpers", "CreateObjectForARKManager", "Domain")
        objDomain.GObj_DataHandler = objHandler
        Dim lstRows As New List(Of String)
        Dim objConn As Object = Nothing
        Assert.True(mGlob.OpenConnection(objConn, objHandler.DbName("Domains")))
        Dim objRs As Object = objConn.Execute(objDomain.Query)
        Do While Not objRs.EOF
            lstRows.Add(objRs.Fields(0).Value)
            objRs.MoveNext()
        Loop
        objConn.Close()
        Assert.Equal({"corp.local"}, lstRows)
    End Sub

    <Fact>
    Public Sub Find_MatchesTextWithAPlusSignAndSkipsAnEmptyCell()
        ' A report grid: a cell holding the text, then an empty cell.
        Dim objGrid As New DataGridView With {.AllowUserToAddRows = False, .ColumnCount = 1}
        objGrid.Rows.Add("C++ Runtime")
        objGrid.Rows.Add()
        ' The search the progress dialog calls back, with the text as FindDataInReport prepares it.
        Dim tFind As Type = mShell.GetType("NTFSSECURITYMANAGEMENTSUITE.FindData")
        Dim objFind As Object = Activator.CreateInstance(tFind)
        tFind.GetField("mobjGrid", ANY).SetValue(objFind, objGrid)
        tFind.GetField("msFindWhat", ANY).SetValue(objFind, "*c++*")
        tFind.GetMethod("SearchGrid").Invoke(objFind, Nothing)
        Assert.Equal(1, CInt(tFind.GetField("mnOccurences", ANY).GetValue(objFind)))
        Assert.Equal(System.Drawing.Color.Yellow, objGrid.Rows(0).Cells(0).Style.BackColor)
    End Sub

    <Fact>
    Public Sub ColumnView_IsStoredAndReadBack()
        Dim objHandler As Object = TrustsReport()

        ' The column view of the report window: [Trusting] taken off; then opened again.
        Dim lstShown As New List(Of String)
        For Each blnReadBack As Boolean In {False, True}
            RunJob(Sub(frmMain)
                       OpenReportWindow(frmMain)
                       CType(Activator.CreateInstance(mShell.GetType("NtfsSecurityReports.CustomViewForm")), Form).ShowDialog(frmMain)
                   End Sub, "CustomViewForm",
                   Sub(frmView)
                       Dim lstFields As CheckedListBox = Field(frmView, "LstFields")
                       If blnReadBack Then
                           lstShown.AddRange(lstFields.CheckedItems.Cast(Of String))
                           frmView.Close()
                       Else
                           lstFields.SetItemChecked(lstFields.Items.IndexOf("Trusting"), False)
                           Field(frmView, "CmdOk").PerformClick()
                       End If
                   End Sub, True)
        Next

        Assert.Equal({"Trusted"}, lstShown)
        Dim objDomain As Object = Shell("ReportHelpers", "CreateObjectForARKManager", "Domain")
        objDomain.GObj_DataHandler = objHandler
        Assert.StartsWith("Select  [Domain Names], [Trusted] From tblTrust", objDomain.Query)
    End Sub

    <Fact>
    Public Sub ColumnView_ReplacesEverySavedChoiceOfTheDomain()
        Dim objHandler As Object = TrustsReport()
        ' Two saved choices for hosts of the domain, both without [Trusted].
        Dim objConn As Object = Nothing
        Assert.True(mGlob.OpenConnection(objConn, objHandler.DbName("CustomView")))
        For Each strHost As String In {"host1", "host2"}
            objConn.Execute("INSERT INTO [tblCustomView] ([RLevel], [Domain Name], [Host Name], [STab], [SFields]) VALUES ('Domains', 'test.local', '" & strHost & "', 'Domains-Trust', '[Domain Names], [Trusting]')")
        Next
        objConn.Close()

        ' The column view of the domain (no host): [Trusted] put back; then opened again.
        Dim lstShown As New List(Of String)
        For Each blnReadBack As Boolean In {False, True}
            RunJob(Sub(frmMain)
                       OpenReportWindow(frmMain)
                       CType(Activator.CreateInstance(mShell.GetType("NtfsSecurityReports.CustomViewForm")), Form).ShowDialog(frmMain)
                   End Sub, "CustomViewForm",
                   Sub(frmView)
                       Dim lstFields As CheckedListBox = Field(frmView, "LstFields")
                       If blnReadBack Then
                           lstShown.AddRange(lstFields.CheckedItems.Cast(Of String))
                           frmView.Close()
                       Else
                           lstFields.SetItemChecked(lstFields.Items.IndexOf("Trusted"), True)
                           Field(frmView, "CmdOk").PerformClick()
                       End If
                   End Sub, True)
        Next

        Assert.Equal({"Trusted", "Trusting"}, lstShown)
    End Sub

    ''' <summary>A Power Export task (standard) of the program's own TaskSettings.</summary>
    Private Shared Function NewTask(ByVal strMode As String, ByVal strName As String) As Object
        Dim objTask As Object = Activator.CreateInstance(mShell.GetType("NtfsSecurityReports.TaskSettings"))
        objTask.Mode = strMode
        objTask.TaskName = strName
        objTask.TaskType = 0
        Return objTask
    End Function

    <Fact>
    Public Sub PowerExportTask_SettingsAreStoredAndReloadedForEdit()
        ' As the wizard's Finish keeps them: the report's export settings in the task's temporary
        ' store, then moved to the task database.
        Dim objTask As Object = NewTask("Create", "Weekly shares")
        Shell("ReportHelpers", "MoveDataForTaskEx", "Temp", objTask)
        Dim objExport As Object = Activator.CreateInstance(mShell.GetType("NtfsSecurityReports.ExportSettings"))
        objExport.Initialize()
        objExport.ExportReport = True
        objExport.ExportPath = "/srv/reports"
        objExport.ExportFormat = "CSV"
        objExport.EmailReport = True
        objExport.SentAddress = "admin@example.test"
        Shell("ReportHelpers", "SaveTaskReport", "Weekly shares", "Report211", "Share Permissions", objExport)
        Shell("ReportHelpers", "MoveDataForTaskEx", "Source", objTask)

        ' Editing loads the task back into the temporary store and opens the wizard on it.
        Dim objEdit As Object = NewTask("Edit", "Weekly shares")
        Shell("ReportHelpers", "MoveDataForTaskEx", "Temp", objEdit)
        Dim objLoaded As Object = Nothing
        RunJob(Sub(frmMain)
                   Dim frmWizard As Form = CType(Activator.CreateInstance(mShell.GetType("NtfsSecurityReports.ReportWizardForm")), Form)
                   CObj(frmWizard).gTaskSettings = objEdit
                   frmWizard.ShowDialog()
               End Sub, "ReportWizardForm",
               Sub(frmWizard)
                   objLoaded = Field(frmWizard, "SecondaryStep")
                   frmWizard.Close()
               End Sub)
        Assert.Equal({"True", "/srv/reports", "CSV", "True", "admin@example.test"}, {CStr(objLoaded.ExportReport), objLoaded.ExportPath, objLoaded.ExportFormat, CStr(objLoaded.EmailReport), objLoaded.SentAddress})
    End Sub

    <Fact>
    Public Sub PowerExportStandardReports_TheWizardReachesFinish()
        ' A server report checked on the report page; on its page, Add Servers… opens the host
        ' selection, which lists the configured file server (a server row of the connection list,
        ' as the program's server configuration adds it); it is ticked and kept; Next walks on to Finish.
        Dim lstSteps As New List(Of String)
        Dim lstServers As New List(Of String)
        Dim strReportID As String = Nothing
        ADConnectionManager.SaveInConnectionTable(Nothing, "FS01", "DOM", 0, True, "", True, "Connected", "", False, True)
        Try
            RunJob(Sub(frmMain) CObj(frmMain).RunRibbonTask("PowerExportResouceReport"), "ReportWizardForm",
                   Sub(frmWizard)
                       Dim cmdNext As Button = Field(frmWizard, "cmdNext")
                       Dim objReport As TreeNode = CType(Field(frmWizard, "tvwReports"), TreeView).Nodes("Shares and Resources").Nodes(0)
                       objReport.Checked = True
                       strReportID = objReport.Name
                       Do While cmdNext.Text <> "&Finish" AndAlso lstSteps.Count < 8
                           cmdNext.PerformClick()
                           lstSteps.Add(CType(Field(frmWizard, "lblInfo"), Label).Text)
                           If lstSteps.Count = 1 Then
                               ' Xvfb has no window manager to activate the dialog; its tree loads on activation.
                               frmWizard.BeginInvoke(New Action(Sub()
                                                                    Dim frmHosts As Form = Application.OpenForms.Cast(Of Form).First(Function(frmOpen) frmOpen.GetType().Name = "EnterpriseSelectionForm")
                                                                    GetType(Form).GetMethod("OnActivated", ANY).Invoke(frmHosts, {EventArgs.Empty})
                                                                    Dim tvwHosts As TreeView = Field(frmHosts, "tvwEnterprise")
                                                                    GetType(TreeView).GetMethod("OnNodeMouseClick", ANY).Invoke(tvwHosts, {New TreeNodeMouseClickEventArgs(tvwHosts.Nodes("Configured File Servers").Nodes(0), MouseButtons.Left, 1, 0, 0)})
                                                                    Field(frmHosts, "cmdOK").PerformClick()
                                                                End Sub))
                               CType(Field(frmWizard, "cmdDomainList1"), Button).PerformClick()
                               lstServers.AddRange(CType(Field(frmWizard, "grdServers"), DataGridView).Rows.Cast(Of DataGridViewRow).Select(Function(objRow) CStr(objRow.Cells(0).Value)))
                           End If
                       Loop
                       Field(frmWizard, "TxtTaskName").Text = "Weekly servers"
                       ' Finish, after this tick: its message boxes are then closed as they come.
                       If cmdNext.Text = "&Finish" Then frmWizard.BeginInvoke(New Action(AddressOf cmdNext.PerformClick)) Else frmWizard.Close()
                   End Sub, True)
        Finally
            ADConnectionManager.ConnectionTable.Rows.Remove(ADConnectionManager.ConnectionTable.Rows.Find("FS01"))
        End Try

        Assert.Equal("Step 2 of 6", lstSteps(0))
        Assert.Equal(5, lstSteps.Count)
        Assert.Equal({"FS01"}, lstServers)
        Assert.Contains(strReportID, CType(Shell("ReportHelpers", "GetTaskReports", "Weekly servers"), List(Of String)))
        ' The task keeps the server for the report (tblSchedules of the task database).
        Dim objConn As Object = OpenScheduleDatabase("GObj_DataHandler")
        Dim objRs As Object = objConn.Execute("SELECT [Src Name], [STab] FROM [tblSchedules] WHERE [TaskName] = 'Weekly servers'")
        Dim lstStored As New List(Of String)
        Do While Not objRs.EOF
            lstStored.Add(objRs("Src Name").Value & "|" & objRs("STab").Value)
            objRs.MoveNext()
        Loop
        objConn.Close()
        Assert.Equal({"DDOM\FS01|" & strReportID}, lstStored)
    End Sub

    <Fact>
    Public Sub PowerExportStandardReports_DomainAndServerReportsTakeTheirHostsOnTheirPages()
        ' "List of Windows Servers" and the Share Report checked: Next shows the domain page, whose
        ' Add Domains… lists the program's domains (NTFSSAMain.lst, as the domain enumeration keeps
        ' them); CORP is ticked and kept; the server page's Add Servers… lists the configured file
        ' server, which is ticked and kept; Next walks on to Finish, the banner following the steps.
        Dim objConn As Object = Nothing
        Assert.True(mGlob.OpenConnection(objConn, mShell.GetType("NtfsSecurityReports.StartupModule").GetField("GObj_DataHandler", ANY).GetValue(Nothing).DbName("DomainList")))
        objConn.Execute("INSERT INTO [tblDomains] ([Domain Name]) VALUES ('CORP')")
        objConn.Close()
        Dim lstSteps As New List(Of String)
        Dim lstDomains As New List(Of String)
        Dim lstServers As New List(Of String)
        ADConnectionManager.SaveInConnectionTable(Nothing, "FS01", "DOM", 0, True, "", True, "Connected", "", False, True)
        Try
            RunJob(Sub(frmMain) CObj(frmMain).RunRibbonTask("PowerExportResouceReport"), "ReportWizardForm",
                   Sub(frmWizard)
                       Dim cmdNext As Button = Field(frmWizard, "cmdNext")
                       CType(Field(frmWizard, "tvwReports"), TreeView).Nodes("Domains").Nodes("Report3").Checked = True
                       CType(Field(frmWizard, "tvwReports"), TreeView).Nodes("Shares and Resources").Nodes("Report16").Checked = True
                       Do While cmdNext.Text <> "&Finish" AndAlso lstSteps.Count < 8
                           cmdNext.PerformClick()
                           lstSteps.Add(CType(Field(frmWizard, "lblInfo"), Label).Text)
                           If CType(Field(frmWizard, "fraDomainReport"), Control).Visible Then
                               frmWizard.BeginInvoke(New Action(Sub()
                                                                    Dim frmHosts As Form = Application.OpenForms.Cast(Of Form).First(Function(frmOpen) frmOpen.GetType().Name = "EnterpriseSelectionForm")
                                                                    GetType(Form).GetMethod("OnActivated", ANY).Invoke(frmHosts, {EventArgs.Empty})
                                                                    Dim tvwHosts As TreeView = Field(frmHosts, "tvwEnterprise")
                                                                    For Each objDomain As TreeNode In tvwHosts.Nodes.Cast(Of TreeNode).Where(Function(objNode) objNode.Text = "CORP").ToList()
                                                                        objDomain.Checked = True
                                                                        GetType(TreeView).GetMethod("OnNodeMouseClick", ANY).Invoke(tvwHosts, {New TreeNodeMouseClickEventArgs(objDomain, MouseButtons.Left, 1, 0, 0)})
                                                                    Next
                                                                    ' A refusal's message box is closed from its own loop; the dialog then too.
                                                                    frmHosts.BeginInvoke(New Action(Sub() Application.OpenForms.Cast(Of Form).Where(Function(frmOpen) frmOpen.GetType().Name = "MessageBoxForm").ToList().ForEach(Sub(frmBox) frmBox.Close())))
                                                                    Field(frmHosts, "cmdOK").PerformClick()
                                                                    frmHosts.Close()
                                                                End Sub))
                               CType(Field(frmWizard, "cmdDomainList0"), Button).PerformClick()
                               lstDomains.AddRange(CType(Field(frmWizard, "grdDomains"), DataGridView).Rows.Cast(Of DataGridViewRow).Select(Function(objRow) CStr(objRow.Cells(0).Value)))
                           ElseIf CType(Field(frmWizard, "fraServerReport"), Control).Visible Then
                               ' Nothing to drive when no dialog opens (no report selected on the page).
                               frmWizard.BeginInvoke(New Action(Sub()
                                                                    Dim frmHosts As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(frmOpen) frmOpen.GetType().Name = "EnterpriseSelectionForm")
                                                                    If frmHosts Is Nothing Then Exit Sub
                                                                    GetType(Form).GetMethod("OnActivated", ANY).Invoke(frmHosts, {EventArgs.Empty})
                                                                    Dim tvwHosts As TreeView = Field(frmHosts, "tvwEnterprise")
                                                                    GetType(TreeView).GetMethod("OnNodeMouseClick", ANY).Invoke(tvwHosts, {New TreeNodeMouseClickEventArgs(tvwHosts.Nodes("Configured File Servers").Nodes(0), MouseButtons.Left, 1, 0, 0)})
                                                                    Field(frmHosts, "cmdOK").PerformClick()
                                                                End Sub))
                               CType(Field(frmWizard, "cmdDomainList1"), Button).PerformClick()
                               lstServers.AddRange(CType(Field(frmWizard, "grdServers"), DataGridView).Rows.Cast(Of DataGridViewRow).Select(Function(objRow) CStr(objRow.Cells(0).Value)))
                           End If
                       Loop
                       Field(frmWizard, "TxtTaskName").Text = "Weekly domains"
                       If cmdNext.Text = "&Finish" Then frmWizard.BeginInvoke(New Action(AddressOf cmdNext.PerformClick)) Else frmWizard.Close()
                   End Sub, True)
        Finally
            ADConnectionManager.ConnectionTable.Rows.Remove(ADConnectionManager.ConnectionTable.Rows.Find("FS01"))
        End Try

        Assert.Equal({"Step 2 of 7", "Step 3 of 7", "Step 4 of 7", "Step 5 of 7", "Step 6 of 7", "Step 7 of 7"}, lstSteps)
        Assert.Equal({"CORP"}, lstDomains)
        Assert.Equal({"FS01"}, lstServers)
        ' Stored where the scheduled run reads the task's domains and servers (tblSchedules of the task database).
        objConn = OpenScheduleDatabase("GObj_DataHandler")
        Dim objRs As Object = objConn.Execute("SELECT [Src Name], [STab] FROM [tblSchedules] WHERE [TaskName] = 'Weekly domains' ORDER BY [STab]")
        Dim lstStored As New List(Of String)
        Do While Not objRs.EOF
            lstStored.Add(objRs("Src Name").Value & "|" & objRs("STab").Value)
            objRs.MoveNext()
        Loop
        objConn.Close()
        Assert.Equal({"DDOM\FS01|Report16", "CORP|Report3"}, lstStored)
    End Sub

    <Fact>
    Public Sub PowerExportTask_KeepsItsExportSettingsAndShares()
        ' A Security Vulnerabilities task: the shares page's link row opens the share picker, where
        ' a server is typed and its shares chosen; export to the data folder's Export, then Finish.
        Dim strExportFolder As String = mGlob.CurrentPath("Export", True)
        Dim objConn As Object
        CacheShares("FS01")
        RunJob(Sub(frmMain) CObj(frmMain).RunRibbonTask("PowerExportSecurityVulnerabilities"), "PowerExportForm",
               Sub(frmWizard)
                   Dim cmdNext As Button = Field(frmWizard, "cmdNext")
                   Dim tvwReports As TreeView = Field(frmWizard, "tvwReports")
                   tvwReports.SelectedNode = tvwReports.Nodes(0).Nodes("Report232")
                   Field(frmWizard, "TxtTaskName").Text = "Weekly vulnerabilities"
                   cmdNext.PerformClick()
                   Dim grdFolders As DataGridView = Field(frmWizard, "grdFolders")
                   frmWizard.BeginInvoke(New Action(Sub()
                                                        Dim frmPicker As Form = Application.OpenForms.Cast(Of Form).First(Function(frmOpen) frmOpen.GetType().Name = "frmShareFolderSelection")
                                                        Field(frmPicker, "txtComputer").Text = "DOM\FS01"
                                                        Field(frmPicker, "cmdAdd").PerformClick()
                                                        Field(frmPicker, "SelectAllCheckBox").Checked = True
                                                        Field(frmPicker, "OkButton").PerformClick()
                                                    End Sub))
                   GetType(DataGridView).GetMethod("OnCellClick", ANY).Invoke(grdFolders, {New DataGridViewCellEventArgs(0, 0)})
                   cmdNext.PerformClick()
                   Field(frmWizard, "ChkExport").Checked = True
                   Field(frmWizard, "txtExportPath").Text = strExportFolder
                   WalkToFinish(frmWizard)
               End Sub, True)

        ' The task database keeps the report's export settings.
        objConn = OpenScheduleDatabase("GObj_DataHandler")
        Dim objExport As Object = objConn.Execute("SELECT [Export Path], [File Name] FROM [tblScheduledReports] WHERE [TaskName] = 'Weekly vulnerabilities'")
        Assert.False(objExport.EOF)
        Assert.Equal(strExportFolder, CStr(objExport("Export Path").Value))
        objConn.Close()

        ' Edited and saved again (the task's stores moved back, as an edit starts): the wizard opens
        ' on the stored report with its export settings, the shares come back into the grid and
        ' their folder-level rows are written again.
        Dim objEdit As Object = NewTask("Edit", "Weekly vulnerabilities")
        objEdit.TaskType = 2
        objEdit.HasReportRequiringSharesListSelection = True
        objEdit.HasReportRequiringSpecificFolderLevelOption = True
        Shell("ReportHelpers", "MoveDataForTaskEx", "Temp", objEdit)
        RunJob(Sub(frmMain)
                   Dim frmWizard As Object = Activator.CreateInstance(mShell.GetType("NtfsSecurityReports.PowerExportForm"))
                   frmWizard.gTaskSettings = objEdit
                   frmWizard.ShowDialog()
               End Sub, "PowerExportForm",
               Sub(frmWizard) WalkToFinish(frmWizard))

        ' The task database keeps the report, its export settings, both shares and their levels.
        objConn = OpenScheduleDatabase("GObj_DataHandler")
        Dim objRs As Object
        Dim lstShares As New List(Of String)
        objRs = objConn.Execute("SELECT [Report Name], [Export], [Export Path] FROM [tblScheduledReports] WHERE [TaskName] = 'Weekly vulnerabilities'")
        Do While Not objRs.EOF
            lstShares.Add(objRs("Report Name").Value & "|" & objRs("Export").Value & "|" & objRs("Export Path").Value)
            objRs.MoveNext()
        Loop
        Assert.Equal({"Report232|Y|" & strExportFolder}, lstShares)
        lstShares.Clear()
        objRs = objConn.Execute("SELECT [Folder Path], [ServerName], [IsEnumerateShare] FROM [tblSharedFoldersList] WHERE [TaskName] = 'Weekly vulnerabilities' ORDER BY [Folder Path]")
        Do While Not objRs.EOF
            lstShares.Add(objRs("Folder Path").Value & "|" & objRs("ServerName").Value & "|" & CBool(objRs("IsEnumerateShare").Value))
            objRs.MoveNext()
        Loop
        Assert.Equal({"\\FS01\data|FS01|False", "\\FS01\public|FS01|False"}, lstShares)
        lstShares.Clear()
        objRs = objConn.Execute("SELECT [Folder Path] FROM [tblFolderPermSpecificLevels] WHERE [TaskName] = 'Weekly vulnerabilities' ORDER BY [Folder Path]")
        Do While Not objRs.EOF
            lstShares.Add(objRs("Folder Path").Value)
            objRs.MoveNext()
        Loop
        objConn.Close()
        Assert.Equal({"\\FS01\data", "\\FS01\public"}, lstShares)
        Assert.DoesNotContain("SaveFolderLevelOptionsForSecurityVulnerabilities", File.ReadAllText(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")))
    End Sub

    <Fact>
    Public Sub PowerExportTask_KeepsTheTickedSharesOfEveryServer()
        ' In the share picker two servers are added, one after the other, and one share of each ticked.
        CacheShares("FS01", "FS02")
        RunJob(Sub(frmMain) CObj(frmMain).RunRibbonTask("PowerExportSecurityVulnerabilities"), "PowerExportForm",
               Sub(frmWizard)
                   Dim tvwReports As TreeView = Field(frmWizard, "tvwReports")
                   tvwReports.SelectedNode = tvwReports.Nodes(0).Nodes("Report232")
                   Field(frmWizard, "TxtTaskName").Text = "Two servers"
                   Field(frmWizard, "cmdNext").PerformClick()
                   frmWizard.BeginInvoke(New Action(Sub()
                                                        Dim frmPicker As Form = Application.OpenForms.Cast(Of Form).First(Function(frmOpen) frmOpen.GetType().Name = "frmShareFolderSelection")
                                                        For Each strServer As String In {"DOM\FS01", "DOM\FS02"}
                                                            Field(frmPicker, "txtComputer").Text = strServer
                                                            Field(frmPicker, "cmdAdd").PerformClick()
                                                        Next
                                                        Dim tvwShares As TreeView = Field(frmPicker, "SharesTree")
                                                        tvwShares.Nodes.Find("*$^&@\\FS01\data", True)(0).Checked = True
                                                        tvwShares.Nodes.Find("*$^&@\\FS02\public", True)(0).Checked = True
                                                        Field(frmPicker, "OkButton").PerformClick()
                                                    End Sub))
                   GetType(DataGridView).GetMethod("OnCellClick", ANY).Invoke(Field(frmWizard, "grdFolders"), {New DataGridViewCellEventArgs(0, 0)})
                   WalkToFinish(frmWizard)
               End Sub, True)

        ' The task keeps the ticked shares of both servers, and no other.
        Dim objConn As Object = OpenScheduleDatabase("GObj_DataHandler")
        Dim objRs As Object = objConn.Execute("SELECT [Folder Path] FROM [tblSharedFoldersList] WHERE [TaskName] = 'Two servers' ORDER BY [Folder Path]")
        Dim lstShares As New List(Of String)
        Do While Not objRs.EOF
            lstShares.Add(objRs("Folder Path").Value)
            objRs.MoveNext()
        Loop
        objConn.Close()
        Assert.Equal({"\\FS01\data", "\\FS02\public"}, lstShares)
    End Sub

    ''' <summary>The share enumerator's cache holding the servers' shares data and public, as after their last enumeration.</summary>
    Private Shared Sub CacheShares(ByVal ParamArray strServers() As String)
        Dim objConn As Object = Nothing
        Dim objHandler As Object = mShell.GetType("NtfsSecurityReports.StartupModule").GetField("GObj_DataHandler", ANY).GetValue(Nothing)
        objHandler.CheckDb("Enumerator")
        Assert.True(mGlob.OpenConnection(objConn, objHandler.DbName("Enumerator")))
        For Each strServer As String In strServers
            For Each strShare As String In {"data", "public"}
                objConn.Execute("INSERT INTO [tblShares] ([DomainName], [ServerName], [Share Name], [Share Path]) VALUES ('DDOM', '\\" & strServer & "', '" & strShare & "', '\\" & strServer & "\" & strShare & "')")
            Next
            objConn.Execute("INSERT INTO [tblStatus] ([Src], [ReportName]) VALUES ('\\" & strServer & "', 'Enumeration-Shares')")
        Next
        objConn.Close()
    End Sub

    ''' <summary>Next until it reads Finish, then Finish after this tick (its message boxes are closed as they come).</summary>
    Private Shared Sub WalkToFinish(ByVal frmWizard As Form)
        Dim cmdNext As Button = Field(frmWizard, "cmdNext")
        For intStep As Integer = 1 To 6
            If cmdNext.Text = "&Finish" Then Exit For
            cmdNext.PerformClick()
        Next
        If cmdNext.Text = "&Finish" Then frmWizard.BeginInvoke(New Action(AddressOf cmdNext.PerformClick)) Else frmWizard.Close()
    End Sub

    ''' <summary>The scheduled tasks' database of the list (the manager's, NTFSManagerInfo.src, or the auditor's, NTFSSAInfo.src).</summary>
    Private Shared Function OpenScheduleDatabase(Optional ByVal strHandler As String = "Gobj_Manager_DataHandler") As Object
        Dim objConn As Object = Nothing
        Dim objManager As Object = mShell.GetType("NtfsSecurityReports.StartupModule").GetField(strHandler, ANY).GetValue(Nothing)
        Assert.True(mGlob.OpenConnection(objConn, objManager.DbName("Schedule")))
        Return objConn
    End Function

    <Fact>
    Public Sub ScheduledTasks_ATaskTheTaskSchedulerDoesNotKnowIsDroppedFromTheList()
        ' A stored task (its row in tblScheduleMain). There is no Task Scheduler here, so the
        ' schedule component cannot find its job.
        Dim objConn As Object = OpenScheduleDatabase()
        objConn.Execute("INSERT INTO [tblScheduleMain] ([TaskName], [TaskType]) VALUES ('Weekly grant', 'G')")
        objConn.Close()

        Dim lstListed As New List(Of String)
        RunJob(Sub(frmMain) CObj(frmMain).RunRibbonTask("ScheduledTasksManager"), "frmScheduleTask",
               Sub(frmTasks)
                   ' Xvfb has no window manager to activate the dialog; its list loads on activation.
                   GetType(Form).GetMethod("OnActivated", ANY).Invoke(frmTasks, {EventArgs.Empty})
                   For Each objNode As TreeNode In CType(Field(frmTasks, "tvwEnterprise"), TreeView).Nodes(0).Nodes
                       lstListed.Add(objNode.Text)
                   Next
                   frmTasks.Close()
               End Sub)

        Assert.Empty(lstListed)
        Dim objRs As Object = Nothing
        objConn = OpenScheduleDatabase()
        objRs = objConn.Execute("SELECT [TaskName] FROM [tblScheduleMain]")
        Assert.True(objRs.EOF)
        objConn.Close()
    End Sub

    <Fact>
    Public Sub PermissionReportTask_BackAndNextOnTheLastStepKeepsEachOptionalColumnOnce()
        ' A built-in permissions task on a share report with the SID column ticked: Next to its last
        ' step, Back, then Next again.
        Dim objTask As Object = NewTask("Create", "Share columns")
        objTask.TaskType = 1
        objTask.ScheduledReportCategory = 2
        Dim strFields As String = Nothing
        RunJob(Sub(frmMain)
                   Dim frmWizard As Form = CType(Activator.CreateInstance(mShell.GetType("NtfsSecurityReports.ReportWizardForm")), Form)
                   CObj(frmWizard).gTaskSettings = objTask
                   frmWizard.ShowDialog()
               End Sub, "ReportWizardForm",
               Sub(frmWizard)
                   Dim cmdNext As Button = Field(frmWizard, "cmdNext")
                   Dim tvwReports As TreeView = Field(frmWizard, "tvwReports")
                   tvwReports.SelectedNode = tvwReports.Nodes(0).Nodes("Report222")
                   CType(Field(frmWizard, "chkIncludeSid"), CheckBox).Checked = True
                   ' The error kinds, as a saved task's options give them (the last step reads them).
                   CObj(frmWizard).SelectedErrors = ""
                   Do While cmdNext.Text <> "&Finish" AndAlso CShort(Field(frmWizard, "NextStepIndex")) < 8
                       cmdNext.PerformClick()
                   Loop
                   CType(Field(frmWizard, "cmdBack"), Button).PerformClick()
                   cmdNext.PerformClick()
                   strFields = CObj(frmWizard).CustomFields
                   frmWizard.Close()
               End Sub)

        Assert.EndsWith("[Apply To], [SID]", strFields)
    End Sub

    <Fact>
    Public Sub ScheduledTasks_TheAuditorsListReadsTheTasksPowerExportSaved()
        ' Power Export's Finish registers a new task in the auditor's database (NTFSSAInfo.src).
        Dim frmWizard As Form = CType(Activator.CreateInstance(mShell.GetType("NtfsSecurityReports.ReportWizardForm")), Form)
        CObj(frmWizard).gTaskSettings = NewTask("Create", "Weekly shares")
        frmWizard.GetType().GetMethod("RegisterNewTask", ANY).Invoke(frmWizard, {"Weekly shares", False})
        frmWizard.Dispose()
        Const TASK_ROW As String = "SELECT [TaskName] FROM [tblScheduleMain] WHERE [TaskName] = 'Weekly shares'"
        Dim objConn As Object = OpenScheduleDatabase("GObj_DataHandler")
        Assert.False(objConn.Execute(TASK_ROW).EOF)
        objConn.Close()

        ' The auditor's Scheduled Tasks read it; with no Task Scheduler here its job is not found,
        ' so the list drops it from that database as it does the manager's.
        RunJob(Sub(frmMain) CObj(frmMain).RunRibbonTask("ScheduledTasks"), "frmScheduleTask",
               Sub(frmTasks)
                   GetType(Form).GetMethod("OnActivated", ANY).Invoke(frmTasks, {EventArgs.Empty})
                   frmTasks.Close()
               End Sub)

        objConn = OpenScheduleDatabase("GObj_DataHandler")
        Assert.True(objConn.Execute(TASK_ROW).EOF)
        objConn.Close()
    End Sub

    <Fact>
    Public Sub EditAccountProfile_FindsTheSavedProfileAndNotAMissingOne()
        ' A user/group scan profile saved in SavedUserProfile.dat; the edit opens the editor only
        ' for a profile this check finds.
        Dim objConn As Object = Nothing
        Assert.True(mGlob.OpenConnection(objConn, mShell.GetType("NtfsSecurityReports.StartupModule").GetField("GObj_DataHandler", ANY).GetValue(Nothing).DbName("SavedUserProfile")))
        objConn.Execute("INSERT INTO [tblUserSavedProfiles] ([Profile Name]) VALUES ('Admins')")
        objConn.Close()
        Assert.True(CBool(Shell("ReportHelpers", "IsSavedAccountProfileExists", "Admins")))
        Assert.False(CBool(Shell("ReportHelpers", "IsSavedAccountProfileExists", "Nobody")))
    End Sub

    ''' <summary>The values of one column of a table of the task's working database (TempScheduleInfo).</summary>
    Private Shared Function TempScheduleColumn(ByVal strSql As String) As List(Of String)
        Dim objHandler As Object = mShell.GetType("NtfsSecurityReports.StartupModule").GetField("GObj_DataHandler", ANY).GetValue(Nothing)
        Dim objConn As Object = Nothing
        Dim lstValues As New List(Of String)
        Assert.True(mGlob.OpenConnection(objConn, objHandler.DbName("TempScheduleInfo")))
        Dim objRs As Object = objConn.Execute(strSql)
        Do While Not objRs.EOF
            lstValues.Add(CStr(objRs(0).Value))
            objRs.MoveNext()
        Loop
        objConn.Close()
        Return lstValues
    End Function

    <Fact>
    Public Sub HostSelection_TwoCheckedServersOfADomainAreItsHostsOnceEach()
        ' The host selection's domain with two checked servers, applied for a domain report: the
        ' domain's host list keeps each server once.
        mShell.GetType("NtfsSecurityReports.StartupModule").GetField("GObj_DataHandler", ANY).GetValue(Nothing).CheckDb("TempScheduleInfo")
        Using frmHosts As Form = CType(Activator.CreateInstance(mShell.GetType("NtfsSecurityReports.EnterpriseSelectionForm")), Form)
            CObj(frmHosts).gobjReportInfo = New SearchInfo With {.IsDomainReport = True}
            Dim nodDomain As New TreeNode("CORP")
            For Each strServer As String In {"FS01", "FS02"}
                Dim nodServer As TreeNode = nodDomain.Nodes.Add("CORP\" & strServer, strServer)
                nodServer.Tag = "server"
                nodServer.Checked = True
            Next
            frmHosts.GetType().GetMethod("AddCheckedServersToSelected", ANY).Invoke(frmHosts, {nodDomain, True})
        End Using
        Assert.Equal({"FS01", "FS02"}, TempScheduleColumn("SELECT [Host Name] FROM [tblDomainSummaryHostsList] WHERE [Domain Name] = 'CORP' ORDER BY [Host Name]"))
    End Sub

    <Fact>
    Public Sub ShareHostSelection_ACheckedNodeWithNoTagIsNoChoice()
        ' The share host selection's tree with a checked node whose tag was never set (a group
        ' node): it is not taken as a chosen host, and no error is raised.
        Using frmShares As Form = CType(Activator.CreateInstance(mShell.GetType("NtfsSecurityReports.frmEnterpriseWithShares")), Form)
            frmShares.GetType().GetField("_enumerateNodes", ANY).SetValue(frmShares, True)
            Dim tvwHosts As TreeView = Field(frmShares, "tvwEnterprise")
            tvwHosts.Nodes.Add("Configured File Servers", "Configured File Servers", "checked1")
            Assert.False(CBool(frmShares.GetType().GetMethod("HasCheckedNodeWithTag", ANY).Invoke(frmShares, {tvwHosts})))
        End Using
    End Sub

    <Fact>
    Public Sub PowerExportFolderLevels_AFolderNotAmongTheSharesIsSkippedAndTheNextSaved()
        ' The folder-level save with a grid row that is not among the picked shares, then one
        ' that is: the second is still written.
        Dim objHandler As Object = mShell.GetType("NtfsSecurityReports.StartupModule").GetField("GObj_DataHandler", ANY).GetValue(Nothing)
        objHandler.CheckDb("TempScheduleInfo")
        Dim colShares As New Collection
        colShares.Add(New SharedFolderInfo With {.SharedFolderName = "\\FS01\data"}, "\\FS01\data")
        Using frmWizard As Form = CType(Activator.CreateInstance(mShell.GetType("NtfsSecurityReports.PowerExportForm")), Form)
            Dim grdFolders As DataGridView = Field(frmWizard, "grdFolders")
            grdFolders.AllowUserToAddRows = False
            If grdFolders.ColumnCount = 0 Then grdFolders.Columns.Add("Folder", "Folder")
            grdFolders.Rows.Add("\\FS01\old")
            grdFolders.Rows.Add("\\FS01\data")
            frmWizard.GetType().GetMethod("SaveFolderLevelOptionsForSecurityVulnerabilities", ANY).Invoke(frmWizard, {CStr(objHandler.DbName("TempScheduleInfo")), "Weekly", "Report232", "", False, False, False, False, 0, "", colShares})
        End Using
        Assert.Equal({"\\FS01\data"}, TempScheduleColumn("SELECT [Folder Path] FROM [tblFolderPermSpecificLevels] WHERE [ReportID] = 'Report232'"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DisposeOpenForms(mShell)
    End Sub

End Class
