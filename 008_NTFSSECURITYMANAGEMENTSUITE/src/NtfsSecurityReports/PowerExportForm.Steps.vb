Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>The folder-level choices handed to SaveFolderLevelOptionsForSecurityVulnerabilities.</summary>
    Private IncludeUptoNlevel, IncludeonNlevel, IncludeafterNlevel, IncludeLeafNodes As Boolean
    Private Subfolderlevel As Integer
    Private IncludeSuffix As String = String.Empty

    Partial Friend Class EntryRows
        ''' <summary>The value each written row carries as its Tag.</summary>
        Public RowTag As Object
    End Class

    ''' <summary>The Security Vulnerabilities reports (015's catalogue) as the first page's tree.</summary>
    Private Sub OnFormLoad(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim objReports As New NTFSAuditorManager.Reports
        objReports.GObj_DataHandler = GObj_DataHandler
        GObj_DataHandler.GStr_Tab = "Reports-Security Vulnerabilities"
        Dim objRoot As TreeNode = tvwReports.Nodes.Add("", "Security Vulnerabilities", "Permissions", "Permissions")
        For Each strTitle As String In objReports.GetReportTitles
            Dim strID As String = Mid(strTitle, InStr(strTitle, ";") + 1)
            objRoot.Nodes.Add(strID, Microsoft.VisualBasic.Left(strTitle, InStr(strTitle, ";") - 1), "Report", "Report").ToolTipText = objReports.GetReportDescription(strID)
        Next
        objRoot.Expand()
        tvwReports.SelectedNode = objRoot.Nodes(0)
        ReportHelpers.InitializeTaskGrids(grdFolders, grdSelectedAccounts)
        If gTaskSettings.Mode <> "Create" Then
            TxtTaskName.Text = gTaskSettings.TaskName
            ' An edited task opens on its stored report, with that report's export settings.
            For Each strID As String In ReportHelpers.GetTaskReports(gTaskSettings.TaskName)
                If objRoot.Nodes.ContainsKey(strID) Then tvwReports.SelectedNode = objRoot.Nodes(strID)
            Next
            ReportHelpers.LoadTaskReport(gTaskSettings.TaskName, tvwReports.SelectedNode.Name, _exportState)
        End If
        txtExportPath.Text = mGlob.CurrentPath("Export", True)
        cbofileformat.SelectedIndex = 0
        _isInitialized2 = True
        _currentStep = 1
        NavigateWizard()
    End Sub

    Private Sub cmdNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNext.Click
        If cmdNext.Text <> "&Finish" Then _currentStep = _currentStep + 1 : HidePages()
        NavigateWizard()
    End Sub

    Private Sub cmdBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBack.Click
        If _currentStep <= 1 Then Exit Sub
        _currentStep = _currentStep - 1
        cmdNext.Text = "&Next"
        HidePages()
        NavigateWizard()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>Hides the pages before the next step's page is shown.</summary>
    Private Sub HidePages()
        For Each objPage As Control In New Control() {fraReports, fraUserListSelection, fraServerSelForShareList, fraExportSettings, fraScheduleSettings, fraSummary}
            objPage.Visible = False
        Next
    End Sub

    Private Sub ToggleBackButton()
        cmdBack.Enabled = _currentStep > 1
    End Sub

    ''' <summary>Reports over accounts (231, 235, 236, 238) take one page more.</summary>
    Private Sub ToggleNextButton()
        cmdNext.Enabled = tvwReports.SelectedNode IsNot Nothing AndAlso tvwReports.SelectedNode.Parent IsNot Nothing
        If tvwReports.SelectedNode Is Nothing Then Exit Sub
        _lastWizardStep = IIf(Array.IndexOf(New String() {"Report231", "Report235", "Report236", "Report238"}, tvwReports.SelectedNode.Name) >= 0, 6, 5)
        If cmdNext.Text <> "&Finish" Then cmdClose.Text = "C&lose"
    End Sub

    Private Sub FormToggleCursor()
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>Registers the task's schedule with the Task Scheduler.</summary>
    Private Function SaveTask(ByVal strMode As String) As Boolean
        Dim nInterval As Integer = IIf(cboScheduleTask.Text = "Weekly", WeekIntervalUpDown.Value, UDDay.Value)
        Dim dtStart As Date = IIf(cboScheduleTask.Text = "Once", DtpOnce.Value.Date, Today).Add(dtpStartTime.Value.TimeOfDay)
        Dim lstDays As New List(Of String)
        For Each objDay As CheckBox In New CheckBox() {chkday0, chkday1, chkday2, chkday3, chkday4, chkday5, chkday6}
            If objDay.Checked Then lstDays.Add(objDay.Text)
        Next
        Return ReportHelpers.SaveScheduledTask(Trim(TxtTaskName.Text), txtRunas.Text, _currentTask.m_strPassword, cboScheduleTask.Text, dtStart, nInterval, String.Join(" | ", lstDays))
    End Function

    Private Function IsTaskExists(ByVal strTaskName As String) As Boolean
        Return New PelveraTaskScheduler.ScheduleTaskSettings().IsTaskExists(strTaskName)
    End Function

    ''' <summary>The hidden report list of the task, as saved.</summary>
    Private Sub InsertToListSettingsOptionsTable(ByVal objCombo As ComboBox, ByVal blnCancelled As Boolean, ByVal strTaskName As String, ByVal blnCustomData As Boolean)
        ReportHelpers.LoadTaskReportList(objCombo, Trim(TxtTaskName.Text))
    End Sub

    ''' <summary>The saved share scan profiles of the shares page.</summary>
    Private Sub GetServerListValue()
        ReportHelpers.LoadSavedShareProfiles(SelectionComboBox)
    End Sub

    ''' <summary>
    ''' The shares grid's link row opens the share picker; the shared folders ticked there, of every
    ''' server, are added (path, include sub-folders, level, options link, remove link) and kept by path.
    ''' </summary>
    Private Sub grdFolders_CellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grdFolders.CellClick
        If e.RowIndex < 0 OrElse CStr(grdFolders.Rows(e.RowIndex).Cells(0).Value & "") <> "Click here to add server or shared folder" Then Exit Sub
        _searchInfo.ReportID = tvwReports.SelectedNode.Name
        _searchInfo.ReferenceGridView = grdFolders
        _searchInfo.EnumObjectType = "Reports-Enumeration-Shares"
        Dim objSharesByServer As New NTFSSECURITYMANAGEMENTSUITE.frmShareFolderSelection
        objSharesByServer.OBJReportInfo = _searchInfo
        If objSharesByServer.ShowDialog() = System.Windows.Forms.DialogResult.OK AndAlso objSharesByServer.colSharedFoldersInfo IsNot Nothing Then
            If _selectedAccounts Is Nothing Then _selectedAccounts = New Collection
            For Each objFolderInfo As SharedFolderInfo In objSharesByServer.colSharedFoldersInfo
                If Not objSharesByServer.SharesTree.Nodes.Find("*$^&@" & objFolderInfo.SharedFolderName, True)(0).Checked Then Continue For
                If Not ReportHelpers.ListItemPresentBR(grdFolders, objFolderInfo.SharedFolderName) Then
                    grdFolders.Rows.Add(objFolderInfo.SharedFolderName, True, "All", "Edit...", "Remove")
                    _selectedAccounts.Add(objFolderInfo, objFolderInfo.SharedFolderName)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The task's saved shares (edit mode) in the shares grid, and in objShares by path, as the share
    ''' picker keeps them (the folder-level save reads each grid row's entry there).
    ''' </summary>
    Private Sub LoadAccountsListtoGrid(ByVal objGrid As DataGridView, ByVal strReportID As String, ByRef objShares As Collection)
        Do While objGrid.Rows.Count > 1
            objGrid.Rows.RemoveAt(1)
        Loop
        objShares = New Collection
        For Each strPath As String In ReportHelpers.GetTaskShares(gTaskSettings.TaskName, strReportID)
            objGrid.Rows.Add(strPath, True, "All", "Edit...", "Remove")
            objShares.Add(New SharedFolderInfo With {.SharedFolderName = strPath}, strPath)
        Next
    End Sub

    Private Sub LoadSelectedAccountsForTask(ByVal objGrid As DataGridView, ByVal strReportID As String, ByVal strTaskName As String, ByVal objShares As Collection, ByVal strDbName As String, ByVal strResName As String)
        ReportHelpers.SaveTaskShares(objGrid, strTaskName, strReportID)
    End Sub

    ''' <summary>Shows the task's export and mail settings on the export page.</summary>
    Private Sub GetFolderPowerReportsPrivBrowseHTML(ByVal objSettings As ExportSettings)
        ChkExport.Checked = objSettings.ExportReport
        If Not String.IsNullOrEmpty(objSettings.ExportPath) Then txtExportPath.Text = objSettings.ExportPath
        If Not String.IsNullOrEmpty(objSettings.ExportFormat) Then cbofileformat.Text = objSettings.ExportFormat
        chkemail.Checked = objSettings.EmailReport
        txttoaddress.Text = objSettings.SentAddress
        _additionalMailSettings.txtMailSubject.Text = objSettings.MailSubject
        chkcompress.Checked = objSettings.ISZIP
        OnExportFormatChanged(cbofileformat, EventArgs.Empty)
    End Sub

    ''' <summary>Keeps the export page's choices and lists the task on the summary page.</summary>
    Private Sub ConstructExportMessage()
        ReportHelpers.StoreExportPage(_exportState, ChkExport, txtExportPath, cbofileformat, chkemail, txttoaddress, chkcompress)
        _exportState.MailSubject = _additionalMailSettings.txtMailSubject.Text
        lblTaskName.Text = Trim(TxtTaskName.Text)
        lblRunAs.Text = txtRunas.Text
        lblReportType.Text = "Security Vulnerabilities"
        grdSummary.Rows.Clear()
        grdSummary.Rows.Add("Report", tvwReports.SelectedNode.Text)
        grdSummary.Rows.Add("Export", IIf(ChkExport.Checked, txtExportPath.Text & " (" & cbofileformat.Text & ")", "No"))
        grdSummary.Rows.Add("E-mail", IIf(chkemail.Checked, txttoaddress.Text, "No"))
        txtSchedule.Text = lblSelected.Text
    End Sub

    Private Sub OnAdditionalSettingsClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAdditionalSettings.Click
        _additionalMailSettings.ShowDialog(Me)
    End Sub

End Class
End Namespace
