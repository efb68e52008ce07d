Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Friend Class ReportWizardForm
    Inherits System.Windows.Forms.Form

    ''' <summary>The column names of the permission report's default field list (GetReportFields).</summary>
    Private Fields As New List(Of String)

#Region "Wizard navigation"

    Private Sub OnFormLoad(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ReportHelpers.InitializeTaskGrids(grdFolders, grdSelectedAccounts)
        InitializeScheduleForm(sender, e)
    End Sub

    ''' <summary>
    ''' Moves the wizard one step on (or finishes it, once Next reads Finish). Built-in permission
    ''' tasks take the accounts/shares/validation pages (RefreshWizardPage); the other tasks take the
    ''' domain, server and criteria pages (UpdateWizardStep).
    ''' </summary>
    Private Sub cmdNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNext.Click
        If cmdNext.Text <> "&Finish" Then NextStepIndex = NextStepIndex + 1
        IsNextEnabled = True
        ShowWizardStep()
    End Sub

    Private Sub cmdBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBack.Click
        If NextStepIndex <= 1 Then Exit Sub
        NextStepIndex = NextStepIndex - 1
        cmdNext.Text = "&Next"
        ShowWizardStep()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub ShowWizardStep()
        If gTaskSettings.TaskType = ReportHelpers.TaskKind.TaskTypeBuiltin AndAlso gTaskSettings.ScheduledReportCategory = ReportCategories.BuiltinReportCategory_PERMISSIONS_REPORTS Then
            RefreshWizardPage()
        Else
            UpdateWizardStep()
        End If
        ' The banner follows the step; its count of steps is known from step 2 on.
        lblInfo.Text = "Step " & CStr(NextStepIndex) & IIf(PreviousStepIndex > 0, " of " & CStr(PreviousStepIndex), "")
        SetNext()
    End Sub

    ''' <summary>Back is offered from the second step on; Next once a report is chosen.</summary>
    Private Sub SetNext()
        cmdBack.Visible = True
        cmdBack.Enabled = NextStepIndex > 1
        cmdClose.Text = "Cancel"
        If cmdNext.Text <> "&Finish" Then cmdNext.Text = "&Next"
        cmdNext.Enabled = tvwReports.SelectedNode IsNot Nothing OrElse tvwReports.Nodes.Count > 0
    End Sub

    Private Sub txtSchedule_Leave()
        cmdtooltip.Hide(txtSchedule)
    End Sub

#End Region

#Region "Report pages"

    ''' <summary>Loads the built-in reports of the task's category into the report tree.</summary>
    Private Sub InitializeBuiltinCategory(ByVal nCategory As Short)
        Select Case nCategory
            Case ReportCategories.BuiltinReportCategory_PERMISSIONS_REPORTS
                ReportCategoryName = "Permissions"
            Case ReportCategories.SECURITY_VULNERABILITIES_PERMISSIONS_REPORTS
                ReportCategoryName = "Security Vulnerabilities"
            Case Else
                ReportCategoryName = "Domains1"
        End Select
        LoadReports("Report")
        IsFinished = True
        SelectDefaultReport()
    End Sub

    ''' <summary>
    ''' Fills the report tree with the titles of the current category (015's Reports catalogue):
    ''' one root, one node per report keyed by its ID ("Report211"), its description as tool tip.
    ''' </summary>
    Private Sub LoadReports(ByVal strImageKey As String)
        Dim objReports As New NTFSAuditorManager.Reports
        objReports.GObj_DataHandler = StartupModule.GObj_DataHandler
        tvwReports.Nodes.Clear()
        Dim objRoot As TreeNode = tvwReports.Nodes.Add(ReportCategoryName, Replace(ReportCategoryName, "1", ""))
        StartupModule.GObj_DataHandler.GStr_Tab = "Reports-" & ReportCategoryName
        Dim varTitles As Object = objReports.GetReportTitles
        If varTitles IsNot Nothing Then
            For Each strTitle As String In varTitles
                Dim strID As String = Mid(strTitle, InStr(strTitle, ";") + 1)
                objRoot.Nodes.Add(strID, Microsoft.VisualBasic.Left(strTitle, InStr(strTitle, ";") - 1), strImageKey, strImageKey).ToolTipText = objReports.GetReportDescription(strID)
            Next
        End If
        objRoot.Expand()
    End Sub

    ''' <summary>Selects the task's saved report (edit) or the first report of the tree.</summary>
    Private Sub SelectDefaultReport()
        If tvwReports.Nodes.Count = 0 OrElse tvwReports.Nodes(0).Nodes.Count = 0 Then Exit Sub
        tvwReports.SelectedNode = tvwReports.Nodes(0).Nodes(0)
        If gTaskSettings.Mode <> "Create" Then
            For Each strID As String In ReportHelpers.GetTaskReports(gTaskSettings.TaskName)
                If tvwReports.Nodes(0).Nodes.ContainsKey(strID) Then tvwReports.SelectedNode = tvwReports.Nodes(0).Nodes(strID)
            Next
        End If
    End Sub

    ''' <summary>Standard reports: the domain and server report categories, with check boxes.</summary>
    Private Sub Validate1()
        Dim strCategory As String
        tvwReports.CheckBoxes = True
        Dim objAll As New TreeView
        For Each strCategory In New String() {"Domains1", "Users and Groups1", "Shares and Resources"}
            ReportCategoryName = strCategory
            LoadReports("Report")
            Dim objRoot As TreeNode = tvwReports.Nodes(0)
            tvwReports.Nodes.Remove(objRoot)
            If strCategory = "Domains1" Then objRoot.Name = "Domains"
            objAll.Nodes.Add(objRoot)
        Next
        For Each objRoot As TreeNode In objAll.Nodes.Cast(Of TreeNode).ToList()
            objAll.Nodes.Remove(objRoot)
            tvwReports.Nodes.Add(objRoot)
        Next
        ' The tree holds the domain reports: step 2 shows their page when one is checked.
        ScheduleDescription = "Domains"
        If gTaskSettings.Mode <> "Create" Then TreeViewUpdationFromDB(gTaskSettings.TaskName)
    End Sub

    ''' <summary>Clears (or sets) the check boxes of the criteria tree.</summary>
    Private Sub ResetCriteriaValues(ByVal strState As String)
        For Each objNode As TreeNode In tvwCriteriaSettings.Nodes
            objNode.Checked = (strState = "checked")
        Next
    End Sub

    ''' <summary>Checks the report nodes the task already holds (edit mode).</summary>
    Private Sub TreeViewUpdationFromDB(ByVal strName As String)
        Dim lstReports As List(Of String) = ReportHelpers.GetTaskReports(gTaskSettings.TaskName)
        For Each objRoot As TreeNode In tvwReports.Nodes
            For Each objNode As TreeNode In objRoot.Nodes
                If lstReports.Contains(objNode.Name) Then objNode.Checked = True
            Next
        Next
    End Sub

    ''' <summary>The checked reports, keyed by report ID.</summary>
    Private Sub LoadCriteriaPropertyArray()
        SelectedReportsCollection = New Collection()
        For Each objRoot As TreeNode In tvwReports.Nodes
            For Each objNode As TreeNode In objRoot.Nodes
                If objNode.Checked Then SelectedReportsCollection.Add(objNode.Text, objNode.Name)
            Next
        Next
    End Sub

    ''' <summary>True when a report under the category node is checked.</summary>
    Private Function ReportHasCriteria(ByVal objNode As TreeNode, ByVal nLevel As Short) As Boolean
        If objNode Is Nothing Then Return False
        For Each objChild As TreeNode In objNode.Nodes
            If objChild.Checked Then Return True
        Next
        Return False
    End Function

    ''' <summary>Copies the checked reports (domain reports or the server reports) into the page's tree.</summary>
    Private Sub PopulateReportTree(ByVal objTree As TreeView)
        objTree.Nodes.Clear()
        For Each objRoot As TreeNode In tvwReports.Nodes
            If (objTree Is tvwDomainReports) <> (objRoot.Name = "Domains") Then Continue For
            For Each objNode As TreeNode In objRoot.Nodes
                If objNode.Checked Then objTree.Nodes.Add(objNode.Name, objNode.Text, "Report", "Report")
            Next
        Next
    End Sub

    Private Sub VisibleTrueorFalse(ByVal blnVisible As Boolean)
        cmdDomainList0.Enabled = blnVisible
    End Sub

    Private Sub VisibleTrueorFalse1(ByVal blnVisible As Boolean)
        cmdDomainList1.Enabled = blnVisible
    End Sub

    ''' <summary>Selects the first report of the page's tree; False when one is selected.</summary>
    Private Function bSelectSiblingTreeNode(ByVal objTree As TreeView, ByVal blnCancelled As Boolean) As Boolean
        If objTree.Nodes.Count = 0 Then Return True
        If objTree.SelectedNode Is Nothing Then objTree.SelectedNode = objTree.Nodes(0)
        Return False
    End Function

    ''' <summary>Add Domains… is offered once the page has a domain report (its first is selected after this runs).</summary>
    Private Sub EnableOrDisableDomainCriteria()
        cmdDomainList0.Enabled = tvwDomainReports.Nodes.Count > 0
    End Sub

    ''' <summary>Add Servers… is offered once the page has a server report (its hidden tree selects the first).</summary>
    Private Sub EnableOrDisableServerCriteria()
        cmdDomainList1.Enabled = tvwServerReports.Nodes.Count > 0
    End Sub

    ''' <summary>The domains (or servers) chosen for the report, one row each.</summary>
    Private Sub LoadDomainGrid(ByVal objGrid As DataGridView, ByVal strReportID As String, ByVal blnCancelled As Boolean)
        objGrid.Rows.Clear()
        If ServerFolderMap Is Nothing Then ServerFolderMap = New Dictionary(Of String, List(Of String))
        If Not ServerFolderMap.ContainsKey(strReportID) Then ServerFolderMap(strReportID) = New List(Of String)
        For Each strItem As String In ServerFolderMap(strReportID)
            objGrid.Rows.Add(strItem)
        Next
    End Sub

    ''' <summary>
    ''' Add Servers…: the program's host selection (frmEnterprise) for the chosen server report; the
    ''' servers chosen there make the report's list.
    ''' </summary>
    Private Sub cmdDomainList1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDomainList1.Click
        ChooseReportHosts(tvwServerReports, grdServers, False)
    End Sub

    ''' <summary>
    ''' Add Domains…: the same host selection for the chosen domain report, listing the program's
    ''' domains (NTFSSAMain.lst) with check boxes; the domains ticked there make the report's list.
    ''' </summary>
    Private Sub cmdDomainList0_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDomainList0.Click
        ChooseReportHosts(tvwDomainReports, grdDomains, True)
    End Sub

    ''' <summary>
    ''' The host selection for the report selected in objTree: its OK stores the chosen hosts as the
    ''' report's 'Selected' rows of tblSchedules, which then fill objGrid.
    ''' </summary>
    Private Sub ChooseReportHosts(ByVal objTree As TreeView, ByVal objGrid As DataGridView, ByVal blnDomains As Boolean)
        If objTree.SelectedNode Is Nothing Then Exit Sub
        Dim objInfo As New SearchInfo
        objInfo.ReportName = objTree.SelectedNode.Text & "|" & objTree.SelectedNode.Name
        objInfo.ReportsTreeview = objTree
        If blnDomains Then
            objInfo.IsDomainReport = True
            objInfo.AllowDomainSelection = True
            objInfo.MaximumServerSelection = -1
        End If
        My.Forms.EnterpriseSelectionForm.gobjReportInfo = objInfo
        My.Forms.EnterpriseSelectionForm.ShowDialog()
        If My.Forms.EnterpriseSelectionForm.tvwSelected.Nodes.Count > 0 Then
            ServerFolderMap(objTree.SelectedNode.Name) = My.Forms.EnterpriseSelectionForm.tvwSelected.Nodes.Cast(Of TreeNode).Select(Function(objNode) objNode.Text).ToList()
        End If
        My.Forms.EnterpriseSelectionForm = Nothing
        LoadDomainGrid(objGrid, objTree.SelectedNode.Name, IsCancelled)
    End Sub

    Private Sub LoadServerGrid(ByVal objGrid As DataGridView, ByVal strReportID As String, ByVal blnCancelled As Boolean)
        LoadDomainGrid(objGrid, strReportID, blnCancelled)
    End Sub

    ''' <summary>The criteria page lists the checked reports.</summary>
    Private Sub LoadMainCriteriaPropertyTree(ByVal objTree As TreeView)
        objTree.Nodes.Clear()
        For Each objRoot As TreeNode In tvwReports.Nodes
            For Each objNode As TreeNode In objRoot.Nodes
                If objNode.Checked Then objTree.Nodes.Add(objNode.Name, objNode.Text, "Report", "Report")
            Next
        Next
    End Sub

    ''' <summary>Writes each report of the page's tree with the task's export settings.</summary>
    Private Sub RefreshReportTree(ByVal objTree As TreeView, ByVal blnCancelled As Boolean, ByVal blnReserved As Boolean)
        For Each objNode As TreeNode In objTree.Nodes
            ReportHelpers.SaveTaskReport(Trim(TxtTaskName.Text), objNode.Name, objNode.Text, SecondaryStep)
        Next
    End Sub

    ''' <summary>The hidden report list of the task, as saved.</summary>
    Private Sub LoadTaskReports(ByVal objCombo As ComboBox, ByVal blnCancelled As Boolean, ByVal strTaskName As String, ByVal blnCustomData As Boolean)
        ReportHelpers.LoadTaskReportList(objCombo, Trim(TxtTaskName.Text))
    End Sub

    ''' <summary>The default field list of a permission report (and its column names in Fields).</summary>
    Private Function GetReportFields(ByVal strReportID As String) As String
        Dim strFields As String = String.Empty
        Select Case strReportID
            Case "Report222" : strFields = "[User Name],[Full Path], [Folder Path], [Sub-Folders], [Owner], [Account Type], [Access Type], [Inherited], [Security], [Apply To]"
            Case "Report211" : strFields = "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User Name],[Account Type],[Access Type],[Inherited], [Security], [Apply To]"
            Case "Report223" : strFields = "[User Name],[Full Path], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[Account Type],[Access Type], [Inherited],[Security], [Apply To]"
            Case "Report212" : strFields = "[Full Path],[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner],[User Name],[Account Type] ,[Access Type],[Inherited], [Security], [Apply To]"
            Case "Report213" : strFields = "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User Name], [Account Type], [Access Type], [Security], [Inherited], [Apply To],[Type(Inherited & Explicit)]"
            Case "Report214" : strFields = "[Full Path],[Folder Path], [Sub-Folders], [Owner], [User/Group Name], [Account Type], [Type (Inherited & Explicit)],[Effective Permissions]"
            Case "Report224" : strFields = "[User/Group Name],[Full Path], [Folder Path], [Sub-Folders], [Owner], [Account Type], [Type (Inherited & Explicit)],[Effective Permissions]"
            Case "Report215" : strFields = "[Full Path],[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [User/Group Name], [Account Type], [Type (Inherited & Explicit)],[Effective Permissions]"
            Case "Report225" : strFields = "[User/Group Name],[Full Path], [Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner], [Account Type], [Type (Inherited & Explicit)],[Effective Permissions]"
            Case "Report210" : strFields = "[Full Path],[Folder/File Path], [Folder/File Name], [Folder/File Type], [Owner]"
        End Select
        For Each strColumn As String In strFields.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
            Fields.Add(strColumn.Trim().Trim("["c, "]"c).Trim())
        Next
        Return strFields
    End Function

    ''' <summary>Share reports (shares only) and reports over accounts and shares, from the report's ID.</summary>
    Private Sub LoadReportOptions()
        Dim nReport As Integer = CInt(Val(Replace(tvwReports.SelectedNode.Name, "Report", "")))
        IsServerReport = (nReport > 200 AndAlso nReport < 220)
        IsShareReport = (nReport > 220)
    End Sub

    Private Sub LoadFilterOptions()
        btnFilter.Enabled = chkFilterUsers.Checked
    End Sub

    Private Sub FilterExpFields()
        btnFilter.Enabled = chkFilterUsers.Checked
    End Sub

    Private Sub SetViewType(ByVal objList As ListView, ByVal blnLargeIcons As Boolean)
        objList.View = IIf(blnLargeIcons, View.LargeIcon, View.Details)
    End Sub

    Private Sub RefreshAccountsList()
        grdSelectedAccounts.ClearSelection()
    End Sub

#End Region

#Region "Shares page"

    ''' <summary>True when the share grid holds another report's shares.</summary>
    Private Function IsShareListChanged(ByVal strReportID As String, ByVal strTab As String, ByVal strDbName As String, ByVal strResName As String) As Boolean
        Return grdFolders.Tag IsNot Nothing AndAlso CStr(grdFolders.Tag) <> strReportID
    End Function

    Private Sub ClearShareSelection(ByVal strReportID As String)
        Do While grdFolders.Rows.Count > 1
            grdFolders.Rows.RemoveAt(1)
        Loop
        IsFolderSelected = False
    End Sub

    ''' <summary>The shares saved for the report of the task (edit mode) fill the grid.</summary>
    Private Sub LoadShareList(ByVal objGrid As DataGridView, ByVal strReportID As String, ByVal strDbName As String, ByVal objShares As Collection, ByVal strResName As String)
        objGrid.Tag = strReportID
    End Sub

    Private Sub LoadSelectedShares(ByVal objGrid As DataGridView, ByVal strReportID As String, ByVal objShares As Collection)
        If gTaskSettings.Mode = "Create" Then Exit Sub
        For Each strPath As String In ReportHelpers.GetTaskShares(gTaskSettings.TaskName, strReportID)
            AddCollectedSharedFolderToListView(objGrid, strPath, String.Empty)
        Next
    End Sub

    Private Sub AddSharesFromProfile(ByVal objGrid As DataGridView, ByVal lstShares As List(Of ShareDomainWrapper))
        For Each objShare As ShareDomainWrapper In lstShares
            AddCollectedSharedFolderToListView(objGrid, objShare.SharePath, String.Empty)
        Next
    End Sub

    Private Sub UpdateShareListButtons()
        cmdRemove.Enabled = grdFolders.Rows.Count > 1
        cmdEditFolderSettings.Enabled = grdFolders.Rows.Count > 1
    End Sub

#End Region

#Region "Highlight and e-mail options"

    Private Sub EmailControls(ByVal blnEnabled As Boolean)
        lbltoaddress.Enabled = blnEnabled
        txttoaddress.Enabled = blnEnabled
        cmdcheckname.Enabled = blnEnabled
        cmdAdditionalSettings.Enabled = blnEnabled
        chkcompress.Enabled = blnEnabled
    End Sub

    Private Sub SetInitialEmailSettings()
        chkcompress.Checked = False
        txttoaddress.Text = String.Empty
    End Sub

    ''' <summary>Checks the saved error kinds, permissions and account categories ("#@@#"-separated).</summary>
    Private Sub FillErrorTypes()
        For Each objCheck As CheckBox In New CheckBox() {chkInvalidPath, chkNoNetwork, chkAccessDenied}
            objCheck.Checked = SelectedErrors.Split(New String() {"#@@#"}, StringSplitOptions.RemoveEmptyEntries).Contains(objCheck.Text)
        Next
    End Sub

    Private Sub CheckSelectedPermissions()
        CheckSavedItems(chklistpermissions, SelectedPermissions)
    End Sub

    Private Sub CheckSelectedAccountCategory()
        CheckSavedItems(chklistAccounts, SelectedAccountcategory)
    End Sub

    Private Sub CheckSavedItems(ByVal objList As CheckedListBox, ByVal strItems As String)
        Dim lstItems As String() = strItems.Split(New String() {"#@@#"}, StringSplitOptions.RemoveEmptyEntries)
        For nIndex As Integer = 0 To objList.Items.Count - 1
            If lstItems.Contains(CStr(objList.Items(nIndex))) Then objList.SetItemChecked(nIndex, True)
        Next
    End Sub

#End Region

#Region "Export, schedule and summary pages"

    Private Sub FormatGrid(ByVal objGrid As DataGridView, ByVal blnDomains As Boolean, ByVal strReserved As String)
        objGrid.AllowUserToAddRows = False
        objGrid.Columns(0).HeaderText = IIf(blnDomains, DomainsCaption, "Servers")
    End Sub

    Private Sub PowerExportSummaryInfo()
        lblDescription.Text = ReportTypeSelectionHint
    End Sub

    Private Sub PopulateExportSettings()
        cmbExcelVersion.SelectedIndex = 1
        txtExportPath.Text = mGlob.CurrentPath("Export", True)
    End Sub

    ''' <summary>Shows the task's export and mail settings on the export page.</summary>
    Private Sub ShowExportSettings(ByVal objSettings As ExportSettings)
        ChkExport.Checked = objSettings.ExportReport
        If Not String.IsNullOrEmpty(objSettings.ExportPath) Then txtExportPath.Text = objSettings.ExportPath
        If cbofileformat.Items.Contains(objSettings.ExportFormat) Then cbofileformat.Text = objSettings.ExportFormat
        chkemail.Checked = objSettings.EmailReport
        txttoaddress.Text = objSettings.SentAddress
        chkcompress.Checked = objSettings.ISZIP
        EmailControls(chkemail.Checked)
    End Sub

    ''' <summary>The export page's choices, kept in the task's export settings.</summary>
    Private Sub StoreExportSettings(ByVal objSettings As ExportSettings)
        ReportHelpers.StoreExportPage(objSettings, ChkExport, txtExportPath, cbofileformat, chkemail, txttoaddress, chkcompress)
    End Sub

    Private Function LoadDefaultSchedule(ByVal objTask As ReportSettings) As Boolean
        Dim blnLoaded As Boolean = ReportHelpers.GetDefaultSchedule(objTask)
        txtRunas.Text = objTask.m_strRunAs
        dtpStartTime.Value = CDate(objTask.m_strStartTime)
        cboScheduleTask.SelectedIndex = 0
        UDDay.Value = 1
        UDWeek.Value = 1
        DtpOnce.Value = Now
        Return blnLoaded
    End Function

    ''' <summary>The task's schedule as the Task Scheduler holds it (JobScheduler); defaults where it has none.</summary>
    Private Function LoadTaskSchedule(ByVal strTaskName As String, ByVal objTask As ReportSettings) As Boolean
        LoadDefaultSchedule(objTask)
        Try
            Dim objScheduler As Object = CreateObject("NTFSSecSuiteScheduleMgr.JobScheduler")
            Dim objJob As Object = objScheduler.Job(strTaskName)
            Dim objSchedule As Object = objJob.Schedule(1)
            objTask.m_strTaskName = strTaskName
            objTask.m_strRunAs = objJob.Account
            objTask.m_lScheduleType = objSchedule.ScheduleType
            txtRunas.Text = objTask.m_strRunAs
            cboScheduleTask.SelectedIndex = IIf(objTask.m_lScheduleType < 3, objTask.m_lScheduleType, objTask.m_lScheduleType - 1)
            If objTask.m_lScheduleType = 0 Then
                objSchedule.GetDaysInterval(objTask.m_varvnInterval)
                UDDay.Value = objTask.m_varvnInterval
            End If
            dtpStartTime.Value = CDate(objSchedule.StartTime)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-frmPowerExport", "LoadTaskSchedule")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>The schedule in words, under the schedule page.</summary>
    Private Sub ShowScheduleSettings()
        lblSelected.Text = cboScheduleTask.Text & " at " & Format(dtpStartTime.Value, "hh:mm tt")
        Select Case cboScheduleTask.Text
            Case "Daily" : lblSelected.Text &= ", every " & UDDay.Value & " day(s)"
            Case "Weekly" : lblSelected.Text &= ", every " & UDWeek.Value & " week(s) on " & WeekDaysText()
            Case "Once" : lblSelected.Text &= " on " & DtpOnce.Value.Date
        End Select
    End Sub

    Private Function WeekDaysText() As String
        Dim lstDays As New List(Of String)
        For Each objDay As CheckBox In New CheckBox() {chkday0, chkday1, chkday2, chkday3, chkday4, chkday5, chkday6}
            If objDay.Checked Then lstDays.Add(objDay.Text)
        Next
        Return String.Join(" | ", lstDays)
    End Function

    ''' <summary>Keeps the export page's settings and shows the task on the summary page.</summary>
    Private Sub ShowSummary()
        StoreExportSettings(SecondaryStep)
        ShowScheduleSettings()
        lblTaskName.Text = Trim(TxtTaskName.Text)
        lblRunAs.Text = txtRunas.Text
        lblReportType.Text = IIf(gTaskSettings.TaskType = ReportHelpers.TaskKind.TaskTypeStandard, "Standard Report", "Built-in Report")
        txtSchedule.Text = lblSelected.Text & vbNewLine & IIf(SecondaryStep.ExportReport, "Export to " & SecondaryStep.ExportPath & " (" & SecondaryStep.ExportFormat & ")", "") & _
            IIf(SecondaryStep.EmailReport, vbNewLine & "E-mail to " & SecondaryStep.SentAddress, "")
    End Sub

    ''' <summary>Registers the task's schedule with the Task Scheduler.</summary>
    Private Function SaveTask(ByVal strMode As String) As Boolean
        Dim nInterval As Integer = IIf(cboScheduleTask.Text = "Weekly", UDWeek.Value, UDDay.Value)
        Dim dtStart As Date = IIf(cboScheduleTask.Text = "Once", DtpOnce.Value.Date, Today).Add(dtpStartTime.Value.TimeOfDay)
        Return ReportHelpers.SaveScheduledTask(Trim(TxtTaskName.Text), txtRunas.Text, _taskDetails.m_strPassword, cboScheduleTask.Text, dtStart, nInterval, WeekDaysText())
    End Function

    ''' <summary>A new task's row in tblScheduleMain (name and kind), which the scheduled-tasks list reads.</summary>
    Private Sub RegisterNewTask(ByVal strTaskName As String, ByVal blnCancelled As Boolean)
        Dim objConn As Object = Nothing, objRs As Object = Nothing
        If ReportHelpers.OpenTaskConnection("Schedule", objConn) Then
            ReportHelpers.ExecuteTaskSQL(objConn, "INSERT INTO " & ReportHelpers.TaskTableName("Schedule", "tblScheduleMain") & " ([TaskName], [TaskType]) VALUES (?, ?)", strTaskName, IIf(gTaskSettings.TaskType = ReportHelpers.TaskKind.TaskTypeStandard, "Standard", "Built-in"))
        End If
        ReportHelpers.CloseTaskTable(objConn, objRs)
    End Sub

#End Region

End Class
End Namespace
