' Drives this window's permission, central access policy, history and settings commands. Each
' command opens a wizard or form. The commands that change permissions then pass the wizard's
' selections to PermissionAnalyser.Collect, log them, report the task status, record a report and
' load a detail view, in that order. The wizard-driven workflows create one selection-info object
' per run, preset it as cancelled, hand it to the wizard and read it back afterwards, so the
' wizard and every later step share that object. The DAC report and both central access policy
' commands first check the operating system version, while the history and modify views open as
' non-modal MDI children of this window.
Imports System.IO.File
Imports System.ComponentModel

Imports System.Security
Imports System.Security.AccessControl
Imports System.Security.Principal

Imports NTFSSecurityManagementSuiteCommon
Imports System.ComponentModel.Design


Namespace NtfsSecurityReports
Partial Friend Class MainForm
    Inherits Form

    ''' <summary>
    ''' Runs the DAC permission wizard and, unless it was cancelled, opens the built-in report as an
    ''' MDI child of this window. Errors are only logged; the user sees no message. An action-pane
    ''' report node (ActionNode) chooses its report, and the wizard skips its report step.
    ''' </summary>
    Private Sub ShowDacReports(Optional ByVal ActionNode As TreeNode = Nothing)
        ' All four locals are cleared again in Finally. The report form keeps the selection object
        ' through its own property, so clearing the locals does not affect an open report.
        Dim objReportSelectionInfo As NTFSSECURITYMANAGEMENTSUITE.BuiltinReportSelectionInfo = Nothing
        Dim objBRNew As AuditInfoSelection = Nothing
        Dim objFrmDACWizardAudit As NTFSSECURITYMANAGEMENTSUITE.frmDACWizardForPermission = Nothing
        Dim objfrmBuiltinReport As NTFSSECURITYMANAGEMENTSUITE.frmManagerReport = Nothing

        Try
            objBRNew = New AuditInfoSelection
            objReportSelectionInfo = New NTFSSECURITYMANAGEMENTSUITE.BuiltinReportSelectionInfo


            ' Trace: version 6.2.9200 passes all three checks. Version 6.3.9600 passes the major
            ' and minor checks but fails the build check. Any major version other than 6 fails the
            ' first check. Each failure shows the same warning and returns before any wizard is
            ' created.
            Dim major As Integer = System.Environment.OSVersion.Version.Major
            Dim minor As Integer = System.Environment.OSVersion.Version.Minor

            If (major = 6) Then
                If (minor >= 2) Then
                    If (System.Environment.OSVersion.Version.Build = 9200 Or System.Environment.OSVersion.Version.Build = 8400) Then
                        objReportSelectionInfo.ReportCategory = "DAC Reports"
                        objReportSelectionInfo.IspermissionReport = True
                        objReportSelectionInfo.IsSearchReport = True
                        ReportHelpers.IsSearchReport = True
                        objFrmDACWizardAudit = New NTFSSECURITYMANAGEMENTSUITE.frmDACWizardForPermission
                    Else
                        MsgBox("The DAC Reports can run on Windows 8, Windows Server 2012 and later version computers only.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                        Exit Sub
                    End If
                Else
                    MsgBox("The DAC Reports can run on Windows 8, Windows Server 2012 and later version computers only.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
            Else
                MsgBox("The DAC Reports can run on Windows 8, Windows Server 2012 and later version computers only.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                Exit Sub
            End If


            ' Preset to True so that the run counts as cancelled unless the wizard clears the flag
            ' on this same object. The check after ShowDialog reads the flag back from that
            ' instance.
            objReportSelectionInfo.IsDialogCancelled = True
            objFrmDACWizardAudit.BRSelectionInfoObject = objReportSelectionInfo
            objFrmDACWizardAudit.IsInputFromActionPane = False
            ' When a report node is given, its Text and Name become the report name and key before
            ' the wizard opens, so the wizard finds them on the shared object.
            If ActionNode IsNot Nothing Then
                objReportSelectionInfo.ReportName = ActionNode.Text
                objReportSelectionInfo.ReportKey = ActionNode.Name
                objFrmDACWizardAudit.IsInputFromActionPane = True
            End If
            objFrmDACWizardAudit.ShowDialog()
            objFrmDACWizardAudit = Nothing
            If objReportSelectionInfo.IsDialogCancelled = False Then
                ' The report form gets the same selection object the wizard filled and becomes an
                ' MDI child. It is shown, repainted and raised before Collect(False) runs, so the
                ' window is already visible while it collects.
                objfrmBuiltinReport = New NTFSSECURITYMANAGEMENTSUITE.frmManagerReport
                objfrmBuiltinReport.BRSelectionInfoObject = objReportSelectionInfo
                objfrmBuiltinReport.MdiParent = Me
                objfrmBuiltinReport.Show()
                objfrmBuiltinReport.Refresh()
                objfrmBuiltinReport.BringToFront()
                objfrmBuiltinReport.Collect(False)
                objfrmBuiltinReport = Nothing
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ShowDACReports")
        Finally
            objFrmDACWizardAudit = Nothing
            objfrmBuiltinReport = Nothing
            objReportSelectionInfo = Nothing
            objBRNew = Nothing
        End Try
    End Sub

#Region "Permissions Manager"

    ''' <summary>
    ''' Runs the grant wizard with a fresh selection object and a scheduled-task settings object in
    ''' "Create" mode. Unless the wizard is cancelled, PermissionAnalyser collects "GrantRules". The
    ''' run is then logged, its status reported, recorded as a grant report and loaded into the
    ''' detail view, in that order.
    ''' </summary>
    Private Sub GrantPermissions()

        Dim objfrmGrantPermissionsWizard As GrantPermissionWizard = Nothing
        Dim objReportInfo As PermissionManagerinfo = Nothing
        Dim objPA As NTFSManagerAnalyser.PermissionAnalyser = Nothing
        Dim objTaskConfigSettings As ScheduledTaskInfo2 = Nothing
        Try
            objReportInfo = New PermissionManagerinfo
            objReportInfo.ReportCategory = "Grant Permissions"
            objReportInfo.IspermissionReport = True
            objReportInfo.IsSearchReport = True
            ' The shared ReportHelpers.IsSearchReport flag is set before the wizard opens, as the
            ' other permission workflows in this class also do.
            ReportHelpers.IsSearchReport = True

            objfrmGrantPermissionsWizard = New GrantPermissionWizard
            objReportInfo.IsDialogCancelled = True
            objfrmGrantPermissionsWizard.ManagerSelectionInfoObject = objReportInfo
            objfrmGrantPermissionsWizard.IsInputFromActionPane = False

            ' The task settings carry the grant type and category. MoveDataForGrantTask("Temp",
            ' ...) receives them before the wizard does, so the wizard opens on whatever that call
            ' placed in the object.
            objTaskConfigSettings = New ScheduledTaskInfo2
            objTaskConfigSettings.Mode = "Create"
            objTaskConfigSettings.TaskType = ReportHelpers.PermissionType.PermissionTypeGrant
            objTaskConfigSettings.ScheduledPermissionCategory = ReportHelpers.PermissionCategory.PERMISSIONS_GRANT_PERMISSIONS
            ReportHelpers.MoveDataForGrantTask("Temp", objTaskConfigSettings)
            objfrmGrantPermissionsWizard.gTaskSettings = objTaskConfigSettings
            objfrmGrantPermissionsWizard.ShowDialog()
            ' No permission change runs unless the wizard has cleared the cancel flag that was
            ' preset to True above.
            If objReportInfo.IsDialogCancelled = False Then
                ' Reset before Collect so that the status later passed to TaskStatusReport and
                ' AddGrantReport holds nothing the wizard left on the shared object, only what
                ' Collect records.
                objReportInfo.IsErrorFreeStatus = True
                objReportInfo.ErrorDescription.Clear()

                objPA = New NTFSManagerAnalyser.PermissionAnalyser
                objPA.BRSelectionInfoObject = objReportInfo
                ' Collect takes a rule-set name. The grant, copy, revoke, replace and policy
                ' workflows differ mainly in this string and in the logging and report calls that
                ' follow.
                objPA.Collect("GrantRules")

                ' The log, report and detail calls all read the same selection fields the wizard
                ' stored on objReportInfo. A change to one of those fields has to be carried into
                ' all three calls.
                mGlob.Grantpermissionlognew("<Grant permissions>", objReportInfo.SharedFolderList, objReportInfo.SelectedAccounts, _
                                                  objReportInfo.ApplyPermissions, objReportInfo.SelectedAceTypes, objReportInfo.SelectedApplyonto, objReportInfo.SearchReportName, _
                                                  objReportInfo.SelectedOptions)

                mGlob.TaskStatusReport(objReportInfo.IsErrorFreeStatus, objReportInfo.ErrorDescription)

                ReportHelpers.AddGrantReport("<Grant permissions>", objReportInfo.SharedFolderList, objReportInfo.SelectedAccounts, _
                                                  objReportInfo.ApplyPermissions, objReportInfo.SelectedAceTypes, objReportInfo.SelectedApplyonto, objReportInfo.SearchReportName, _
                                                  objReportInfo.SelectedOptions, objReportInfo.IsErrorFreeStatus, objReportInfo.ErrorDescription)
                ReportHelpers.LoadAppliedGrantpermissionsDetail("<Grant permissions Report>", objReportInfo.SharedFolderList, objReportInfo.SelectedAccounts, _
                                                             objReportInfo.ApplyPermissions, objReportInfo.SelectedAceTypes, objReportInfo.SelectedApplyonto, objReportInfo.SearchReportName)

                objPA = Nothing
            End If

            ' The wizard is closed on both the success and the cancel paths. If an exception is
            ' thrown earlier, this line is skipped and only the Finally block runs.
            objfrmGrantPermissionsWizard.Close()

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GrantPermissions")
        Finally
            objfrmGrantPermissionsWizard = Nothing
            objReportInfo = Nothing
            objPA = Nothing
            objTaskConfigSettings = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Checks the backend database for its "ViewReport" tables, refuses the run in evaluation mode
    ''' when HasRecentCopyPermissionsTask returns False, then runs the copy wizard. Unless it is
    ''' cancelled, PermissionAnalyser collects "CopyRules" and the result is logged and recorded.
    ''' </summary>
    Private Sub CopyPermissions()

        Dim objfrmCopyPermissionsWizard As NTFSSECURITYMANAGEMENTSUITE.FrmCopyPermissionsWizard = Nothing
        Dim objReportInfo As PermissionManagerinfo = Nothing
        Dim objPA As NTFSManagerAnalyser.PermissionAnalyser = Nothing


        Try
            ' Only the MSAccess and SQLServer backends are checked. Any other backend value skips
            ' both checks and the method continues.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                StartupModule.GObj_DataHandler.CheckDb("ViewReport")

            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                StartupModule.GObj_DataHandler.CheckSQLDBTables("ViewReport")
            End If
            ' Recomputed on every call from gFennodexEvalType, so the field matches the current
            ' evaluation state when read below.
            If mGlob.gFennodexEvalType = mGlob.FENNODEXEvalType.Evaluation Then
                _isEvaluationCopy = True
            Else
                _isEvaluationCopy = False
            End If

            ' In evaluation mode, a False result from HasRecentCopyPermissionsTask shows the limit
            ' message and returns before any wizard opens. Full installations skip this check.
            If _isEvaluationCopy = True Then
                If HasRecentCopyPermissionsTask() = False Then
                    MsgBox("This Evaluation version allows you to perform up to a maximum of 10 copy operations during the Evaluation period.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
            End If
            objReportInfo = New PermissionManagerinfo
            objReportInfo.ReportCategory = "Copy Permissions"
            objReportInfo.IspermissionReport = True
            objReportInfo.IsSearchReport = True
            ReportHelpers.IsSearchReport = True

            objfrmCopyPermissionsWizard = New NTFSSECURITYMANAGEMENTSUITE.FrmCopyPermissionsWizard
            objReportInfo.IsDialogCancelled = True
            objfrmCopyPermissionsWizard.ManagerSelectionInfoObject = objReportInfo
            objfrmCopyPermissionsWizard.IsInputFromActionPane = False
            objfrmCopyPermissionsWizard.ShowDialog()
            If objReportInfo.IsDialogCancelled = False Then
                objReportInfo.IsErrorFreeStatus = True
                objReportInfo.ErrorDescription.Clear()

                objPA = New NTFSManagerAnalyser.PermissionAnalyser
                objPA.BRSelectionInfoObject = objReportInfo
                objPA.Collect("CopyRules")

                ' Copy logging and reporting use the source and target folder lists in place of
                ' the shared-folder and account selections used by grant and revoke.
                mGlob.Copypermissionlognew("<Copy permissions>", objReportInfo.SourceFolderList, objReportInfo.TargetFolderList, _
                                                           objReportInfo.CopyPermission, objReportInfo.SearchReportName, objReportInfo.SelectedOptions)

                mGlob.TaskStatusReport(objReportInfo.IsErrorFreeStatus, objReportInfo.ErrorDescription)

                ReportHelpers.AddCopyPermisssionReport("<Copy Permissions>", objReportInfo.SourceFolderList, objReportInfo.TargetFolderList, _
                     objReportInfo.CopyPermission, objReportInfo.SearchReportName, objReportInfo.SelectedOptions, objReportInfo.IsErrorFreeStatus, objReportInfo.ErrorDescription)
                ReportHelpers.LoadAppliedCopypermissionsDetail("<Copy permissions Report>", objReportInfo.SourceFolderList, objReportInfo.TargetFolderList, _
                                                                objReportInfo.CopyPermission, objReportInfo.SearchReportName)
                objPA = Nothing
            End If

            objfrmCopyPermissionsWizard.Close()

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CopyPermissions")
        Finally
            objfrmCopyPermissionsWizard = Nothing
            objReportInfo = Nothing
            objPA = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Follows the grant flow with Revoke-typed task settings and the "RevokeRules" collection. Its
    ''' log, report and detail calls also carry the orphaned-SID, ACE-type and replace-entries
    ''' selections.
    ''' </summary>
    Private Sub RevokePermissions()

        Dim objfrmRevokePermissionsWizard As RevokePermissionWizard = Nothing
        Dim objReportInfo As PermissionManagerinfo = Nothing
        Dim objPA As NTFSManagerAnalyser.PermissionAnalyser = Nothing
        Dim objTaskConfigSettings As ScheduledTaskInfo2 = Nothing
        Try
            objReportInfo = New PermissionManagerinfo
            objReportInfo.ReportCategory = "Revoke Permissions"
            objReportInfo.IspermissionReport = True
            objReportInfo.IsSearchReport = True
            ReportHelpers.IsSearchReport = True

            objfrmRevokePermissionsWizard = New RevokePermissionWizard
            objReportInfo.IsDialogCancelled = True
            objfrmRevokePermissionsWizard.ManagerSelectionInfoObject = objReportInfo
            objfrmRevokePermissionsWizard.IsInputFromActionPane = False

            objTaskConfigSettings = New ScheduledTaskInfo2
            objTaskConfigSettings.Mode = "Create"
            objTaskConfigSettings.TaskType = ReportHelpers.PermissionType.PermissionTypeRevoke
            objTaskConfigSettings.ScheduledPermissionCategory = ReportHelpers.PermissionCategory.PERMISSIONS_REVOKE_PERMISSIONS
            ReportHelpers.MoveDataForRevokeTask("Temp", objTaskConfigSettings)
            objfrmRevokePermissionsWizard.gTaskSettings = objTaskConfigSettings

            objfrmRevokePermissionsWizard.ShowDialog()

            If objReportInfo.IsDialogCancelled = False Then

                objPA = New NTFSManagerAnalyser.PermissionAnalyser
                objPA.BRSelectionInfoObject = objReportInfo
                objPA.Collect("RevokeRules")

                ' Both SelectedAceTypeList and SelectedAceTypes are passed here. The list comes
                ' early in the argument order and the single value comes near the end, in this
                ' call and in the two that follow.
                mGlob.Revokepermissionlognew("<Revoke permissions>", objReportInfo.SharedFolderList, objReportInfo.SelectedAccounts, _
                                                objReportInfo.ApplyPermissions, objReportInfo.SelectedAceTypeList, objReportInfo.SelectedApplyonto, objReportInfo.SearchReportName, _
                                                objReportInfo.SelectedOptions, objReportInfo.OrphanedSID, objReportInfo.SelectedAceTypes, objReportInfo.ReplacePermissionsEntries)

                mGlob.TaskStatusReport(objReportInfo.IsErrorFreeStatus, objReportInfo.ErrorDescription)

                ReportHelpers.AddRevokeReport("<Revoke permissions>", objReportInfo.SharedFolderList, objReportInfo.SelectedAccounts, _
                                            objReportInfo.ApplyPermissions, objReportInfo.SelectedAceTypeList, objReportInfo.SelectedApplyonto, objReportInfo.SearchReportName, _
                                            objReportInfo.SelectedOptions, objReportInfo.IsErrorFreeStatus, objReportInfo.ErrorDescription, objReportInfo.OrphanedSID, _
                                            objReportInfo.SelectedAceTypes, objReportInfo.ReplacePermissionsEntries)

                ReportHelpers.LoadAppliedRevokePermissionDetail("<Revoke permissions Report>", objReportInfo.SharedFolderList, objReportInfo.SelectedAccounts, _
                                            objReportInfo.ApplyPermissions, objReportInfo.SelectedAceTypeList, objReportInfo.SelectedApplyonto, objReportInfo.SearchReportName, objReportInfo.OrphanedSID, objReportInfo.SelectedAceTypes, objReportInfo.ReplacePermissionsEntries)
                objPA = Nothing
            End If
            objfrmRevokePermissionsWizard.Close()

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RevokePermissions")
        Finally
            objfrmRevokePermissionsWizard = Nothing
            objReportInfo = Nothing
            objPA = Nothing
            objTaskConfigSettings = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Runs the replace-permissions wizard and, unless it is cancelled, collects
    ''' "CopyAccountRules". The log and reports pair SelectedReplaceAccounts with SelectedAccounts
    ''' and are labelled as copy-account entries, and errors are logged under
    ''' "CopyAccountPermissions".
    ''' </summary>
    Private Sub ReplacePermissions()

        Dim objfrmCopyAccountPermissionsWizard As NTFSSECURITYMANAGEMENTSUITE.frmReplacePermissionsWizard = Nothing
        Dim objReportInfo As PermissionManagerinfo = Nothing
        Dim objPA As NTFSManagerAnalyser.PermissionAnalyser = Nothing

        Try
            objReportInfo = New PermissionManagerinfo
            objReportInfo.ReportCategory = "Replace Permissions"
            objReportInfo.IspermissionReport = True
            objReportInfo.IsSearchReport = True
            ReportHelpers.IsSearchReport = True

            objfrmCopyAccountPermissionsWizard = New NTFSSECURITYMANAGEMENTSUITE.frmReplacePermissionsWizard

            objReportInfo.IsDialogCancelled = True
            objfrmCopyAccountPermissionsWizard.ManagerSelectionInfoObject = objReportInfo
            objfrmCopyAccountPermissionsWizard.IsInputFromActionPane = False
            objfrmCopyAccountPermissionsWizard.ShowDialog()
            If objReportInfo.IsDialogCancelled = False Then


                objPA = New NTFSManagerAnalyser.PermissionAnalyser
                objPA.BRSelectionInfoObject = objReportInfo
                objPA.Collect("CopyAccountRules")

                ' ReplaceExistPermissions reaches only this log call. The report and detail calls
                ' below receive the error-free status and the error description instead.
                mGlob.CopyAccountpermissionlognew("<Copy Account permissions>", objReportInfo.SharedFolderList, objReportInfo.SelectedReplaceAccounts, _
                                                        objReportInfo.SelectedAccounts, objReportInfo.ApplyPermissions, objReportInfo.SelectedAceTypes, objReportInfo.SelectedApplyonto, _
                                                        objReportInfo.SearchReportName, objReportInfo.SelectedOptions, objReportInfo.ReplaceExistPermissions)

                mGlob.TaskStatusReport(objReportInfo.IsErrorFreeStatus, objReportInfo.ErrorDescription)

                ReportHelpers.AddCopyAccountReport("<Copy Account permissions>", objReportInfo.SharedFolderList, objReportInfo.SelectedReplaceAccounts, _
                                                        objReportInfo.SelectedAccounts, objReportInfo.ApplyPermissions, objReportInfo.SelectedAceTypes, objReportInfo.SelectedApplyonto, _
                                                        objReportInfo.SearchReportName, objReportInfo.SelectedOptions, objReportInfo.IsErrorFreeStatus, objReportInfo.ErrorDescription)

                ReportHelpers.LoadAppliedCopyAccountpermissionsDetail("<Copy Account permissions Report>", objReportInfo.SharedFolderList, objReportInfo.SelectedReplaceAccounts, _
                                                        objReportInfo.SelectedAccounts, objReportInfo.ApplyPermissions, objReportInfo.SelectedAceTypes, objReportInfo.SelectedApplyonto, _
                                                        objReportInfo.SearchReportName, objReportInfo.SelectedOptions, objReportInfo.IsErrorFreeStatus, objReportInfo.ErrorDescription)

                objPA = Nothing
            End If

            objfrmCopyAccountPermissionsWizard.Close()

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CopyAccountPermissions")
        Finally
            objReportInfo = Nothing
            objfrmCopyAccountPermissionsWizard = Nothing
            objPA = Nothing
        End Try



    End Sub

    ''' <summary>
    ''' Runs the share-permission wizard. On OK it reads the chosen shares, accounts, permissions
    ''' and two combo box selections, starts the evaluator executable with elevation and waits for
    ''' it to exit, then loads the detail view from the wizard's selections.
    ''' </summary>
    Private Sub ManageSharePermissions()
        Dim DialogRes As DialogResult
        Dim blnReplacePermExistingAcc As Boolean
        Dim blnSelectAccToApplyPerm As Boolean
        Dim blnAddAcc As Boolean
        Dim blnRemoveAccWSamePerm As Boolean
        Dim blnRemoveAllAccounts As Boolean
        Dim blnRemoveSpecAccounts As Boolean

        DialogRes = Nothing
        blnReplacePermExistingAcc = False
        blnSelectAccToApplyPerm = False

        Dim slstSelectedShares As New List(Of String)
        Dim slstSelectedAccounts As New List(Of String)
        Dim slstSelectedPermission As New List(Of String)
        Dim lstAceTypes As New List(Of String)
        Dim strAceType As String
        Dim strApplyonto As String
        Dim objfrmManageSharepermissionWizard As NTFSSECURITYMANAGEMENTSUITE.frmManageSharePermissionWizard = Nothing


        Try

            ' The flag is False while the wizard is constructed and True before it is shown, so
            ' any code reading AppConstants.IsLocationChanged during construction sees False.
            AppConstants.IsLocationChanged = False
            objfrmManageSharepermissionWizard = New NTFSSECURITYMANAGEMENTSUITE.frmManageSharePermissionWizard
            AppConstants.IsLocationChanged = True
            DialogRes = objfrmManageSharepermissionWizard.ShowDialog()
            ' Any result other than OK, including Cancel, skips everything below and goes straight
            ' to disposal in Finally.
            If DialogRes = Windows.Forms.DialogResult.OK Then
                blnReplacePermExistingAcc = objfrmManageSharepermissionWizard.blnApplyPermExistingAccounts
                blnSelectAccToApplyPerm = objfrmManageSharepermissionWizard.blnSelectAccountToApplyPerm
                blnAddAcc = objfrmManageSharepermissionWizard.blnAddAccounts
                blnRemoveAccWSamePerm = objfrmManageSharepermissionWizard.blnRemoveAccountWithSamePerm
                blnRemoveAllAccounts = objfrmManageSharepermissionWizard.blnRemoveAllAccounts
                blnRemoveSpecAccounts = objfrmManageSharepermissionWizard.blnRemoveSpecificAccounts
                slstSelectedShares = objfrmManageSharepermissionWizard.lstSelectedShares
                slstSelectedAccounts = objfrmManageSharepermissionWizard.lstSelectedAccounts
                slstSelectedPermission = objfrmManageSharepermissionWizard.lstPermission
                ' SelectedItem.ToString throws if either combo box has no selection. The exception
                ' is caught below, so in that case the evaluator is not started and no detail is
                ' loaded.
                strAceType = objfrmManageSharepermissionWizard._inheritanceComboBox.SelectedItem.ToString
                strApplyonto = objfrmManageSharepermissionWizard._domainComboBox.SelectedItem.ToString


                ' The executable path is resolved relative to Application.StartupPath. With the
                ' "RunAs" verb and shell execution, Windows asks for elevation, and declining
                ' makes Start throw into the Catch. WaitForExit blocks the UI thread until the
                ' evaluator ends, and Using disposes the Process object.
                Using objProcess As New Process()
                objProcess.StartInfo = New ProcessStartInfo(IO.Path.Combine(Application.StartupPath, "NTFSSharePermissionEvaluator.exe"))
                objProcess.StartInfo.Verb = "RunAs"
                objProcess.Start()
                objProcess.WaitForExit()
                End Using

                ' The detail view is built from the wizard's lists after the evaluator exits, with
                ' an empty string as the sixth argument. Nothing is read back from the evaluator
                ' process.
                ReportHelpers.LoadAppliedManageSharepermissionsDetail("<Manage Share Permissions>", slstSelectedShares, slstSelectedAccounts, slstSelectedPermission, strAceType, "", strApplyonto)

            End If


        Catch ex As Exception
            ' This handler logs ex.Message, whereas the other commands log Err.Description.
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "ManageSharePermissions")
        Finally
            ' Forms shown with ShowDialog are not disposed when they close, so the wizard is
            ' disposed here on every path: OK, cancel and exception alike.
            If objfrmManageSharepermissionWizard IsNot Nothing Then objfrmManageSharepermissionWizard.Dispose()
        End Try


    End Sub

    ''' <summary>
    ''' Opens the modify-permissions form as a non-modal MDI child. The method returns as soon as
    ''' the form is shown, and the form lives on after the local reference is cleared in Finally.
    ''' </summary>
    Private Sub ModifyPermissions()
        Dim DialogRes As DialogResult
        Dim objfrmModifyPermissions As NTFSSECURITYMANAGEMENTSUITE.frmModifyPermissions = Nothing

        Try
            DialogRes = Nothing

            AppConstants.IsLocationChanged = False

            objfrmModifyPermissions = New NTFSSECURITYMANAGEMENTSUITE.frmModifyPermissions

            ' Setting MdiParent throws unless the parent is an MDI container, so IsMdiContainer is
            ' set first. The history commands below do the same before attaching their forms.
            Me.IsMdiContainer = True
            objfrmModifyPermissions.MdiParent = Me
            AppConstants.IsLocationChanged = True
            objfrmModifyPermissions.Show()


        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ModifyPermissions")
        Finally
            objfrmModifyPermissions = Nothing
        End Try
    End Sub


#End Region

#Region "Central Access Policies"

    ''' <summary>
    ''' Behind the same version check as the DAC reports, shows the apply-policy form. Unless it is
    ''' cancelled, PermissionAnalyser collects "ApplyCAP", and the run is logged, status-reported,
    ''' recorded and loaded with the policy name and options.
    ''' </summary>
    Private Sub ApplyCentralAccessPolicy()
        Dim objfrmApplyCAP As NTFSSECURITYMANAGEMENTSUITE.frmApplyCAP = Nothing
        Dim objReportInfo As PermissionManagerinfo = Nothing
        Dim objPA As NTFSManagerAnalyser.PermissionAnalyser = Nothing
        Try

            objReportInfo = New PermissionManagerinfo
            ' The check matches ShowDacReports: version 6.2 with build 9200 or 8400 passes, and
            ' anything else shows the DAC message and returns. objReportInfo is created before the
            ' check, so on rejection it exists but is not used.
            Dim major As Integer = System.Environment.OSVersion.Version.Major
            Dim minor As Integer = System.Environment.OSVersion.Version.Minor

            If (major = 6) Then
                If (minor >= 2) Then
                    If (System.Environment.OSVersion.Version.Build = 9200 Or System.Environment.OSVersion.Version.Build = 8400) Then
                        objReportInfo.ReportCategory = "Apply CAP"
                        objReportInfo.IspermissionReport = True
                        objReportInfo.IsSearchReport = True
                        ReportHelpers.IsSearchReport = True
                        objfrmApplyCAP = New NTFSSECURITYMANAGEMENTSUITE.frmApplyCAP
                    Else
                        MsgBox("The DAC feature can run on Windows 8, Windows Server 2012 and later version computers only.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                        Exit Sub
                    End If
                Else
                    MsgBox("The DAC feature can run on Windows 8, Windows Server 2012 and later version computers only.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
            Else
                MsgBox("The DAC feature can run on Windows 8, Windows Server 2012 and later version computers only.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                Exit Sub
            End If

            objReportInfo.IsDialogCancelled = True
            objfrmApplyCAP.ManagerSelectionInfoObject = objReportInfo
            objfrmApplyCAP.IsInputFromActionPane = False
            objfrmApplyCAP.ShowDialog()
            If objReportInfo.IsDialogCancelled = False Then

                objReportInfo.IsErrorFreeStatus = True
                objReportInfo.ErrorDescription.Clear()
                objPA = New NTFSManagerAnalyser.PermissionAnalyser
                objPA.BRSelectionInfoObject = objReportInfo
                objPA.Collect("ApplyCAP")

                mGlob.ApplyCAPlognew("<Apply Central Access Policy>", objReportInfo.SharedFolderList, objReportInfo.PolicyName, _
                                     objReportInfo.SelectedOptions, objReportInfo.SearchReportName)

                mGlob.TaskStatusReport(objReportInfo.IsErrorFreeStatus, objReportInfo.ErrorDescription)

                ' AddApplyCAPReport takes SearchReportName before SelectedOptions, while the log
                ' and detail calls take SelectedOptions first.
                ReportHelpers.AddApplyCAPReport("<Apply Central Access Policy>", objReportInfo.SharedFolderList, objReportInfo.PolicyName, _
                                  objReportInfo.SearchReportName, objReportInfo.SelectedOptions, objReportInfo.IsErrorFreeStatus, objReportInfo.ErrorDescription)


                ReportHelpers.LoadAppliedApplyCAPDetail("<Apply Central Access Policy Report>", objReportInfo.SharedFolderList, objReportInfo.PolicyName, _
                                          objReportInfo.SelectedOptions, objReportInfo.SearchReportName)
                objPA = Nothing
            End If
            ' These cleanup steps run only when no exception occurred. The Catch block only logs.
            objReportInfo = Nothing
            objfrmApplyCAP.Close()
            objfrmApplyCAP = Nothing
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ApplyCAPToolStripMenuItem")
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors ApplyCentralAccessPolicy with the revoke form and the "RevokeCAPRules" collection.
    ''' The log and detail calls pass RevokeCAP, RevokeSpecifiedCAP, ApplySubDirs and ApplySubFiles,
    ''' while the report call passes SelectedOptions instead.
    ''' </summary>
    Private Sub RevokeCentralAccessPolicy()
        Dim objfrmRevokeCAP As NTFSSECURITYMANAGEMENTSUITE.frmRevokeCAP = Nothing
        Dim objReportInfo As PermissionManagerinfo = Nothing
        Dim objPA As NTFSManagerAnalyser.PermissionAnalyser = Nothing
        Try

            objReportInfo = New PermissionManagerinfo
            Dim major As Integer = System.Environment.OSVersion.Version.Major
            Dim minor As Integer = System.Environment.OSVersion.Version.Minor

            If (major = 6) Then
                If (minor >= 2) Then
                    If (System.Environment.OSVersion.Version.Build = 9200 Or System.Environment.OSVersion.Version.Build = 8400) Then
                        objReportInfo.ReportCategory = "Revoke CAP"
                        objReportInfo.IspermissionReport = True
                        objReportInfo.IsSearchReport = True
                        ReportHelpers.IsSearchReport = True
                        objfrmRevokeCAP = New NTFSSECURITYMANAGEMENTSUITE.frmRevokeCAP
                    Else
                        MsgBox("The DAC feature can run on Windows 8, Windows Server 2012 and later version computers only.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                        Exit Sub
                    End If
                Else
                    MsgBox("The DAC feature can run on Windows 8, Windows Server 2012 and later version computers only.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
            Else
                MsgBox("The DAC feature can run on Windows 8, Windows Server 2012 and later version computers only.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                Exit Sub
            End If

            objReportInfo.IsDialogCancelled = True
            objfrmRevokeCAP.ManagerSelectionInfoObject = objReportInfo
            objfrmRevokeCAP.IsInputFromActionPane = False
            objfrmRevokeCAP.ShowDialog()
            If objReportInfo.IsDialogCancelled = False Then

                objReportInfo.IsErrorFreeStatus = True
                objReportInfo.ErrorDescription.Clear()
                objPA = New NTFSManagerAnalyser.PermissionAnalyser
                objPA.BRSelectionInfoObject = objReportInfo
                objPA.Collect("RevokeCAPRules")

                mGlob.RevokeCAPlognew("<Revoke Central Access Policy>", objReportInfo.SharedFolderList, objReportInfo.PolicyName, _
                                     objReportInfo.RevokeCAP, objReportInfo.RevokeSpecifiedCAP, objReportInfo.ApplySubDirs, objReportInfo.ApplySubFiles, objReportInfo.SearchReportName)

                mGlob.TaskStatusReport(objReportInfo.IsErrorFreeStatus, objReportInfo.ErrorDescription)

                ReportHelpers.AddRevokeCAPReport("<Revoke Central Access Policy>", objReportInfo.SharedFolderList, objReportInfo.PolicyName, _
                                  objReportInfo.SearchReportName, objReportInfo.SelectedOptions, objReportInfo.IsErrorFreeStatus, objReportInfo.ErrorDescription)


                ReportHelpers.LoadAppliedRevokeCAPDetail("<Revoke Central Access Policy Report>", objReportInfo.SharedFolderList, objReportInfo.PolicyName, _
                                           objReportInfo.RevokeCAP, objReportInfo.RevokeSpecifiedCAP, objReportInfo.ApplySubDirs, objReportInfo.ApplySubFiles, objReportInfo.SearchReportName)
                objPA = Nothing
            End If
            objReportInfo = Nothing
            objfrmRevokeCAP.Close()
            objfrmRevokeCAP = Nothing
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "RevokeCAPToolStripMenuItem")
        End Try
    End Sub


#End Region

#Region "Tools"

    ''' <summary>
    ''' Opens the permission change history as a non-modal MDI child and starts its collection with
    ''' Collect(False) right after the form is shown.
    ''' </summary>
    Private Sub ShowPermissionChangeHistory()
        Dim objfrmPermChangeHistoryNTFS As NTFSSECURITYMANAGEMENTSUITE.frmPermissionsChangeHistory = Nothing

        Try

            objfrmPermChangeHistoryNTFS = New NTFSSECURITYMANAGEMENTSUITE.frmPermissionsChangeHistory

            Me.IsMdiContainer = True
            objfrmPermChangeHistoryNTFS.MdiParent = Me

            ' The wait cursor is set before Show and Collect(False) so that a busy cursor appears
            ' while they run. Cursor.Current lasts only until the message loop resumes.
            Cursor.Current = Cursors.WaitCursor

            objfrmPermChangeHistoryNTFS.Show()
            objfrmPermChangeHistoryNTFS.Collect(False)

            objfrmPermChangeHistoryNTFS = Nothing
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "PermissionChangeHistoryClick")
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same pattern as the change-history command: attach as an MDI child, set the wait
    ''' cursor, show the form, then call Collect(False).
    ''' </summary>
    Private Sub ShowCapHistory()
        Dim objfrmCAPHistory As NTFSSECURITYMANAGEMENTSUITE.frmCAPHistory = Nothing

        Try

            objfrmCAPHistory = New NTFSSECURITYMANAGEMENTSUITE.frmCAPHistory
            Me.IsMdiContainer = True
            objfrmCAPHistory.MdiParent = Me
            Cursor.Current = Cursors.WaitCursor
            objfrmCAPHistory.Show()
            objfrmCAPHistory.Collect(False)

            objfrmCAPHistory = Nothing
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CAPHistory_Click")
        End Try
    End Sub

#End Region

#Region "Menu"


    ''' <summary>
    ''' Shows the templates dialog with a fresh selection object. OK and Yes both count as
    ''' acceptance, after which the object is marked as a "Permission Manager" search report and the
    ''' shared ReportHelpers.IsSearchReport flag is set.
    ''' </summary>
    Private Sub OpenSavedTemplates()
        Dim DialogRes As DialogResult
        Dim objReportInfo As PermissionManagerinfo = New PermissionManagerinfo
        Dim objfrmPermissionsTemplate As NTFSSECURITYMANAGEMENTSUITE.frmPermissionsTemplate = Nothing

        Try
            DialogRes = Nothing
            objfrmPermissionsTemplate = New NTFSSECURITYMANAGEMENTSUITE.frmPermissionsTemplate
            ' The template form gets the selection object before it is shown, so any selections it
            ' writes land on objReportInfo.
            objfrmPermissionsTemplate.MObjReportInfo = objReportInfo
            DialogRes = objfrmPermissionsTemplate.ShowDialog()
            objfrmPermissionsTemplate = Nothing
            If DialogRes = Windows.Forms.DialogResult.OK Or DialogRes = DialogResult.Yes Then

                Dim objfrmPowerSearchReport As NTFSSECURITYMANAGEMENTSUITE.frmPowerSearchReports = Nothing

                objReportInfo.ReportCategory = "Permission Manager"
                objReportInfo.IspermissionReport = True
                objReportInfo.IsSearchReport = True
                ReportHelpers.IsSearchReport = True

                objReportInfo = Nothing
                objfrmPowerSearchReport = Nothing
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SavedTemplates-click")
        End Try

    End Sub

#End Region

#Region "Settings"

    ''' <summary>
    ''' Opens the startup wizard modally, passing True to its constructor. Errors here are logged
    ''' under the fixed module name "mdifrm" instead of MODULE_NAME.
    ''' </summary>
    Private Sub RunConfigurationWizard()
        Try
            Dim startupWizard = New NTFSSECURITYMANAGEMENTSUITE.frmStartupWizard(True)
            startupWizard.ShowDialog()
            startupWizard = Nothing
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "mdifrm", "ConfigurationWizardToolStripMenuItem")
        End Try
    End Sub

    Private Sub ShowConfigurationSettings()
        Try
            My.Forms.frmConfigurationSettings.ShowDialog()
            ' Assigning Nothing to a My.Forms default instance disposes that instance, so the next
            ' call creates a new settings form with fresh state.
            My.Forms.frmConfigurationSettings = Nothing
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "mdifrm", "ConfigurationSettingsToolStripMenuItem")
        End Try
    End Sub

#End Region

End Class
End Namespace
