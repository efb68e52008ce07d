' Opens the report windows of this MDI main window and routes some toolbar commands. Each report
' path fills a BuiltinReportSelectionInfo (plus an AuditInfoSelection for searches) through a
' modal wizard or list, then passes the same objects to a new report form that becomes an MDI
' child, is shown and has Collect(False) called. The wizard's outcome is read from the shared
' selection object after the dialog closes. Exceptions in these paths are written to the log
' instead of propagating.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Threading
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports System.ComponentModel
Imports NTFSSecurityManagementSuiteCommon.RecentVisitedNodes
Imports Microsoft.Win32
Imports NTFSSecurityManagementSuite

Namespace NtfsSecurityReports
Partial Friend Class MainForm
    Inherits Form

    Private Sub ShowEventViewerPanel()
        If ActiveMdiChild IsNot Nothing Then
            ' Execution reaches the panel lookup only when the active child's Name is one of the
            ' three report form names; any other name exits.
            If ActiveMdiChild.Name <> "frmEventsReports" Then
                If ActiveMdiChild.Name <> "frmSearchEventsReports" Then
                    If ActiveMdiChild.Name <> "frmUserActivityReports" Then
                        Exit Sub

                    End If
                End If
            End If
            ' Controls(String) searches only the child's direct controls, by control name.
            ActiveMdiChild.Controls("fraEventViewer").Visible = True

        End If
    End Sub

    Private Sub btnEvntVwrPane_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEvntVwrPane.Click
        ShowEventViewerPanel()
    End Sub

    Private Sub FocusAddressControl(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Focus moves to the address control only when no MDI child is active, and not when it
        ' already has focus.
        If ActiveMdiChild Is Nothing AndAlso Not wpfAddressCtrl.IsFocused Then
            wpfAddressCtrl.Focus()
        End If
    End Sub

    ''' <summary>
    ''' An action-pane report node (ActionNode) chooses its report, and the wizard skips its report
    ''' step.
    ''' </summary>
    Private Sub RunSecurityVulnerabilitiesReport(Optional ByVal ActionNode As TreeNode = Nothing)
        Dim r_info As BuiltinReportSelectionInfo = Nothing
        Dim _frmsvreports As frmVulnerabilitiesReports = Nothing

        Try
            r_info = New BuiltinReportSelectionInfo()
            r_info.ReportCategory = "Security Vulnerabilities"
            r_info.IsVulnerabilitiesReport = True


            Dim _frmSVWizard As frmSVWizard = New frmSVWizard()
            ' Preset to True, so the report window opens only if the wizard clears this flag;
            ' closing the wizard any other way leaves it True.
            r_info.IsDialogCancelled = True
            _frmSVWizard.SVSelectionInfoObject = r_info

            _frmSVWizard.IsInputFromActionPane = False
            ' The node's Text and Name become the report name and key before the wizard is shown,
            ' so it sees them from the start.
            If ActionNode IsNot Nothing Then
                r_info.ReportName = ActionNode.Text
                r_info.ReportKey = ActionNode.Name
                _frmSVWizard.IsInputFromActionPane = True
            End If
            _frmSVWizard.ShowDialog()
            ' A form shown with ShowDialog is not disposed on close, so it is disposed here.
            ' r_info stays usable because this method still holds its reference.
            _frmSVWizard.Dispose()
            _frmSVWizard = Nothing

            ' The flag is read after the wizard has closed; it is the only signal of whether to
            ' open the report.
            If (Not (r_info.IsDialogCancelled)) Then
                _frmsvreports = New frmVulnerabilitiesReports()
                _frmsvreports.SVSelectionInfoObject = r_info

                ' Attaching to Me makes the report an MDI child of this window before it is shown.
                _frmsvreports.MdiParent = Me
                _frmsvreports.Show()
                _frmsvreports.Refresh()
                _frmsvreports.BringToFront()
                _frmsvreports.Collect(False)

            End If

            r_info = Nothing
            _frmsvreports = Nothing
            _frmSVWizard = Nothing

        Catch exp As Exception

            ' Inside a Catch, the VB Err object is set from the caught exception, so Err.Number
            ' matches exp.
            WriteToLog(Err.Number, exp.Message, MODULE_NAME, "SecurityVulnerabilities")
        End Try

    End Sub

    Private Sub HandleToolbarCommand(ByVal btn As String)
        ' Matching is by exact string. Only "export", "schedule" and "Scheduled Tasks Manager" run
        ' anything; the other listed keys and any unknown key leave the Select with no effect.
        Select Case btn
            Case "customize"
            Case "filter", "preview"
            Case "export"

                Export()

            Case "schedule"
                ShowScheduleTaskAndCopy()
            Case "Scheduled Tasks Manager"
                frmScheduleTask.ShowDialog()
            Case "arkhivestandardreports"
            Case Else
        End Select

    End Sub

    Private Sub RunPermissionPowerSearch(ByVal ACEType As String)
        Dim ri As BuiltinReportSelectionInfo = Nothing
        Dim cmnsi As NTFSSecurityManagementSuiteCommon.AuditInfoSelection = Nothing

        Dim pswizard As frmPowerSearchWizard = Nothing
        Dim frmreportsearch As frmPowerSearchReports = Nothing

        Try
            cmnsi = New NTFSSecurityManagementSuiteCommon.AuditInfoSelection()

            ri = New BuiltinReportSelectionInfo()
            ri.ReportCategory = "Power Search"
            ri.IspermissionReport = True
            ri.IsSearchReport = True
            ' The shared search flag is set before the wizard opens, so it is already True while
            ' the wizard runs.
            ReportHelpers.IsSearchReport = True

            ' The ACE type passed in goes straight to the wizard's constructor.
            pswizard = New frmPowerSearchWizard(ACEType)
            ' Starts as cancelled, as in the vulnerabilities path; only the wizard can clear it.
            ri.IsDialogCancelled = True
            pswizard.BRSelectionInfoObject = ri
            pswizard.ASACLInfo = cmnsi
            pswizard.IsInputFromActionPane = False


            pswizard.ShowDialog()
            pswizard.Dispose()
            pswizard = Nothing
            If Not ri.IsDialogCancelled Then
                AppConstants.IsLocationChanged = False

                frmreportsearch = New frmPowerSearchReports()

                frmreportsearch.BRSelectionInfoObject = ri
                ' cmnsi is given to the report only when the wizard has marked the selection as an
                ' audit report.
                If ri.IsAuditReport Then
                    frmreportsearch.ASACLInfo = cmnsi
                End If
                ' A form must be an MDI container before another form can take it as MdiParent;
                ' WinForms rejects the assignment otherwise.
                Me.IsMdiContainer = True
                frmreportsearch.MdiParent = Me

                AppConstants.IsLocationChanged = True
                frmreportsearch.CurrentModuleLongName = "NTFS Security Auditor"
                frmreportsearch.CurrentModuleShortName = "NTFSSecurityAuditor"
                frmreportsearch.CurrentModuleVersion = "4.1.0"
                frmreportsearch.Show()
                frmreportsearch.Refresh()
                frmreportsearch.BringToFront()
                frmreportsearch.Collect(False)

                frmreportsearch = Nothing
            End If

            ri = Nothing
            pswizard = Nothing

        Catch exp As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "PermissionPowerSearch")
        End Try

    End Sub

    ''' <summary>
    ''' Saved power searches: the saved-search list (frmSearchMain) fills the selection of the search
    ''' chosen to run; its report window then opens as a child of this window and collects it.
    ''' </summary>
    Private Sub RunSavedPowerSearch()
        Dim ri As New BuiltinReportSelectionInfo()
        Dim cmnsi As New NTFSSecurityManagementSuiteCommon.AuditInfoSelection()
        Dim frmSaved As New frmSearchMain
        Dim frmreportsearch As frmPowerSearchReports = Nothing
        Try
            ReportHelpers.IsSearchReport = True
            frmSaved.MObjReportInfo = ri
            frmSaved.MobjAuditInfo = cmnsi
            ' Only an OK result opens a report; frmSaved fills ri and cmnsi in place, and the
            ' report reads those same objects.
            If frmSaved.ShowDialog() = DialogResult.OK Then
                frmreportsearch = New frmPowerSearchReports()
                frmreportsearch.BRSelectionInfoObject = ri
                If ri.IsAuditReport Then
                    frmreportsearch.ASACLInfo = cmnsi
                End If
                frmreportsearch.MdiParent = Me
                frmreportsearch.CurrentModuleLongName = "NTFS Security Auditor"
                frmreportsearch.CurrentModuleShortName = "NTFSSecurityAuditor"
                frmreportsearch.CurrentModuleVersion = "4.1.0"
                frmreportsearch.Show()
                frmreportsearch.BringToFront()
                frmreportsearch.Collect(False)
            End If
        Catch exp As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SavedPowerSearch")
        End Try
    End Sub

    Private Shared Function IsEventViewerForm(ByVal frm As Form) As Boolean
        ' Only the form's Name property is compared, not its type.
        Return frm.Name = "frmEventViewer"
    End Function

End Class
End Namespace
