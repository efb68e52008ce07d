Imports System.IO
Imports System.Security.AccessControl
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Friend Class RevokePermissionWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>The orphaned SIDs chosen for removal (orphaned-SID screen, frmOrphanedSID).</summary>
    Private _SelectedOrphanedSID As New List(Of String)

    Private Const AddSharedFolderLinkText As String = "Click here to add shared folder"

    ''' <summary>
    ''' Opening the wizard: its tables are checked, the grids get their columns (the shared folder
    ''' grid its "Click here to add shared folder" link row), the scan profiles are listed and the
    ''' first step is shown with Back disabled (cmdOK is Back, cmdCancel is Next).
    ''' </summary>
    Private Sub RevokePermissionWizard_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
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
            If _permissionManagerInfo Is Nothing Then _permissionManagerInfo = New PermissionManagerinfo
            _permissionManagerInfo.ReportKey = REPORT_ID
            If _searchInfo Is Nothing Then _searchInfo = New SearchInfo
            If OrphanedSID Is Nothing Then OrphanedSID = New List(Of String)
            If _credentials Is Nothing Then _credentials = New ReportSettings

            If SourceGrid.Columns.Count = 0 Then
                SourceGrid.Columns.Add("SharedFolder", "Shared Folder/File")
                SourceGrid.Columns.Add("Domain", "Domain")
                SourceGrid.Columns.Add("Remove", "")
                SourceGrid.AllowUserToAddRows = False
                SourceGrid.Rows.Add(AddSharedFolderLinkText)
                SourceGrid.Rows(0).Cells(0).Style.ForeColor = Color.Blue
            End If
            If TargetGrid.Columns.Count = 0 Then
                TargetGrid.Columns.Add("Account", "Account")
                TargetGrid.Columns.Add("Type", "Type")
                TargetGrid.Columns.Add("Remove", "")
            End If
            ReportHelpers.LoadSavedProfiles(FolderLevelComboBox)
            If IsSearchLoaded Then
                LoadExistingSearch(SearchReportName)
            ElseIf blnEditSchedule Then
                LoadExistingTask()
            End If

            Me.Text = "Revoke Permissions Wizard"
            TempReportName = Microsoft.VisualBasic.Compatibility.VB6.Support.Format(Today, "yyyy-mm-dd") & " " & Replace(CStr(TimeOfDay), ":", ".")
            cmdOK.Text = "&Back"
            cmdCancel.Text = "&Next"
            cmdOK.Enabled = False
            cmdCancel.Enabled = True
            _finalFrame = 6
            _currentFrame = 1
            ToggleFrames()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "frmRevokePermissionWizard_Load")
        End Try
    End Sub

    ''' <summary>
    ''' Saved Templates' Edit: the template's choices (folders with their scope and levels, accounts,
    ''' orphaned SIDs, permissions, access types, revoke options; replacing, the new access type and
    ''' Apply onto) fill the steps the user fills. Its description is kept for saving it again.
    ''' </summary>
    Private Sub LoadExistingSearch(ByVal strReportName As String)
        Dim blnOptions(8) As Boolean
        Dim blnSubFolders, blnFiles, blnApplyMode As Boolean
        Dim strUserProfile As String = "", strShareProfile As String = "", strAceType As String = "", strApplyonto As String = ""
        Dim lstFolders As New List(Of String), lstPermissions As New List(Of String), lstAceTypes As New List(Of String)
        Try
            ReportHelpers.GetReportDetailsforRevoke(strReportName, False, strUserProfile, strShareProfile, ReportDescription)
            ReportHelpers.GetSavedSearchShareFolderListforRevoke(strReportName, lstFolders, blnSubFolders, blnFiles)
            ReportHelpers.GetSelectedRevokeLevels(strReportName, ApplyUptoNlevel, ApplyonNlevel, ApplyafterNlevel, ApplyLeafNodes, Subfolderlevel, RevokeSuffix)
            For Each strAccount As String In ReportHelpers.GetSelectedAccountsForRevoke(strReportName)
                AddAccountRow(TargetGrid, strAccount, "", "")
            Next
            ReportHelpers.GetSelectedOrphanedSIDsforRevoke(strReportName, SelectedOrphanedSID)
            ReportHelpers.GetSelectedPermissionsforRevoke(strReportName, lstPermissions)
            ReportHelpers.GetSelectedAceListforRevoke(strReportName, lstAceTypes)
            ReportHelpers.GetSelectedRevokeOptions(strReportName, blnOptions(0), blnOptions(1), blnOptions(2), blnOptions(3), blnOptions(4), blnOptions(5), blnOptions(6), blnOptions(7), blnOptions(8))
            ReportHelpers.GetSelectedAceListforReplacePerm(strReportName, strAceType)
            ReportHelpers.GetSelectedApplyontooptionforReplacePerm(strReportName, strApplyonto, blnApplyMode)
            ShowRevokeSettings(lstFolders, blnSubFolders, blnFiles, lstPermissions, lstAceTypes, blnOptions, strAceType, strApplyonto, blnApplyMode)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "LoadExistingSearch")
        End Try
    End Sub

    ''' <summary>
    ''' Scheduled Tasks' Edit: the task's choices, staged in the temporary task store (its folders
    ''' read from the task store), fill the same steps, Run later is chosen and the run-later step
    ''' keeps the task's name, so saving writes the task under it.
    ''' </summary>
    Private Sub LoadExistingTask()
        Dim strTaskName As String = gTaskSettings.TaskName
        Dim strDBName As String = Gobj_Manager_DataHandler.DbName("TempScheduleInfo")
        Dim strResName As String = String.Empty
        Dim blnOptions(8) As Boolean
        Dim blnSubFolders, blnFiles, blnApplyMode As Boolean
        Dim strAceType As String = "", strApplyonto As String = ""
        Dim lstFolders As New List(Of String), lstPermissions As New List(Of String), lstAceTypes As New List(Of String)
        Try
            If ADConnectionManager.BackEndDatabase <> mGlob.backendDatabase.MSAccess Then
                strDBName = Gobj_Manager_DataHandler.SingleSQLDbName("TempScheduleInfo")
                strResName = Gobj_Manager_DataHandler.GetTableResName("TempScheduleInfo")
            End If
            ReportHelpers.GetManagerRevokeShareFolderListSchedule(New TreeNode With {.Name = strTaskName}, lstFolders, blnSubFolders, blnFiles)
            ReportHelpers.LoadRevokeFolderLevelsForTaskScheduler(ApplyUptoNlevel, ApplyonNlevel, ApplyafterNlevel, ApplyLeafNodes, Subfolderlevel, RevokeSuffix, strTaskName, REPORT_ID, strDBName, strResName)
            ReportHelpers.LoadRevokeFolderSearchForTaskScheduler(_permissionManagerInfo.SearchStartStringList, _permissionManagerInfo.SearchEndStringList, strTaskName, REPORT_ID, strDBName, strResName)
            ReportHelpers.LoadAccountsListForRevokeTaskSchedulerBR(TargetGrid, strTaskName, REPORT_ID, strDBName, strResName)
            ReportHelpers.LoadOrphanedAccountsForRevokeTaskScheduler(SelectedOrphanedSID, strTaskName, REPORT_ID, strDBName, strResName)
            ReportHelpers.LoadPermissionsforRevokeTaskScheduler(lstPermissions, strTaskName, REPORT_ID, strDBName, strResName)
            ReportHelpers.LoadAceTypeListForRevokeTaskScheduler(lstAceTypes, strTaskName, REPORT_ID, strDBName, strResName)
            ReportHelpers.LoadSelectedRevokeOptionsForTaskScheduler(blnOptions(1), blnOptions(0), blnOptions(2), blnOptions(3), blnOptions(4), blnOptions(5), blnOptions(6), blnOptions(7), strTaskName, REPORT_ID, strDBName, strResName, blnOptions(8))
            ReportHelpers.LoadAceTypeListForReplacePermTaskScheduler(strAceType, strTaskName, REPORT_ID, strDBName, strResName)
            ReportHelpers.LoadApplyOntoForReplacePermTaskScheduler(strApplyonto, blnApplyMode, strTaskName, REPORT_ID, strDBName, strResName)
            ShowRevokeSettings(lstFolders, blnSubFolders, blnFiles, lstPermissions, lstAceTypes, blnOptions, strAceType, strApplyonto, blnApplyMode)
            OptPrimary.Checked = True
            TxtTaskName.Text = strTaskName
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "LoadExistingTask")
        End Try
    End Sub

    ''' <summary>
    ''' Stored choices shown in the steps. blnOptions are the revoke options in the order
    ''' GetSelectedRevokeOptions reads them: all accounts (first option), selected accounts, all
    ''' accounts with explicit permissions, selected accounts, all permissions, selected
    ''' permissions, exact match, orphaned SIDs, replace (third option). The folders are added as
    ''' the share picker adds them (up to the evaluation limit); the permissions are ticked in the
    ''' tree the mode uses.
    ''' </summary>
    Private Sub ShowRevokeSettings(ByVal lstFolders As List(Of String), ByVal blnSubFolders As Boolean, ByVal blnFiles As Boolean, ByVal lstPermissions As List(Of String), ByVal lstAceTypes As List(Of String), ByVal blnOptions() As Boolean, ByVal strReplaceAceType As String, ByVal strApplyonto As String, ByVal blnApplyMode As Boolean)
        Dim blnLimitReached As Boolean
        FolderModeRadioButton.Checked = blnOptions(0)
        AccountModeRadioButton.Checked = blnOptions(1) Or blnOptions(2) Or blnOptions(7)
        OptInherit.Checked = blnOptions(8)
        For Each strFolder As String In lstFolders
            FnAddTextToListView(SourceGrid, strFolder, _accountCollection, "", blnLimitReached)
            If blnLimitReached Then Exit For
        Next
        fnAdjustColumns()
        ReadOnlyCheckBox.Checked = blnSubFolders
        AuditCheckBox.Checked = blnFiles
        OnceRadioButton.Checked = blnOptions(2)
        DailyRadioButton.Checked = blnOptions(1)
        ScheduleRadioButton.Checked = blnOptions(7)
        WeeklyRadioButton.Checked = blnOptions(4)
        MonthlyRadioButton.Checked = blnOptions(5)
        InheritPermissionsCheckBox.Checked = blnOptions(6)
        CheckStoredPermissions(If(blnOptions(8), FolderTree, CheckableFolderTree).Nodes, lstPermissions)
        ' The access types as GetSelectedAceType stores them: Allow, Deny or Both.
        IncludeSubfoldersCheckBox.Checked = lstAceTypes.Contains("Both") Or lstAceTypes.Contains(IncludeSubfoldersCheckBox.Text.Replace("&", ""))
        AllowInheritCheckBox.Checked = lstAceTypes.Contains("Both") Or lstAceTypes.Contains(AllowInheritCheckBox.Text.Replace("&", ""))
        ' The designer's OptDenyAccess is the "Allow" button, OptAllowAccess the "Deny" one.
        OptDenyAccess.Checked = (strReplaceAceType = OptDenyAccess.Text.Replace("&", ""))
        OptAllowAccess.Checked = (strReplaceAceType = OptAllowAccess.Text.Replace("&", ""))
        If blnOptions(8) Then
            CboScope.Text = strApplyonto
            ChkInheritance.Checked = blnApplyMode
        End If
    End Sub

    ''' <summary>The nodes (and their children) whose text is a stored permission are ticked.</summary>
    Private Sub CheckStoredPermissions(ByVal objNodes As TreeNodeCollection, ByVal lstPermissions As List(Of String))
        For Each objNode As TreeNode In objNodes
            If lstPermissions.Contains(objNode.Text) Then objNode.Checked = True
            CheckStoredPermissions(objNode.Nodes, lstPermissions)
        Next
    End Sub

    ''' <summary>Closing a wizard that was not finished asks first; No keeps it open.</summary>
    Private Sub RevokePermissionWizard_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As FormClosingEventArgs) Handles Me.FormClosing
        If Not _isClosing AndAlso _permissionManagerInfo IsNot Nothing AndAlso _permissionManagerInfo.IsDialogCancelled Then
            If MessageBox.Show("Are you sure you want to close the Revoke Permissions wizard?", mVariables.GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.No Then
                eventArgs.Cancel = True
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            End If
        End If
    End Sub

    ''' <summary>The next wizard opened starts without this one's input flag.</summary>
    Private Sub RevokePermissionWizard_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As FormClosedEventArgs) Handles Me.FormClosed
        IsInputAlreadyGiven = False
    End Sub

    ''' <summary>Cancel/Close: the run is cancelled.</summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        If _permissionManagerInfo IsNot Nothing Then _permissionManagerInfo.IsDialogCancelled = True
        Me.Close()
    End Sub

    ''' <summary>Back (cmdOK): one step back; Next is offered again.</summary>
    Private Sub BackButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If _currentFrame > 1 Then _currentFrame = _currentFrame - 1S
        cmdOK.Enabled = (_currentFrame > 1)
        cmdCancel.Text = "&Next"
        cmdCancel.Enabled = True
        ToggleFrames()
    End Sub

    ''' <summary>
    ''' The revoke option: 0 all accounts of the folders, 1 a selected set of accounts, 2 replace
    ''' the entries with new permissions.
    ''' </summary>
    Private Sub RevokeOption_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FolderModeRadioButton.CheckedChanged, AccountModeRadioButton.CheckedChanged, OptInherit.CheckedChanged
        If FolderModeRadioButton.Checked Then
            RevokeMode = 0
        ElseIf AccountModeRadioButton.Checked Then
            RevokeMode = 1
        ElseIf OptInherit.Checked Then
            RevokeMode = 2
        End If
        _isFolderMode = FolderModeRadioButton.Checked
    End Sub

    ''' <summary>Select... (the orphaned-SID screen) is offered while the orphaned SIDs option is chosen.</summary>
    Private Sub OrphanedSIDOption_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScheduleRadioButton.CheckedChanged
        ImportButton.Enabled = ScheduleRadioButton.Checked
    End Sub

    ''' <summary>The link row of the shared folder grid opens the share picker.</summary>
    Private Sub SourceGrid_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles SourceGrid.CellClick
        If e.RowIndex < 0 Or e.ColumnIndex <> 0 Then Exit Sub
        If CStr(SourceGrid.Rows(e.RowIndex).Cells(0).Value & "") = AddSharedFolderLinkText Then SelectEnterpriseShares(sender, e)
    End Sub

    ''' <summary>
    ''' Orphaned SIDs: the orphaned-SID screen scans the listed folders and returns the SIDs chosen
    ''' for removal.
    ''' </summary>
    Private Sub SelectOrphanedSIDs(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportButton.Click
        Try
            Dim objOrphanedSIDForm As New NTFSSECURITYMANAGEMENTSUITE.frmOrphanedSID()
            objOrphanedSIDForm.SharedFolders = SourceGrid
            objOrphanedSIDForm.ApplySubDirs = ReadOnlyCheckBox.Checked
            objOrphanedSIDForm.ApplySubFiles = AuditCheckBox.Checked
            objOrphanedSIDForm.OrphanedSID = OrphanedSID
            objOrphanedSIDForm.SelectedOrphanedSID = SelectedOrphanedSID
            objOrphanedSIDForm.Subfolderlevel = Subfolderlevel
            objOrphanedSIDForm.IncludeLevels = IncludeLevels
            objOrphanedSIDForm.ApplyonNlevel = ApplyonNlevel
            objOrphanedSIDForm.ApplyUptoNlevel = ApplyUptoNlevel
            objOrphanedSIDForm.ApplyafterNlevel = ApplyafterNlevel
            objOrphanedSIDForm.ApplyLeafNodes = ApplyLeafNodes
            If objOrphanedSIDForm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                OrphanedSID = objOrphanedSIDForm.OrphanedSID
                SelectedOrphanedSID = objOrphanedSIDForm.SelectedOrphanedSID.Distinct().ToList()
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "btnSelect_Click")
        End Try
    End Sub

    ''' <summary>Back is available after the first step.</summary>
    Private Sub EnableButtons()
        cmdOK.Enabled = (_currentFrame > 1)
    End Sub

    ''' <summary>The grid columns fit their contents once folders were added.</summary>
    Private Sub fnAdjustColumns()
        SourceGrid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
    End Sub

    ''' <summary>
    ''' Adds a shared folder or file to the grid (evaluation limit included) and keeps its folder
    ''' options in colFolders under its path. blnLimitReached tells the caller the row could not
    ''' be added, so a loop over several shares stops.
    ''' </summary>
    Private Sub FnAddTextToListView(ByRef objGrid As DataGridView, ByRef strFolder As String, ByRef colFolders As Collection, ByVal strDomain As String, ByRef blnLimitReached As Boolean)
        If colFolders Is Nothing Then colFolders = New Collection
        AddSharedFolderToGrid(objGrid, strFolder, strDomain)
        blnLimitReached = Not ReportHelpers.ListItemPresentBR(objGrid, strFolder)
        If Not blnLimitReached And Not colFolders.Contains(strFolder) Then
            Dim objFolderInfo As New SharedFolderInfo()
            objFolderInfo.SharedFolderName = strFolder
            colFolders.Add(objFolderInfo, strFolder)
        End If
    End Sub

    ''' <summary>Adds the shares of a saved share profile, up to the evaluation limit.</summary>
    Public Sub AddSharesFromProfile(ByRef objGrid As DataGridView, ByVal lstShares As List(Of ShareDomainWrapper))
        Dim blnLimitReached As Boolean
        If lstShares Is Nothing Then Exit Sub
        For Each objShare As ShareDomainWrapper In lstShares
            Dim strSharedFolder As String = objShare.SharePath
            If Microsoft.VisualBasic.Right(strSharedFolder, 1) = "\" Then strSharedFolder = Mid(strSharedFolder, 1, Len(strSharedFolder) - 1)
            If ReportHelpers.IsValidUNCPath(strSharedFolder) And Not ReportHelpers.ListItemPresentBR(objGrid, strSharedFolder) Then
                FnAddTextToListView(objGrid, strSharedFolder, _accountCollection, objShare.DomainName, blnLimitReached)
                If blnLimitReached Then Exit For
            End If
        Next
        fnAdjustColumns()
    End Sub

    ''' <summary>
    ''' The hosts stored for a report or search (tblRevokeHostsListForObjectEnum) go into
    ''' lstHosts, server names without their domain.
    ''' </summary>
    Private Sub LoadReportHosts(ByVal strTaskName As String, ByRef lstHosts As List(Of String))
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim blnOpen As Boolean
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConnection = CreateObject("ADODB.Connection")
                If Not OpenConnection(objConnection, GObj_DataHandler.DbName(PERMISSION_MANAGER)) Then Exit Sub
                objRecordset = CreateObject("ADODB.Recordset")
                blnOpen = OpenRecordSet(objRecordset, "Select [Host Name] from [tblRevokeHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName), objConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
            Else
                If Not OpenDBConnectionEx(objConnection, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER)) Then Exit Sub
                blnOpen = mGlob.OpenRecordsetEx(objConnection, objRecordset, "Select [Host Name] from [PermissionManagertblRevokeHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName))
            End If
            If blnOpen Then
                Do While Not objRecordset.EOF
                    Dim strHost As String = objRecordset("Host Name").Value.ToString()
                    strHost = Mid(strHost, InStr(strHost, "\") + 1)
                    If Not lstHosts.Contains(strHost) Then lstHosts.Add(strHost)
                    objRecordset.MoveNext()
                Loop
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "LoadReportHosts")
        Finally
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                If objRecordset IsNot Nothing Then CloseRecordset(objRecordset)
                If objConnection IsNot Nothing Then CloseConnection(objConnection)
            Else
                If objRecordset IsNot Nothing Then CloseRecordsetEx(objRecordset)
                If objConnection IsNot Nothing Then CloseDBConnectionEx(objConnection)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' True when the share enumeration has results for at least one of the hosts (the others are
    ''' left out of lstHosts), so their shares can be loaded.
    ''' </summary>
    Private Function HasEnumeratedHosts(ByRef lstHosts As List(Of String), ByVal strTab As String, ByVal strDbName As String, ByVal strResName As String) As Boolean
        Dim lstMissing As New List(Of String)
        CollectServersWithoutStatus(lstHosts, strTab, strDbName, lstMissing, strResName)
        For Each strHost As String In lstMissing
            lstHosts.Remove(strHost)
        Next
        Return lstHosts.Count > 0
    End Function

    ''' <summary>Loads the enumerated shares of the hosts into the source grid.</summary>
    Private Sub LoadHostShares(ByVal lstHosts As List(Of String))
        LoadSharesForServers(lvwFolders, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), _accountCollection, lstHosts, GObj_DataHandler.GetTableResName("Enumerator"))
    End Sub

    ''' <summary>
    ''' The accounts of a domain (its DC enumeration) of the chosen kinds go into the grid.
    ''' </summary>
    Private Sub ScanActiveDirectoryForSecurityPrincipals(ByVal strDCQuery As String, ByRef objGrid As DataGridView, ByVal strDC As String, ByVal strDbName As String, ByVal blnUser As Boolean, ByVal blnLocal As Boolean, ByVal blnGlobal As Boolean)
        Dim strFilter As String = ""
        If blnUser Then strFilter = strFilter & "'User',"
        If blnLocal Then strFilter = strFilter & "'Local Group ',"
        If blnGlobal Then strFilter = strFilter & "'Global Group',"
        If Not ISEmpty(strFilter) Then strFilter = Microsoft.VisualBasic.Left(strFilter, Len(strFilter) - 1)
        LoadAllAccountsListToListView(strDCQuery, objGrid, strDC, strFilter, strDbName)
        UpdateAccountControls()
    End Sub

    ''' <summary>
    ''' The checked account nodes of an account picker's tree (tag "*$^&amp;@type") go into
    ''' _folderServerMap: account name -> (account type, parent node text).
    ''' </summary>
    Private Sub CollectSelectedUsers1(ByRef objTree As TreeView, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        If objTree Is Nothing Or blnIsCancelled Then Exit Sub
        If _folderServerMap Is Nothing Then _folderServerMap = New Dictionary(Of String, List(Of String))
        For Each objNode As TreeNode In objTree.Nodes
            CollectCheckedAccountNodes(objNode)
        Next
    End Sub

    Private Sub CollectCheckedAccountNodes(ByVal objNode As TreeNode)
        Dim strTag As String = CStr(objNode.Tag & "")
        If (objNode.Checked Or objNode.ImageKey = "checked1") And strTag.StartsWith("*$^&@") Then
            If Not _folderServerMap.ContainsKey(objNode.Text) Then
                _folderServerMap.Add(objNode.Text, New List(Of String) From {strTag.Replace("*$^&@", "").Trim(), IIf(objNode.Parent Is Nothing, "", objNode.Parent.Text)})
            End If
        End If
        For Each objChild As TreeNode In objNode.Nodes
            CollectCheckedAccountNodes(objChild)
        Next
    End Sub

    ''' <summary>The checked accounts of the picker's tree become rows of the accounts grid.</summary>
    Private Sub CollectSelectedUsers(ByRef objTree As TreeView, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        If _folderServerMap Is Nothing Then _folderServerMap = New Dictionary(Of String, List(Of String)) Else _folderServerMap.Clear()
        CollectSelectedUsers1(objTree, blnIsCancelled, blnCollect)
        For Each objEntry As KeyValuePair(Of String, List(Of String)) In _folderServerMap
            If Not ReportHelpers.ListItemPresentBR(TargetGrid, objEntry.Key) Then AddAccountRow(TargetGrid, objEntry.Key, objEntry.Value(0), objEntry.Value(1))
        Next
    End Sub

    ''' <summary>Remove (cmdRemoveAccounts) and Next follow whether accounts are listed.</summary>
    Private Sub UpdateAccountControls()
        ShowPermissionsButton.Enabled = (TargetGrid.Rows.Count > 0)
        cmdCancel.Enabled = (TargetGrid.Rows.Count > 0)
    End Sub

    ''' <summary>The schedule frame matching the chosen schedule type is shown.</summary>
    Private Sub ShowScheduleFrame()
        FrmScheduleInfo0.Visible = (cboScheduleTask.SelectedIndex = 0)
        FrmScheduleInfo1.Visible = (cboScheduleTask.SelectedIndex = 1)
        FrmScheduleInfo2.Visible = (cboScheduleTask.SelectedIndex = 2)
        FrmScheduleInfo3.Visible = (cboScheduleTask.SelectedIndex = 3)
        FrmScheduleInfo4.Visible = (cboScheduleTask.SelectedIndex = 6)
    End Sub

    ''' <summary>The task's details (name, run-as account, start time, schedule type) shown.</summary>
    Private Sub LoadTaskDetails()
        If _credentials Is Nothing Then Exit Sub
        If Not ISEmpty(_credentials.m_strTaskName) Then TxtTaskName.Text = _credentials.m_strTaskName
        txtRunas.Text = _credentials.m_strRunAs
        If _credentials.m_lScheduleType >= 0 And _credentials.m_lScheduleType < cboScheduleTask.Items.Count Then cboScheduleTask.SelectedIndex = _credentials.m_lScheduleType
        If IsDate(_credentials.m_strStartTime) Then dtpStartTime.Value = CDate(_credentials.m_strStartTime)
        ShowScheduleFrame()
    End Sub

    ''' <summary>
    ''' The task's settings from the schedule controls go into _credentials and the task is
    ''' registered with the Task Scheduler (replacing one of the same name) to start the scheduled
    ''' runner with the task's name. False, with the scheduler's reason shown, when it refuses.
    ''' </summary>
    Private Function SaveTaskDetailsInSchedule(ByVal strMode As String) As Boolean
        Dim strError As String = String.Empty
        If _credentials Is Nothing Then _credentials = New ReportSettings
        _credentials.m_strTaskName = Trim(TxtTaskName.Text)
        _credentials.m_strRunAs = Trim(txtRunas.Text)
        _credentials.m_lScheduleType = cboScheduleTask.SelectedIndex
        _credentials.m_strStartTime = dtpStartTime.Value.ToString("HH:mm")
        _credentials.m_blnIsReCreated = (strMode <> "Create")
        Dim objTrigger As New PelveraTaskScheduler.ScheduleTrigger
        objTrigger.EnableSchedule = True
        objTrigger.StartDateTime = dtpStartTime.Value
        Select Case cboScheduleTask.SelectedIndex
            Case 1
                objTrigger.ScheduleRunType = PelveraTaskScheduler.ScheduleTaskRunType.Weekly
            Case 3
                objTrigger.ScheduleRunType = PelveraTaskScheduler.ScheduleTaskRunType.Once
            Case Else
                objTrigger.ScheduleRunType = PelveraTaskScheduler.ScheduleTaskRunType.Daily
        End Select
        Dim objAction As New PelveraTaskScheduler.ScheduleTaskAction
        objAction.ActionType = PelveraTaskScheduler.ScheduleTaskActionType.StartProgram
        objAction.ScheduleTaskRunnerAbsolutePath = Application.StartupPath & "\" & mGlob.MANAGER_SCHEDULER_NAME
        objAction.ScheduleTaskRunnerArguments = _credentials.m_strTaskName
        Dim objSettings As New PelveraTaskScheduler.ScheduleTaskSettings
        objSettings.ScheduleTaskName = _credentials.m_strTaskName
        objSettings.UserName = _credentials.m_strRunAs
        objSettings.Password = _credentials.m_strPassword
        objSettings.EnableSchedule = True
        objSettings.Triggers = New List(Of PelveraTaskScheduler.ScheduleTrigger) From {objTrigger}
        objSettings.Actions = New List(Of PelveraTaskScheduler.ScheduleTaskAction) From {objAction}
        objSettings.SaveSettings(strError)
        If Not ISEmpty(strError) Then
            MsgBox("Unable to save the task " & Quotes(_credentials.m_strTaskName) & ":" & vbCrLf & strError, MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The checked task name becomes the task settings' name, and the new task gets its row in the
    ''' manager's task database (tblScheduleMain, kind "Revoke Permissions"), by which the scheduled
    ''' runner (NTFSManagerSchedule.exe, given the name) knows it.
    ''' </summary>
    Private Sub ValidateName(ByVal strTaskName As String, ByVal blnFolderMode As Boolean)
        Dim objConn As Object = Nothing
        Dim strTable As String = "[tblScheduleMain]"
        gTaskSettings.TaskName = strTaskName
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConn = CreateObject("ADODB.Connection")
                If Not ReportHelpers.OpenConnection(objConn, Gobj_Manager_DataHandler.DbName(MANAGER_INFO_DB)) Then Exit Sub
            Else
                strTable = "[" & ADConnectionManager.GetSQLTablesName & "InfotblScheduleMain]"
                If Not ReportHelpers.OpenDBConnectionEx(objConn, ADConnectionManager.GetSQLDBName) Then Exit Sub
            End If
            ReportHelpers.ExecuteTaskSQL(objConn, "DELETE FROM " & strTable & " WHERE [TaskName] = ?", strTaskName)
            ReportHelpers.ExecuteTaskSQL(objConn, "INSERT INTO " & strTable & " ([TaskName], [TaskType]) VALUES (?, ?)", strTaskName, REVOKE_PERMISSIONS)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "ValidateName")
        Finally
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then ReportHelpers.CloseConnection(objConn) Else ReportHelpers.CloseDBConnectionEx(objConn)
        End Try
    End Sub

    ''' <summary>
    ''' The task settings take the task's name and kind, and the wizard's choices are written under
    ''' the task's name to the temporary task store, from which MoveDataForRevokeTask("Source")
    ''' copies them into the task database the scheduled runner reads: the task's report
    ''' (strReportID, a CSV in the export folder), the accounts, the folders with their scope
    ''' (sub-folders, files), the orphaned SIDs, permissions, access types, revoke options and Apply
    ''' onto and, replacing, the entries and their new access type, as SaveSearch hands them to a
    ''' run now.
    ''' </summary>
    Private Sub ValidateTaskDetails(ByVal strTaskName As String, ByVal strReportID As String, ByVal blnFolderMode As Boolean, ByVal blnEdit As Boolean, ByVal strCategory As String, ByVal strType As String)
        Dim objConn As Object = Nothing
        Dim strDBName As String = Gobj_Manager_DataHandler.DbName("TempScheduleInfo")
        Dim strResName As String = String.Empty
        Dim strPrefix As String = "["
        gTaskSettings.TaskName = strTaskName
        gTaskSettings.TaskType = ReportHelpers.PermissionType.PermissionTypeRevoke
        gTaskSettings.HasReportRequiringSharesListSelection = (SourceGrid.Rows.Count > 0)
        gTaskSettings.HasReportRequiringUsersListSelection = (TargetGrid.Rows.Count > 0)
        Try
            If ADConnectionManager.BackEndDatabase <> mGlob.backendDatabase.MSAccess Then
                strDBName = Gobj_Manager_DataHandler.SingleSQLDbName("TempScheduleInfo")
                strResName = Gobj_Manager_DataHandler.GetTableResName("TempScheduleInfo")
                strPrefix = "[" & ADConnectionManager.GetSQLTablesName & strResName
            End If
            ReportHelpers.SaveRevokeAccountsListForScanProfileTaskSchedulerBR(TargetGrid, strTaskName, strReportID, strDBName, strResName)
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConn = CreateObject("ADODB.Connection")
                If Not ReportHelpers.OpenConnection(objConn, strDBName) Then Exit Sub
            ElseIf Not ReportHelpers.OpenDBConnectionEx(objConn, strDBName) Then
                Exit Sub
            End If
            ReportHelpers.ExecuteTaskSQL(objConn, "DELETE FROM " & strPrefix & "tblManagerScheduledReports] WHERE [TaskName] = ?", strTaskName)
            ReportHelpers.ExecuteTaskSQL(objConn, "INSERT INTO " & strPrefix & "tblManagerScheduledReports] ([TaskName], [Report Name], [Export], [Export Path], [Export Format], [File Name], [Report Title]) VALUES (?, ?, ?, ?, ?, ?, ?)", strTaskName, strReportID, "Y", CurrentPath("Export", True), "CSV", strTaskName, strCategory)
            SaveRevokeSettings(objConn, strPrefix, strTaskName, strReportID, {"tblRevokeManagerSharedFoldersList", "tblRevokeManagerOrphanedSIDs", "tblRevokeManagerPermissions", "tblRevokeManagerAceTypes", "tblRevokeManageroptions", "tblManagerReplaceApplyontoOption", "tblManagerReplaceAceTypes", "tblManagerReplaceSelectedEntries"}, "[Permissions]")
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "ValidateTaskDetails")
        Finally
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then ReportHelpers.CloseConnection(objConn) Else ReportHelpers.CloseDBConnectionEx(objConn)
        End Try
    End Sub

    ''' <summary>
    ''' The wizard's choices under a name (a task's or a template's), the name's rows in strTables
    ''' replaced: in the order of strTables, the folders with their scope (sub-folders, files), the
    ''' orphaned SIDs, permissions (column strPermissionColumn), access types, revoke options, Apply
    ''' onto and, replacing, the new access type and the entries (path; account, old permissions).
    ''' Tables after these are only cleared.
    ''' </summary>
    Private Sub SaveRevokeSettings(ByVal objConn As Object, ByVal strPrefix As String, ByVal strName As String, ByVal strReportID As String, ByVal strTables() As String, ByVal strPermissionColumn As String)
        Dim strInsert As String = "INSERT INTO {0}{1}] ({2}) VALUES ({3})"
        For Each strTable As String In strTables
            ReportHelpers.ExecuteTaskSQL(objConn, "DELETE FROM " & strPrefix & strTable & "] WHERE [TaskName] = ?", strName)
        Next
        For Each objRow As DataGridViewRow In SourceGrid.Rows
            If CStr(objRow.Cells(0).Value & "") = AddSharedFolderLinkText Then Continue For
            Dim strServer As String = String.Empty
            mGlob.GetComputerNameFromUncPath(Trim(objRow.Cells(0).Value), strServer)
            ' The scope flags as Jet's Yes/No values (-1, 0).
            ReportHelpers.ExecuteTaskSQL(objConn, String.Format(strInsert, strPrefix, strTables(0), "[TaskName], [ReportID], [ServerName], [Folder Path], [Folder Level], [Include subFolders], [Include Files], [DomainName]", "?, ?, ?, ?, ?, ?, ?, ?"), strName, strReportID, strServer, Trim(objRow.Cells(0).Value), Subfolderlevel, CInt(ReadOnlyCheckBox.Checked), CInt(AuditCheckBox.Checked), objRow.Cells(1).Value & "")
        Next
        For Each strSID As String In SelectedOrphanedSID
            ReportHelpers.ExecuteTaskSQL(objConn, String.Format(strInsert, strPrefix, strTables(1), "[TaskName], [SID]", "?, ?"), strName, strSID)
        Next
        For Each strPermission As String In _permissionManagerInfo.ApplyPermissions
            ReportHelpers.ExecuteTaskSQL(objConn, String.Format(strInsert, strPrefix, strTables(2), "[TaskName], " & strPermissionColumn, "?, ?"), strName, strPermission)
        Next
        For Each strAceType As String In GetSelectedAceType()
            ReportHelpers.ExecuteTaskSQL(objConn, String.Format(strInsert, strPrefix, strTables(3), "[TaskName], [Name]", "?, ?"), strName, strAceType)
        Next
        ReportHelpers.ExecuteTaskSQL(objConn, String.Format(strInsert, strPrefix, strTables(4), "[TaskName], [RevokeAllAccount], [RevokeSelectedAccount], [RevokeAllAccountsoption], [RevokeSelectedAccountsoption], [RevokeAllpermissions], [RevokeSelectedpermissions], [ExactPermissionMode], [RevokeOrphanedAccount], [ReplacePermissions]", "?, ?, ?, ?, ?, ?, ?, ?, ?, ?"), strName, _
            IIf(FolderModeRadioButton.Checked, "Y", "N"), IIf(DailyRadioButton.Checked, "Y", "N"), IIf(OnceRadioButton.Checked, "Y", "N"), IIf(DailyRadioButton.Checked, "Y", "N"), IIf(WeeklyRadioButton.Checked, "Y", "N"), IIf(MonthlyRadioButton.Checked, "Y", "N"), IIf(InheritPermissionsCheckBox.Checked, "Y", "N"), IIf(ScheduleRadioButton.Checked, "Y", "N"), IIf(RevokeMode = 2, "Y", "N"))
        ReportHelpers.ExecuteTaskSQL(objConn, String.Format(strInsert, strPrefix, strTables(5), "[TaskName], [Name], [Mode]", "?, ?, ?"), strName, GetSelectedApplyonto(), IIf(ChkInheritance.Checked, "Y", "N"))
        If RevokeMode = 2 Then
            ReportHelpers.ExecuteTaskSQL(objConn, String.Format(strInsert, strPrefix, strTables(6), "[TaskName], [Name]", "?, ?"), strName, If(OptDenyAccess.Checked, OptDenyAccess, OptAllowAccess).Text.Replace("&", ""))
            For Each objEntry As KeyValuePair(Of List(Of String), List(Of String)) In lstOfEntries
                ReportHelpers.ExecuteTaskSQL(objConn, String.Format(strInsert, strPrefix, strTables(7), "[TaskName], [User Name], [Share Path], [Old Permissions]", "?, ?, ?, ?"), strName, objEntry.Value(0), objEntry.Key(0), objEntry.Value(1))
            Next
        End If
    End Sub

    ''' <summary>
    ''' The explicit entries of a shared folder (its ACL) become rows of the entries grid: path,
    ''' account, type, rights. Where ACLs cannot be read the folder gets no rows.
    ''' </summary>
    Private Sub AddSharedFolderEntry(ByVal strFolder As String)
        Try
            If ViewGroups.Columns.Count = 0 Then
                ViewGroups.Columns.Add("Path", "Shared Folder/File")
                ViewGroups.Columns.Add("Account", "Account")
                ViewGroups.Columns.Add("Type", "Type")
                ViewGroups.Columns.Add("Rights", "Permissions")
            End If
            Dim objSecurity As FileSystemSecurity
            If Directory.Exists(strFolder) Then objSecurity = Directory.GetAccessControl(strFolder) Else objSecurity = File.GetAccessControl(strFolder)
            For Each objRule As FileSystemAccessRule In objSecurity.GetAccessRules(True, False, GetType(System.Security.Principal.NTAccount))
                ViewGroups.Rows.Add(strFolder, objRule.IdentityReference.Value, objRule.AccessControlType.ToString(), objRule.FileSystemRights.ToString())
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "AddSharedFolderEntry")
        End Try
    End Sub

    ''' <summary>Rows of the same shared folder are put together (sorted by the first column).</summary>
    Private Sub Grouping(Optional ByVal objGrid As DataGridView = Nothing)
        If objGrid Is Nothing Then objGrid = ViewGroups
        If objGrid.Columns.Count > 0 And objGrid.Rows.Count > 1 Then objGrid.Sort(objGrid.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
    End Sub

    ''' <summary>
    ''' The entries chosen for replacement, as 020 and the scheduled runner read them: each selected
    ''' row of the entries grid, its path mapped to (account, old permissions); with none selected,
    ''' those stored under the loaded search's name (strReportName).
    ''' </summary>
    Private Sub InitializeSelectedEntriesForReplacePerm(Optional ByVal strReportName As String = "")
        lstOfEntries = New Dictionary(Of List(Of String), List(Of String))
        For Each objRow As DataGridViewRow In ViewGroups.SelectedRows
            If Not objRow.IsNewRow And objRow.Cells.Count >= 4 Then
                lstOfEntries.Add(New List(Of String) From {CStr(objRow.Cells(0).Value & "")}, New List(Of String) From {CStr(objRow.Cells(1).Value & ""), CStr(objRow.Cells(3).Value & "")})
            End If
        Next
        If lstOfEntries.Count = 0 And Not ISEmpty(strReportName) Then ReportHelpers.GetSelectedEntriesforReplacePerm(strReportName, lstOfEntries)
    End Sub

    ''' <summary>
    ''' As InitializeSelectedEntriesForReplacePerm (a loaded template's by its name), for Run later:
    ''' with none, the entries of the scheduled task being edited (in the temporary task store it
    ''' was opened into).
    ''' </summary>
    Private Sub InitializeSelectedEntriesForReplacePermForSchedule()
        InitializeSelectedEntriesForReplacePerm(SearchReportName)
        If lstOfEntries.Count = 0 Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.LoadSelectedEntriesForReplacePermTaskScheduler(lstOfEntries, gTaskSettings.TaskName, REPORT_ID, Gobj_Manager_DataHandler.DbName("TempScheduleInfo"), "")
            Else
                ReportHelpers.LoadSelectedEntriesForReplacePermTaskScheduler(lstOfEntries, gTaskSettings.TaskName, REPORT_ID, Gobj_Manager_DataHandler.SingleSQLDbName("TempScheduleInfo"), Gobj_Manager_DataHandler.GetTableResName("TempScheduleInfo"))
            End If
        End If
    End Sub

    ''' <summary>The checked permissions of the permission tree become the permissions to revoke.</summary>
    Private Sub CollectSelectedPermissions()
        _permissionManagerInfo.ApplyPermissions = New List(Of String)
        If WeeklyRadioButton.Checked Then Exit Sub
        For Each objNode As TreeNode In CheckableFolderTree.Nodes
            CollectCheckedNodeTexts(objNode, _permissionManagerInfo.ApplyPermissions)
        Next
    End Sub

    ''' <summary>As CollectSelectedPermissions, from the replacement permission tree.</summary>
    Private Sub CollectSelectedPermissionsForReplace()
        _permissionManagerInfo.ApplyPermissions = New List(Of String)
        For Each objNode As TreeNode In FolderTree.Nodes
            CollectCheckedNodeTexts(objNode, _permissionManagerInfo.ApplyPermissions)
        Next
    End Sub

    Private Sub CollectCheckedNodeTexts(ByVal objNode As TreeNode, ByVal lstTexts As List(Of String))
        If objNode.Checked Then lstTexts.Add(objNode.Text)
        For Each objChild As TreeNode In objNode.Nodes
            CollectCheckedNodeTexts(objChild, lstTexts)
        Next
    End Sub

    ''' <summary>The accounts of the accounts grid become the accounts to revoke.</summary>
    Private Sub CollectReplaceUsers()
        _permissionManagerInfo.SelectedAccounts = New List(Of String)
        For Each objRow As DataGridViewRow In TargetGrid.Rows
            If Not objRow.IsNewRow AndAlso Not ISEmpty(objRow.Cells(0).Value & "") Then _permissionManagerInfo.SelectedAccounts.Add(Trim(objRow.Cells(0).Value))
        Next
    End Sub

    ''' <summary>The run-as account of the task is shown with the task's settings.</summary>
    Private Sub InitializeUserCredentials()
        If _credentials Is Nothing Then _credentials = New ReportSettings
        If ISEmpty(_credentials.m_strRunAs) Then _credentials.m_strRunAs = Environment.UserDomainName & "\" & Environment.UserName
        txtRunas.Text = _credentials.m_strRunAs
    End Sub

    ''' <summary>
    ''' The run-now summary: what will be revoked from which shared folders, shown before Finish.
    ''' </summary>
    Private Sub ShowBodyInstructionInExcel()
        NotesRichTextBox.Clear()
        NotesRichTextBox.AppendText("Shared folders/files:" & vbCrLf)
        For Each objRow As DataGridViewRow In SourceGrid.Rows
            If Not objRow.IsNewRow AndAlso CStr(objRow.Cells(0).Value & "") <> "Click here to add shared folder" Then NotesRichTextBox.AppendText("  " & objRow.Cells(0).Value & vbCrLf)
        Next
        If DailyRadioButton.Checked Then
            NotesRichTextBox.AppendText("Accounts:" & vbCrLf)
            For Each objRow As DataGridViewRow In TargetGrid.Rows
                If Not objRow.IsNewRow Then NotesRichTextBox.AppendText("  " & objRow.Cells(0).Value & vbCrLf)
            Next
        End If
        If Not _permissionManagerInfo.ApplyPermissions Is Nothing AndAlso _permissionManagerInfo.ApplyPermissions.Count > 0 Then
            NotesRichTextBox.AppendText("Permissions: " & String.Join(", ", _permissionManagerInfo.ApplyPermissions) & vbCrLf)
        End If
    End Sub

    ''' <summary>
    ''' Finish: the wizard's choices go into the selection object the main window hands to the
    ''' permission analyser (shared folders, accounts, orphaned SIDs, options), and the run is no
    ''' longer cancelled.
    ''' </summary>
    Private Sub SaveSearch(ByVal blnIsNew As Boolean, ByVal strReportName As String)
        With _permissionManagerInfo
            .SharedFolderList = New List(Of String)
            For Each objRow As DataGridViewRow In SourceGrid.Rows
                If Not objRow.IsNewRow AndAlso Not ISEmpty(objRow.Cells(0).Value & "") AndAlso CStr(objRow.Cells(0).Value) <> "Click here to add shared folder" Then .SharedFolderList.Add(Trim(objRow.Cells(0).Value))
            Next
            If DailyRadioButton.Checked Then CollectReplaceUsers()
            .RemoveAllAccount = FolderModeRadioButton.Checked
            .RemoveSelectedAccount = DailyRadioButton.Checked
            .RemoveOrphanedAccount = ScheduleRadioButton.Checked
            .RemoveoptionAllAccount = OnceRadioButton.Checked
            .RemoveoptionselectedAccount = DailyRadioButton.Checked
            .RemoveallPermissionsEntry = WeeklyRadioButton.Checked
            .RemoveselectedPermissionsEntry = MonthlyRadioButton.Checked
            .ExactMatch = InheritPermissionsCheckBox.Checked
            .SelectedAceTypeList = GetSelectedAceType()
            ' The replacement's Allow/Deny choice is the ACE option; otherwise the history takes the type from the list.
            .SelectedAceTypes = If(RevokeMode = 2, If(OptDenyAccess.Checked, OptDenyAccess, OptAllowAccess).Text.Replace("&", ""), Nothing)
            .SelectedApplyonto = GetSelectedApplyonto()
            ' Replacing: the chosen entries (path; account, old permissions) get the new permissions.
            .ReplacePermissionsReport = (RevokeMode = 2)
            If RevokeMode = 2 Then .ReplacePermissionsEntries = lstOfEntries
            .SelectedOptions = New List(Of String) From {If(FolderModeRadioButton.Checked, FolderModeRadioButton, If(AccountModeRadioButton.Checked, AccountModeRadioButton, OptInherit)).Text.Replace("&", "")}
            If AccountModeRadioButton.Checked Then
                .SelectedOptions.Add(If(OnceRadioButton.Checked, OnceRadioButton, If(ScheduleRadioButton.Checked, ScheduleRadioButton, DailyRadioButton)).Text.Replace("&", ""))
                .SelectedOptions.Add(If(WeeklyRadioButton.Checked, WeeklyRadioButton, MonthlyRadioButton).Text.Replace("&", ""))
            End If
            For Each objOption As CheckBox In {InheritPermissionsCheckBox, ReadOnlyCheckBox, AuditCheckBox}
                If objOption.Checked Then .SelectedOptions.Add(objOption.Text.Replace("&", ""))
            Next
            .OrphanedSID = SelectedOrphanedSID
            .ApplySubDirs = ReadOnlyCheckBox.Checked
            .ApplySubFiles = AuditCheckBox.Checked
            .Subfolderlevel = Subfolderlevel
            .SearchReportName = strReportName
            .IsDialogCancelled = False
        End With
    End Sub

    ''' <summary>The access control types of the permissions to revoke: Both, Allow or Deny, as 020 reads them.</summary>
    Private Function GetSelectedAceType() As List(Of String)
        Dim lstTypes As New List(Of String)
        If MonthlyRadioButton.Checked Then
            If IncludeSubfoldersCheckBox.Checked And AllowInheritCheckBox.Checked Then
                lstTypes.Add("Both")
            ElseIf IncludeSubfoldersCheckBox.Checked Then
                lstTypes.Add(IncludeSubfoldersCheckBox.Text.Replace("&", ""))
            ElseIf AllowInheritCheckBox.Checked Then
                lstTypes.Add(AllowInheritCheckBox.Text.Replace("&", ""))
            End If
        End If
        Return lstTypes
    End Function

    ''' <summary>Apply onto: the replacement's scope, else the folder, its sub-folders and/or files as checked.</summary>
    Private Function GetSelectedApplyonto() As String
        Return If(RevokeMode = 2, CboScope.Text, CStr(CboScope.Items(If(ReadOnlyCheckBox.Checked, If(AuditCheckBox.Checked, 1, 2), If(AuditCheckBox.Checked, 3, 0)))))
    End Function

    ''' <summary>Finish for a search not saved yet: as SaveSearch under the report's name.</summary>
    Private Sub AddSearch(ByVal strReportID As String, ByRef objGrid As DataGridView, ByRef objTree As TreeView, ByVal strReportName As String)
        SaveSearch(True, strReportName)
    End Sub

    ''' <summary>A template name is free when no saved Revoke template (Saved Templates' list) uses it.</summary>
    Private Function IsTemplateNameAvailable(ByVal strName As String) As Boolean
        Return Not ReportHelpers.LoadSavedReportsforRevoke(PERMISSION_MANAGER).ContainsKey(strName)
    End Function

    ''' <summary>
    ''' Save As Template...: the choices are stored under the name asked for in the template tables
    ''' Saved Templates lists, shows and deletes (tblRevokeSearchReports, the accounts and the
    ''' tblRevoke settings; replacing, the entries the third option reads by the template's name),
    ''' and the run is recorded under that name.
    ''' </summary>
    Private Sub CmdRun_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdRun.Click
        Dim strName As String = Trim(InputBox("Template name:", mVariables.GStr_MsgCap))
        If strName = "" Then Exit Sub
        If Not IsTemplateNameAvailable(strName) Then
            MessageBox.Show("Template already exists.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        SaveTemplate(strName)
    End Sub

    ''' <summary>
    ''' The choices stored as the template strName (replacing its rows; the description of a
    ''' template loaded by Saved Templates' Edit is kept), and the run is recorded under that name.
    ''' </summary>
    Private Sub SaveTemplate(ByVal strName As String)
        If RevokeMode = 2 Then CollectSelectedPermissionsForReplace() Else CollectSelectedPermissions()
        Dim objConn As Object = Nothing
        Dim strPrefix As String = "["
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConn = CreateObject("ADODB.Connection")
                If Not ReportHelpers.OpenConnection(objConn, GObj_DataHandler.DbName(PERMISSION_MANAGER)) Then Exit Sub
            Else
                strPrefix = "[PermissionManager"
                If Not ReportHelpers.OpenDBConnectionEx(objConn, GObj_DataHandler.SingleSQLDbName(PERMISSION_MANAGER)) Then Exit Sub
            End If
            SaveRevokeSettings(objConn, strPrefix, strName, REPORT_ID, {"tblRevokeSharedFoldersList", "tblRevokeSelectedOrphanedSIDs", "tblRevokeSelectedPermissions", "tblRevokeSelectedAceTypes", "tblRevokeoptions", "tblReplaceApplyontoOption", "tblReplaceAceTypes", "tblReplaceSelectedEntries", "tblRevokeAccountsList", "tblRevokeSearchReports"}, "[Name]")
            ReportHelpers.ExecuteTaskSQL(objConn, "INSERT INTO " & strPrefix & "tblRevokeSearchReports] ([TaskName], [Description]) VALUES (?, ?)", strName, ReportDescription & "")
            For Each objRow As DataGridViewRow In TargetGrid.Rows
                If Not objRow.IsNewRow Then ReportHelpers.ExecuteTaskSQL(objConn, "INSERT INTO " & strPrefix & "tblRevokeAccountsList] ([TaskName], [ServerName], [Account Name], [ReportID]) VALUES (?, ?, ?, ?)", strName, CStr(objRow.Tag & "").TrimStart("\"c), Trim(objRow.Cells(0).Value & ""), REPORT_ID)
            Next
            SearchReportName = strName
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "btnSavetemplate_Click")
        Finally
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then ReportHelpers.CloseConnection(objConn) Else ReportHelpers.CloseDBConnectionEx(objConn)
        End Try
    End Sub

End Class
End Namespace
