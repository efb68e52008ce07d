Option Strict Off

Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSECURITYMANAGEMENTSUITE
Imports Xunit

' 008, the auditor jobs of the main program: each opened through the main window's dispatcher
' (RunRibbonTask) and driven in code as a user would, in a temporary data folder. Domains, shares
' and ACLs are absent here: a wizard is followed to where it reads them; the report windows show
' rows stored in the local database, put there as the collectors write them.
Public Class AuditorJobsTests
    Implements IDisposable

    Private Shared ReadOnly mShell As Assembly = GetType(frmBRWizardForPermission).Assembly
    Private ReadOnly mDataFolder As String
    Private ReadOnly mMessages As New List(Of String)
    ' A share of this computer, as the wizards take it; it stays unreadable here (no SMB).
    Private Const LocalShare As String = "\\localhost\data"
    ' A shared folder as the wizards take it (\\server\share); MONO_IOMAP maps it to /tmp/...
    Private ReadOnly mShare As String

    Public Sub New()
        Dim strRoot As String = Path.Combine(Path.GetTempPath(), "AuditorJobsTests-" & Guid.NewGuid().ToString("N"))
        mDataFolder = Path.Combine(strRoot, "Pelvera NTFS Security Management Suite")
        Directory.CreateDirectory(Path.Combine(mDataFolder, "Settings"))
        Directory.CreateDirectory(Path.Combine(strRoot, "Share"))
        mShare = "\\" & strRoot.Trim("/"c).Replace("/", "\") & "\Share"
        mGlob.CommonAppDataPath = strRoot
        mGlob.CommonApplicationPath = Nothing
        ProductConfiguration.ConfigurationManager.ProductConfig.CommonAppPath = mDataFolder
        ProductConfiguration.ConfigurationManager.Serialize()
        ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
        mShell.GetType("My.MyProject").GetProperty("Forms", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing)
        mShell.GetType("NtfsSecurityReports.StartupModule").GetMethod("Initialize").Invoke(Nothing, Nothing)
        mShell.GetType("NtfsSecurityReports.StartupModule").GetMethod("CheckMDAC").Invoke(Nothing, Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DisposeOpenForms(mShell)
    End Sub

    Private Shared Function Call_(ByVal objTarget As Object, ByVal strMethod As String, ByVal ParamArray objArgs() As Object) As Object
        Return objTarget.GetType().GetMethod(strMethod, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).Invoke(objTarget, objArgs)
    End Function

    Private Shared Function Field(ByVal objTarget As Object, ByVal strName As String) As Object
        Dim objField As FieldInfo = objTarget.GetType().GetField(strName, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
        If objField Is Nothing Then Return objTarget.GetType().GetProperty(strName, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(objTarget)
        Return objField.GetValue(objTarget)
    End Function

    ''' <summary>
    ''' Runs act while message boxes (noted), and the forms that isKept does not keep, are closed
    ''' from inside their modal loops (a modal one as its Cancel would: Mono leaves a progress
    ''' dialog open for good after a dialog its collector showed was only hidden); a progress
    ''' dialog is activated so its collector runs (Xvfb has no window manager to activate it). Mono does not tick a timer again while its own
    ''' tick runs, so this timer is apart from the one that drives a wizard.
    ''' </summary>
    Private Sub CloseDialogsWhile(ByVal isKept As Func(Of Form, Boolean), ByVal act As Action)
        Dim lstActivated As New List(Of Form)
        Dim tmrClose As New Timer With {.Interval = 300}
        AddHandler tmrClose.Tick, Sub()
                                      For Each frmOpen As Form In Application.OpenForms.Cast(Of Form).ToList()
                                          If Not frmOpen.Visible OrElse frmOpen.MdiParent IsNot Nothing Then Continue For
                                          If frmOpen.GetType().Name = "ProgressDialog" Then
                                              If Not lstActivated.Contains(frmOpen) Then
                                                  lstActivated.Add(frmOpen)
                                                  Call_(frmOpen, "frmProgressDialog_Activated", frmOpen, EventArgs.Empty)
                                              End If
                                          ElseIf frmOpen.GetType().Name = "MessageBoxForm" Then
                                              mMessages.Add(CStr(frmOpen.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(frmOpen)))
                                              frmOpen.Visible = False
                                          ElseIf Not isKept(frmOpen) Then
                                              mMessages.Add(frmOpen.GetType().Name)
                                              If frmOpen.Modal Then frmOpen.DialogResult = DialogResult.Cancel Else frmOpen.Visible = False
                                          End If
                                      Next
                                  End Sub
        tmrClose.Start()
        act()
        tmrClose.Stop()
    End Sub

    ''' <summary>
    ''' Runs one ribbon task in the program's main window. The first form the job shows is handed
    ''' to drive (inside its modal loop). The main window is handed back.
    ''' </summary>
    Private Function RunTask(ByVal strTask As String, ByVal drive As Action(Of Form), Optional ByVal isAlsoKept As Func(Of Form, Boolean) = Nothing) As Form
        Dim frmMain As Form = MainWindow()
        RunAndDrive(frmMain, Sub() CObj(frmMain).RunRibbonTask(strTask), drive, isAlsoKept)
        Return frmMain
    End Function

    ''' <summary>The program's one main window (My.Forms.MainForm), which the report windows name.</summary>
    Private Shared Function MainWindow() As Form
        Dim objForms As Object = mShell.GetType("My.MyProject").GetProperty("Forms", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing)
        Return objForms.GetType().GetProperty("MainForm").GetValue(objForms)
    End Function

    ''' <summary>
    ''' Runs act in the main window shown; the first form act shows is handed to drive. Forms that
    ''' isAlsoKept keeps (a dialog the test drives itself) are not closed.
    ''' </summary>
    Private Sub RunAndDrive(ByVal frmMain As Form, ByVal act As Action, ByVal drive As Action(Of Form), Optional ByVal isAlsoKept As Func(Of Form, Boolean) = Nothing)
        Dim frmDriven As Form = Nothing
        frmMain.Show()
        Dim tmrDrive As New Timer With {.Interval = 300}
        AddHandler tmrDrive.Tick, Sub()
                                      For Each frmOpen As Form In Application.OpenForms.Cast(Of Form).ToList()
                                          If frmOpen Is frmMain OrElse Not frmOpen.Visible OrElse frmOpen.MdiParent IsNot Nothing OrElse frmOpen.GetType().Namespace = "System.Windows.Forms" OrElse Not TestData.IsLoaded(frmOpen) Then Continue For
                                          tmrDrive.Stop()
                                          frmDriven = frmOpen
                                          drive(frmOpen)
                                          frmOpen.Visible = False
                                          Exit For
                                      Next
                                  End Sub
        tmrDrive.Start()
        CloseDialogsWhile(Function(f) f Is frmMain OrElse frmDriven Is Nothing OrElse f Is frmDriven OrElse (isAlsoKept IsNot Nothing AndAlso isAlsoKept(f)), act)
        tmrDrive.Stop()
    End Sub

    Private Shared Function Scalar(ByVal strDbFile As String, ByVal strSql As String) As Object
        Dim objConnection As Object = CreateObject("ADODB.Connection")
        objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDbFile)
        Dim objRecords As Object = objConnection.Execute(strSql)
        Scalar = If(objRecords.EOF, Nothing, objRecords.Fields(0).Value)
        objConnection.Close()
    End Function

    ''' <summary>
    ''' After the wizard's Finish: Add Folder stopped at reading the share, the share is the
    ''' selection's and is saved for the report in its database.
    ''' </summary>
    Private Sub AssertShareChosen(ByVal objInfo As BuiltinReportSelectionInfo, ByVal strDbFile As String, ByVal strReportID As String)
        Assert.Equal(New String() {"Unable to access """ & LocalShare & """"}, mMessages.ToArray())
        Assert.False(objInfo.IsDialogCancelled)
        Assert.Equal(LocalShare, objInfo.SharedFolderList(0))
        Assert.Equal(LocalShare, Scalar(strDbFile, "Select [Folder Path] from [tblSharedFoldersList] where [ReportID] = '" & strReportID & "'"))
    End Sub

    ''' <summary>Folders made for the test, as UNC paths of this computer ("\\.\..."), which MONO_IOMAP maps to them.</summary>
    Private Function MakeFolders(ByVal ParamArray arrNames As String()) As String()
        Dim strRoot As String = Path.GetDirectoryName(mDataFolder)
        Return arrNames.Select(Function(strName)
                                   Directory.CreateDirectory(Path.Combine(strRoot, strName))
                                   Return "\\." & Path.Combine(strRoot, strName).Replace("/", "\")
                               End Function).ToArray()
    End Function

    Private Shared ReadOnly Property DataHandler As NTFSAuditorManager.DataHandler
        Get
            Return mShell.GetType("NtfsSecurityReports.StartupModule").GetField("GObj_DataHandler").GetValue(Nothing)
        End Get
    End Property

    <Fact>
    Public Sub BuiltinPermissionReport_SavesTheChosenShareAndShowsItsStoredRows()
        Dim objInfo As BuiltinReportSelectionInfo = Nothing
        DataHandler.CheckDb("Reports")
        ' Rows as the folder collector stores them for a share on this computer.
        RunnerTests.Execute(DataHandler.DbName("Reports"),
                "Insert into [tblFolders-UserGroups] ([Host Name], [Share Name], [Sub-Folders], [Folder Path], [Owner], [Full Path]) values ('LOCALHOST', 'data', 'hr', '\\localhost\data', 'admin', '\\localhost\data\hr')",
                "Insert into [tblFolders-UserGroups-FolderSecurity] ([Host Name], [SecShareName], [SecFolderName], [SecFolderPath], [User Name], [Security], [Access Type]) values ('LOCALHOST', 'data', 'hr', '\\localhost\data', 'Everyone', 'Read', 'Allow')")

        Dim frmMain As Form = RunReport211OnLocalShare(objInfo)

        AssertShareChosen(objInfo, DataHandler.DbName("Reports"), "Report211")
        ' The window fills its grid with the stored rows (FillDGrid, through OleDb).
        Dim grdReport As DataGridView = Field(frmMain.MdiChildren.Single(), "Grd1")
        Assert.Equal("\\localhost\data\hr", grdReport.Rows.Cast(Of DataGridViewRow).Single().Cells(0).Value)
    End Sub

    ''' <summary>
    ''' The grid menu's Filter on report 211's window ([User Name] = 'Everyone', OK) narrows the
    ''' window's rows to the folder that meets it.
    ''' </summary>
    <Fact>
    Public Sub BuiltinPermissionReport_GridMenuFilterNarrowsItsRows()
        DataHandler.CheckDb("Reports")
        DataHandler.CheckDb("Filter") ' as the program's start makes it
        RunnerTests.Execute(DataHandler.DbName("Reports"),
                "Insert into [tblFolders-UserGroups] ([Host Name], [Share Name], [Sub-Folders], [Folder Path], [Full Path]) values ('LOCALHOST', 'data', 'hr', '\\localhost\data', '\\localhost\data\hr')",
                "Insert into [tblFolders-UserGroups] ([Host Name], [Share Name], [Sub-Folders], [Folder Path], [Full Path]) values ('LOCALHOST', 'data', 'it', '\\localhost\data', '\\localhost\data\it')",
                "Insert into [tblFolders-UserGroups-FolderSecurity] ([Host Name], [SecShareName], [SecFolderName], [SecFolderPath], [User Name]) values ('LOCALHOST', 'data', 'hr', '\\localhost\data', 'Everyone')",
                "Insert into [tblFolders-UserGroups-FolderSecurity] ([Host Name], [SecShareName], [SecFolderName], [SecFolderPath], [User Name]) values ('LOCALHOST', 'data', 'it', '\\localhost\data', 'admin')")
        Dim frmMain As Form = RunReport211OnLocalShare(Nothing)
        Dim grdReport As DataGridView = Field(frmMain.MdiChildren.Single(), "Grd1")
        Assert.Equal(2, grdReport.RowCount)

        ' A right click on the grid, then the grid menu's Filter.
        Call_(grdReport, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 10, 10, 0))
        RunAndDrive(frmMain, Sub() grdReport.ContextMenuStrip.Items("MnuPopupFilter").PerformClick(),
                    Sub(frmFilter)
                        Call_(frmFilter, "OnActivated", EventArgs.Empty)
                        Field(frmFilter, "cbField").SelectedIndex = 3 ' [User Name]
                        Field(frmFilter, "cbValues").SelectedItem = "Everyone"
                        Field(frmFilter, "cbnAdd0").PerformClick()
                        Field(frmFilter, "OkButton").PerformClick()
                    End Sub)

        Assert.Equal({"\\localhost\data\hr"}, grdReport.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)).ToArray())
    End Sub

    ''' <summary>
    ''' Runs built-in report 211 (folder permissions) on this computer's share up to its window;
    ''' the wizard's selection is handed back in objInfo.
    ''' </summary>
    Private Function RunReport211OnLocalShare(ByRef objInfo As BuiltinReportSelectionInfo) As Form
        Dim objSelection As BuiltinReportSelectionInfo = Nothing
        RunReport211OnLocalShare = RunTask("BuitinPermissionsReport", Sub(frmWizard)
                                                                         Dim tvwReports As TreeView = Field(frmWizard, "tvwBuiltinReport")
                                                                         tvwReports.SelectedNode = tvwReports.Nodes(0).Nodes.Find("Report211", False)(0)
                                                                         objSelection = Field(frmWizard, "_reportSelection")
                                                                         Call_(frmWizard, "GoToNextStep", Nothing, EventArgs.Empty)
                                                                         ' The domain tree (Active Directory, absent) as it lists an unexpanded domain.
                                                                         CType(Field(frmWizard, "tvwSharedFolderListServers"), TreeView).Nodes.Add("WORKGROUP").Nodes.Add("", "", "torch")
                                                                         Call_(frmWizard, "GoToNextStep", Nothing, EventArgs.Empty)
                                                                         ' The share is looked up on the network: absent here.
                                                                         CType(Field(frmWizard, "txtFolderPath"), TextBox).Text = LocalShare
                                                                         Call_(frmWizard, "AddFolder", Nothing, EventArgs.Empty)
                                                                         ' The row Add Folder makes once the share answers.
                                                                         Call_(frmWizard, "AddShareRow", Field(frmWizard, "grdFolders"), LocalShare, Field(frmWizard, "_selectedShares"), "WORKGROUP")
                                                                         Call_(frmWizard, "GoToNextStep", Nothing, EventArgs.Empty)
                                                                     End Sub)
        objInfo = objSelection
    End Function

    ''' <summary>
    ''' A folder report (201-220) runs server, then folders: two folders of this computer typed on
    ''' the folder step reach the report, whose collector reads the ACL of each (refused here, logged).
    ''' </summary>
    <Fact>
    Public Sub BuiltinPermissionReport_TakesTwoFoldersOnItsFolderStepAndReadsTheirAcls()
        Dim arrFolders As String() = MakeFolders("hr", "sales")
        Dim blnFolderStepShown As Boolean
        Dim frmMain As Form = RunTask("BuitinPermissionsReport", Sub(frmWizard)
                                                                    Dim tvwReports As TreeView = Field(frmWizard, "tvwBuiltinReport")
                                                                    tvwReports.SelectedNode = tvwReports.Nodes(0).Nodes.Find("Report211", False)(0)
                                                                    Call_(frmWizard, "GoToNextStep", Nothing, EventArgs.Empty)
                                                                    CType(Field(frmWizard, "tvwSharedFolderListServers"), TreeView).Nodes.Add("WORKGROUP").Nodes.Add("", "", "torch")
                                                                    Call_(frmWizard, "GoToNextStep", Nothing, EventArgs.Empty)
                                                                    blnFolderStepShown = CType(Field(frmWizard, "frFolders"), Control).Visible AndAlso CStr(Field(frmWizard, "lblInfo").Text) = "Step 3 of 3"
                                                                    For Each strFolder As String In arrFolders
                                                                        CType(Field(frmWizard, "txtFolderPath"), TextBox).Text = strFolder
                                                                        Call_(frmWizard, "AddFolder", Nothing, EventArgs.Empty)
                                                                    Next
                                                                    Call_(frmWizard, "GoToNextStep", Nothing, EventArgs.Empty)
                                                                End Sub)

        Assert.True(blnFolderStepShown)
        Assert.Empty(mMessages)
        Dim objInfo As BuiltinReportSelectionInfo = CObj(frmMain.MdiChildren.Single()).BRSelectionInfoObject
        Assert.Equal(arrFolders, CType(objInfo.SharedFolderList, Object()).Take(objInfo.SharedFolderCounter).Cast(Of String)().ToArray())
        Dim strLog As String = File.ReadAllText(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"))
        Assert.True(strLog.Split(New String() {"GetFolderObjectPermissions"}, StringSplitOptions.None).Length - 1 >= 2)
    End Sub

    ''' <summary>
    ''' A server checked on the server step is handed to the share enumerator (its enumeration is
    ''' absent here: the server's shares are put in the share cache as it writes them); Next shows
    ''' the folder step with the shares, whose select-all box checks and clears the rows.
    ''' </summary>
    <Fact>
    Public Sub BuiltinPermissionReport_CheckedServerReachesTheFolderStepWithItsShares()
        Dim arrFolders As String() = MakeFolders("hr", "sales")
        DataHandler.CheckDb("Enumerator")
        RunnerTests.Execute(DataHandler.DbName("Enumerator"), arrFolders.Select(Function(strFolder) "Insert into [tblShares] ([DomainName], [ServerName], [Share Path]) values ('WORKGROUP', '\\.', '" & strFolder & "')").ToArray())
        Dim arrRows As String() = {}, arrSelected As New List(Of Integer)
        RunTask("BuitinPermissionsReport", Sub(frmWizard)
                                               Dim tvwReports As TreeView = Field(frmWizard, "tvwBuiltinReport")
                                               tvwReports.SelectedNode = tvwReports.Nodes(0).Nodes.Find("Report211", False)(0)
                                               Call_(frmWizard, "GoToNextStep", Nothing, EventArgs.Empty)
                                               ' The domain's server as the cached server list shows it, then a click on it.
                                               Dim tvwServers As TreeView = Field(frmWizard, "tvwSharedFolderListServers")
                                               Dim nodServer As TreeNode = tvwServers.Nodes.Add("WORKGROUP", "WORKGROUP").Nodes.Add("DWORKGROUP\.", ".", "unchecked", "unchecked")
                                               Call_(frmWizard, "ToggleSharedFolderNode", tvwServers, New TreeNodeMouseClickEventArgs(nodServer, MouseButtons.Left, 1, 0, 0))
                                               Call_(frmWizard, "GoToNextStep", Nothing, EventArgs.Empty)
                                               Dim grdFolders As DataGridView = Field(frmWizard, "grdFolders")
                                               If CType(Field(frmWizard, "frFolders"), Control).Visible Then arrRows = grdFolders.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)).ToArray()
                                               Dim chkAll As CheckBox = Field(frmWizard, "chkSelectAllFolders")
                                               Call_(chkAll, "OnClick", EventArgs.Empty) ' a click (Mono raises no CheckStateChanged for a set Checked)
                                               arrSelected.Add(grdFolders.Rows.Cast(Of DataGridViewRow).Count(Function(r) r.Selected))
                                               Call_(chkAll, "OnClick", EventArgs.Empty)
                                               arrSelected.Add(grdFolders.Rows.Cast(Of DataGridViewRow).Count(Function(r) r.Selected))
                                           End Sub)

        Assert.Equal(arrFolders, arrRows.Skip(1)) ' below the grid's "Click here to add ..." row
        Assert.Equal({2, 0}, arrSelected.ToArray()) ' the grid itself unselects its "Click here" row
        Assert.DoesNotContain("Specified cast", File.ReadAllText(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")))
    End Sub

    <Fact>
    Public Sub SecurityVulnerabilities_SavesTheChosenShareAndCollectsIt()
        Dim objInfo As BuiltinReportSelectionInfo = Nothing
        Dim frmMain As Form = RunTask("SecurityVulnerabilities", Sub(frmWizard)
                                                                    Dim tvwReports As TreeView = Field(frmWizard, "tvwSecurityReport")
                                                                    tvwReports.SelectedNode = tvwReports.Nodes.Find("Report232", True)(0)
                                                                    objInfo = Field(frmWizard, "_selectedReport")
                                                                    Call_(frmWizard, "GoToNextStep", Nothing, EventArgs.Empty)
                                                                    CType(Field(frmWizard, "txtFolderPath"), TextBox).Text = LocalShare
                                                                    Call_(frmWizard, "AddFolder", Nothing, EventArgs.Empty)
                                                                    Call_(frmWizard, "AddSharedFolderToListview", Field(frmWizard, "FolderGridView"), LocalShare, Field(frmWizard, "SharedFolders"), "WORKGROUP")
                                                                    Call_(frmWizard, "GoToNextStep", Nothing, EventArgs.Empty)
                                                                End Sub)

        AssertShareChosen(objInfo, DataHandler.DbName("Vulnerabilities"), "Report232")
        ' The collector reads the share (absent here), so the window reports no rows.
        Dim frmReport As Object = frmMain.MdiChildren.Single()
        Assert.Equal("Status: Failed", frmReport.lblStatus.Text)
    End Sub

    ''' <summary>
    ''' The vulnerability wizard's share dialog opens on "Select shares from server", whose OK asks
    ''' for a server name; "Manually enter" shows the typed-path panel, whose share reaches the
    ''' wizard's folder list.
    ''' </summary>
    <Fact>
    Public Sub SecurityVulnerabilities_ShareDialogSwitchesPanelsAndAddsATypedShare()
        Dim strFolder As String = MakeFolders("hr")(0)
        Dim blnPanelsSwitched As Boolean
        Dim lstFolderRows As New List(Of String)
        Dim tmrDialog As New Timer With {.Interval = 50}
        AddHandler tmrDialog.Tick, Sub()
                                       Dim frmDialog As Form = Application.OpenForms.OfType(Of frmShareSelection)().FirstOrDefault(Function(f) f.Visible)
                                       If frmDialog Is Nothing Then Exit Sub
                                       tmrDialog.Stop()
                                       Call_(frmDialog, "HandleOkClick", Nothing, EventArgs.Empty)
                                       Call_(Field(frmDialog, "NextButton"), "OnClick", EventArgs.Empty)
                                       blnPanelsSwitched = CType(Field(frmDialog, "ButtonPanel"), Control).Visible AndAlso Not CType(Field(frmDialog, "ShareListPanel"), Control).Visible
                                       CType(Field(frmDialog, "SearchTextBox"), TextBox).Text = strFolder
                                       Call_(frmDialog, "HandleAddFolderClick", Nothing, EventArgs.Empty)
                                       ' The row Add makes once the share's domain answers (NetAPI, absent here).
                                       Call_(frmDialog, "AddShareRow", Field(frmDialog, "ShareGrid"), strFolder, "WORKGROUP")
                                       Call_(frmDialog, "HandleOkClick", Nothing, EventArgs.Empty)
                                   End Sub
        RunTask("SecurityVulnerabilities", Sub(frmWizard)
                                               Dim tvwReports As TreeView = Field(frmWizard, "tvwSecurityReport")
                                               tvwReports.SelectedNode = tvwReports.Nodes.Find("Report232", True)(0)
                                               Call_(frmWizard, "GoToNextStep", Nothing, EventArgs.Empty)
                                               tmrDialog.Start()
                                               Call_(frmWizard, "SharedFoldersGridCellClick", Nothing, New DataGridViewCellEventArgs(0, 0))
                                               lstFolderRows.AddRange(CType(Field(frmWizard, "FolderGridView"), DataGridView).Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)))
                                           End Sub, Function(f) TypeOf f Is frmShareSelection)

        ' The server option's OK with no server; then Add of the typed path stops at its domain (NetAPI).
        Assert.Equal("Enter a valid server name.", mMessages(0))
        Assert.StartsWith("Unable to determine domain name", mMessages(1))
        Assert.True(blnPanelsSwitched)
        Assert.Contains(strFolder, lstFolderRows)
        Assert.DoesNotContain("Enter the name of a server (All Shares)", lstFolderRows)
    End Sub

    ''' <summary>
    ''' A folder row's Edit... opens the level dialog: a level picked and then cancelled leaves the
    ''' row as it was, and the same level confirmed with OK is shown in the row.
    ''' </summary>
    <Fact>
    Public Sub SecurityVulnerabilities_TheFolderLevelDialogChangesTheRowOnlyOnOK()
        Dim strButton As String = ""
        Dim lstLevels As New List(Of String)
        Dim tmrDialog As New Timer With {.Interval = 50}
        AddHandler tmrDialog.Tick, Sub()
                                       Dim frmDialog As Form = Application.OpenForms.OfType(Of frmSVFolderOptions)().FirstOrDefault(Function(f) f.Visible)
                                       If frmDialog Is Nothing Then Exit Sub
                                       tmrDialog.Stop()
                                       CType(Field(frmDialog, "IncludeOnlyRadio"), RadioButton).Checked = True
                                       CType(Field(frmDialog, "UDOnlyOn"), NumericUpDown).Value = 3
                                       CType(Field(frmDialog, strButton), Button).PerformClick()
                                   End Sub
        RunTask("SecurityVulnerabilities", Sub(frmWizard)
                                               Dim tvwReports As TreeView = Field(frmWizard, "tvwSecurityReport")
                                               tvwReports.SelectedNode = tvwReports.Nodes.Find("Report232", True)(0)
                                               Call_(frmWizard, "GoToNextStep", Nothing, EventArgs.Empty)
                                               Dim grdFolders As DataGridView = Field(frmWizard, "FolderGridView")
                                               Call_(frmWizard, "AddSharedFolderToListview", grdFolders, LocalShare, Field(frmWizard, "SharedFolders"), "WORKGROUP")
                                               For Each strButton In {"cmdCancel", "cmdOK"}
                                                   grdFolders.Rows(1).Selected = True
                                                   tmrDialog.Start()
                                                   Call_(frmWizard, "SharedFoldersGridCellClick", Nothing, New DataGridViewCellEventArgs(3, 1))
                                                   lstLevels.Add(CStr(grdFolders.Rows(1).Cells(2).Value))
                                               Next
                                           End Sub, Function(f) TypeOf f Is frmSVFolderOptions)

        Assert.Equal({"All", "Only 3rd level"}, lstLevels)
    End Sub

    ''' <summary>
    ''' The power search job as a user runs it on a share of this computer, saving it under a name;
    ''' onFolderStep acts on the folder step once the share is listed.
    ''' </summary>
    Private Function RunPowerSearch(ByVal strShare As String, ByVal strName As String, Optional ByVal strTask As String = "PermissionPowerSearch", Optional ByVal onFolderStep As Action(Of Form) = Nothing) As Form
        Return RunTask(strTask, Sub(frmWizard)
                                    CType(Field(frmWizard, "txtFolderPath"), TextBox).Text = strShare
                                    Call_(frmWizard, "AddFolderButton_Click", Nothing, EventArgs.Empty)
                                    ' The row Add Folder makes once the share answers (absent here).
                                    Call_(frmWizard, "AddShareRow", Field(frmWizard, "GridFolderList"), strShare, Field(frmWizard, "_selectedShares"), "WORKGROUP")
                                    If onFolderStep IsNot Nothing Then onFolderStep(frmWizard)
                                    For intStep As Integer = 1 To 4
                                        Call_(frmWizard, "NextButton_Click", Nothing, EventArgs.Empty)
                                    Next
                                    CType(Field(frmWizard, "ExcludeTextBox"), TextBox).Text = strName
                                    Call_(frmWizard, "NextButton_Click", Nothing, EventArgs.Empty)
                                End Sub, Function(f) TypeOf f Is frmFolderSearchPattern)
    End Function

    <Fact>
    Public Sub PermissionPowerSearch_SavesTheSearchAndOpensItsReport()
        Dim frmMain As Form = RunPowerSearch(LocalShare, "Shares of localhost")

        Assert.Equal(New String() {"Unable to access """ & LocalShare & """"}, mMessages.ToArray())
        ' The report window opens on the search and collects its share (absent here).
        Dim objInfo As BuiltinReportSelectionInfo = CType(frmMain.MdiChildren.Single(), frmPowerSearchReports).BRSelectionInfoObject
        Assert.False(objInfo.IsDialogCancelled)
        Assert.Equal("Shares of localhost", objInfo.SearchReportName)
    End Sub

    <Fact>
    Public Sub SavedPowerSearch_ListsTheSavedSearchAndRunsItsShares()
        RunPowerSearch(LocalShare, "Shares of localhost").MdiChildren.Single().Dispose()
        mMessages.Clear()
        Dim lstSaved As New List(Of String)
        Dim frmMain As Form = RunTask("SavedPowerSearch", Sub(frmSaved)
                                                             Dim lvwSaved As ListView = Field(frmSaved, "lstSavedReports")
                                                             lstSaved.AddRange(lvwSaved.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
                                                             lvwSaved.Items(0).Selected = True
                                                             Call_(frmSaved, "cmdGenerate_Click", Nothing, EventArgs.Empty)
                                                         End Sub)

        Assert.Equal(New String() {"Shares of localhost"}, lstSaved.ToArray())
        Dim objInfo As BuiltinReportSelectionInfo = CType(frmMain.MdiChildren.Single(), frmPowerSearchReports).BRSelectionInfoObject
        Assert.Equal("Shares of localhost", objInfo.SearchReportName)
        Assert.Equal(LocalShare, objInfo.SharedFolderList(0))
    End Sub

    <Fact>
    Public Sub DacReports_StopAtTheWindowsVersionGate()
        Dim frmMain As Form = RunTask("DACReports", Sub(frmWizard)
                                                    End Sub)
        Assert.Equal(New String() {"The DAC Reports can run on Windows 8, Windows Server 2012 and later version computers only."}, mMessages.ToArray())
        Assert.Empty(frmMain.MdiChildren)
    End Sub

    ''' <summary>
    ''' A DAC folder report past the Windows-version gate (ShowDacReports lets only Windows 8 and
    ''' Server 2012 through, so its steps past the gate are run here as it runs them): Finish with no
    ''' folder asks for one; two folders added through Add on the folder step reach the report
    ''' window, which collects them to the end (its collector hands them to 004's DAC folder walk).
    ''' </summary>
    <Fact>
    Public Sub DacReports_TakeFoldersThroughAddFolderAndCollectThem()
        Dim arrFolders As String() = MakeFolders("hr", "sales")
        Dim frmMain As Form = MainWindow()
        Dim objInfo As New BuiltinReportSelectionInfo With {.ReportCategory = "DAC Reports", .IspermissionReport = True, .IsSearchReport = True, .IsDialogCancelled = True}
        Dim frmWizard As New frmDACWizardForPermission With {.BRSelectionInfoObject = objInfo}
        Dim blnFolderStepShown As Boolean
        Dim frmReport As frmManagerReport = Nothing
        RunAndDrive(frmMain, Sub()
                           frmWizard.ShowDialog()
                           If Not objInfo.IsDialogCancelled Then
                               frmReport = New frmManagerReport With {.BRSelectionInfoObject = objInfo, .MdiParent = frmMain}
                               frmReport.Show()
                               frmReport.Collect(False)
                           End If
                       End Sub,
              Sub(frmDriven)
                  Dim tvwReports As TreeView = Field(frmDriven, "tvwBuiltinReport")
                  tvwReports.SelectedNode = tvwReports.Nodes(0).Nodes.Find("Report216", False)(0)
                  Call_(frmDriven, "GoToNextStep", Nothing, EventArgs.Empty)
                  blnFolderStepShown = CType(Field(frmDriven, "frFolders"), Control).Visible
                  Call_(frmDriven, "GoToNextStep", Nothing, EventArgs.Empty)
                  For Each strFolder As String In arrFolders
                      CType(Field(frmDriven, "txtFolderPath"), TextBox).Text = strFolder
                      Call_(frmDriven, "AddFolder", Nothing, EventArgs.Empty)
                  Next
                  Call_(frmDriven, "GoToNextStep", Nothing, EventArgs.Empty)
              End Sub)

        Assert.True(blnFolderStepShown)
        ' With no domain rights here, a run may ask for an account to connect as (frmConnectAs, canceled).
        Assert.Equal(New String() {"Select atleast one shared Folder"}, mMessages.Where(Function(strMessage) strMessage <> "frmConnectAs").ToArray())
        Assert.Equal(arrFolders, CType(frmReport.BRSelectionInfoObject.SharedFolderList, Object()).Cast(Of String)().ToArray())
        Assert.Equal("Status: Success", CStr(Field(frmReport, "StatusLabel").Text))
        Dim strLog As String = File.ReadAllText(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log"))
        Assert.DoesNotContain("CollectAsync", strLog)
        Assert.DoesNotContain("Object reference not set", strLog)
        ' The grid reads the database the collector stored in (no "no such table"); its query joins
        ' each folder's row to its ACL rows, which the refused read leaves none of.
        Assert.DoesNotContain("FillDGrid", strLog)
        ' Both folders reach their ACL read (absent here), each stored with the refusal.
        Assert.Equal(2, System.Text.RegularExpressions.Regex.Matches(strLog, "GetACLofDACFolder\s+\S+\s+Operation is not supported on this platform").Count)
        For Each strFolder As String In arrFolders
            Assert.Equal(1, CInt(Scalar(mGlob.CurrentPath("NTFSSABR.ark"), "Select Count(*) from [tblFolders-Users-DACFolderPermissions] where [Folder Path] like '" & strFolder & " <%'")))
        Next
    End Sub

    <Fact>
    Public Sub Compare_AsksForAnOptionAndTwoSharesAndStopsAtReadingThem()
        RunTask("Compare", Sub(frmWizard)
                               Call_(frmWizard, "cmdCancel_Click", Nothing, EventArgs.Empty)
                               CType(Field(frmWizard, "CompareSharesRadio"), RadioButton).Checked = True
                               Call_(frmWizard, "cmdCancel_Click", Nothing, EventArgs.Empty)
                               CType(Field(frmWizard, "txtBase"), TextBox).Text = "\\localhost\data"
                               CType(Field(frmWizard, "CompareTextBox"), TextBox).Text = "\\localhost\data"
                               Call_(frmWizard, "cmdCancel_Click", Nothing, EventArgs.Empty)
                               ' Two shares of this computer: the first is read (absent here).
                               CType(Field(frmWizard, "CompareTextBox"), TextBox).Text = "\\localhost\other"
                               Call_(frmWizard, "cmdCancel_Click", Nothing, EventArgs.Empty)
                               Call_(frmWizard, "OnCloseClick", Nothing, EventArgs.Empty)
                           End Sub)
        Assert.Equal(New String() {"Select at least one compare ACLs option", "Specify two different shared folders", "Unable to access """ & LocalShare & """"}, mMessages.ToArray())
    End Sub

    ''' <summary>
    ''' The export comparison's baseline folder, typed with a trailing backslash, is checked and
    ''' handed to the report without it.
    ''' </summary>
    <Fact>
    Public Sub CompareExport_HandsOnTheBaselineFolderWithoutItsTrailingBackslash()
        Dim strFolder As String = MakeFolders("hr")(0)
        Dim strExport As String = Path.Combine(Path.GetDirectoryName(mDataFolder), "exported.csv")
        File.WriteAllLines(strExport, {"NTFS Security Auditor", "", "Report,List of permissions for folders"})
        ' The wizard as the Compare task shows it; its report is left out.
        Dim objInfo As New CompareReportInputs
        Dim frmWizard As New frmCompareWizard With {.CRSelectionInfo = objInfo}
        RunAndDrive(MainWindow(), Sub() frmWizard.ShowDialog(),
                    Sub(frmDriven)
                        CType(Field(frmDriven, "CompareExportRadio"), RadioButton).Checked = True
                        Call_(frmDriven, "cmdCancel_Click", Nothing, EventArgs.Empty)
                        CType(Field(frmDriven, "txtFolderPath"), TextBox).Text = strFolder & "\"
                        CType(Field(frmDriven, "ExportFileTextBox"), TextBox).Text = strExport
                        Call_(frmDriven, "cmdCancel_Click", Nothing, EventArgs.Empty)
                    End Sub)
        Assert.False(objInfo.IsDialogCancelled)
        Assert.Equal(strFolder, objInfo.BaseShareName)
        Assert.Equal(strFolder, CStr(objInfo.SharedFolderList(0)))
    End Sub

    ''' <summary>The compare wizard's level options change on OK only, not on Cancel.</summary>
    <Fact>
    Public Sub Compare_TheFolderLevelDialogChangesTheLevelOnlyOnOK()
        Dim strButton As String = ""
        Dim lstLevels As New List(Of String)
        Dim tmrDialog As New Timer With {.Interval = 50}
        AddHandler tmrDialog.Tick, Sub()
                                       Dim frmDialog As Form = Application.OpenForms.OfType(Of frmCompareFolderOptions)().FirstOrDefault(Function(f) f.Visible)
                                       If frmDialog Is Nothing Then Exit Sub
                                       tmrDialog.Stop()
                                       CType(Field(frmDialog, "rdoCompareUpto"), RadioButton).Checked = True
                                       CType(Field(frmDialog, "UDApplyUpto"), NumericUpDown).Value = 3
                                       CType(Field(frmDialog, strButton), Button).PerformClick()
                                   End Sub
        Dim frmWizard As New frmCompareWizard With {.CRSelectionInfo = New CompareReportInputs}
        RunAndDrive(MainWindow(), Sub() frmWizard.ShowDialog(),
                    Sub(frmDriven)
                        For Each strButton In {"cmdCancel", "cmdOK"}
                            tmrDialog.Start()
                            Call_(frmDriven, "EditLevelsButton_Click", Nothing, EventArgs.Empty)
                            lstLevels.Add(frmWizard.Subfolderlevel & "|" & frmWizard.CompareSuffix)
                        Next
                    End Sub, Function(f) TypeOf f Is frmCompareFolderOptions)
        Assert.Equal({"0|", "3|rd"}, lstLevels.ToArray())
    End Sub

    <Fact>
    Public Sub SecurityViewer_AsksForAServerAndStopsAtBindingToIt()
        Dim frmMain As Form = RunTask("SecurityViewer", Sub(frmAny)
                                                        End Sub)
        Dim frmViewer As Form = frmMain.MdiChildren.Single()
        Assert.Equal("Security Viewer", frmViewer.Text)
        CloseDialogsWhile(Function(f) f Is frmMain,
                          Sub()
                              Call_(frmViewer, "OnConnectClick", Nothing, EventArgs.Empty)
                              CType(Field(frmViewer, "SearchTextBox"), TextBox).Text = "localhost"
                              CType(Field(frmViewer, "EnableCheckBox"), CheckBox).Checked = True
                              Call_(frmViewer, "OnConnectClick", Nothing, EventArgs.Empty)
                          End Sub)
        ' The second try shows the status updater's window and stops at binding to the server
        ' (NetAPI, absent here).
        Assert.Equal(New String() {"Enter a server name.", "Form"}, mMessages.Take(2).ToArray())
        Assert.StartsWith("Unable to determine domain name to which the computer belongs.", mMessages.Last())
        ' No server was connected, so none is listed under the configured servers.
        Assert.Equal("Click here to add servers", CType(Field(frmViewer, "FolderTree"), TreeView).Nodes(0).Nodes.Cast(Of TreeNode).Single().Text)
    End Sub

    <Fact>
    Public Sub BuiltinPermissionReport_AccountReportWithNoAccountAsksForOne()
        RunTask("BuitinPermissionsReport", Sub(frmWizard)
                                              Dim tvwReports As TreeView = Field(frmWizard, "tvwBuiltinReport")
                                              tvwReports.SelectedNode = tvwReports.Nodes(0).Nodes.Cast(Of TreeNode).First(Function(n) CInt(n.Name.Replace("Report", "")) > 220)
                                              Call_(frmWizard, "GoToNextStep", Nothing, EventArgs.Empty)
                                              CType(Field(frmWizard, "grdSelectedAccounts"), DataGridView).Rows.Add("Click here to add user or group accounts")
                                              Call_(frmWizard, "GoToNextStep", Nothing, EventArgs.Empty)
                                          End Sub)
        Assert.Equal(New String() {"Select at least one user/group account."}, mMessages.ToArray())
    End Sub

    ''' <summary>
    ''' An account report (221 and up) stores the accounts of the wizard's account grid by name
    ''' (SaveAccountsListBR, as its Finish calls it for the chosen domain controller).
    ''' </summary>
    <Fact>
    Public Sub BuiltinPermissionReport_AccountReportStoresTheChosenAccountNames()
        DataHandler.CheckDb("Reports")
        Dim grdAccounts As New DataGridView With {.AllowUserToAddRows = False}
        grdAccounts.Columns.Add("Account Name", "Account Name")
        grdAccounts.Rows.Add("corp\alice")
        mShell.GetType("NtfsSecurityReports.ReportHelpers").GetMethod("SaveAccountsListBR").Invoke(Nothing, New Object() {grdAccounts, String.Empty, "Report224", "DC01", DataHandler.DbName("Reports"), ""})
        Assert.Equal("corp\alice", Scalar(DataHandler.DbName("Reports"), "Select [Account Name] from [tblAccountsList] where [ReportID] = 'Report224'"))
    End Sub

    <Fact>
    Public Sub BuiltinResourcesReport_WithNoServerAsksForOne()
        Dim objInfo As BuiltinReportSelectionInfo = Nothing
        RunTask("BuiltinResourcesReport", Sub(frmWizard)
                                             Dim tvwReports As TreeView = Field(frmWizard, "tvwBuiltinReports")
                                             tvwReports.SelectedNode = tvwReports.Nodes(0).Nodes(0)
                                             objInfo = Field(frmWizard, "_reportSelection")
                                             Call_(frmWizard, "GoToNextStep", Nothing, EventArgs.Empty)
                                             Call_(frmWizard, "GoToNextStep", Nothing, EventArgs.Empty)
                                         End Sub)
        Assert.Equal("Shares and Resources", objInfo.ReportCategory)
        Assert.Equal(New String() {"Please configure atleast one server"}, mMessages.ToArray())
        Assert.True(objInfo.IsDialogCancelled)
    End Sub

    ''' <summary>The scan-profile option with its profile list unselected leaves Next off.</summary>
    <Fact>
    Public Sub BuiltinResourcesReport_ProfileOptionWithNoProfileSelectedLeavesNextOff()
        Dim exError As Exception = Nothing
        Dim blnNext As Boolean = True
        RunTask("BuiltinResourcesReport", Sub(frmWizard)
                                             Dim tvwReports As TreeView = Field(frmWizard, "tvwBuiltinReports")
                                             tvwReports.SelectedNode = tvwReports.Nodes(0).Nodes(0)
                                             Call_(frmWizard, "GoToNextStep", Nothing, EventArgs.Empty)
                                             CType(Field(frmWizard, "optDomServers2"), RadioButton).Checked = True
                                             CType(Field(frmWizard, "ProfileComboBox"), ComboBox).SelectedIndex = -1
                                             ' The profile list's handler (by its signature: a step method shares its name).
                                             Dim objHandler As MethodInfo = frmWizard.GetType().GetMethod("UpdateCancelButtonState", BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {GetType(Object), GetType(EventArgs)}, Nothing)
                                             exError = Record.Exception(Sub() objHandler.Invoke(frmWizard, {Nothing, EventArgs.Empty}))
                                             blnNext = CType(Field(frmWizard, "cmdCancel"), Button).Enabled
                                         End Sub)
        Assert.Null(exError)
        Assert.False(blnNext)
    End Sub

    ''' <summary>
    ''' The vulnerability window (232) on two of this computer's shares shows the rows its table
    ''' holds for the collected shares (stored as the collector writes them, the ACL read being
    ''' refused here), each once, and its Export writes them.
    ''' </summary>
    <Fact>
    Public Sub SecurityVulnerabilities_ShowsTheCollectedShareRowsAndExportsThem()
        DataHandler.CheckDb("Vulnerabilities")
        For Each strShare As String In {LocalShare, "\\localhost\hr"}
            Dim strName As String = strShare.Substring(12)
            RunnerTests.Execute(DataHandler.DbName("Vulnerabilities"),
                "Insert into [tblBrokenInheritance-Folder] ([Host Name], [Share Name], [Sub-Folders], [Folder Path], [Owner], [Share Path], [Full Path]) values ('localhost', '" & strName & "', '" & strName & "', '" & strShare & "', 'admin', '" & strShare & "', '" & strShare & "')",
                "Insert into [tblBrokenInheritance-FolderSecurity] ([Host Name], [SecShareName], [SecFolderName], [SecFolderPath], [User Name], [Security], [Access Type], [Object Type]) values ('localhost', '" & strName & "', '" & strName & "', '" & strShare & "', 'Everyone', 'Full Control', 'Allow', 'Folder')")
        Next
        Dim frmMain As Form = RunTask("SecurityVulnerabilities", Sub(frmWizard)
                                                                    Dim tvwReports As TreeView = Field(frmWizard, "tvwSecurityReport")
                                                                    tvwReports.SelectedNode = tvwReports.Nodes.Find("Report232", True)(0)
                                                                    Call_(frmWizard, "GoToNextStep", Nothing, EventArgs.Empty)
                                                                    Call_(frmWizard, "AddSharedFolderToListview", Field(frmWizard, "FolderGridView"), LocalShare, Field(frmWizard, "SharedFolders"), "WORKGROUP")
                                                                    Call_(frmWizard, "AddSharedFolderToListview", Field(frmWizard, "FolderGridView"), "\\localhost\hr", Field(frmWizard, "SharedFolders"), "WORKGROUP")
                                                                    Call_(frmWizard, "GoToNextStep", Nothing, EventArgs.Empty)
                                                                End Sub)
        Dim frmReport As Object = frmMain.MdiChildren.Single()
        Assert.Equal("Status: Success", frmReport.lblStatus.Text)
        Dim grdReport As DataGridView = frmReport.Grd1
        Assert.Contains("Everyone", grdReport.Rows.Cast(Of DataGridViewRow).SelectMany(Function(r) r.Cells.Cast(Of DataGridViewCell)).Select(Function(c) CStr(c.Value)))
        ' Each share's stored row once (its full path first): the window reads each share's rows on its own pass.
        Assert.Equal({LocalShare, "\\localhost\hr"}, grdReport.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)).OrderBy(Function(v) v).ToArray())

        CType(Field(frmReport, "ExportButton"), ToolStripItem).PerformClick()
        Dim strExport As String = Path.Combine(mGlob.CurrentPath("", True), frmReport.ReportHeaderName & ".html")
        Assert.Contains("Everyone", File.ReadAllText(strExport))
        ' The folder step names the share root it scans (strShareUNCPath) before the ACL read.
        Assert.DoesNotContain("GetShareFolderNameFromUNCPath", File.ReadAllText(mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")))
    End Sub

    ''' <summary>
    ''' The grid menu's Filter with two more conditions, [User Name] = 'Everyone' AND [Sub-Folders] =
    ''' 'hr' OR [User Name] = 'admin', narrows report 211's window to the rows that meet them as
    ''' written; Clear Filter shows all the rows again.
    ''' </summary>
    <Fact>
    Public Sub BuiltinPermissionReport_GridMenuFilterJoinsItsConditionsWithAndOr()
        DataHandler.CheckDb("Reports")
        DataHandler.CheckDb("Filter")
        For Each strRow As String In {"hr|Everyone", "it|admin", "sales|Everyone"}
            Dim arrRow As String() = strRow.Split("|"c)
            RunnerTests.Execute(DataHandler.DbName("Reports"),
                "Insert into [tblFolders-UserGroups] ([Host Name], [Share Name], [Sub-Folders], [Folder Path], [Full Path]) values ('LOCALHOST', 'data', '" & arrRow(0) & "', '\\localhost\data', '\\localhost\data\" & arrRow(0) & "')",
                "Insert into [tblFolders-UserGroups-FolderSecurity] ([Host Name], [SecShareName], [SecFolderName], [SecFolderPath], [User Name]) values ('LOCALHOST', 'data', '" & arrRow(0) & "', '\\localhost\data', '" & arrRow(1) & "')")
        Next
        Dim frmMain As Form = RunReport211OnLocalShare(Nothing)
        Dim grdReport As DataGridView = Field(frmMain.MdiChildren.Single(), "Grd1")
        Dim runFilter = Sub(fill As Action(Of Form))
                            Call_(grdReport, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 10, 10, 0))
                            RunAndDrive(frmMain, Sub() grdReport.ContextMenuStrip.Items("MnuPopupFilter").PerformClick(),
                                        Sub(frmFilter)
                                            Call_(frmFilter, "OnActivated", EventArgs.Empty)
                                            fill(frmFilter)
                                        End Sub)
                        End Sub
        Dim lstRows = Function() grdReport.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)).ToArray()

        runFilter(Sub(frmFilter)
                      For Each strCondition As String In {"cbnAdd0|3|Everyone", "cbnAdd0|1|hr", "cbnAdd1|3|admin"}
                          Dim arrCondition As String() = strCondition.Split("|"c)
                          Field(frmFilter, "cbField").SelectedIndex = CInt(arrCondition(1)) ' [Sub-Folders] 1, [User Name] 3
                          Field(frmFilter, "cbValues").SelectedItem = arrCondition(2)
                          Field(frmFilter, arrCondition(0)).PerformClick() ' AND, then OR
                      Next
                      Field(frmFilter, "OkButton").PerformClick()
                  End Sub)
        Assert.Equal({"\\localhost\data\hr", "\\localhost\data\it"}, lstRows())

        runFilter(Sub(frmFilter) Field(frmFilter, "ClearFilterButton").PerformClick())
        Assert.Equal(3, lstRows().Length)
    End Sub

    ''' <summary>Step 2 of an account report (index above 220) shows the frame for choosing its controllers.</summary>
    <Fact>
    Public Sub BuiltinPermissionReport_AccountReportShowsTheServerStep()
        Dim blnServerStepShown As Boolean
        RunTask("BuitinPermissionsReport", Sub(frmWizard)
                                              Dim tvwReports As TreeView = Field(frmWizard, "tvwBuiltinReport")
                                              tvwReports.SelectedNode = tvwReports.Nodes(0).Nodes.Cast(Of TreeNode).First(Function(n) CInt(n.Name.Replace("Report", "")) > 220)
                                              Call_(frmWizard, "GoToNextStep", Nothing, EventArgs.Empty)
                                              blnServerStepShown = CType(Field(frmWizard, "frUserListServerSelection"), Control).Visible
                                          End Sub)
        Assert.True(blnServerStepShown)
    End Sub

    ''' <summary>
    ''' On the server step, the computer-profile option with its list unselected turns Next off
    ''' and lists accounts of no profile; then the account-profile option with a profile chosen
    ''' turns Next on: each reads its own list.
    ''' </summary>
    <Fact>
    Public Sub BuiltinPermissionReport_ProfileOptionsSetNextFromTheirOwnList()
        Dim exError As Exception = Nothing
        Dim lstNext As New List(Of Boolean)
        RunTask("BuitinPermissionsReport", Sub(frmWizard)
                                              Dim tvwReports As TreeView = Field(frmWizard, "tvwBuiltinReport")
                                              tvwReports.SelectedNode = tvwReports.Nodes(0).Nodes.Cast(Of TreeNode).First(Function(n) CInt(n.Name.Replace("Report", "")) > 220)
                                              Call_(frmWizard, "GoToNextStep", Nothing, EventArgs.Empty)
                                              CType(Field(frmWizard, "SettingsComboBox"), ComboBox).Items.Add("--Select a Profile--")
                                              Dim cboAccounts As ComboBox = Field(frmWizard, "PermissionComboBox")
                                              cboAccounts.Items.AddRange({"--Select a Profile--", "Finance"})
                                              cboAccounts.SelectedIndex = 1
                                              exError = Record.Exception(Sub()
                                                                             CType(Field(frmWizard, "AllAccountsRadio"), RadioButton).Checked = True
                                                                             lstNext.Add(CType(Field(frmWizard, "cmdCancel"), Button).Enabled)
                                                                             CType(Field(frmWizard, "chkUser"), CheckBox).Checked = True
                                                                             Call_(frmWizard, "EnumerateAccounts", Nothing, EventArgs.Empty)
                                                                             CType(Field(frmWizard, "InheritRadio"), RadioButton).Checked = True
                                                                             lstNext.Add(CType(Field(frmWizard, "cmdCancel"), Button).Enabled)
                                                                         End Sub)
                                          End Sub)
        Assert.Null(exError)
        Assert.Equal({False, True}, lstNext.ToArray())
    End Sub

    ''' <summary>Customize on a report being edited opens on the report's own columns, all checked.</summary>
    <Fact>
    Public Sub BuiltinPermissionReport_CustomizeOnAnEditedReportListsItsColumnsChecked()
        Dim arrChecked As Boolean() = {}
        Dim tmrDialog As New Timer With {.Interval = 50}
        AddHandler tmrDialog.Tick, Sub()
                                       Dim frmDialog As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso f.GetType().Name = "FieldSelectionForm")
                                       If frmDialog Is Nothing Then Exit Sub
                                       tmrDialog.Stop()
                                       arrChecked = CType(Field(frmDialog, "FieldList"), ListView).Items.Cast(Of ListViewItem).Select(Function(i) i.Checked).ToArray()
                                       frmDialog.DialogResult = DialogResult.Cancel
                                   End Sub
        RunTask("BuitinPermissionsReport", Sub(frmWizard)
                                              Dim tvwReports As TreeView = Field(frmWizard, "tvwBuiltinReport")
                                              tvwReports.SelectedNode = tvwReports.Nodes(0).Nodes.Find("Report211", False)(0)
                                              CObj(frmWizard).blnIsEditTask = True
                                              tmrDialog.Start()
                                              Call_(frmWizard, "ShowCustomFieldsDialog", Nothing, EventArgs.Empty)
                                          End Sub, Function(f) f.GetType().Name = "FieldSelectionForm")
        ' Report 211's ten columns.
        Assert.Equal(Enumerable.Repeat(True, 10), arrChecked)
    End Sub

    ''' <summary>
    ''' Finish on the folder step with no folder (asks for one), then with a folder: the report's
    ''' columns name the SID column (checked) once.
    ''' </summary>
    <Fact>
    Public Sub BuiltinPermissionReport_FinishAgainAfterNoFolderAddsTheSidColumnOnce()
        Dim strFolder As String = MakeFolders("hr")(0)
        Dim objInfo As BuiltinReportSelectionInfo = Nothing
        RunTask("BuitinPermissionsReport", Sub(frmWizard)
                                              Dim tvwReports As TreeView = Field(frmWizard, "tvwBuiltinReport")
                                              tvwReports.SelectedNode = tvwReports.Nodes(0).Nodes.Find("Report211", False)(0)
                                              objInfo = Field(frmWizard, "_reportSelection")
                                              Call_(frmWizard, "GoToNextStep", Nothing, EventArgs.Empty)
                                              CType(Field(frmWizard, "tvwSharedFolderListServers"), TreeView).Nodes.Add("WORKGROUP").Nodes.Add("", "", "torch")
                                              Call_(frmWizard, "GoToNextStep", Nothing, EventArgs.Empty)
                                              CType(Field(frmWizard, "chkIncludeSID"), CheckBox).Checked = True
                                              Call_(frmWizard, "GoToNextStep", Nothing, EventArgs.Empty)
                                              CType(Field(frmWizard, "txtFolderPath"), TextBox).Text = strFolder
                                              Call_(frmWizard, "AddFolder", Nothing, EventArgs.Empty)
                                              Call_(frmWizard, "GoToNextStep", Nothing, EventArgs.Empty)
                                          End Sub)
        Assert.Equal(New String() {"Select atleast one shared Folder"}, mMessages.ToArray())
        Assert.Equal(", [SID]", objInfo.CustomFields)
    End Sub

    ''' <summary>
    ''' The sub-folder patterns of a power search: one added in the pattern dialog with OK is saved
    ''' with the search; one added the next time and cancelled is not, and the first one stays.
    ''' </summary>
    <Fact>
    Public Sub PermissionPowerSearch_SavesThePatternGivenWithOkAndNotTheCancelledOne()
        Dim intDialog As Integer = 0
        Dim tmrDialog As New Timer With {.Interval = 50}
        AddHandler tmrDialog.Tick, Sub()
                                       Dim frmDialog As Form = Application.OpenForms.OfType(Of frmFolderSearchPattern)().FirstOrDefault(Function(f) f.Visible)
                                       If frmDialog Is Nothing Then Exit Sub
                                       tmrDialog.Stop()
                                       intDialog += 1
                                       CType(Field(frmDialog, "StartTextBox"), TextBox).Text = If(intDialog = 1, "tmp", "old")
                                       Call_(frmDialog, "btnAddStart_Click", Nothing, EventArgs.Empty)
                                       Call_(frmDialog, If(intDialog = 1, "cmdOK_Click", "cmdCancel_Click"), Nothing, EventArgs.Empty)
                                   End Sub
        RunPowerSearch(LocalShare, "Shares of localhost", onFolderStep:=Sub(frmWizard)
                                                                           For intTimes As Integer = 1 To 2
                                                                               tmrDialog.Start()
                                                                               Call_(frmWizard, "OpenSearchPatternDialog", Nothing, EventArgs.Empty)
                                                                           Next
                                                                       End Sub)

        Dim strWhere As String = " from [tblPowerSearchFolderSearchoption] where [TaskName] = 'Shares of localhost'"
        Assert.Equal(2, intDialog)
        Assert.Equal(1, CInt(Scalar(DataHandler.DbName("Power Search"), "Select count(*)" & strWhere)))
        Assert.Equal("tmp", Scalar(DataHandler.DbName("Power Search"), "Select [SearchStartString]" & strWhere))
    End Sub

    ''' <summary>An auditing (SACL) search saved by its wizard runs from the saved searches as a SACL search.</summary>
    <Fact>
    Public Sub SavedPowerSearch_RunsAnAuditingSearchAsSacl()
        RunPowerSearch(LocalShare, "Audit of localhost", "SACLPowerSearch").MdiChildren.Single().Dispose()
        Dim frmMain As Form = RunTask("SavedPowerSearch", Sub(frmSaved)
                                                             CType(Field(frmSaved, "lstSavedReports"), ListView).Items(0).Selected = True
                                                             Call_(frmSaved, "cmdGenerate_Click", Nothing, EventArgs.Empty)
                                                         End Sub)

        Dim objInfo As BuiltinReportSelectionInfo = CType(frmMain.MdiChildren.Single(), frmPowerSearchReports).BRSelectionInfoObject
        Assert.Equal("Audit of localhost", objInfo.SearchReportName)
        Assert.Equal("SACL", objInfo.ACEType)
    End Sub

    ''' <summary>
    ''' A saved search whose folders are gone is not run: Run leaves the saved searches open
    ''' instead of closing them with OK (as the main window opens them).
    ''' </summary>
    <Fact>
    Public Sub SavedPowerSearch_WithItsFoldersGoneIsNotRun()
        RunPowerSearch(LocalShare, "Shares of localhost").MdiChildren.Single().Dispose()
        RunnerTests.Execute(DataHandler.DbName("Power Search"), "Delete from [tblSharedFoldersList] where [TaskName] = 'Shares of localhost'")
        Dim frmSaved As New frmSearchMain With {.MObjReportInfo = New BuiltinReportSelectionInfo(), .MobjAuditInfo = New AuditInfoSelection()}
        Dim dlgResult As DialogResult
        Dim blnOpen As Boolean
        RunAndDrive(MainWindow(), Sub() dlgResult = frmSaved.ShowDialog(), Sub(f)
                                                                            CType(Field(f, "lstSavedReports"), ListView).Items(0).Selected = True
                                                                            Call_(f, "cmdGenerate_Click", Nothing, EventArgs.Empty)
                                                                            blnOpen = f.Visible
                                                                        End Sub)

        Assert.True(blnOpen)
        Assert.NotEqual(DialogResult.OK, dlgResult)
    End Sub

    ''' <summary>
    ''' The compare share picker: a saved share list that holds no share expands to no child and no
    ''' error.
    ''' </summary>
    <Fact>
    Public Sub CompareShares_ExpandingAnEmptySavedShareListLeavesItEmpty()
        DataHandler.CheckDb("Reports")
        Dim frmShares As New frmCompareShares
        Dim nodList As TreeNode = CType(Field(frmShares, "ReportTree"), TreeView).Nodes.Add("Empty list", "Empty list", "ShareList", "ShareList")
        nodList.Nodes.Add("#FOLDER#", "#FOLDER#").Tag = "#FOLDER#"
        Call_(frmShares, "OnReportTreeAfterExpand", Field(frmShares, "ReportTree"), New TreeViewEventArgs(nodList))
        Assert.Equal(0, nodList.Nodes.Count)
    End Sub

    ''' <summary>
    ''' The DAC wizard's domain step (no Active Directory): the checked domain is saved for the report
    ''' with Match on, and collecting the selection clears the rows not yet given to a task.
    ''' </summary>
    <Fact>
    Public Sub DacWizard_SavesTheCheckedDomainAndCollectingClearsTheUnassignedRows()
        DataHandler.CheckDb("Reports")
        ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION
        Dim frmWizard As New frmDACWizardForPermission With {.BRSelectionInfoObject = New BuiltinReportSelectionInfo With {.ReportKey = "Report216"}}
        CType(Field(frmWizard, "tvwDomServers"), TreeView).Nodes.Add("WORKGROUP").Checked = True
        Call_(frmWizard, "SaveReportDetails", "Report216", True, Nothing)
        Assert.Equal("WORKGROUP", Scalar(DataHandler.DbName("Reports"), "Select [Detail1] from [tblReportConfig] where [ReportID] = 'Report216'"))

        CType(Field(frmWizard, "optDomServers1"), RadioButton).Checked = True
        Call_(frmWizard, "CollectReportData")
        Assert.Equal(0, CInt(Scalar(DataHandler.DbName("Reports"), "Select Count(*) from [tblReportConfig] where [TaskName] is null")))
    End Sub

    ''' <summary>
    ''' The DAC wizard's domain step: two servers checked under one domain both go to the report's
    ''' server list.
    ''' </summary>
    <Fact>
    Public Sub DacWizard_CollectsEveryCheckedServerOfADomain()
        DataHandler.CheckDb("Reports")
        ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION
        Dim objInfo As New BuiltinReportSelectionInfo With {.ReportKey = "Report216"}
        Dim frmWizard As New frmDACWizardForPermission With {.BRSelectionInfoObject = objInfo}
        Dim nodServers As TreeNode = CType(Field(frmWizard, "tvwDomServers"), TreeView).Nodes.Add("CORP").Nodes.Add("Servers")
        For Each strServer As String In {"SRV01", "SRV02"}
            With nodServers.Nodes.Add(strServer)
                .Tag = "server"
                .Checked = True
            End With
        Next

        CType(Field(frmWizard, "optDomServers1"), RadioButton).Checked = True
        Call_(frmWizard, "CollectReportData")
        Assert.Contains("\\SRV02", CType(objInfo.ServerList, Object()))
    End Sub

    ''' <summary>
    ''' The DAC wizard's domain step: a checked domain that follows a domain with a checked server is
    ''' collected as a domain too.
    ''' </summary>
    <Fact>
    Public Sub DacWizard_CollectsACheckedDomainAfterADomainWithACheckedServer()
        DataHandler.CheckDb("Reports")
        ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION
        Dim objInfo As New BuiltinReportSelectionInfo With {.ReportKey = "Report216"}
        Dim frmWizard As New frmDACWizardForPermission With {.BRSelectionInfoObject = objInfo}
        Dim tvwDomains As TreeView = Field(frmWizard, "tvwDomServers")
        With tvwDomains.Nodes.Add("CORP").Nodes.Add("Servers").Nodes.Add("SRV01")
            .Tag = "server"
            .Checked = True
        End With
        tvwDomains.Nodes.Add("WORKGROUP").Checked = True

        CType(Field(frmWizard, "optDomServers1"), RadioButton).Checked = True
        Call_(frmWizard, "CollectReportData")
        Assert.Contains("WORKGROUP", CType(objInfo.DomainList, Object()))
    End Sub

    ''' <summary>
    ''' The DAC wizard's account step, option three, with the share permission list unselected: the
    ''' placeholder of its own profile list turns Next off and a profile turns it on.
    ''' </summary>
    <Fact>
    Public Sub DacWizard_ProfileOptionSetsNextFromItsOwnList()
        Dim frmWizard As New frmDACWizardForPermission With {.BRSelectionInfoObject = New BuiltinReportSelectionInfo With {.ReportKey = "Report216"}}
        CType(Field(frmWizard, "RadioOptionThree"), RadioButton).Checked = True
        Dim cmbProfiles As ComboBox = Field(frmWizard, "CmbAccountType")
        cmbProfiles.Items.AddRange({"--Select a Profile--", "Admins"})
        Dim lstNext As New List(Of Boolean)
        For intIndex As Integer = 0 To 1
            cmbProfiles.SelectedIndex = intIndex
            lstNext.Add(CType(Field(frmWizard, "cmdCancel"), Button).Enabled)
        Next
        Assert.Equal({False, True}, lstNext.ToArray())
    End Sub

    ''' <summary>
    ''' The DAC wizard's account step, option one, with no scan profile selected: showing the
    ''' accounts lists those of no profile and raises no error.
    ''' </summary>
    <Fact>
    Public Sub DacWizard_ShowAccountsWithNoScanProfileSelectedListsNone()
        Dim frmWizard As New frmDACWizardForPermission With {.BRSelectionInfoObject = New BuiltinReportSelectionInfo With {.ReportKey = "Report216"}}
        CType(Field(frmWizard, "RadioOptionOne"), RadioButton).Checked = True
        CType(Field(frmWizard, "chkUser"), CheckBox).Checked = True
        Call_(frmWizard, "OnNextClicked", Nothing, EventArgs.Empty)
        Assert.Empty(CType(Field(frmWizard, "lvwAccountsList"), ListView).Items)
    End Sub

    ''' <summary>
    ''' The share picker's domain tree with no node selected (still empty): Space changes nothing
    ''' and raises no error.
    ''' </summary>
    <Fact>
    Public Sub ShareSelection_SpaceOnTheDomainTreeWithNoNodeSelectedDoesNothing()
        Using frmDialog As New frmShareSelection
            Dim tvwDomains As TreeView = Field(frmDialog, "PermissionTree")
            Call_(tvwDomains, "OnKeyDown", New KeyEventArgs(Keys.Space))
            Assert.Null(tvwDomains.SelectedNode)
        End Using
    End Sub

End Class
