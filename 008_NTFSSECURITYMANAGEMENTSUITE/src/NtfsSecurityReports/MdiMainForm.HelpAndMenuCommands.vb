' Partial main form code for menu and help commands, status-bar indicators and shutdown cleanup.
' SetFiltered records the filter state in _filterApplied, which the status-bar resize handler
' later reads to decide whether to move the progress grid. The About command re-evaluates module
' licenses around the About dialog, then updates each module's ribbon tab and may close the form.
' Closing the form releases the shared data handler and connection manager and deletes temporary
' .ark files. The remaining handlers open help, dialogs and report wizards, and RunToolCommand
' dispatches toolbar actions by image key.
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Friend Class MainForm

    Inherits System.Windows.Forms.Form


    Public WithEvents fennodexProgBar As System.Windows.Forms.DataGridView

    ''' <summary>
    ''' The flag is not read. Only when the active resource is "Registrys" does this clear the
    ''' filtered state; for any other resource it returns without changing anything.
    ''' </summary>
    Public Sub SetDataAvailableforReportViewer(ByRef ABFlag As Boolean)

        On Error GoTo ErrHandler
        If StartupModule.GObj_DataHandler.GStr_Resource <> "Registrys" Then
            Exit Sub
        End If
        SetFiltered(False)
        Exit Sub
ErrHandler:
        ' Errors are logged with this form's tag and method name rather than shown to the user.
        WriteToLog(Err.Number, Err.Description, "mdiARK", "SetDataAvailableforReportViewer")
    End Sub
    Public Sub SetCustomized(ByRef ABFilteredFlag As Boolean)
        custom.Visible = ABFilteredFlag
    End Sub
    Public Sub SetFiltered(ByRef ABFilteredFlag As Boolean)
        ' The field is kept in step with the indicator so that PositionProgressGrid can tell
        ' whether the grid is currently placed on the status bar.
        _filterApplied = ABFilteredFlag
        filterStatus.Visible = ABFilteredFlag
    End Sub
    Public Sub SetDataAvailable(ByRef ABDataFlag As Boolean)
        ' The grid menu's export entries act on the active report's data.
        MnuPopupExport.Enabled = ABDataFlag
        MnuPopupPowerExport.Enabled = ABDataFlag
    End Sub
    Private Sub PositionProgressGrid(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles SbrMain.Resize
        ' Without an applied filter the grid keeps its current position, so resizing the status
        ' bar leaves it untouched.
        If _filterApplied = True Then
            With fennodexProgBar
                ' The grid tracks the status bar's right edge: with a status bar 800 wide, the
                ' grid's left edge lands at 586.
                .Left = SbrMain.Width - 214
                .Top = SbrMain.Top - 3
            End With
        End If
    End Sub

    Private Sub HandleFormClosed(ByVal eventSender As Object, ByVal eventArgs As FormClosedEventArgs) Handles Me.FormClosed
        ' Resume Next lets each cleanup step run even if an earlier one fails, for example when
        ' Kill finds no .ark files and raises an error.
        On Error Resume Next
        StartupModule.GObj_DataHandler = Nothing
        Dim TempFolder As String = String.Empty
        ' TempFolder is passed in empty, and temporary .ark files are deleted from the folder that
        ' CurrentPath returns.
        Kill(CurrentPath(TempFolder, False) & "\*.ark")
        NTFSSecurityManagementSuiteCommon.mVariables.gobjConnectionMGR = Nothing
        My.Forms.frmSplash.Close()
    End Sub

    Public Sub AboutNTFSSecurityManagementSuite()

        Dim blnProductEvalExpired As Boolean
        Dim blnProductLicenced As Boolean
        Dim enmResponse As NTFSSecurityManagementSuiteCommon.mVariables.DialogButtonStyleEnum

        ' Licenses are evaluated before the dialog and again after it, because the dialog may
        ' change licensing or the application path.
        EvaluateModuleLicenses(enmResponse, blnProductLicenced, blnProductEvalExpired)
        ShowAboutDialog(Me, My.Resources.ntfs_audit_021, False)
        ' A path change made in the About dialog is applied once, and then the flag is cleared so
        ' later calls do not reinitialize again.
        If blnIsPathChanged Then
            StartupModule.InitializeForAppChanges()
            blnIsPathChanged = False
        End If
        EvaluateModuleLicenses(enmResponse, blnProductLicenced, blnProductEvalExpired)
        Dim lvItem As ListViewItem
        ' Each module row gives the name and version from which its ribbon tab label is built, for
        ' example "Audit" with version "3.0" becomes "Audit v3.0".
        For Each lvItem In Modules.Items
            mGlob.CheckEval(False, lvItem.Text, lvItem.SubItems(1).Text)
            ' In show-all mode, unusable modules stay visible but disabled; in any other mode
            ' their tabs are hidden instead.
            If ADConnectionManager.DisplayModules = mGlob.ModulesToDisplay.ShowAll Then

                If gblnEvalExpired Or IsNothing(Trim(gstrLicenseType)) Then
                    wpfAddressCtrl.DisableRibbonTab(lvItem.Text & " v" & lvItem.SubItems(1).Text, True)
                Else
                    wpfAddressCtrl.DisableRibbonTab(lvItem.Text & " v" & lvItem.SubItems(1).Text, False)
                End If
            Else
                If gblnEvalExpired Or IsNothing(Trim(gstrLicenseType)) Then
                    wpfAddressCtrl.HideRibbonTab(lvItem.Text & " v" & lvItem.SubItems(1).Text, True)
                Else
                    wpfAddressCtrl.HideRibbonTab(lvItem.Text & " v" & lvItem.SubItems(1).Text, False)
                End If
            End If
        Next
        ' The whole form closes when the product evaluation has expired, so this runs only after
        ' every tab has been updated.
        If blnProductEvalExpired Then
            Me.Close()
        End If
    End Sub

    Public Sub mnuHelpContents_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs)
        Try

            Dim strFileName As String
            strFileName = ReportHelpers.ProgramFilePath("Pelvera NTFS Security Management Suite.chm", True)
            ' Help opens only if the help file exists in the program folder; otherwise the message
            ' names that folder.
            If File.Exists(strFileName) Then

                Help.ShowHelp(Me, strFileName)
            Else
                MessageBox.Show("Unable to show help contents as help document() 'Pelvera NTFS Security Management Suite.chm' is not found in '" & ReportHelpers.ProgramFilePath("", True) & "'.", "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Catch ex As Exception
            MessageBox.Show("The following error occurred while launching help file: " & vbCrLf & ex.Message, "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    Public Sub MnuHelpReadMe_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs)
        My.Forms.frmReadMe.ShowDialog()
        ' Clearing the default instance makes the next menu click create a fresh form.
        My.Forms.frmReadMe = Nothing
    End Sub
    Public Sub MnuHelpTips_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs)
        My.Forms.frmTips.ShowDialog()
        My.Forms.frmTips = Nothing
    End Sub

    Public Sub MnuNewDomains_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs)

        Dim NewMDIChild As New NTFSSECURITYMANAGEMENTSUITE.frmBRWizardForPermission

        Me.Refresh()
        ' Any tab name queued for the wizard is passed along, then cleared so that a later wizard
        ' run does not reuse it.
        RunBuiltinReportWizard(NewMDIChild, "Permissions", _pendingTabName)
        _pendingTabName = String.Empty
    End Sub


    Public Sub MnuNewReports_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs)
        ' The saved reports: the saved power searches, run into their report window.
        Me.Refresh()
        RunSavedPowerSearch()
    End Sub
    Public Sub MnuNewResources_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs)

        Dim NewMDIChild As New NTFSSECURITYMANAGEMENTSUITE.frmBRWizard
        Me.Refresh()
        RunBuiltinReportWizard(NewMDIChild, "Shares and Resources", _pendingTabName)
        _pendingTabName = String.Empty

    End Sub

    Public Sub MnuExit()
        Me.Close()
    End Sub

    Public Sub mnuReportPreview_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs)

    End Sub
    Public Sub MnuReportRefresh_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs)
        ReportHelpers.RefreshData(116, NTFSSecurityManagementSuiteCommon.mVariables.SourceControlEnum.SourceControlNothing)
    End Sub

    Private Sub RunToolCommand(ByVal ImageKey As String)

        Dim CurrForm As ReportWizardForm
        Dim objTempSet As TaskSettings


        Select Case ImageKey
            Case "customize"

            Case "filter"

            Case "preview"

            Case "export"

                Export()

            Case "schedule"
                ShowScheduleAndCopy()
            Case "standardreports"
                objTempSet = New TaskSettings
                objTempSet.Mode = "Create"
                objTempSet.TaskType = ReportHelpers.TaskKind.TaskTypeStandard
                ' The task settings are prepared and moved before the wizard is shown, so the
                ' dialog starts from them.
                ReportHelpers.MoveDataForTaskEx("Temp", objTempSet)
                CurrForm = New ReportWizardForm
                ' The settings go onto the default instance that ShowDialog then displays, and
                ' that instance is cleared afterwards.
                My.Forms.ReportWizardForm.gTaskSettings = objTempSet
                My.Forms.ReportWizardForm.ShowDialog()
                objTempSet = Nothing
                My.Forms.ReportWizardForm = Nothing
            Case "scheduledtasks"
                My.Forms.frmScheduleTask.ShowDialog()

            Case "arkhivestandardreports"
                ' This case prepares and moves the task settings just as the standard reports case
                ' does, but shows no dialog.
                objTempSet = New TaskSettings
                objTempSet.Mode = "Create"
                objTempSet.TaskType = ReportHelpers.TaskKind.TaskTypeStandard
                ReportHelpers.MoveDataForTaskEx("Temp", objTempSet)
                objTempSet = Nothing


        End Select

    End Sub
    Public Sub MnuToolCustomize_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs)
    End Sub
End Class
End Namespace
