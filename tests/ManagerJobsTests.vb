Option Strict Off

Imports System.IO
Imports System.Reflection
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports NTFSSecurityManagementSuiteCommon
Imports Xunit

' 008, the main program's manager jobs: each opens from its ribbon task through the main window's
' dispatcher, its wizard is driven in code as a user would (controls filled, Next/Finish pressed)
' from inside the wizard's own message loop, and what it recorded is read back. NTFS ACL writes are
' absent here, so each run ends with the manager's "not supported" error in its status.
Public Class ManagerJobsTests
    Implements IDisposable

    Private Shared ReadOnly mShell As Assembly = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NTFS Security Management Suite.exe"))
    Private Const Members As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance

    Private ReadOnly mDataFolder As String
    Private ReadOnly mShare As String

    Public Sub New()
        mDataFolder = NewSuiteDataFolder("ManagerJobsTests")
        ' The program's files (015 and 019 DataHandler), as the program's start points them.
        mGlob.GStr_AppPath = mGlob.CurrentPath("", True)
        CObj(mShell.GetType("NtfsSecurityReports.StartupModule").GetField("GObj_DataHandler").GetValue(Nothing)).GStr_Path = mGlob.GStr_AppPath
        mShare = Path.Combine(Path.GetDirectoryName(mDataFolder), "Share")
        Directory.CreateDirectory(Path.Combine(mShare, "Sub"))
        mShell.GetType("My.MyProject").GetProperty("Forms", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing)
    End Sub

    ''' <summary>A control or other member of a form, by the name its code uses.</summary>
    Friend Shared Function Field(ByVal objForm As Object, ByVal strName As String) As Object
        Dim objType As Type = objForm.GetType()
        Do
            Dim objProperty As PropertyInfo = objType.GetProperty(strName, Members Or BindingFlags.DeclaredOnly)
            If objProperty IsNot Nothing Then Return objProperty.GetValue(objForm)
            Dim objField As FieldInfo = objType.GetField(strName, Members Or BindingFlags.DeclaredOnly)
            If objField IsNot Nothing Then Return objField.GetValue(objForm)
            objType = objType.BaseType
        Loop
    End Function

    ''' <summary>A form's own method, by name.</summary>
    Private Shared Sub Run(ByVal objForm As Form, ByVal strMethod As String, ByVal ParamArray objArgs() As Object)
        objForm.GetType().GetMethod(strMethod, Members).Invoke(objForm, objArgs)
    End Sub

    Friend Shared Sub Click(ByVal objForm As Form, ByVal strButton As String)
        CType(Field(objForm, strButton), Button).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>Presses the wizard's Next until Finish closes it (at most 10 presses).</summary>
    Friend Shared Sub NextToFinish(ByVal frmWizard As Form, ByVal strNext As String)
        For intStep As Integer = 1 To 10
            If Not frmWizard.Visible OrElse frmWizard.DialogResult <> DialogResult.None Then Exit For
            Click(frmWizard, strNext)
        Next
        ' A wizard that did not finish is hidden.
        If frmWizard.DialogResult = DialogResult.None Then frmWizard.Visible = False
    End Sub

    ''' <summary>
    ''' Runs a ribbon task on a new main window. Each form the job shows is handed once to the step
    ''' driver named by its class (posted to that form's message loop, so the dialogs it opens are
    ''' seen in turn); a form with no driver has
    ''' its texts kept and is hidden, which ends its ShowDialog. Returns the kept texts.
    ''' </summary>
    Friend Shared Function RunTask(ByVal strTask As String, ByVal objDrivers As Dictionary(Of String, Action(Of Form))) As List(Of String)
        Dim frmMain As Form = CType(Activator.CreateInstance(mShell.GetType("NtfsSecurityReports.MainForm")), Form)
        Dim lstShown As New List(Of String)
        Dim lstDriven As New List(Of Form)
        frmMain.Show()
        Dim tmrSteps As New Timer With {.Interval = 300}
        AddHandler tmrSteps.Tick, Sub()
                                      For Each frmOpen As Form In Application.OpenForms.Cast(Of Form).ToList()
                                          If frmOpen Is frmMain OrElse Not frmOpen.Visible OrElse lstDriven.Contains(frmOpen) OrElse Not frmOpen.Modal OrElse Not TestData.IsLoaded(frmOpen) Then Continue For
                                          lstDriven.Add(frmOpen)
                                          ' A progress dialog runs its job and closes itself.
                                          If frmOpen.GetType().Name.Contains("Progress") Then Continue For
                                          If objDrivers.ContainsKey(frmOpen.GetType().Name) Then
                                              frmOpen.BeginInvoke(objDrivers(frmOpen.GetType().Name), frmOpen)
                                          Else
                                              lstShown.Add(frmOpen.GetType().Name & ": " & AllTexts(frmOpen))
                                              frmOpen.Visible = False
                                          End If
                                      Next
                                  End Sub
        tmrSteps.Start()
        Try
            CObj(frmMain).RunRibbonTask(strTask)
            For intWait As Integer = 1 To 5
                Threading.Thread.Sleep(100)
                Application.DoEvents()
            Next
        Finally
            tmrSteps.Stop()
            For Each frmOpen As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f IsNot frmMain AndAlso Not lstDriven.Contains(f))
                lstShown.Add(frmOpen.GetType().Name & ": " & AllTexts(frmOpen))
            Next
            For Each frmOpen As Form In Application.OpenForms.Cast(Of Form).ToList()
                frmOpen.Dispose()
            Next
        End Try
        Return lstShown
    End Function

    Private Shared Function AllTexts(ByVal objControl As Control) As String
        Dim strTexts As String = objControl.Text
        ' Mono's message box paints its text.
        If objControl.GetType().Name = "MessageBoxForm" Then strTexts &= CStr(Field(objControl, "msgbox_text"))
        If TypeOf objControl Is DataGridView Then
            For Each objRow As DataGridViewRow In CType(objControl, DataGridView).Rows
                For Each objCell As DataGridViewCell In objRow.Cells
                    strTexts &= "|" & CStr(objCell.Value & "")
                Next
            Next
        ElseIf TypeOf objControl Is ListView Then
            For Each objItem As ListViewItem In CType(objControl, ListView).Items
                For Each objSub As ListViewItem.ListViewSubItem In objItem.SubItems
                    strTexts &= "|" & objSub.Text
                Next
            Next
        End If
        For Each objChild As Control In objControl.Controls
            strTexts &= "|" & AllTexts(objChild)
        Next
        Return strTexts
    End Function

    Private Function ActivityLog() As String
        Dim strLog As String = Path.Combine(mDataFolder, "Activitylog.log")
        Return If(File.Exists(strLog), File.ReadAllText(strLog), "")
    End Function


    ''' <summary>The texts of the history window a ribbon task opens (its grid's cells among them).</summary>
    Private Shared Function HistoryTexts(ByVal strTask As String) As String
        Return String.Join(vbLf, RunTask(strTask, New Dictionary(Of String, Action(Of Form))).Where(Function(s) s.StartsWith("frm")))
    End Function

    <Fact>
    Public Sub GrantAndRevoke_ChoicesReachCollectAndAreLoggedAndShownInTheHistory()
        Dim objGrant As New Dictionary(Of String, Action(Of Form)) From {
            {"GrantPermissionWizard", Sub(frmWizard As Form)
                                          ' The rows as the share and account pickers add them.
                                          CType(Field(frmWizard, "grdFolders"), DataGridView).Rows.Add(mShare)
                                          Click(frmWizard, "cmdCancel")
                                          CType(Field(frmWizard, "grdSelectedAccounts"), DataGridView).Rows.Add("Everyone", "Group")
                                          Click(frmWizard, "cmdCancel")
                                          CType(Field(frmWizard, "FolderTree"), TreeView).Nodes(0).Checked = True
                                          NextToFinish(frmWizard, "cmdCancel")
                                      End Sub}}
        Dim objRevoke As New Dictionary(Of String, Action(Of Form)) From {
            {"RevokePermissionWizard", Sub(frmWizard As Form)
                                           CType(Field(frmWizard, "FolderModeRadioButton"), RadioButton).Checked = True
                                           Click(frmWizard, "cmdCancel")
                                           CType(Field(frmWizard, "SourceGrid"), DataGridView).Rows.Add(mShare, "", "")
                                           NextToFinish(frmWizard, "cmdCancel")
                                       End Sub}}

        Dim strGrantSummary As String = String.Join("", RunTask("GrantPermissions", objGrant))
        Dim strRevokeSummary As String = String.Join("", RunTask("RevokePermissions", objRevoke))
        Dim strHistory As String = HistoryTexts("PermissionsHistory")

        Assert.Contains("Folders: " & mShare & vbCrLf & "Accounts: Everyone" & vbCrLf & "Permissions: Full Control" & vbCrLf & "Access type: Allow", strGrantSummary)
        Assert.Contains("Folders: " & mShare, strRevokeSummary)
        ' Both reached the manager with the folder (revoking all of its accounts) and stopped at the ACL.
        Dim strLog As String = ActivityLog()
        Assert.Contains("<Grant permissions>", strLog)
        Assert.Contains("<Revoke permissions>", strLog)
        Assert.Equal(2, Regex.Matches(strLog, "Operation is not supported on this platform").Count)
        Assert.Contains("|<Grant permissions>|", strHistory)
        Assert.Contains("|Everyone|" & mShare & "|Full Control|Allow|This folder, subfolders and files|", strHistory)
        Assert.Contains("|<Revoke permissions>|", strHistory)
    End Sub

    <Fact>
    Public Sub Copy_TheEvaluationAllowsTenCopyOperations()
        mGlob.CheckEval(False, "NTFS Security Manager", "")
        Dim objHelpers As Type = mShell.GetType("NtfsSecurityReports.ReportHelpers")
        CObj(mShell.GetType("NtfsSecurityReports.StartupModule").GetField("GObj_DataHandler").GetValue(Nothing)).CheckDb("ViewReport")
        ' Nine copy operations recorded, as the copy job records each one.
        For intCopy As Integer = 1 To 9
            objHelpers.GetMethod("AddCopyPermisssionReport").Invoke(Nothing, {"<Copy Permissions>", New List(Of String) From {mShare}, New List(Of String) From {mShare & "2"}, New ListView, "", New List(Of String), True, New List(Of String)})
        Next
        Assert.Contains(RunTask("CopyPermissions", New Dictionary(Of String, Action(Of Form))), Function(s) s.StartsWith("FrmCopyPermissionsWizard:"))

        objHelpers.GetMethod("AddCopyPermisssionReport").Invoke(Nothing, {"<Copy Permissions>", New List(Of String) From {mShare}, New List(Of String) From {mShare & "2"}, New ListView, "", New List(Of String), True, New List(Of String)})
        Dim lstShown As List(Of String) = RunTask("CopyPermissions", New Dictionary(Of String, Action(Of Form)))
        Assert.DoesNotContain(lstShown, Function(s) s.StartsWith("FrmCopyPermissionsWizard:"))
        Assert.Contains(lstShown, Function(s) s.Contains("maximum of 10 copy operations"))
    End Sub

    <Fact>
    Public Sub Copy_ARuleOfGenericAllWithFullControlIsListedAndCopiedAsFullControl()
        ' Rules of built-in accounts often carry the generic-all bit beside the full control mask.
        Dim objRule As New FileSystemAccessRule(New SecurityIdentifier(WellKnownSidType.BuiltinAdministratorsSid, Nothing), CType(270467583, FileSystemRights), AccessControlType.Allow)
        Using frmWizard As Form = CType(Activator.CreateInstance(mShell.GetType("NTFSSECURITYMANAGEMENTSUITE.FrmCopyPermissionsWizard")), Form)
            Assert.Equal(FileSystemRights.FullControl, CObj(frmWizard).GetRights(objRule))
        End Using
        Assert.Equal(FileSystemRights.FullControl, New NTFSManagerDataCom.PermissionManager().GetRights(objRule))
    End Sub

    <Fact>
    Public Sub Copy_ClickingATargetFoldersPathLogsNoErrorAndTheLinkOpensTheSharePicker()
        Dim strLog As String = Path.Combine(mDataFolder, "PelveraNTFSSecurityManagementSuiteErrorLog.Log")
        Dim lstShown As List(Of String) = RunTask("CopyPermissions", New Dictionary(Of String, Action(Of Form)) From {
            {"FrmCopyPermissionsWizard", Sub(frmWizard As Form)
                                             ' A target folder below the link row, its path cell clicked, then the link.
                                             Dim objTargets As DataGridView = CType(Field(frmWizard, "TargetGrid"), DataGridView)
                                             objTargets.Rows.Add(mShare, "Remove")
                                             GetType(DataGridView).GetMethod("OnCellClick", Members).Invoke(objTargets, {New DataGridViewCellEventArgs(0, 1)})
                                             GetType(DataGridView).GetMethod("OnCellClick", Members).Invoke(objTargets, {New DataGridViewCellEventArgs(0, 0)})
                                             frmWizard.Visible = False
                                         End Sub}})
        Assert.False(File.Exists(strLog) AndAlso File.ReadAllText(strLog).Contains("grdTargetFolderPath_CellContentClick"))
        Assert.Contains(lstShown, Function(s) s.StartsWith("frmShareSelection:"))
    End Sub

    <Fact>
    Public Sub AccountSelection_TheAccountBoxAndItsButtonsAreInFrontAndEscapeCancels()
        Using frmSelection As Form = CType(Activator.CreateInstance(mShell.GetType("NTFSSECURITYMANAGEMENTSUITE.frmAccountSelection")), Form)
            For Each strControl As String In {"AccountNameTextBox", "AdUserAccountsButton", "BrowseButton"}
                Dim ctlShown As Control = CType(Field(frmSelection, strControl), Control)
                Assert.Same(ctlShown, frmSelection.GetChildAtPoint(New System.Drawing.Point(ctlShown.Left + ctlShown.Width \ 2, ctlShown.Top + ctlShown.Height \ 2)))
            Next
            Assert.Same(Field(frmSelection, "CancelButton"), frmSelection.CancelButton)
        End Using
    End Sub

    ''' <summary>
    ''' The copy-account wizard: a folder, Everyone's permissions copied to builtin\users (or the
    ''' folders and accounts given), the template name on its step 3. Finish with a template name saves
    ''' the template and Close leaves without applying it.
    ''' </summary>
    Private Function ReplaceWizard(ByVal strTemplate As String, Optional ByVal arrFolders() As String = Nothing, Optional ByVal strFrom As String = "Everyone", Optional ByVal arrTo() As String = Nothing, Optional ByVal arrServers() As String = Nothing) As Dictionary(Of String, Action(Of Form))
        Return New Dictionary(Of String, Action(Of Form)) From {
            {"frmReplacePermissionsWizard", Sub(frmWizard As Form)
                                                Dim objFolders As DataGridView = CType(Field(frmWizard, "PermissionsGrid"), DataGridView)
                                                For Each strFolder As String In If(arrFolders, {mShare})
                                                    objFolders.Rows(objFolders.Rows.Add()).Cells(0).Value = strFolder
                                                Next
                                                Click(frmWizard, "CancelButton")
                                                CType(Field(frmWizard, "SearchTextBox"), TextBox).Text = strFrom
                                                For Each strTo As String In If(arrTo, {"builtin\users"})
                                                    Dim objAccounts As DataGridView = CType(Field(frmWizard, "AccountsGrid"), DataGridView)
                                                    ' The account picker keeps the server an account came from in its row's Tag.
                                                    objAccounts.Rows(objAccounts.Rows.Add(strTo, "Group", "")).Tag = If(arrServers Is Nothing, Nothing, arrServers(Array.IndexOf(arrTo, strTo)))
                                                Next
                                                Click(frmWizard, "CancelButton")
                                                CType(Field(frmWizard, "TargetTextBox"), TextBox).Text = strTemplate
                                                Click(frmWizard, "CancelButton")
                                                Click(frmWizard, "CancelButton")
                                                If strTemplate <> "" Then Click(frmWizard, "NextButton")
                                            End Sub}}
    End Function

    <Fact>
    Public Sub Replace_ChoicesReachCollectAndAreShownInTheHistory()
        Dim objReplace As Dictionary(Of String, Action(Of Form)) = ReplaceWizard("")
        Dim strSummary As String = String.Join("", RunTask("CopyAccountPermissions", objReplace))
        Dim strHistory As String = HistoryTexts("PermissionsHistory")

        Assert.Contains("Folders: " & mShare & vbCrLf & "Copy permissions from: Everyone" & vbCrLf & "Copy permissions to: builtin\users", strSummary)
        Assert.Contains("Copy Permissions From:" & vbCrLf & "   Everyone" & vbCrLf & "Copy Permissions To:" & vbCrLf & "   builtin\users", ActivityLog())
        Assert.Contains("Operation is not supported on this platform", ActivityLog())
        Assert.Contains("|<Copy Account permissions>|", strHistory)
        Assert.Contains("|Copy Permissions From: Everyone -> Copy Permissions To: builtin\users|" & mShare & "|", strHistory)
    End Sub

    <Fact>
    Public Sub Templates_ASavedTemplateIsListedByTheTemplatesScreen()
        Dim objReplace As Dictionary(Of String, Action(Of Form)) = ReplaceWizard("Replace template")
        RunTask("CopyAccountPermissions", objReplace)
        Dim strTemplates As String = String.Join("", RunTask("SavedTemplates", New Dictionary(Of String, Action(Of Form))))

        Assert.Contains("|Replace template||Replace|", strTemplates)
        Assert.DoesNotContain("Copy Account permissions", ActivityLog())
    End Sub

    <Fact>
    Public Sub Replace_ASavedTemplateKeepsEachAccountsOwnServer()
        RunTask("CopyAccountPermissions", ReplaceWizard("Two servers", arrTo:={"FS01\alice", "FS02\bob"}, arrServers:={"FS01", "FS02"}))

        Dim objData As Object = mShell.GetType("NtfsSecurityReports.StartupModule").GetField("GObj_DataHandler").GetValue(Nothing)
        Dim objConnection As Object = CreateObject("ADODB.Connection")
        objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objData.DbName("Permission Manager"))
        Dim objRows As Object = objConnection.Execute("Select [Account Name], [ServerName] from [tblReplaceAccountsList] where [TaskName] = 'Two servers'")
        Dim lstSaved As New List(Of String)
        Do Until objRows.EOF
            lstSaved.Add(objRows.Fields(0).Value & "|" & objRows.Fields(1).Value)
            objRows.MoveNext()
        Loop
        objConnection.Close()
        Assert.Equal({"FS01\alice|FS01", "FS02\bob|FS02"}, lstSaved)
    End Sub

    <Fact>
    Public Sub Replace_OnlyTickedPermissionsAndTheChildrenOfATickedOneAreCollected()
        Using frmWizard As Form = CType(Activator.CreateInstance(mShell.GetType("NTFSSECURITYMANAGEMENTSUITE.frmReplacePermissionsWizard")), Form)
            ' One basic permission ticked, the one after it not; an advanced group ticked as a whole.
            Dim objTree As New TreeView With {.CheckBoxes = True}
            Dim objBasic As TreeNode = objTree.Nodes.Add("Basic")
            objBasic.Nodes.Add("b-Modify").Checked = True
            objBasic.Nodes.Add("b-Read")
            Dim objAdvanced As TreeNode = objTree.Nodes.Add("Advanced")
            objAdvanced.Checked = True
            objAdvanced.Nodes.Add("a-Delete")
            frmWizard.GetType().GetMethod("CollectCheckedPermissions", Members, Nothing, {GetType(TreeView).MakeByRefType()}, Nothing).Invoke(frmWizard, {objTree})

            Assert.Equal({"b-Modify"}, CObj(frmWizard).BasicPermissions)
            Assert.Equal({"Advanced", "a-Delete"}, CObj(frmWizard).AdvancedPermissions)
        End Using
    End Sub

    <Fact>
    Public Sub Templates_TheAccountTypesTickedInASavedSearchAreReadBack()
        ' Saved searches whose User, Local Group and Global Group boxes were ticked ("Y", as the
        ' wizards store them), each read back by its reader over flags that start False.
        Dim objData As Object = mShell.GetType("NtfsSecurityReports.StartupModule").GetField("GObj_DataHandler").GetValue(Nothing)
        Dim objManagerData As Object = mShell.GetType("NtfsSecurityReports.StartupModule").GetField("Gobj_Manager_DataHandler").GetValue(Nothing)
        objManagerData.GStr_Path = mGlob.GStr_AppPath
        objData.CheckDb("Permission Manager")
        objData.CheckDb("Power Search")
        objManagerData.CheckDb("Manager Power Search")
        For Each strTable As String In {"Grant", "Replace", "Revoke", "Copy"}
            RunnerTests.Execute(objData.DbName("Permission Manager"), "Insert into [tbl" & strTable & "SearchReports] ([TaskName], [User], [LocalGroup], [GlobalGroup]) values ('HR', 'Y', 'Y', 'Y')")
        Next
        Const SEARCH As String = "Insert into [tblSearchReports] ([TaskName], [Inheritance Mode], [User], [LocalGroup], [GlobalGroup]) values ('HR', 0, 'Y', 'Y', 'Y')"
        RunnerTests.Execute(objData.DbName("Power Search"), SEARCH)
        RunnerTests.Execute(objManagerData.DbName("Manager Power Search"), SEARCH)

        Dim lstRead As New List(Of String)
        For Each strReader As String In {"GetReportDetailsforGrant", "GetReportDetailsforReplace", "GetReportDetailsforRevoke", "GetReportDetailsforCopy", "GetReportDetails", "GetManagerReportDetails"}
            Dim objMethod As MethodInfo = mShell.GetType("NtfsSecurityReports.ReportHelpers").GetMethod(strReader)
            Dim objParams() As ParameterInfo = objMethod.GetParameters()
            Dim objArgs() As Object = objParams.Select(Function(p) As Object
                                                           Dim objType As Type = If(p.ParameterType.IsByRef, p.ParameterType.GetElementType(), p.ParameterType)
                                                           If objType Is GetType(Boolean) Then Return False
                                                           If objType Is GetType(Integer) Then Return 0
                                                           Return "HR"
                                                       End Function).ToArray()
            objMethod.Invoke(Nothing, objArgs)
            lstRead.Add(strReader & ": " & String.Join("|", {"User", "LocalGroup", "GlobalGroup"}.Select(Function(n) objArgs(Array.FindIndex(objParams, Function(p) p.Name = n)))))
        Next

        Assert.Equal({"GetReportDetailsforGrant: True|True|True", "GetReportDetailsforReplace: True|True|True", "GetReportDetailsforRevoke: True|True|True", "GetReportDetailsforCopy: True|True|True", "GetReportDetails: True|True|True", "GetManagerReportDetails: True|True|True"}, lstRead)
    End Sub

    <Fact>
    Public Sub Templates_DeletingACapTemplateRemovesItAndLeavesARevokeTemplateOfTheSameName()
        ' Saved Apply and Revoke CAP templates (the CAP wizards need Windows 8/2012) beside a Revoke
        ' template that shares the Apply one's name.
        Dim objData As Object = mShell.GetType("NtfsSecurityReports.StartupModule").GetField("GObj_DataHandler").GetValue(Nothing)
        objData.CheckDb("Permission Manager")
        RunnerTests.Execute(objData.DbName("Permission Manager"),
                "Insert into [tblRevokeSearchReports] ([TaskName], [Description]) values ('HR', 'Revoke')",
                "Insert into [tblApplyCAPSearchReports] ([TaskName], [Description]) values ('HR', 'Apply')",
                "Insert into [tblRevokeCAPSearchReports] ([TaskName], [Description]) values ('Finance', 'Revoke CAP')")
        ' Saved Templates: each CAP template selected, Delete, Yes.
        Dim objDelete As New Dictionary(Of String, Action(Of Form)) From {
            {"frmPermissionsTemplate", Sub(frmTemplates As Form)
                                           For Each strCategory As String In {"ApplyCAP", "RevokeCAP"}
                                               Dim objList As ListView = CType(Field(frmTemplates, "lstSavedReports"), ListView)
                                               objList.SelectedItems.Clear()
                                               objList.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems(2).Text = strCategory).Selected = True
                                               Click(frmTemplates, "DeleteButton")
                                           Next
                                           frmTemplates.Visible = False
                                       End Sub},
            {"MessageBoxForm", Sub(frmBox As Form) frmBox.DialogResult = DialogResult.Yes}}
        RunTask("SavedTemplates", objDelete)
        Dim strTemplates As String = String.Join("", RunTask("SavedTemplates", New Dictionary(Of String, Action(Of Form))))

        Assert.Contains("|HR|Revoke|Revoke", strTemplates)
        Assert.DoesNotContain("ApplyCAP", strTemplates)
        Assert.DoesNotContain("RevokeCAP", strTemplates)
    End Sub

    <Fact>
    Public Sub CentralAccessPolicies_TheRecordedRunsAreShownInTheCapHistory()
        ' The CAP wizards need System.Activities (absent in Mono) and Windows 8/2012; the rows are
        ' written by what the jobs call after Collect("ApplyCAP"/"RevokeCAPRules").
        Dim objHelpers As Type = mShell.GetType("NtfsSecurityReports.ReportHelpers")
        CObj(mShell.GetType("NtfsSecurityReports.StartupModule").GetField("GObj_DataHandler").GetValue(Nothing)).CheckDb("ViewReport")
        objHelpers.GetMethod("AddApplyCAPReport").Invoke(Nothing, {"<Apply Central Access Policy>", New List(Of String) From {mShare}, "Finance Policy", "", New List(Of String) From {"Apply to sub-folders"}, False, New List(Of String) From {"Operation is not supported on this platform."}})
        objHelpers.GetMethod("AddRevokeCAPReport").Invoke(Nothing, {"<Revoke Central Access Policy>", New List(Of String) From {mShare}, "Finance Policy", "", New List(Of String), True, New List(Of String)})

        Dim strHistory As String = HistoryTexts("CAPHistory")
        Assert.Contains("|<Apply Central Access Policy>|", strHistory)
        Assert.Contains("|" & mShare & "|Finance Policy|Apply to sub-folders.|Task completed with the following errors." & vbCrLf & "Errors: Operation is not supported on this platform.|<Revoke Central Access Policy>|", strHistory)
    End Sub

    <Fact>
    Public Sub SharePermissions_TheSharesAccountsAndRuleAreStoredForTheEvaluator()
        Dim lstShares As New List(Of String) From {"\\" & Environment.MachineName & "\Share", "\\" & Environment.MachineName & "\Share2"}
        Dim objShare As New Dictionary(Of String, Action(Of Form)) From {
            {"frmManageSharePermissionWizard", Sub(frmWizard As Form)
                                                   Dim objShares As DataGridView = CType(Field(frmWizard, "_shareFoldersGrid"), DataGridView)
                                                   For Each strShare As String In lstShares
                                                       objShares.Rows(objShares.Rows.Add(strShare)).Tag = Environment.UserDomainName
                                                   Next
                                                   Click(frmWizard, "cmdNext")
                                                   CType(Field(frmWizard, "_modifyRadio"), RadioButton).Checked = True
                                                   CType(Field(frmWizard, "_selectedFoldersGrid"), DataGridView).Rows.Add("Everyone", "Group", "")
                                                   CType(Field(frmWizard, "_selectedFoldersGrid"), DataGridView).Rows.Add("builtin\users", "Group", "")
                                                   CType(Field(frmWizard, "_inheritanceComboBox"), ComboBox).SelectedItem = "Allow"
                                                   CType(Field(frmWizard, "_appliesToComboBox"), ComboBox).SelectedItem = "Read"
                                                   CType(Field(frmWizard, "_domainComboBox"), ComboBox).SelectedIndex = 2
                                                   NextToFinish(frmWizard, "cmdNext")
                                               End Sub}}
        RunTask("ManageSharePermissions", objShare)

        ' The job as 011's evaluator (started next by the main window) reads it: the shares, then each share's accounts to add.
        Dim objDatabase As Type = GetType(NTFS_Permission_Evaluator.FrmPermission).Assembly.GetType("NtfsShareEvaluator.SharePermissionDatabase")
        Dim objArgs As Object() = {New List(Of ACE_Information), Nothing}
        objDatabase.GetMethod("ReadSpecifiedSharesFromDB").Invoke(Nothing, objArgs)
        Assert.Equal("Add New Accounts", objArgs(1))
        Assert.Equal(lstShares, CType(objArgs(0), List(Of ACE_Information)).Select(Function(a) a.SharePath))
        For Each strShare As String In lstShares
            Dim objAccounts As Object() = {Environment.MachineName, strShare, New List(Of ACE_Information)}
            objDatabase.GetMethod("GetSelectedAccountsFromDB").Invoke(Nothing, objAccounts)
            ' The accounts to add (their domain and the share's local path come from the share's WMI data, absent here).
            Assert.Equal({"Everyone|Read|True", "builtin\users|Read|True"}, CType(objAccounts(2), List(Of ACE_Information)).Select(Function(a) a.UserName & "|" & a.Permission & "|" & a.AllowORDeny))
        Next
    End Sub

    <Fact>
    Public Sub SharePermissions_RemovingSpecificAccountsStoresTheCheckedAccountsForTheEvaluator()
        Dim strShare As String = "\\" & Environment.MachineName & "\Share"
        Dim objShare As New Dictionary(Of String, Action(Of Form)) From {
            {"frmManageSharePermissionWizard", Sub(frmWizard As Form)
                                                   Dim objShares As DataGridView = CType(Field(frmWizard, "_shareFoldersGrid"), DataGridView)
                                                   objShares.Rows(objShares.Rows.Add(strShare)).Tag = Environment.UserDomainName
                                                   Click(frmWizard, "cmdNext")
                                                   ' The share's accounts as loading them lists them (share ACLs are absent here).
                                                   For Each strAccount As String In {"Everyone", "builtin\users"}
                                                       CType(Field(frmWizard, "_aceInformationList"), List(Of ACE_Information)).Add(New ACE_Information With {.SharePath = strShare, .UserName = strAccount, .Permission = "Read", .AllowORDeny = True})
                                                       Run(frmWizard, "AddUserAccountsToTree", strShare, strAccount, "Read")
                                                   Next
                                                   CType(Field(frmWizard, "_accountTree"), TreeView).Nodes(strShare).Nodes("builtin\users").Checked = True
                                                   CType(Field(frmWizard, "_domainComboBox"), ComboBox).SelectedIndex = 4
                                                   NextToFinish(frmWizard, "cmdNext")
                                               End Sub}}
        RunTask("ManageSharePermissions", objShare)

        ' The evaluator removes from the share the accounts stored for it.
        Dim objDatabase As Type = GetType(NTFS_Permission_Evaluator.FrmPermission).Assembly.GetType("NtfsShareEvaluator.SharePermissionDatabase")
        Dim objArgs As Object() = {New List(Of ACE_Information), Nothing}
        objDatabase.GetMethod("ReadSpecifiedSharesFromDB").Invoke(Nothing, objArgs)
        Assert.Equal("Remove Specific Accounts", objArgs(1))
        Dim objAccounts As Object() = {Environment.MachineName, strShare, New List(Of ACE_Information)}
        objDatabase.GetMethod("GetRemoveAccountsFromDB").Invoke(Nothing, objAccounts)
        Assert.Equal({"builtin\users|Read|True"}, CType(objAccounts(2), List(Of ACE_Information)).Select(Function(a) a.UserName & "|" & a.Permission & "|" & a.AllowORDeny))
    End Sub

    <Fact>
    Public Sub ManagerPowerSearch_TheSearchIsSavedListedAndOpenedInTheViewer()
        Dim objSearch As New Dictionary(Of String, Action(Of Form)) From {
            {"frmManagerPowerSearchWizard", Sub(frmWizard As Form)
                                                ' What Add does with a typed path once it is found valid.
                                                Run(frmWizard, "AddSharedFolderRow", Field(frmWizard, "ResultsGrid"), mShare, Field(frmWizard, "_sharedFolderCollection"), "")
                                                Run(frmWizard, "UpdateControlStates")
                                                For intStep As Integer = 1 To 3
                                                    Click(frmWizard, "cmdCancel")
                                                Next
                                                CType(Field(frmWizard, "SearchEndTextBox"), TextBox).Text = "Manager search"
                                                NextToFinish(frmWizard, "cmdCancel")
                                            End Sub}}
        Dim strViewer As String = String.Join("", RunTask("ManagerDACLPowerSearch", objSearch))
        Dim strSaved As String = String.Join("", RunTask("ManagerSavedPowerSearch", New Dictionary(Of String, Action(Of Form))))

        Assert.Contains("frmManagerPowerSearchReports: Power Search Reports - Manager search|", strViewer)
        Assert.Contains("|Manager search|", strSaved)
    End Sub

    <Fact>
    Public Sub ManagerPowerSearch_TheFolderLevelChosenInTheGridIsSaved()
        Dim objSearch As New Dictionary(Of String, Action(Of Form)) From {
            {"frmManagerPowerSearchWizard", Sub(frmWizard As Form)
                                                ' A row with its level in the grid and no entry in the folder collection.
                                                CType(Field(frmWizard, "ResultsGrid"), DataGridView).Rows.Add(mShare, True, "2", "Edit...", "Remove")
                                                Run(frmWizard, "UpdateControlStates")
                                                For intStep As Integer = 1 To 3
                                                    Click(frmWizard, "cmdCancel")
                                                Next
                                                CType(Field(frmWizard, "SearchEndTextBox"), TextBox).Text = "Level search"
                                                NextToFinish(frmWizard, "cmdCancel")
                                            End Sub}}
        RunTask("ManagerDACLPowerSearch", objSearch)

        Dim objManagerData As Object = mShell.GetType("NtfsSecurityReports.StartupModule").GetField("Gobj_Manager_DataHandler").GetValue(Nothing)
        Dim objConnection As Object = CreateObject("ADODB.Connection")
        objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objManagerData.DbName("Manager Power Search"))
        Dim objRows As Object = objConnection.Execute("Select [Folder Level], [Include subFolders] from [tblSharedFoldersList] where [TaskName] = 'Level search'")
        Dim strSaved As String = objRows.Fields(0).Value & "|" & objRows.Fields(1).Value
        objConnection.Close()
        Assert.Equal("2|True", strSaved)
    End Sub

    <Fact>
    Public Sub ManagerPowerSearch_OnlyTickedPermissionsAreCollected()
        Dim strCollected As String = Nothing
        Dim objSearch As New Dictionary(Of String, Action(Of Form)) From {
            {"frmManagerPowerSearchWizard", Sub(frmWizard As Form)
                                                ' A ticked permission, then a group whose permissions are left unticked.
                                                Dim objTree As New TreeView()
                                                objTree.Nodes.Add("Basic Read").Checked = True
                                                Dim objGroup As TreeNode = objTree.Nodes.Add("Group")
                                                objGroup.Nodes.Add("Basic Write")
                                                objGroup.Nodes.Add("Advanced Delete")
                                                frmWizard.GetType().GetMethod("CollectCheckedPermissions", Members).Invoke(frmWizard, {objTree})
                                                strCollected = String.Join(",", CType(Field(frmWizard, "BasicPermissions"), List(Of String))) & "|" & String.Join(",", CType(Field(frmWizard, "AdvancedPermissions"), List(Of String)))
                                                frmWizard.Visible = False
                                            End Sub}}
        RunTask("ManagerDACLPowerSearch", objSearch)

        Assert.Equal("Basic Read|", strCollected)
    End Sub

    <Fact>
    Public Sub Revoke_TheOrphanedSidScreenScansTheChosenFoldersAcls()
        Dim objRevoke As New Dictionary(Of String, Action(Of Form)) From {
            {"RevokePermissionWizard", Sub(frmWizard As Form)
                                           CType(Field(frmWizard, "AccountModeRadioButton"), RadioButton).Checked = True
                                           Click(frmWizard, "cmdCancel")
                                           CType(Field(frmWizard, "SourceGrid"), DataGridView).Rows.Add(mShare, "", "")
                                           Click(frmWizard, "cmdCancel")
                                           CType(Field(frmWizard, "ScheduleRadioButton"), RadioButton).Checked = True
                                           Click(frmWizard, "ImportButton")
                                           frmWizard.Visible = False
                                       End Sub}}
        Dim lstShown As List(Of String) = RunTask("RevokePermissions", objRevoke)

        Assert.Contains(lstShown, Function(s) s.StartsWith("frmOrphanedSID:") AndAlso s.EndsWith("No data found"))
        Assert.Contains("frmOrphanedSID-GetOrphanedSID" & vbTab & "5" & vbTab & "Operation is not supported on this platform.", File.ReadAllText(Path.Combine(mDataFolder, "PelveraNTFSSecurityManagementSuiteErrorLog.Log")))
    End Sub

    <Fact>
    Public Sub Revoke_AnOrphanedSidUncheckedOnReopeningTheScreenIsNoLongerChosen()
        Dim strSid1 As String = "S-1-5-21-1-2-3-1001", strSid2 As String = "S-1-5-21-1-2-3-1002"
        Dim lstChosen As List(Of String) = Nothing
        Dim objRevoke As New Dictionary(Of String, Action(Of Form)) From {
            {"RevokePermissionWizard", Sub(frmWizard As Form)
                                           CType(Field(frmWizard, "AccountModeRadioButton"), RadioButton).Checked = True
                                           Click(frmWizard, "cmdCancel")
                                           CType(Field(frmWizard, "SourceGrid"), DataGridView).Rows.Add(mShare, "", "")
                                           Click(frmWizard, "cmdCancel")
                                           CType(Field(frmWizard, "ScheduleRadioButton"), RadioButton).Checked = True
                                           ' What an earlier visit to the screen found and chose (no ACLs to scan here).
                                           CObj(frmWizard).OrphanedSID = New List(Of String) From {strSid1, strSid2}
                                           CObj(frmWizard).SelectedOrphanedSID = New List(Of String) From {strSid1, strSid2}
                                           Click(frmWizard, "ImportButton")
                                           lstChosen = CObj(frmWizard).SelectedOrphanedSID
                                           frmWizard.Visible = False
                                       End Sub},
            {"frmOrphanedSID", Sub(frmOrphaned As Form)
                                   CType(Field(frmOrphaned, "OrphanedSidListView"), ListView).Items(1).Checked = False
                                   Click(frmOrphaned, "OkButton")
                               End Sub}}
        RunTask("RevokePermissions", objRevoke)

        Assert.Equal({strSid1}, lstChosen)
    End Sub

    <Fact>
    Public Sub Revoke_SelectedAccountsAndPermissionsReachTheRemovalWithTheirAccessTypeAndScope()
        Dim strShare2 As String = mShare & "2"
        Directory.CreateDirectory(strShare2)
        Dim objRevoke As New Dictionary(Of String, Action(Of Form)) From {
            {"RevokePermissionWizard", Sub(frmWizard As Form)
                                           CType(Field(frmWizard, "AccountModeRadioButton"), RadioButton).Checked = True
                                           Click(frmWizard, "cmdCancel")
                                           CType(Field(frmWizard, "SourceGrid"), DataGridView).Rows.Add(mShare, "", "")
                                           CType(Field(frmWizard, "SourceGrid"), DataGridView).Rows.Add(strShare2, "", "")
                                           CType(Field(frmWizard, "ReadOnlyCheckBox"), CheckBox).Checked = True
                                           Click(frmWizard, "cmdCancel")
                                           CType(Field(frmWizard, "DailyRadioButton"), RadioButton).Checked = True
                                           CType(Field(frmWizard, "TargetGrid"), DataGridView).Rows.Add("Everyone")
                                           CType(Field(frmWizard, "TargetGrid"), DataGridView).Rows.Add("builtin\users")
                                           Click(frmWizard, "cmdCancel")
                                           CType(Field(frmWizard, "MonthlyRadioButton"), RadioButton).Checked = True
                                           CType(Field(frmWizard, "CheckableFolderTree"), TreeView).Nodes(0).Checked = True
                                           CType(Field(frmWizard, "IncludeSubfoldersCheckBox"), CheckBox).Checked = True
                                           NextToFinish(frmWizard, "cmdCancel")
                                       End Sub}}
        Dim strSummary As String = String.Join("", RunTask("RevokePermissions", objRevoke))
        Dim strHistory As String = HistoryTexts("PermissionsHistory")

        Assert.Contains("Accounts: Everyone, builtin\users" & vbCrLf & "Permissions: Full Control" & vbCrLf & "Access types: Allow" & vbCrLf & "Apply onto: This folder and subfolders", strSummary)
        ' Both folders (and the sub-folder) reached 020's removal of the selected accounts' entries, refused at the ACL.
        Dim strErrors As String = File.ReadAllText(Path.Combine(mDataFolder, "PelveraNTFSSecurityManagementSuiteErrorLog.Log"))
        Assert.True(Regex.Matches(strErrors, "Permission Manager-RemoveDirectorySelectedAccounts\t\d+\tOperation is not supported on this platform").Count >= 3)
        Assert.Contains("Folder\File path:" & vbCrLf & "   " & mShare & vbCrLf & "   " & strShare2, ActivityLog())
        Assert.Contains("|Everyone, builtin\users|", strHistory)
        Assert.Contains("|Allow|This folder and subfolders|", strHistory)
    End Sub

    <Fact>
    Public Sub Revoke_ReplaceModeOfASavedSearchReplacesItsEntriesWithTheNewPermissions()
        Dim strShare2 As String = mShare & "2"
        Directory.CreateDirectory(strShare2)
        ' A saved Revoke template and the entries stored under its name, as Saved Templates and the
        ' wizard read them (CORP\alice's entry on one folder, Everyone's on the other).
        Dim objData As Object = mShell.GetType("NtfsSecurityReports.StartupModule").GetField("GObj_DataHandler").GetValue(Nothing)
        objData.CheckDb("Permission Manager")
        RunnerTests.Execute(objData.DbName("Permission Manager"),
                "Insert into [tblRevokeSearchReports] ([TaskName], [Description]) values ('HR entries', 'HR')",
                "Insert into [tblReplaceSelectedEntries] ([TaskName], [User Name], [Share Path], [Old Permissions]) values ('HR entries', 'CORP\alice', '" & mShare & "', 'Read')",
                "Insert into [tblReplaceSelectedEntries] ([TaskName], [User Name], [Share Path], [Old Permissions]) values ('HR entries', 'Everyone', '" & strShare2 & "', 'Read')")
        ' Saved Templates, Edit: the third revoke option on both folders (the entries grid cannot read
        ' their ACLs here), Allow Modify onto this folder, subfolders and files, Run now; then Yes to
        ' running the changes.
        Dim objSteps As New Dictionary(Of String, Action(Of Form)) From {
            {"frmPermissionsTemplate", Sub(frmTemplates As Form)
                                           CType(Field(frmTemplates, "lstSavedReports"), ListView).Items("HR entries").Selected = True
                                           Click(frmTemplates, "EditButton")
                                           frmTemplates.Visible = False
                                       End Sub},
            {"RevokePermissionWizard", Sub(frmWizard As Form)
                                           CType(Field(frmWizard, "OptInherit"), RadioButton).Checked = True
                                           Click(frmWizard, "cmdCancel")
                                           CType(Field(frmWizard, "SourceGrid"), DataGridView).Rows.Add(mShare, "", "")
                                           CType(Field(frmWizard, "SourceGrid"), DataGridView).Rows.Add(strShare2, "", "")
                                           Click(frmWizard, "cmdCancel")
                                           Click(frmWizard, "cmdCancel")
                                           CType(Field(frmWizard, "FolderTree"), TreeView).Nodes(1).Checked = True
                                           ' The designer's OptDenyAccess is the "Allow" button.
                                           CType(Field(frmWizard, "OptDenyAccess"), RadioButton).Checked = True
                                           CType(Field(frmWizard, "CboScope"), ComboBox).SelectedIndex = 1
                                           Click(frmWizard, "cmdCancel")
                                           CType(Field(frmWizard, "OptSecondary"), RadioButton).Checked = True
                                           NextToFinish(frmWizard, "cmdCancel")
                                       End Sub},
            {"MessageBoxForm", Sub(frmBox As Form) frmBox.DialogResult = DialogResult.Yes}}
        RunTask("SavedTemplates", objSteps)

        ' Each entry reached 020's replacement with its account, refused at the ACL.
        Dim strErrors As String = File.ReadAllText(Path.Combine(mDataFolder, "PelveraNTFSSecurityManagementSuiteErrorLog.Log"))
        Assert.Equal(2, Regex.Matches(strErrors, "Permission Manager-ReplaceExistPermissionInDirectory\t\d+\tOperation is not supported on this platform").Count)
        Assert.Contains("replace them with new permissions." & vbCrLf & "Folder\File path:" & vbCrLf & "   " & mShare & vbCrLf & "   " & strShare2 & vbCrLf & "Selected Accounts:" & vbCrLf & "   CORP\alice" & vbCrLf & "   Everyone" & vbCrLf & "Allow permission:" & vbCrLf & "   Modify" & vbCrLf & "Applyonto type: This folder, subfolders and files", ActivityLog())
    End Sub

    <Fact>
    Public Sub Revoke_SaveAsTemplateStoresTheChoicesSavedTemplatesListsAndShows()
        ' Selected accounts: CORP\alice's Allow Full Control on the share; on the run step Save As
        ' Template... under the name asked for, "HR template" (asked again, the name is refused), then
        ' Run now; then Saved Templates' Details of it.
        Dim lstMessages As New List(Of String)
        Dim objRevoke As New Dictionary(Of String, Action(Of Form)) From {
            {"RevokePermissionWizard", Sub(frmWizard As Form)
                                           CType(Field(frmWizard, "AccountModeRadioButton"), RadioButton).Checked = True
                                           Click(frmWizard, "cmdCancel")
                                           CType(Field(frmWizard, "SourceGrid"), DataGridView).Rows.Add(mShare, "", "")
                                           Click(frmWizard, "cmdCancel")
                                           CType(Field(frmWizard, "DailyRadioButton"), RadioButton).Checked = True
                                           CType(Field(frmWizard, "TargetGrid"), DataGridView).Rows.Add("CORP\alice")
                                           Click(frmWizard, "cmdCancel")
                                           CType(Field(frmWizard, "MonthlyRadioButton"), RadioButton).Checked = True
                                           CType(Field(frmWizard, "CheckableFolderTree"), TreeView).Nodes(0).Checked = True
                                           CType(Field(frmWizard, "IncludeSubfoldersCheckBox"), CheckBox).Checked = True
                                           Click(frmWizard, "cmdCancel")
                                           Click(frmWizard, "CmdRun")
                                           Click(frmWizard, "CmdRun")
                                           CType(Field(frmWizard, "OptSecondary"), RadioButton).Checked = True
                                           NextToFinish(frmWizard, "cmdCancel")
                                       End Sub},
            {"MessageBoxForm", Sub(frmBox As Form)
                                   lstMessages.Add(CStr(Field(frmBox, "msgbox_text")))
                                   frmBox.DialogResult = DialogResult.OK
                               End Sub},
            {"Form", Sub(frmInputBox As Form)
                         frmInputBox.Controls.OfType(Of TextBox)().Single().Text = "HR template"
                         frmInputBox.DialogResult = DialogResult.OK
                     End Sub}}
        RunTask("RevokePermissions", objRevoke)
        Dim objDetails As New Dictionary(Of String, Action(Of Form)) From {
            {"frmPermissionsTemplate", Sub(frmTemplates As Form)
                                           For Each objItem As ListViewItem In CType(Field(frmTemplates, "lstSavedReports"), ListView).Items.Find("HR template", False)
                                               objItem.Selected = True
                                           Next
                                           Click(frmTemplates, "DetailsButton")
                                           frmTemplates.Visible = False
                                       End Sub}}
        Dim strDetails As String = String.Join("", RunTask("SavedTemplates", objDetails))

        Assert.Contains("Template already exists.", lstMessages)
        Assert.Contains("Task: HR template" & vbCrLf & "RevokeSharedFoldersList: , " & mShare & ", 0, False, False, Report255, " & vbCrLf & "RevokeAccountsList: , CORP\alice, Report255" & vbCrLf & "RevokeSelectedOrphanedSIDs: " & vbCrLf & "RevokeSelectedPermissions: Full Control" & vbCrLf & "RevokeSelectedAceTypes: Allow" & vbCrLf & "Revokeoptions: N, Y, N, Y, N, Y, N, N, N", strDetails)
        Assert.Contains("<Revoke permissions>" & vbCrLf & "Template Name: HR template", ActivityLog())
    End Sub

    <Fact>
    Public Sub Revoke_ATemplatesOrphanedSidRowWithNoSidGivesNoSidToRevoke()
        ' A revoke template's stored orphaned SIDs, one row of them with no SID, as the template's Edit reads them.
        Dim objData As Object = mShell.GetType("NtfsSecurityReports.StartupModule").GetField("GObj_DataHandler").GetValue(Nothing)
        objData.CheckDb("Permission Manager")
        Dim objConn As Object = CreateObject("ADODB.Connection")
        objConn.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objData.DbName("Permission Manager"))
        objConn.Execute("Insert into [tblRevokeSelectedOrphanedSIDs] ([TaskName], [SID]) values ('HR template', 'S-1-5-21-7-8-9-1104')")
        objConn.Execute("Insert into [tblRevokeSelectedOrphanedSIDs] ([TaskName]) values ('HR template')")
        objConn.Close()
        Dim lstSIDs As New List(Of String)
        Dim objArgs As Object() = {"HR template", lstSIDs}
        mShell.GetType("NtfsSecurityReports.ReportHelpers").GetMethod("GetSelectedOrphanedSIDsforRevoke").Invoke(Nothing, objArgs)

        Assert.Equal({"S-1-5-21-7-8-9-1104"}, CType(objArgs(1), List(Of String)))
    End Sub

    <Fact>
    Public Sub Templates_EditOfACopyAccountTemplateShowsItsChoicesAndFinishStoresAndRunsTheChange()
        ' "vC copy template" from the ribbon's wizard: two folders, from CORP\alice to CORP\bob and
        ' Everyone. Saved Templates, Edit: what the wizard shows, then the account to copy from changed
        ' to CORP\carol, Finish and Yes to running the changes; then Details.
        Dim strShare2 As String = mShare & "2"
        RunTask("CopyAccountPermissions", ReplaceWizard("vC copy template", {mShare, strShare2}, "CORP\alice", {"CORP\bob", "Everyone"}))
        Dim strShown As String = ""
        Dim lstMessages As New List(Of String)
        Dim strButton As String = "EditButton"
        Dim objSteps As New Dictionary(Of String, Action(Of Form)) From {
            {"frmPermissionsTemplate", Sub(frmTemplates As Form)
                                           CType(Field(frmTemplates, "lstSavedReports"), ListView).Items("vC copy template").Selected = True
                                           Click(frmTemplates, strButton)
                                           frmTemplates.Visible = False
                                       End Sub},
            {"frmReplacePermissionsWizard", Sub(frmWizard As Form)
                                                strShown = AllTexts(CType(Field(frmWizard, "PermissionsGrid"), DataGridView)) & AllTexts(CType(Field(frmWizard, "AccountsGrid"), DataGridView)) & "|From: " & CType(Field(frmWizard, "SearchTextBox"), TextBox).Text
                                                CType(Field(frmWizard, "SearchTextBox"), TextBox).Text = "CORP\carol"
                                                NextToFinish(frmWizard, "CancelButton")
                                            End Sub},
            {"MessageBoxForm", Sub(frmBox As Form)
                                   lstMessages.Add(CStr(Field(frmBox, "msgbox_text")))
                                   frmBox.DialogResult = DialogResult.Yes
                               End Sub}}
        RunTask("SavedTemplates", objSteps)
        strButton = "DetailsButton"
        Dim strDetails As String = String.Join("", RunTask("SavedTemplates", objSteps))
        Dim strHistory As String = HistoryTexts("PermissionsHistory")

        Assert.Contains("|" & mShare & "|Remove|" & strShare2 & "|Remove|", strShown)
        Assert.Contains("|corp\bob|CORP\bob||everyone|Everyone|", strShown)
        Assert.EndsWith("|From: CORP\alice", strShown)
        Assert.Contains("Search 'vC copy template' updated successfully. Do you want to run this Changes now?", lstMessages)
        Assert.Contains("ReplaceUserAccountsList: , CORP\carol, Report255", strDetails)
        Assert.Contains("|<Copy Account permissions> vC copy template|", strHistory)
        Assert.Contains("|Copy Permissions From: CORP\carol -> Copy Permissions To: corp\bob, everyone|" & mShare & ", " & strShare2 & "|", strHistory)
    End Sub

    ''' <summary>
    ''' The Grant wizard from the ribbon: the share and a second folder, CORP\alice and Everyone,
    ''' Modify (Allow), up to the run step, which actRunStep ends; a template is named "Grant template".
    ''' </summary>
    Private Function GrantWizard(ByVal actRunStep As Action(Of Form)) As Dictionary(Of String, Action(Of Form))
        Return New Dictionary(Of String, Action(Of Form)) From {
            {"GrantPermissionWizard", Sub(frmWizard As Form)
                                          CType(Field(frmWizard, "grdFolders"), DataGridView).Rows.Add(mShare)
                                          CType(Field(frmWizard, "grdFolders"), DataGridView).Rows.Add(mShare & "2")
                                          Click(frmWizard, "cmdCancel")
                                          CType(Field(frmWizard, "grdSelectedAccounts"), DataGridView).Rows.Add("CORP\alice", "User")
                                          CType(Field(frmWizard, "grdSelectedAccounts"), DataGridView).Rows.Add("Everyone", "Group")
                                          Click(frmWizard, "cmdCancel")
                                          CType(Field(frmWizard, "FolderTree"), TreeView).Nodes(1).Checked = True
                                          Click(frmWizard, "cmdCancel")
                                          Click(frmWizard, "cmdCancel")
                                          actRunStep(frmWizard)
                                      End Sub},
            {"Form", Sub(frmInputBox As Form)
                         frmInputBox.Controls.OfType(Of TextBox)().Single().Text = "Grant template"
                         frmInputBox.DialogResult = DialogResult.OK
                     End Sub}}
    End Function

    ''' <summary>What the Grant wizard shows as it opens: its grids' rows, ticked permissions, access type.</summary>
    Private Shared Function GrantWizardShows(ByVal frmWizard As Form) As String
        Dim lstShown As New List(Of String)
        For Each strGrid As String In {"grdFolders", "grdSelectedAccounts"}
            lstShown.AddRange(CType(Field(frmWizard, strGrid), DataGridView).Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)))
        Next
        lstShown.AddRange(CType(Field(frmWizard, "FolderTree"), TreeView).Nodes.Cast(Of TreeNode).Where(Function(n) n.Checked).Select(Function(n) n.Text))
        lstShown.Add(If(CType(Field(frmWizard, "InheritRadioButton"), RadioButton).Checked, "Deny", "Allow"))
        Return String.Join("|", lstShown)
    End Function

    <Fact>
    Public Sub Grant_TemplateEditShowsTheTemplateAndFinishStoresTheEditThatYesRuns()
        RunTask("GrantPermissions", GrantWizard(Sub(frmWizard As Form)
                                                    Click(frmWizard, "btnSavetemplate")
                                                    frmWizard.Visible = False
                                                End Sub))
        ' Saved Templates, Edit: CORP\alice removed and CORP\bob added, Finish; Yes to running it.
        ' Then Saved Templates' Details of it.
        Dim strShown As String = Nothing
        Dim lstMessages As New List(Of String)
        Dim objEdit As New Dictionary(Of String, Action(Of Form)) From {
            {"frmPermissionsTemplate", Sub(frmTemplates As Form)
                                           CType(Field(frmTemplates, "lstSavedReports"), ListView).Items("Grant template").Selected = True
                                           Click(frmTemplates, If(strShown Is Nothing, "EditButton", "DetailsButton"))
                                           frmTemplates.Visible = False
                                       End Sub},
            {"GrantPermissionWizard", Sub(frmWizard As Form)
                                          strShown = GrantWizardShows(frmWizard)
                                          Click(frmWizard, "cmdCancel")
                                          Dim objAccounts As DataGridView = CType(Field(frmWizard, "grdSelectedAccounts"), DataGridView)
                                          For Each objRow As DataGridViewRow In objAccounts.Rows
                                              objRow.Selected = (CStr(objRow.Cells(0).Value) = "CORP\alice")
                                          Next
                                          Click(frmWizard, "MoveDownButton")
                                          objAccounts.Rows.Add("CORP\bob", "User")
                                          NextToFinish(frmWizard, "cmdCancel")
                                      End Sub},
            {"MessageBoxForm", Sub(frmBox As Form)
                                   lstMessages.Add(CStr(Field(frmBox, "msgbox_text")))
                                   frmBox.DialogResult = DialogResult.Yes
                               End Sub}}
        RunTask("SavedTemplates", objEdit)
        Dim strDetails As String = String.Join("", RunTask("SavedTemplates", objEdit))
        Dim strHistory As String = HistoryTexts("PermissionsHistory")

        Assert.Equal("Click here to add shared folder|" & mShare & "|" & mShare & "2|Click here to add accounts|CORP\alice|Everyone|Modify|Allow", strShown)
        Assert.Contains("Search 'Grant template' updated successfully. Do you want to run this Changes now?", lstMessages)
        Assert.Contains("CORP\bob", strDetails)
        Assert.DoesNotContain("CORP\alice", strDetails)
        Assert.Contains("<Grant permissions>" & vbCrLf & "Template Name: Grant template", ActivityLog())
        Assert.Contains("|<Grant permissions> Grant template|", strHistory)
        Assert.Contains("|Everyone, CORP\bob|", strHistory)
    End Sub

    <Fact>
    Public Sub Grant_TaskEditShowsTheTaskAndFinishKeepsItsName()
        ' The task databases, as the program's start creates them.
        Dim objManagerData As Object = mShell.GetType("NtfsSecurityReports.StartupModule").GetField("Gobj_Manager_DataHandler").GetValue(Nothing)
        objManagerData.GStr_Path = mGlob.GStr_AppPath
        objManagerData.CheckDb("Schedule")
        objManagerData.CheckDb("TempScheduleInfo")
        RunTask("GrantPermissions", GrantWizard(Sub(frmWizard As Form)
                                                    CType(Field(frmWizard, "rdobtnSchedulelater"), RadioButton).Checked = True
                                                    CType(Field(frmWizard, "TxtTaskName"), TextBox).Text = "Grant task"
                                                    NextToFinish(frmWizard, "cmdCancel")
                                                End Sub))
        ' Scheduled Tasks' Edit on the task's node (the list itself needs the Task Scheduler), then Finish.
        Dim strShown As String = Nothing
        Dim objEdit As New Dictionary(Of String, Action(Of Form)) From {
            {"frmScheduleTask", Sub(frmTasks As Form)
                                    Dim objTree As TreeView = CType(Field(frmTasks, "tvwEnterprise"), TreeView)
                                    objTree.SelectedNode = objTree.Nodes.Add("Grant task", "Grant task")
                                    Run(frmTasks, "cmdEditServ_Click", frmTasks, EventArgs.Empty)
                                    frmTasks.Visible = False
                                End Sub},
            {"GrantPermissionWizard", Sub(frmWizard As Form)
                                          strShown = GrantWizardShows(frmWizard) & "|" & CType(Field(frmWizard, "TxtTaskName"), TextBox).Text & "|" & CType(Field(frmWizard, "rdobtnSchedulelater"), RadioButton).Checked
                                          NextToFinish(frmWizard, "cmdCancel")
                                      End Sub}}
        RunTask("ScheduledTasksManager", objEdit)

        Assert.Equal("Click here to add shared folder|" & mShare & "|" & mShare & "2|Click here to add accounts|CORP\alice|Everyone|Modify|Allow|Grant task|True", strShown)
        Dim objConnection As Object = CreateObject("ADODB.Connection")
        objConnection.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & objManagerData.DbName("Schedule"))
        Dim objTasks As Object = objConnection.Execute("Select [TaskName] from [tblScheduleMain]")
        Dim lstTasks As New List(Of String)
        Do Until objTasks.EOF
            lstTasks.Add(objTasks.Fields(0).Value)
            objTasks.MoveNext()
        Loop
        objConnection.Close()
        Assert.Equal({"Grant task"}, lstTasks)
    End Sub

    ''' <summary>
    ''' The Revoke wizard's steps: selected accounts' Allow Modify on the share and strShare2 and
    ''' their sub-folders, up to the run step.
    ''' </summary>
    Private Sub RevokeModifyOfSelectedAccounts(ByVal frmWizard As Form, ByVal strShare2 As String, ByVal ParamArray strAccounts() As String)
        CType(Field(frmWizard, "AccountModeRadioButton"), RadioButton).Checked = True
        Click(frmWizard, "cmdCancel")
        CType(Field(frmWizard, "SourceGrid"), DataGridView).Rows.Add(mShare, "", "")
        CType(Field(frmWizard, "SourceGrid"), DataGridView).Rows.Add(strShare2, "", "")
        CType(Field(frmWizard, "ReadOnlyCheckBox"), CheckBox).Checked = True
        Click(frmWizard, "cmdCancel")
        CType(Field(frmWizard, "DailyRadioButton"), RadioButton).Checked = True
        For Each strAccount As String In strAccounts
            CType(Field(frmWizard, "TargetGrid"), DataGridView).Rows.Add(strAccount)
        Next
        Click(frmWizard, "cmdCancel")
        CType(Field(frmWizard, "MonthlyRadioButton"), RadioButton).Checked = True
        CType(Field(frmWizard, "CheckableFolderTree"), TreeView).Nodes(1).Checked = True
        CType(Field(frmWizard, "IncludeSubfoldersCheckBox"), CheckBox).Checked = True
        Click(frmWizard, "cmdCancel")
    End Sub

    <Fact>
    Public Sub Revoke_RemoveTakesTheSelectedAccountOffTheList()
        ' The accounts step of the Revoke wizard: two accounts, the first selected, Remove.
        Dim strShown As String = Nothing
        RunTask("RevokePermissions", New Dictionary(Of String, Action(Of Form)) From {
            {"RevokePermissionWizard", Sub(frmWizard As Form)
                                           CType(Field(frmWizard, "AccountModeRadioButton"), RadioButton).Checked = True
                                           Click(frmWizard, "cmdCancel")
                                           CType(Field(frmWizard, "SourceGrid"), DataGridView).Rows.Add(mShare, "", "")
                                           Click(frmWizard, "cmdCancel")
                                           Dim objGrid As DataGridView = CType(Field(frmWizard, "TargetGrid"), DataGridView)
                                           objGrid.Rows.Add("CORP\alice")
                                           objGrid.Rows.Add("CORP\bob")
                                           objGrid.ClearSelection()
                                           objGrid.Rows(0).Selected = True
                                           Run(frmWizard, "RemoveAccountsClick", frmWizard, EventArgs.Empty)
                                           strShown = AllTexts(objGrid)
                                           frmWizard.Visible = False
                                       End Sub}})

        Assert.DoesNotContain("CORP\alice", strShown)
        Assert.Contains("CORP\bob", strShown)
    End Sub

    ''' <summary>What a Revoke wizard shows: its grids, ticked permissions and chosen options.</summary>
    Private Shared Function RevokeWizardShows(ByVal frmWizard As Form) As String
        Dim strOptions() As String = {"AccountModeRadioButton", "ReadOnlyCheckBox", "DailyRadioButton", "MonthlyRadioButton", "IncludeSubfoldersCheckBox", "AllowInheritCheckBox", "OptPrimary"}
        Return AllTexts(CType(Field(frmWizard, "SourceGrid"), Control)) & AllTexts(CType(Field(frmWizard, "TargetGrid"), Control)) &
            " ticked: " & String.Join(", ", CType(Field(frmWizard, "CheckableFolderTree"), TreeView).Nodes.Cast(Of TreeNode).Where(Function(n) n.Checked).Select(Function(n) n.Text)) &
            " options: " & String.Join(", ", strOptions.Where(Function(n) Field(frmWizard, n).Checked))
    End Function

    <Fact>
    Public Sub Revoke_SavedTemplatesEditShowsTheTemplateAndFinishStoresTheEditOverIt()
        Dim strShare2 As String = Directory.CreateDirectory(mShare & "2").FullName
        ' The template, saved from the ribbon's wizard: CORP\alice's and Everyone's Allow Modify.
        RunTask("RevokePermissions", New Dictionary(Of String, Action(Of Form)) From {
            {"RevokePermissionWizard", Sub(frmWizard As Form)
                                           RevokeModifyOfSelectedAccounts(frmWizard, strShare2, "CORP\alice", "Everyone")
                                           Click(frmWizard, "CmdRun")
                                           frmWizard.Visible = False
                                       End Sub},
            {"Form", Sub(frmInputBox As Form)
                         frmInputBox.Controls.OfType(Of TextBox)().Single().Text = "HR template"
                         frmInputBox.DialogResult = DialogResult.OK
                     End Sub}})
        ' Saved Templates, Edit: Everyone becomes CORP\bob, Run now, Finish; Yes to running the changes.
        Dim strShown As String = Nothing
        Dim lstMessages As New List(Of String)
        Dim objEdit As New Dictionary(Of String, Action(Of Form)) From {
            {"frmPermissionsTemplate", Sub(frmTemplates As Form)
                                           CType(Field(frmTemplates, "lstSavedReports"), ListView).Items("HR template").Selected = True
                                           Click(frmTemplates, "EditButton")
                                           frmTemplates.Visible = False
                                       End Sub},
            {"RevokePermissionWizard", Sub(frmWizard As Form)
                                           strShown = RevokeWizardShows(frmWizard)
                                           For Each objRow As DataGridViewRow In CType(Field(frmWizard, "TargetGrid"), DataGridView).Rows.Cast(Of DataGridViewRow).Where(Function(r) CStr(r.Cells(0).Value) = "Everyone")
                                               objRow.Cells(0).Value = "CORP\bob"
                                           Next
                                           CType(Field(frmWizard, "OptSecondary"), RadioButton).Checked = True
                                           NextToFinish(frmWizard, "cmdCancel")
                                       End Sub},
            {"MessageBoxForm", Sub(frmBox As Form)
                                   lstMessages.Add(CStr(Field(frmBox, "msgbox_text")))
                                   frmBox.DialogResult = DialogResult.Yes
                               End Sub}}
        RunTask("SavedTemplates", objEdit)
        Dim strDetails As String = String.Join("", RunTask("SavedTemplates", New Dictionary(Of String, Action(Of Form)) From {
            {"frmPermissionsTemplate", Sub(frmTemplates As Form)
                                           CType(Field(frmTemplates, "lstSavedReports"), ListView).Items("HR template").Selected = True
                                           Click(frmTemplates, "DetailsButton")
                                           frmTemplates.Visible = False
                                       End Sub}}))
        Dim strHistory As String = HistoryTexts("PermissionsHistory")

        Assert.Contains("|" & mShare & "|" & mShare & "|Remove|" & strShare2 & "|" & strShare2 & "|Remove|", strShown)
        Assert.Contains("|CORP\alice||Remove|Everyone||Remove|", strShown)
        Assert.EndsWith(" ticked: Modify options: AccountModeRadioButton, ReadOnlyCheckBox, DailyRadioButton, MonthlyRadioButton, IncludeSubfoldersCheckBox", strShown)
        Assert.Contains("Search 'HR template' updated successfully. Do you want to run this Changes now?", lstMessages)
        Assert.Contains("RevokeAccountsList: , CORP\alice, Report255, , CORP\bob, Report255", strDetails)
        Assert.Contains("|<Revoke permissions> HR template|", strHistory)
    End Sub

    <Fact>
    Public Sub Revoke_ScheduledTasksEditShowsTheTaskAndSavingKeepsItsName()
        Dim strShare2 As String = Directory.CreateDirectory(mShare & "2").FullName
        ' The task stores, as the program's start makes them.
        Dim objStartup As Type = mShell.GetType("NtfsSecurityReports.StartupModule")
        objStartup.GetField("Gobj_Manager_DataHandler").GetValue(Nothing).CheckDb("Filter")
        objStartup.GetField("GObj_DataHandler").GetValue(Nothing).CheckDb("TempScheduleInfo")
        ' A Task Scheduler of the test's own: registering succeeds, no task of the name exists yet.
        Dim strBin As String = Directory.CreateDirectory(Path.Combine(mDataFolder, "bin")).FullName
        File.WriteAllText(Path.Combine(strBin, "schtasks.exe"), "#!/bin/sh" & vbLf & "[ ""$1"" != /Query ]" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(strBin, "schtasks.exe") & """").WaitForExit()
        Dim strPath As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", strBin & Path.PathSeparator & strPath)
        ' Task "Revoke HR", stored with Run later: CORP\alice's Allow Modify. Then Scheduled Tasks: the
        ' task's node, Edit: its steps up to the run step, where CORP\alice becomes CORP\bob, Finish;
        ' then the task's node shows what is stored under its name.
        Dim strShown As String = Nothing
        Dim strSummary As String = Nothing
        Dim objSteps As New Dictionary(Of String, Action(Of Form)) From {
            {"RevokePermissionWizard", Sub(frmWizard As Form)
                                           If Field(frmWizard, "blnEditSchedule") Then
                                               For intStep As Integer = 1 To 4
                                                   Click(frmWizard, "cmdCancel")
                                               Next
                                               strShown = RevokeWizardShows(frmWizard) & " task: " & CType(Field(frmWizard, "TxtTaskName"), TextBox).Text
                                               CType(Field(frmWizard, "TargetGrid"), DataGridView).Rows(0).Cells(0).Value = "CORP\bob"
                                           Else
                                               RevokeModifyOfSelectedAccounts(frmWizard, strShare2, "CORP\alice")
                                               CType(Field(frmWizard, "OptPrimary"), RadioButton).Checked = True
                                               CType(Field(frmWizard, "TxtTaskName"), TextBox).Text = "Revoke HR"
                                           End If
                                           CType(Field(frmWizard, "txtRunas"), TextBox).Text = "CORP\admin"
                                           NextToFinish(frmWizard, "cmdCancel")
                                       End Sub},
            {"frmPassword", Sub(frmPassword As Form)
                                CType(Field(frmPassword, "txtUser"), TextBox).Text = "CORP\admin"
                                CType(Field(frmPassword, "txtPassword"), TextBox).Text = "secret"
                                CType(Field(frmPassword, "txtConfirm"), TextBox).Text = "secret"
                                Click(frmPassword, "cmdOK")
                            End Sub},
            {"frmScheduleTask", Sub(frmTasks As Form)
                                    Dim objTree As TreeView = CType(Field(frmTasks, "tvwEnterprise"), TreeView)
                                    Dim objTask As TreeNode = objTree.Nodes.Add("", "Scheduled Tasks").Nodes.Add("Revoke HR", "Revoke HR")
                                    objTree.SelectedNode = objTask
                                    Run(frmTasks, "cmdEditServ_Click", frmTasks, EventArgs.Empty)
                                    Run(frmTasks, "tvwEnterprise_NodeMouseClick", objTree, New TreeNodeMouseClickEventArgs(objTask, MouseButtons.Left, 1, 0, 0))
                                    strSummary = CType(Field(frmTasks, "SummaryTextBox"), Control).Text
                                    frmTasks.Visible = False
                                End Sub}}
        Dim strSaved As String
        Try
            RunTask("RevokePermissions", objSteps)
            strSaved = String.Join(vbLf, RunTask("ScheduledTasksManager", objSteps))
        Finally
            Environment.SetEnvironmentVariable("PATH", strPath)
        End Try

        Assert.Contains("|" & mShare & "|" & mShare & "|Remove|" & strShare2 & "|" & strShare2 & "|Remove|", strShown)
        Assert.Contains("|CORP\alice||Remove|", strShown)
        Assert.EndsWith(" ticked: Modify options: AccountModeRadioButton, ReadOnlyCheckBox, DailyRadioButton, MonthlyRadioButton, IncludeSubfoldersCheckBox, OptPrimary task: Revoke HR", strShown)
        Assert.Contains("'Revoke HR' has been updated.", strSaved)
        Assert.Contains("Task Name: Revoke HR", strSummary)
        Assert.Contains("Selected Security Principals:" & vbCrLf & " 1.CORP\bob" & vbCrLf & vbCrLf, strSummary)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        DisposeOpenForms(mShell)
    End Sub

    ''' <summary>The Modify Permissions window with its steps; each message box it shows is answered Yes.</summary>
    Private Sub RunModifyPermissions(ByVal objSteps As Action(Of Form))
        Dim tmrYes As New Timer With {.Interval = 300}
        AddHandler tmrYes.Tick, Sub()
                                    For Each frmBox As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible AndAlso f.GetType().Name = "MessageBoxForm").ToList()
                                        frmBox.DialogResult = DialogResult.Yes
                                    Next
                                End Sub
        Using frmModify As Form = CType(Activator.CreateInstance(mShell.GetType("NTFSSECURITYMANAGEMENTSUITE.frmModifyPermissions")), Form)
            frmModify.Show()
            tmrYes.Start()
            Try
                objSteps(frmModify)
            Finally
                tmrYes.Stop()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ModifyPermissions_AllowingInheritanceThatFailsIsRecordedAsFailed()
        ' A folder under Local Drives, Allow inheritance ticked; the ACL write is absent here.
        RunModifyPermissions(Sub(frmModify As Form)
                                 Dim objTree As TreeView = CType(Field(frmModify, "FolderTree"), TreeView)
                                 objTree.SelectedNode = objTree.Nodes.Add("Local Drives", "Local Drives").Nodes.Add(mShare, "Share", "Folder", "Folder")
                                 Dim chkInherit As CheckBox = CType(Field(frmModify, "InheritCheckBox"), CheckBox)
                                 chkInherit.Checked = True
                                 Run(frmModify, "OnInheritanceMouseClick", chkInherit, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
                             End Sub)
        Dim strHistory As String = HistoryTexts("PermissionsHistory")

        Assert.Contains("|Allow Inheritance|", strHistory)
        Assert.Contains("Task completed with the following errors.", strHistory)
        Assert.DoesNotContain("Task Completed Successfully", strHistory)
    End Sub

    <Fact>
    Public Sub ModifyPermissions_SpaceOnAnEmptiedPermissionGridDoesNothing()
        RunModifyPermissions(Sub(frmModify As Form)
                                 ' The reset and clear buttons empty the two permission grids.
                                 Run(frmModify, "ResetPermissionPanel", frmModify, EventArgs.Empty)
                                 Run(frmModify, "ClearPreviewRows", frmModify, EventArgs.Empty)
                                 Run(frmModify, "OnPermissionKeyDown", Field(frmModify, "DomainsGrid"), New KeyEventArgs(Keys.Space))
                                 Run(frmModify, "ToggleRightOnKeyDown", Field(frmModify, "PermissionsGrid"), New KeyEventArgs(Keys.Space))
                                 Assert.Equal(0, CType(Field(frmModify, "DomainsGrid"), DataGridView).Rows.Count + CType(Field(frmModify, "PermissionsGrid"), DataGridView).Rows.Count)
                             End Sub)
    End Sub

    <Fact>
    Public Sub SecurityViewer_AClickOrASpacePressTogglesTheInheritanceBoxesOnce()
        Using frmViewer As Form = CType(Activator.CreateInstance(mShell.GetType("NTFSSECURITYMANAGEMENTSUITE.frmPermissionsModifier")), Form)
            frmViewer.Show()
            For Each strBox As String In {"ApplyToAllCheckBox", "InheritanceCheckBox"}
                ' Enabled, as choosing an account does; the button and key messages as Windows sends them.
                Dim chkBox As CheckBox = CType(Field(frmViewer, strBox), CheckBox)
                chkBox.Enabled = True
                Dim objSend As Action(Of Integer, Integer, Integer) = Sub(intMsg, intWParam, intLParam)
                                                                          GetType(Control).GetMethod("WndProc", Members).Invoke(chkBox, {Message.Create(chkBox.Handle, intMsg, New IntPtr(intWParam), New IntPtr(intLParam))})
                                                                      End Sub
                objSend(&H201, 1, &H50005)
                objSend(&H202, 0, &H50005)
                Assert.True(chkBox.Checked, strBox)
                objSend(&H100, Keys.Space, 1)
                objSend(&H101, Keys.Space, 1)
                Assert.False(chkBox.Checked, strBox)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ModifyPermissions_OpensFullyWhenNoScanProfileIsSaved()
        ' The start makes the scan profile file; no profile is saved in it yet.
        CObj(mShell.GetType("NtfsSecurityReports.StartupModule").GetField("GObj_DataHandler").GetValue(Nothing)).CheckDb("SavedProfiles")
        RunModifyPermissions(Sub(frmModify As Form)
                                 Dim objTree As TreeView = CType(Field(frmModify, "FolderTree"), TreeView)
                                 Assert.Equal("Add new profile", objTree.Nodes("SCANROOTSlash").Nodes("SCANROOTempty").Text)
                                 ' The load goes on past the tree: the account to connect as is offered.
                                 Assert.NotEmpty(CType(Field(frmModify, "UserNameComboBox"), ComboBox).Items)
                             End Sub)
    End Sub

End Class
