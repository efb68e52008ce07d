Imports System.IO
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
''' <summary>
''' The Grant wizard's steps, as its C# twin (frmGrantPermissionWizard) runs them, on this
''' designer's controls: 1 shared folders (grdFolders), 2 accounts (grdSelectedAccounts),
''' 3 permissions (pnlPermissions), 4 assignment rules (pnlApplyRules), 5 run now or later
''' (pnlReportName), 6 summary (fraSummary). cmdOK is Back and cmdCancel is Next/Finish. Finish
''' fills the selection the main window hands to PermissionAnalyser.Collect("GrantRules").
''' </summary>
Partial Friend Class GrantPermissionWizard
    Inherits System.Windows.Forms.Form

    Private _currentStep As Short
    Private _finalStep As Short
    Private _isFinished As Boolean

    Private Sub GrantPermissionWizard_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GObj_DataHandler.CheckDb("Enumerator")
                GObj_DataHandler.CheckDb("ViewReport")
                GObj_DataHandler.CheckDb("Permission Manager")
            Else
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
                GObj_DataHandler.CheckSQLDBTables("ViewReport")
                GObj_DataHandler.CheckSQLDBTables("Permission Manager")
            End If
            If _permissionInfo Is Nothing Then _permissionInfo = New PermissionManagerinfo
            _permissionInfo.ReportKey = REPORT_ID
            If grdFolders.Columns.Count = 0 Then
                grdFolders.Columns.Add("SharedFolder", "Shared Folder/File")
                grdFolders.AllowUserToAddRows = False
                grdFolders.Rows.Add(AddFolderLinkText)
                grdFolders.Rows(0).Cells(0).Style.ForeColor = Color.Blue
            End If
            If grdSelectedAccounts.Columns.Count = 0 Then
                grdSelectedAccounts.Columns.Add("Account", "Account Name")
                grdSelectedAccounts.Columns.Add("Type", "Account Type")
                grdSelectedAccounts.AllowUserToAddRows = False
                grdSelectedAccounts.Rows.Add(AddAccountLinkText, "")
                grdSelectedAccounts.Rows(0).Cells(0).Style.ForeColor = Color.Blue
            End If
            ' Opened by the modify screen for one share: that share is the folder list.
            If IsLoadfromModify Then
                grdFolders.Rows.Add(Modifysharename)
                txtFolderPath.Enabled = False
            End If
            ReportHelpers.LoadSavedAccountProfiles(AccountComboBox)
            NoInheritRadioButton.Checked = True
            ScopeComboBox.Text = "This folder, subfolders and files"
            WriteRadioButton.Checked = True
            ' Saved Templates' Edit opens the template, Scheduled Tasks' Edit the task.
            If IsSearchLoaded Then LoadExistingSearch(SearchReportName)
            If blnEditSchedule AndAlso gTaskSettings.Mode <> "Create" Then LoadExistingTask(gTaskSettings.TaskName)
            Me.Text = "Grant Permissions Wizard"
            cmdOK.Text = "&Back"
            cmdCancel.Text = "&Next"
            cmdOK.Enabled = False
            cmdCancel.Enabled = True
            _finalStep = 6
            _currentStep = 1
            ShowStep()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, _wizardFormKey, "frmPowerSearch_Load")
        End Try
    End Sub

    Private Sub GrantPermissionWizard_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If Not _isFinished AndAlso _permissionInfo IsNot Nothing AndAlso _permissionInfo.IsDialogCancelled Then
            If MessageBox.Show("Are you sure you want to close the Grant Permissions wizard?", mVariables.GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.No Then
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub GrantPermissionWizard_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        IsInputAlreadyGiven = False
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        If _permissionInfo IsNot Nothing Then _permissionInfo.IsDialogCancelled = True
        Me.Close()
    End Sub

    Private Sub BackButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If _currentStep > 1 Then _currentStep = _currentStep - 1S
        cmdOK.Enabled = (_currentStep > 1)
        cmdCancel.Text = "&Next"
        ShowStep()
    End Sub

    ''' <summary>Next: the current step is checked first; Finish on the last step.</summary>
    Private Sub NextButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            If cmdCancel.Text = "&Finish" Then
                FinishWizard()
                Exit Sub
            End If
            If _currentStep = 1 And GridColumnValues(grdFolders).Count = 0 Then
                MsgBox("Add at least one shared folder/file", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                Exit Sub
            ElseIf _currentStep = 2 And GridColumnValues(grdSelectedAccounts).Count = 0 Then
                MsgBox("Add at least one account for granting permission", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                Exit Sub
            ElseIf _currentStep = 3 Then
                If CheckedPermissions().Count = 0 Then
                    MsgBox("Select at least one permission for granting permission", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
                If Not (NoInheritRadioButton.Checked Or InheritRadioButton.Checked) Then
                    MsgBox("Select at least one access control type", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
            ElseIf _currentStep = 4 Then
                If Not (AllowRadioButton.Checked Or WriteRadioButton.Checked) Then
                    MsgBox("Select at least one assignment rule from the list", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
                If RecursiveCheckBox.Checked And DenyRadioButton.Checked And Not (CustomRadioButton.Checked Or EveryoneRadioButton.Checked) Then
                    MsgBox("Select at least one option to block inheritance", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
            End If
            If _currentStep < _finalStep Then _currentStep = _currentStep + 1S
            cmdOK.Enabled = True
            ShowStep()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, _wizardFormKey, "cmdCancel_Click")
        End Try
    End Sub

    ''' <summary>Shows the panel of the current step; the summary is written on the last one.</summary>
    Private Sub ShowStep()
        Dim objPanels() As Control = {pnlFolders, pnlAccountsSelection, DetailsPanel, OptionsPanel, pnlReportName, fraSummary}
        For intIndex As Integer = 0 To objPanels.Length - 1
            objPanels(intIndex).Visible = (intIndex = _currentStep - 1)
        Next
        objPanels(_currentStep - 1).BringToFront()
        ProgressPanel.Visible = False
        If _currentStep = _finalStep Then
            LoadSummary()
            cmdCancel.Text = "&Finish"
        End If
    End Sub

    Private Function CheckedPermissions() As List(Of String)
        Dim lstPermissions As New List(Of String)
        For Each objNode As TreeNode In FolderTree.Nodes
            AddCheckedNodes(objNode, lstPermissions)
        Next
        Return lstPermissions
    End Function

    Private Sub AddCheckedNodes(ByVal objNode As TreeNode, ByVal lstTexts As List(Of String))
        If objNode.Checked Then lstTexts.Add(objNode.Text)
        For Each objChild As TreeNode In objNode.Nodes
            AddCheckedNodes(objChild, lstTexts)
        Next
    End Sub

    Private Function GridColumnValues(ByVal objGrid As DataGridView) As List(Of String)
        Dim lstValues As New List(Of String)
        For Each objRow As DataGridViewRow In objGrid.Rows
            If Not objRow.IsNewRow AndAlso Not ISEmpty(objRow.Cells(0).Value & "") AndAlso Not CStr(objRow.Cells(0).Value).StartsWith("Click here") Then lstValues.Add(Trim(objRow.Cells(0).Value))
        Next
        Return lstValues
    End Function

    ''' <summary>The choices in the order of the steps, before Finish.</summary>
    Private Sub LoadSummary()
        OptionsTextBox.Clear()
        ReportHelpers.MakeBold("Shared folder(s)/file(s):" & vbCrLf, OptionsTextBox)
        For Each strFolder As String In GridColumnValues(grdFolders)
            ReportHelpers.MakeNormal(Space(1) & strFolder & vbCrLf, OptionsTextBox)
        Next
        ReportHelpers.MakeBold(vbCrLf & "Accounts:" & vbCrLf, OptionsTextBox)
        For Each strAccount As String In GridColumnValues(grdSelectedAccounts)
            ReportHelpers.MakeNormal(Space(1) & strAccount & vbCrLf, OptionsTextBox)
        Next
        ReportHelpers.MakeBold(vbCrLf & "Permissions:" & vbCrLf, OptionsTextBox)
        ReportHelpers.MakeNormal(Space(1) & String.Join(", ", CheckedPermissions()) & vbCrLf, OptionsTextBox)
        ReportHelpers.MakeBold(vbCrLf & "Access Control Type:" & vbCrLf, OptionsTextBox)
        ReportHelpers.MakeNormal(IIf(InheritRadioButton.Checked, "Deny", "Allow") & vbCrLf, OptionsTextBox)
        ReportHelpers.MakeBold(vbCrLf & "Apply to:" & vbCrLf, OptionsTextBox)
        ReportHelpers.MakeNormal(Space(1) & ScopeComboBox.Text & vbCrLf, OptionsTextBox)
    End Sub

    ''' <summary>
    ''' Finish: the selection object gets the folders, accounts, permissions, access type, scope and
    ''' the assignment and inheritance rules. Run now: the run is no longer cancelled. Run later: the
    ''' task is stored for the scheduled runner instead and nothing is applied now (an edited task is
    ''' marked changed for Scheduled Tasks). A template opened by Saved Templates' Edit is stored
    ''' again under its name.
    ''' </summary>
    Private Sub FinishWizard()
        CollectChoices()
        If rdobtnSchedulelater.Checked Then
            If Not ScheduleGrantTask() Then Exit Sub
            If blnEditSchedule Then gTaskSettings.IsDirty = True
        Else
            _permissionInfo.IsDialogCancelled = False
        End If
        If IsSearchLoaded Then SaveGrantTemplate(SearchReportName)
        _isFinished = True
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CollectChoices()
        With _permissionInfo
            .SharedFolderList = GridColumnValues(grdFolders)
            .SelectedAccounts = GridColumnValues(grdSelectedAccounts)
            .ApplyPermissions = CheckedPermissions()
            .SelectedAceTypes = IIf(InheritRadioButton.Checked, "Deny", "Allow")
            .SelectedAceTypeList = New List(Of String) From {.SelectedAceTypes}
            .SelectedApplyonto = ScopeComboBox.Text
            .ApplyImmediate = ApplyToSubfoldersCheckBox.Checked
            .ResetAllPermissions = AllowRadioButton.Checked
            .ResetExistAccPermissions = WriteRadioButton.Checked And OwnerRadioButton.Checked
            .AddwithExistAccPermissions = WriteRadioButton.Checked And Not OwnerRadioButton.Checked
            .RemoveChildExplicity = EnableCheckBox.Checked
            .IncludeDescendants = ShowHiddenCheckBox.Checked
            .AllowInheritance = RecursiveCheckBox.Checked And ReadRadioButton.Checked
            .CopyInheritance = RecursiveCheckBox.Checked And DenyRadioButton.Checked And CustomRadioButton.Checked
            .RemoveInheritance = RecursiveCheckBox.Checked And DenyRadioButton.Checked And EveryoneRadioButton.Checked
            .SearchReportName = SearchReportName
        End With
    End Sub

    ''' <summary>Run later: the task runs as the current user unless another account is given.</summary>
    Private Sub rdobtnSchedulelater_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdobtnSchedulelater.CheckedChanged
        If rdobtnSchedulelater.Checked And ISEmpty(txtRunas.Text) Then txtRunas.Text = Environment.UserDomainName & "\" & Environment.UserName
    End Sub

    ''' <summary>
    ''' Save As Template...: the choices are stored under the name asked for in the template tables
    ''' Saved Templates lists (tblGrantSearchReports and the tblGrant settings), and the run is
    ''' recorded under that name.
    ''' </summary>
    Private Sub btnSavetemplate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSavetemplate.Click
        Dim strName As String = Trim(InputBox("Template name:", mVariables.GStr_MsgCap))
        If strName = "" Then Exit Sub
        If ReportHelpers.LoadSavedReportsforGrant(PERMISSION_MANAGER).ContainsKey(strName) Then
            MsgBox("Template already exists.", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
            Exit Sub
        End If
        CollectChoices()
        SaveGrantTemplate(strName)
        SearchReportName = strName
    End Sub

    ''' <summary>The collected choices stored under a template name in the tblGrant template tables.</summary>
    Private Sub SaveGrantTemplate(ByVal strName As String)
        Dim strTables() As String = {"SharedFoldersList", "AccountsList", "SelectedPermissions", "SelectedAceTypes", "SelectedApplyontoOption", "SelectedApplyRules"}
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            SaveGrantSettings(GObj_DataHandler.DbName(PERMISSION_MANAGER), "", strName, "tblGrantSearchReports", "[Description]", "", "tblGrant", strTables, "[Name]")
        Else
            SaveGrantSettings(GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER), "PermissionManager", strName, "tblGrantSearchReports", "[Description]", "", "tblGrant", strTables, "[Name]")
        End If
    End Sub

    ''' <summary>
    ''' Run later: the task is stored under its name in the manager's task database, where the
    ''' scheduled runner (NTFSManagerSchedule.exe, given the name) reads it: tblScheduleMain (kind
    ''' "Grant Permissions"), tblManagerScheduledReports (its CSV report in the export folder) and
    ''' the tblManager settings; Schedules.XML names its back end. It is then registered with the
    ''' Task Scheduler to start the runner (a refusal is shown and logged).
    ''' </summary>
    Private Function ScheduleGrantTask() As Boolean
        Dim strTaskName As String = Trim(TxtTaskName.Text)
        If ISEmpty(strTaskName) Then
            MsgBox("Enter a task name.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            Return False
        End If
        Dim strTables() As String = {"SharedFoldersList", "AccountsList", "Permissions", "AceTypes", "ApplyontoOption", "SelectedApplyRules"}
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            SaveGrantSettings(Gobj_Manager_DataHandler.DbName(MANAGER_INFO_DB), "", strTaskName, "tblScheduleMain", "[TaskType]", GRANT_PERMISSIONS, "tblManager", strTables, "[Permissions]")
            CheckandCreateTaskSettings(CurrentPath("Schedules.XML", True), strTaskName, "MDB", False)
        Else
            SaveGrantSettings(ADConnectionManager.GetSQLDBName, ADConnectionManager.GetSQLTablesName & "Info", strTaskName, "tblScheduleMain", "[TaskType]", GRANT_PERMISSIONS, "tblManager", strTables, "[Permissions]")
            CheckandCreateTaskSettings(CurrentPath("Schedules.XML", True), strTaskName, "SQL", ADConnectionManager.SQLDatabaseCreation = mGlob.SQLDatabaseCreation.ALREADY_EXISTS)
        End If
        ReportHelpers.SaveScheduledTask(strTaskName, Trim(txtRunas.Text), "", cboScheduleTask.Text, Today.Add(dtpStartTime.Value.TimeOfDay), 1, "", mGlob.MANAGER_SCHEDULER_NAME)
        Return True
    End Function

    ''' <summary>
    ''' The choices under a name, its earlier rows replaced: the name's row in strMainTable (its
    ''' column strMainColumn holding strMainValue), then strPrefix and each of strTables in this
    ''' order: folders, accounts, permissions (column strPermissionColumn), access type, Apply onto
    ''' (Mode "Y" when only this container), assignment rules ("Y"/"N"). A task (tblManager) also
    ''' gets its report row in tblManagerScheduledReports.
    ''' </summary>
    Private Sub SaveGrantSettings(ByVal strDBName As String, ByVal strSQLPrefix As String, ByVal strName As String, ByVal strMainTable As String, ByVal strMainColumn As String, ByVal strMainValue As String, ByVal strPrefix As String, ByVal strTables() As String, ByVal strPermissionColumn As String)
        Dim objConn As Object = Nothing
        Dim blnOpen As Boolean
        Dim strInsert As String = "INSERT INTO [" & strSQLPrefix & "{0}] ({1}) VALUES ({2})"
        ' The grant report, as the manager names it (019's GetReportName) and the runner reads it.
        Const GRANT_REPORT_ID As String = "Report211"
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConn = CreateObject("ADODB.Connection")
                blnOpen = ReportHelpers.OpenConnection(objConn, strDBName)
            Else
                blnOpen = ReportHelpers.OpenDBConnectionEx(objConn, strDBName)
            End If
            If Not blnOpen Then Exit Sub
            Dim lstTables As New List(Of String) From {strMainTable}
            For Each strTable As String In strTables
                lstTables.Add(strPrefix & strTable)
            Next
            If strPrefix = "tblManager" Then lstTables.Add("tblManagerScheduledReports")
            For Each strTable As String In lstTables
                ReportHelpers.ExecuteTaskSQL(objConn, "DELETE FROM [" & strSQLPrefix & strTable & "] WHERE [TaskName] = ?", strName)
            Next
            ReportHelpers.ExecuteTaskSQL(objConn, String.Format(strInsert, strMainTable, "[TaskName], " & strMainColumn, "?, ?"), strName, strMainValue)
            With _permissionInfo
                For Each strFolder As String In .SharedFolderList
                    Dim strServer As String = String.Empty
                    mGlob.GetComputerNameFromUncPath(strFolder, strServer)
                    ReportHelpers.ExecuteTaskSQL(objConn, String.Format(strInsert, strPrefix & strTables(0), "[TaskName], [ReportID], [ServerName], [Folder Path]", "?, ?, ?, ?"), strName, GRANT_REPORT_ID, strServer, strFolder)
                Next
                For Each objRow As DataGridViewRow In grdSelectedAccounts.Rows
                    If .SelectedAccounts.Contains(Trim(objRow.Cells(0).Value & "")) Then ReportHelpers.ExecuteTaskSQL(objConn, String.Format(strInsert, strPrefix & strTables(1), "[TaskName], [ReportID], [ServerName], [Account Name]", "?, ?, ?, ?"), strName, GRANT_REPORT_ID, objRow.Tag & "", Trim(objRow.Cells(0).Value))
                Next
                For Each strPermission As String In .ApplyPermissions
                    ReportHelpers.ExecuteTaskSQL(objConn, String.Format(strInsert, strPrefix & strTables(2), "[TaskName], " & strPermissionColumn, "?, ?"), strName, strPermission)
                Next
                ReportHelpers.ExecuteTaskSQL(objConn, String.Format(strInsert, strPrefix & strTables(3), "[TaskName], [Name]", "?, ?"), strName, .SelectedAceTypes)
                ReportHelpers.ExecuteTaskSQL(objConn, String.Format(strInsert, strPrefix & strTables(4), "[TaskName], [Name], [Mode]", "?, ?, ?"), strName, .SelectedApplyonto, IIf(.ApplyImmediate, "Y", "N"))
                ReportHelpers.ExecuteTaskSQL(objConn, String.Format(strInsert, strPrefix & strTables(5), "[TaskName], [ResetAllAccountMode], [ResetExistAccountMode], [ModifyExistAccountMode], [RemoveExplicitAccount], [IncludeDescendants], [AllowInheritance], [CopyInheritance], [RemoveInheritance]", "?, ?, ?, ?, ?, ?, ?, ?, ?"), strName, _
                    IIf(.ResetAllPermissions, "Y", "N"), IIf(.ResetExistAccPermissions, "Y", "N"), IIf(.AddwithExistAccPermissions, "Y", "N"), IIf(.RemoveChildExplicity, "Y", "N"), IIf(.IncludeDescendants, "Y", "N"), IIf(.AllowInheritance, "Y", "N"), IIf(.CopyInheritance, "Y", "N"), IIf(.RemoveInheritance, "Y", "N"))
            End With
            If strPrefix = "tblManager" Then ReportHelpers.ExecuteTaskSQL(objConn, String.Format(strInsert, "tblManagerScheduledReports", "[TaskName], [Report Name], [Export], [Export Path], [Export Format]", "?, ?, ?, ?, ?"), strName, GRANT_REPORT_ID, "Y", CurrentPath("Export", True), "CSV")
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, _wizardFormKey, "SaveGrantSettings")
        Finally
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then ReportHelpers.CloseConnection(objConn) Else ReportHelpers.CloseDBConnectionEx(objConn)
        End Try
    End Sub

    ''' <summary>Adds the typed UNC path of a shared folder or file (evaluation: five folders).</summary>
    Private Sub cmdAddFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddFolder.Click
        Dim strFolder As String = Trim(txtFolderPath.Text)
        If Microsoft.VisualBasic.Right(strFolder, 1) = "\" Then strFolder = Mid(strFolder, 1, Len(strFolder) - 1)
        If ReportHelpers.IsValidUNCPath(strFolder) = False Then
            MsgBox("The shared folder/file UNC path is incorrect.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            Exit Sub
        End If
        If ReportHelpers.ListItemPresentBR(grdFolders, strFolder) Then
            MsgBox("The specified shared folder/file UNC path already exists in the list.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            Exit Sub
        End If
        If gFennodexEvalType = FENNODEXEvalType.Evaluation And GridColumnValues(grdFolders).Count >= 5 Then
            MsgBox("The Evaluation version only allows to use 5 shared folders", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
            Exit Sub
        End If
        If Directory.Exists(strFolder) = False And File.Exists(strFolder) = False Then
            MsgBox("Unable to access """ & strFolder & """", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            Exit Sub
        End If
        grdFolders.Rows.Add(strFolder)
        txtFolderPath.Text = vbNullString
    End Sub

    Private Sub txtFolderPath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFolderPath.TextChanged
        cmdAddFolder.Enabled = (Len(Trim(txtFolderPath.Text)) > 0)
    End Sub

    Private Const AddFolderLinkText As String = "Click here to add shared folder"
    Private Const AddAccountLinkText As String = "Click here to add accounts"

    ''' <summary>The folder grid's link row opens the share picker; the chosen shares are added.</summary>
    Private Sub grdFolders_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grdFolders.CellClick
        If e.RowIndex < 0 OrElse CStr(grdFolders.Rows(e.RowIndex).Cells(0).Value & "") <> AddFolderLinkText Then Exit Sub
        Try
            If _searchInfo Is Nothing Then _searchInfo = New SearchInfo
            _searchInfo.ReportID = REPORT_ID
            _searchInfo.IsPermissionsReport = True
            _searchInfo.ReferenceGridView = grdFolders
            _searchInfo.EnumObjectType = "Reports-Enumeration-Shares"
            Dim objSharesByServer As New NTFSSECURITYMANAGEMENTSUITE.frmShareFolderSelection
            objSharesByServer.OBJReportInfo = _searchInfo
            If objSharesByServer.ShowDialog() = System.Windows.Forms.DialogResult.OK AndAlso objSharesByServer.colSharedFoldersInfo IsNot Nothing Then
                For Each objFolderInfo As SharedFolderInfo In objSharesByServer.colSharedFoldersInfo
                    If Not ReportHelpers.ListItemPresentBR(grdFolders, objFolderInfo.SharedFolderName) Then
                        If gFennodexEvalType = FENNODEXEvalType.Evaluation And GridColumnValues(grdFolders).Count >= 5 Then
                            MsgBox("The Evaluation version only allows to use 5 shared folders", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                            Exit For
                        End If
                        grdFolders.Rows.Add(objFolderInfo.SharedFolderName)
                    End If
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, _wizardFormKey, "AddServer_Click")
        End Try
    End Sub

    ''' <summary>
    ''' The accounts grid's link row opens the account picker; its checked account nodes (tag
    ''' "*$^&amp;@type") are added with their type.
    ''' </summary>
    Private Sub grdSelectedAccounts_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grdSelectedAccounts.CellClick
        If e.RowIndex < 0 OrElse CStr(grdSelectedAccounts.Rows(e.RowIndex).Cells(0).Value & "") <> AddAccountLinkText Then Exit Sub
        Try
            Dim objAccLoadDlg As New NTFSSECURITYMANAGEMENTSUITE.frmAccLoadDlg()
            If objAccLoadDlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                Dim objTree As TreeView = IIf(objAccLoadDlg.FileServerTabs.SelectedIndex = 0, objAccLoadDlg.tvwUserListServers, objAccLoadDlg.ScanProfilesTree)
                For Each objNode As TreeNode In objTree.Nodes
                    AddCheckedAccountNodes(objNode)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, _wizardFormKey, "cmdBrowse_Click")
        End Try
    End Sub

    Private Sub AddCheckedAccountNodes(ByVal objNode As TreeNode)
        Dim strTag As String = CStr(objNode.Tag & "")
        If (objNode.Checked Or objNode.ImageKey = "checked1") And strTag.StartsWith("*$^&@") Then
            If Not ReportHelpers.ListItemPresentBR(grdSelectedAccounts, objNode.Text) Then grdSelectedAccounts.Rows.Add(objNode.Text, strTag.Replace("*$^&@", "").Trim())
        End If
        For Each objChild As TreeNode In objNode.Nodes
            AddCheckedAccountNodes(objChild)
        Next
    End Sub

    Private Sub RemoveAccountButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MoveDownButton.Click
        For Each objRow As DataGridViewRow In grdSelectedAccounts.SelectedRows
            If Not objRow.IsNewRow AndAlso CStr(objRow.Cells(0).Value & "") <> AddAccountLinkText Then grdSelectedAccounts.Rows.Remove(objRow)
        Next
    End Sub

End Class
End Namespace
