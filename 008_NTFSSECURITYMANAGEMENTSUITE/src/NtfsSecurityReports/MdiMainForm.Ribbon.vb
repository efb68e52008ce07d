Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob

Namespace NtfsSecurityReports
Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The ribbon is created here and nowhere else. Where WPF is missing (Mono) this call fails
    ''' before the first line runs; Load logs it and the window opens without the ribbon.
    ''' </summary>
    Private Sub CreateRibbonHost()
        wpfAddressCtrl = New NTFSSuiteRibbon.UserControl1
        _addressBarHost = New System.Windows.Forms.Integration.ElementHost
        _addressBarHost.Dock = DockStyle.Top
        _addressBarHost.Height = 140
        _addressBarHost.Child = wpfAddressCtrl
        Me.Controls.Add(_addressBarHost)
        AddHandler CType(wpfAddressCtrl, NTFSSuiteRibbon.UserControl1).OnButtonClick, AddressOf OnRibbonButtonClick
    End Sub

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            CreateRibbonHost()
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "CreateRibbonHost")
        End Try
    End Sub

    Private Sub MainForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try
            ActivateMDIForm()
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "ActivateMDIForm")
        End Try
    End Sub

    Private Sub OnRibbonButtonClick(ByVal sender As Object, ByVal args As NTFSSuiteRibbon.UserControl1.MyControlEventArgs)
        RunRibbonTask(args.TaskName)
    End Sub

    ''' <summary>
    ''' Runs the job of one ribbon task name. Tab names, "Collapsed" and "Expanded" only change the
    ''' ribbon's layout and run nothing.
    ''' </summary>
    Public Sub RunRibbonTask(ByVal TaskName As String)
        Select Case TaskName
            Case "ManageSharePermissions"
                ManageSharePermissions()
            Case "GrantPermissions"
                GrantPermissions()
            Case "RevokePermissions"
                RevokePermissions()
            Case "CopyPermissions"
                CopyPermissions()
            Case "CopyAccountPermissions"
                ReplacePermissions()
            Case "ModifyPermissions"
                ModifyPermissions()
            Case "ApplyCAP"
                ApplyCentralAccessPolicy()
            Case "RevokeCAP"
                RevokeCentralAccessPolicy()
            Case "PermissionsHistory"
                ShowPermissionChangeHistory()
            Case "CAPHistory"
                ShowCapHistory()
            Case "SavedTemplates"
                OpenSavedTemplates()
            Case "DACReports"
                ShowDacReports()
            Case "ScheduledTasksManager"
                RunToolCommand("scheduledtasks")
            Case "ScheduledTasks"
                RunToolCommand("schedule")
            Case "PowerExportPermissionsReport", "PowerExportResouceReport"
                RunToolCommand("standardreports")
            Case "ConfigurationSettings"
                ShowConfigurationSettings()
            Case "ScanProfileComputers"
                OpenScanProfiles()
            Case "ScanProfileUsers"
                OpenUserProfiles()
            Case "ScanProfileShares"
                OpenShareProfiles()
            Case "BuitinPermissionsReport"
                ShowStandardDomainReport()
            Case "BuiltinResourcesReport"
                ShowStandardResourcesReport()
            Case "PermissionPowerSearch"
                RunPermissionPowerSearch("ACL")
            Case "DACLPowerSearch"
                RunPermissionPowerSearch("DACL")
            Case "SACLPowerSearch"
                RunPermissionPowerSearch("SACL")
            Case "SavedPowerSearch"
                RunSavedPowerSearch()
            Case "SecurityVulnerabilities"
                RunSecurityVulnerabilitiesReport()
            Case "Share AllAction"
                ShowChangeAuditorReport("Share Activity Reports - (All Changes)", AuditReportType.ShareAllChanges)
            Case "Access Share"
                ShowChangeAuditorReport("Share Activity Reports - (Shares Accessed)", AuditReportType.SharesAccess)
            Case "Added Share"
                ShowChangeAuditorReport("Share Activity Reports - (Shares Added)", AuditReportType.SharesAdded)
            Case "Modified Share"
                ShowChangeAuditorReport("Share Activity Reports - (Shares Modified)", AuditReportType.SharesModified)
            Case "Deleted Share"
                ShowChangeAuditorReport("Share Activity Reports - (Shares Deleted)", AuditReportType.SharesDeleted)
            Case "Permission Change"
                ShowChangeAuditorReport("Permissions Change Report", AuditReportType.PermissionChange)
            Case "File System Change"
                ShowChangeAuditorReport("File System Activity Report", AuditReportType.FileSystemActivity)
            Case "Owner Reports"
                ShowChangeAuditorReport("Ownership Change Report", AuditReportType.OwnerChange)
            Case "Users Access Reports"
                ShowChangeAuditorReport(TaskName, AuditReportType.UserActivity)
            Case "Search Events"
                ShowSearchEvents()
            Case "RealTime EventViewer"
                ShowEventViewer()
            Case "Clear History"
                ClearListenerHistory()
            Case "Service Controller"
                ControlListenerService()
            Case "Event Settings"
                ShowEventSettings()
            Case "PowerExportSecurityVulnerabilities"
                Dim objSVTask As New TaskSettings
                objSVTask.Mode = "Create"
                objSVTask.TaskType = ReportHelpers.TaskKind.TaskTypeSecurityVulnerabilities
                ReportHelpers.MoveDataForTaskEx("Temp", objSVTask)
                My.Forms.PowerExportForm.gTaskSettings = objSVTask
                My.Forms.PowerExportForm.ShowDialog()
                My.Forms.PowerExportForm = Nothing
            Case "SecurityViewer"
                Dim objSecurityViewer As New NTFSSECURITYMANAGEMENTSUITE.frmPermissionsModifier
                Me.IsMdiContainer = True
                objSecurityViewer.MdiParent = Me
                AppConstants.IsLocationChanged = True
                objSecurityViewer.Show()
            Case "ManagerDACLPowerSearch", "ManagerSavedPowerSearch"
                ' A new search goes through the manager power search wizard, a saved one through
                ' the saved searches list; either way the selection is shown in the report viewer.
                Dim objManagerSearchInfo As New NTFSSECURITYMANAGEMENTSUITE.BuiltinReportSelectionInfo
                Dim blnRunManagerSearch As Boolean
                ReportHelpers.IsSearchReport = True
                If TaskName = "ManagerDACLPowerSearch" Then
                    Dim objManagerWizard As New NTFSSECURITYMANAGEMENTSUITE.frmManagerPowerSearchWizard
                    objManagerSearchInfo.ReportCategory = "Manager Power Search"
                    objManagerSearchInfo.IspermissionReport = True
                    objManagerSearchInfo.IsSearchReport = True
                    objManagerSearchInfo.IsDialogCancelled = True
                    objManagerWizard.BRSelectionInfoObject = objManagerSearchInfo
                    objManagerWizard.ShowDialog()
                    blnRunManagerSearch = Not objManagerSearchInfo.IsDialogCancelled
                Else
                    Dim objManagerSaved As New NTFSSECURITYMANAGEMENTSUITE.frmManagerSearchMain
                    objManagerSaved.MObjReportInfo = objManagerSearchInfo
                    Dim dlgManagerSaved As DialogResult = objManagerSaved.ShowDialog()
                    blnRunManagerSearch = (dlgManagerSaved = DialogResult.OK Or dlgManagerSaved = DialogResult.Yes)
                End If
                If blnRunManagerSearch Then
                    Dim objManagerReport As New NTFSSECURITYMANAGEMENTSUITE.frmManagerPowerSearchReports
                    objManagerReport.BRSelectionInfoObject = objManagerSearchInfo
                    Me.IsMdiContainer = True
                    objManagerReport.MdiParent = Me
                    objManagerReport.Show()
                    objManagerReport.BringToFront()
                    objManagerReport.Collect(False)
                End If
            Case "Compare"
                Dim objCompareInfo As New NTFSSECURITYMANAGEMENTSUITE.CompareReportInputs
                Dim objCompareWizard As New NTFSSECURITYMANAGEMENTSUITE.frmCompareWizard
                objCompareWizard.CRSelectionInfo = objCompareInfo
                objCompareWizard.ShowDialog()
                If Not objCompareInfo.IsDialogCancelled Then
                    Dim objCompareReport As New NTFSSECURITYMANAGEMENTSUITE.frmCompareReports
                    objCompareReport.CRSelectionInfo = objCompareInfo
                    Me.IsMdiContainer = True
                    objCompareReport.MdiParent = Me
                    objCompareReport.Show()
                    objCompareReport.Collect(False)
                End If
            Case "AboutNTFSSecurityManagementSuite"
                AboutNTFSSecurityManagementSuite()
            Case "Help"
                mnuHelpContents_Click(Me, System.EventArgs.Empty)
            Case "Exit"
                MnuExit()
        End Select
    End Sub

    ''' <summary>
    ''' Opens the report flow of the action-pane node's Tag: a group (BR built-in, DR DAC, SV
    ''' security vulnerabilities) opens its wizard, a report (dacrpt, svrpt) opens it on that report.
    ''' </summary>
    Private Sub mnuActionExecute_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmnuActionOpen.Click, cmdOpen.Click
        If TvwActionStandard.SelectedNode Is Nothing Then Exit Sub
        Select Case CStr(TvwActionStandard.SelectedNode.Tag)
            Case "BR"
                ShowStandardDomainReport()
            Case "DR"
                ShowDacReports()
            Case "dacrpt"
                ShowDacReports(TvwActionStandard.SelectedNode)
            Case "SV"
                RunSecurityVulnerabilitiesReport()
            Case "svrpt"
                RunSecurityVulnerabilitiesReport(TvwActionStandard.SelectedNode)
        End Select
    End Sub

    ''' <summary>
    ''' Exports the active report's grid through the export options dialog.
    ''' </summary>
    Private Sub Export()
        Dim objExportSettings As New NTFSSecurityManagementSuiteCommon.ExportSettingsInfo
        If ActiveMdiChild Is Nothing Then Exit Sub
        If ActiveMdiChild.Name = "frmPermissionsChangeHistory" Or ActiveMdiChild.Name = "frmCAPHistory" Then
            objExportSettings.Grd = CObj(ActiveMdiChild).dgvReportViewer
        Else
            objExportSettings.Grd = CObj(ActiveMdiChild).Grd1
        End If
        objExportSettings.ParentForm = ActiveMdiChild
        objExportSettings.ReportName = ActiveMdiChild.Text
        objExportSettings.ReportGenerateDate = Date.Now.ToString()
        objExportSettings.ApplicationDirectoryPath = CurrentPath("", True)
        ReportHelpers.ExportReportsUsingCustomExport(objExportSettings)
    End Sub

End Class
End Namespace
