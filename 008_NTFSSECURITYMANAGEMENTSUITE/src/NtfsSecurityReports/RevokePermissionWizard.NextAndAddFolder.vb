' Checks each page of the revoke-permission wizard before moving forward, and adds a UNC path
' typed by the user to the source grid. The Next handler looks at the page held in _currentFrame,
' together with the chosen revoke option, RevokeMode and the radio and check selections. On the
' first rule that fails it shows a message and returns, so the page does not change. Only when
' every rule passes does it step _currentFrame toward _finalFrame and call ToggleFrames. If the
' folder path box has focus and holds text, Next calls the add-folder handler instead and stays on
' the page. The add-folder handler trims the path, rejects invalid or duplicate entries, may
' resolve the domain and server, checks that the path exists, then adds a row through
' FnAddTextToListView.
Imports System.IO
Namespace NtfsSecurityReports
Partial Class RevokePermissionWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on cmdCancel.Click. Every validation branch exits before _currentFrame changes, so a
    ''' failure leaves the wizard on the same page. Runtime errors are logged under the name
    ''' cmdCancel_Click.
    ''' </summary>
    Private Sub NextButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        '**************************************************************************
        '*  Procedure name   : NextButton_Click
        '*  Purpose          : This procedure gets executed on clicking Cancel button
        '**************************************************************************
        On Error GoTo ErrorHandler
        Dim cls As Object
        ' The tooltips are cleared on every click, even when validation then stops the move.
        PathToolTip.RemoveAll()
        ScheduleToolTip.RemoveAll()
        HintToolTip.RemoveAll()
        If _currentFrame = 1 Then
            ' Page 1 needs one of the three revoke options to be checked.
            If Not (AccountModeRadioButton.Checked Or FolderModeRadioButton.Checked Or OptInherit.Checked) Then
                MessageBox.Show("Select a revoke option", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        End If
        'validation
        If _currentFrame = 2 Then
            ' A row count of 1 is taken to mean that no folder or file has been added yet.
            If SourceGrid.Rows.Count = 1 Then
                MessageBox.Show("Add at least one shared folder/file", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        End If
        If _currentFrame = 3 Then
            If AccountModeRadioButton.Checked Then
                If OnceRadioButton.Checked Or DailyRadioButton.Checked Or ScheduleRadioButton.Checked Then
                    ' These account checks run only when RevokeMode is 1. In any other mode, page
                    ' 3 passes once one of the three radio buttons is set.
                    If RevokeMode = 1 Then
                        If DailyRadioButton.Checked Then
                            ' The same count-of-1 rule applies to TargetGrid, and only when
                            ' DailyRadioButton is the choice.
                            If TargetGrid.Rows.Count = 1 Then
                                MessageBox.Show("Add at least one account for revoking permissions", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Exit Sub
                            End If
                        End If
                        ' With ScheduleRadioButton checked, the page instead needs
                        ' SelectedOrphanedSID to hold at least one entry.
                        If ScheduleRadioButton.Checked = True And SelectedOrphanedSID.Count = 0 Then
                            MessageBox.Show("Select at least one orphaned SID for revoking permissions", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If
                    End If
                Else
                    MessageBox.Show("Select an account selection option ", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            Else
                ' Outside account mode, page 3 checks something only when OptInherit is set:
                ' lstOfEntries must not be empty.
                If OptInherit.Checked Then
                    If lstOfEntries.Count = 0 Then
                        MessageBox.Show("Select at least one entry to replace with new permissions", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                End If
            End If
        End If
        If _currentFrame = 4 Then
            ' Page 4 rules depend on RevokeMode. Mode 1 needs Weekly or Monthly and uses
            ' CheckableFolderTree, mode 2 uses FolderTree, and any other mode passes with no
            ' check.
            If RevokeMode = 1 Then
                If WeeklyRadioButton.Checked Or MonthlyRadioButton.Checked Then
                    If RevokeMode = 1 Then
                        ' Only Monthly leads to the tree checks. Weekly passes with no further
                        ' rule.
                        If MonthlyRadioButton.Checked Then
                            If Me.HasAnyCheckedNode(Me.CheckableFolderTree) Then
                                ' At least one of the two check boxes must be ticked.
                                If Not (IncludeSubfoldersCheckBox.Checked Or AllowInheritCheckBox.Checked) Then
                                    MessageBox.Show("Select at least one access control type", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    Exit Sub
                                End If
                                ' When advanced permissions are checked, HasMultipleCheckedNodes
                                ' must also return True, or the page is held.
                                If HasAdvancedPermissionsChecked(Me.CheckableFolderTree) Then
                                    If HasMultipleCheckedNodes(Me.CheckableFolderTree) = False Then
                                        MessageBox.Show("Select at least one advanced permission", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                        Exit Sub
                                    End If
                                End If
                            Else
                                MessageBox.Show("Select at least one permission", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Exit Sub
                            End If
                        End If
                    End If
                Else
                    MessageBox.Show("Select a permission option", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            Else
                If RevokeMode = 2 Then
                    If Me.HasAnyCheckedNode(Me.FolderTree) Then
                        If HasAdvancedPermissionsChecked(Me.FolderTree) Then
                            If HasMultipleCheckedNodes(Me.FolderTree) = False Then
                                MessageBox.Show("Select at least one advanced permission", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                Exit Sub
                            End If
                        End If
                    Else
                        MessageBox.Show("Select at least one permission", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                End If
            End If
        End If

        ' This is the final-step check, reached on page 5 or on page 3 in folder mode.
        ' OptSecondary clears the schedule flag and checks the template name. OptPrimary sets the
        ' flag and validates the task name, the run-as name and the password.
        If _currentFrame = 5 Or (_currentFrame = 3 And FolderModeRadioButton.Checked = True) Then
            If OptSecondary.Checked Then
                cls = Nothing

                IsblnSchedule = False
                If IsSearchLoaded = False Then
                    If Not String.IsNullOrEmpty(ReportName) Then
                        ' The name is checked only when ReportName is set and IsSearchLoaded is
                        ' False.
                        If Not IsTemplateNameAvailable(ReportName) Then
                            MessageBox.Show("Template already exists.", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If
                    End If
                End If
            ElseIf OptPrimary.Checked Then
                IsblnSchedule = True
                If ValidateInput(Trim(TxtTaskName.Text), gTaskSettings.Mode) = False Then
                    Exit Sub
                End If
                If IsValidRunAsName(txtRunas.Text) = False Then
                    Exit Sub
                End If
                ' A password of "." or "" counts as not supplied. With a run-as name, the password
                ' dialog opens, and a "." still there afterwards stops the step. With an empty
                ' run-as name, the password becomes "" and the step goes on: for example, run-as
                ' "" with password "." ends with password "".
                If _credentials.m_strPassword = "." Or _credentials.m_strPassword = "" Then
                    If txtRunas.Text <> "" Then
                        ShowPasswordDialog(cmdSetpassword, New System.EventArgs())
                        If _credentials.m_strPassword = "." Then
                            Exit Sub
                        End If
                    Else
                        _credentials.m_strPassword = ""
                    End If
                End If
            End If
        End If
        'validation end

        'Checking text box value exists or not Before shifting to next tab
        If Not (Me.ActiveControl Is Nothing) AndAlso LCase(Me.ActiveControl.Name) = "txtfolderpath" Then
            ' Pressing Next while the path box holds non-blank text adds the folder and returns,
            ' so the page does not advance on that click.
            If Len(Trim(txtFolderPath.Text)) <> 0 Then
                AddFolderButton_Click(cmdAddFolder, New System.EventArgs())
                Exit Sub
            End If
        End If
        ' The counter stops at _finalFrame. On the last page, ToggleFrames still runs with the
        ' frame unchanged.
        If _currentFrame < _finalFrame Then
            _currentFrame = _currentFrame + 1
        End If
        If _currentFrame > 1 Then
            ' cmdOK is enabled once the wizard is past page 1 and is never disabled here.
            cmdOK.Enabled = True
        End If
        ToggleFrames()
        Exit Sub
ErrorHandler:
        ' Errors are logged with the handler name cmdCancel_Click, matching the Cancel wiring.
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "cmdCancel_Click")
    End Sub

    ''' <summary>
    ''' Adds one UNC path from txtFolderPath to SourceGrid. The text box is cleared only after a
    ''' successful add, so the user can correct the path after any message.
    ''' </summary>
    Private Sub AddFolderButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddFolder.Click
        '**************************************************************************
        '*  Procedure name   : AddFolderButton_Click
        '*  Purpose          : Add folder to the list
        '**************************************************************************
        Dim bOKClicked As Boolean
        On Error GoTo ErrHandler
        Dim strComputerName As String
        Dim errorMsg As String
        Dim strServerName As String
        Dim strDomainName As String
        Dim strFolder As String
        Dim strDirectPath As String
        Dim vDomainObjects As Object
        strComputerName = ""
        strDomainName = ""
        strServerName = ""
        vDomainObjects = Nothing

        errorMsg = ""
        'retrieving folder path from TEXT BOX, put the value to strFolder and Trim
        strFolder = Trim(txtFolderPath.Text)
        ' The changed flag is reset at the start, even if the add later fails.
        _folderPathChanged = False
        'Checking whether the last charcater is "\" then make it null from path
        If Microsoft.VisualBasic.Right(strFolder, 1) = "\" Then
            strFolder = Mid(strFolder, 1, Len(strFolder) - 1)
        End If
        'Checking whether the given file path is valid(not nothing and correct path or not) UNC Path
        If ReportHelpers.IsValidUNCPath(strFolder) = False Then
            MsgBox("The shared folder/file UNC path is incorrect.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
            Exit Sub
        End If
        If ReportHelpers.ListItemPresentBR(SourceGrid, strFolder) Then
            MsgBox("The specified shared folder/file UNC path already exists in the list.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
            Exit Sub
        End If
        ' When GB_FullVersion is False, the computer's domain must resolve before the path is
        ' accepted. If no computer name can be parsed from the path, the code falls through to
        ' Success.
        If NTFSSecurityManagementSuiteCommon.mGlob.GB_FullVersion = False Then
            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strFolder, strComputerName) Then
                If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strComputerName, vbNullString, vbNullString, True, Me.Handle.ToInt32, strDomainName, strServerName, vDomainObjects) Then
                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomainName) = False Then
                        GoTo Success
                    Else
                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                        Exit Sub
                    End If
                Else
                    errorMsg = "An unknown error occurred."
                    If (IsNothing(vDomainObjects) = False) Then
                        ' On failure, element 1 of vDomainObjects supplies the error text shown to
                        ' the user.
                        errorMsg = vDomainObjects(1)
                        vDomainObjects = Nothing
                    End If
                    MsgBox("Unable to determine domain name to which the computer belongs." & vbNewLine & vbNewLine & "The following error occurred while connecting to " & Trim(strComputerName) & ":" & vbNewLine & errorMsg, MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                    Exit Sub
                End If
            End If
        End If
Success:
        ' The domain lookup is repeated here for every version. Its results overwrite any earlier
        ' ones, and its return values are ignored.
        NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strFolder, strComputerName)
        NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(strComputerName, vbNullString, vbNullString, True, Me.Handle.ToInt32, strDomainName, strServerName, vDomainObjects)
        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomainName) = False And NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strServerName) = False Then
            strDirectPath = String.Empty
            ' The value is "D", then the domain, a backslash and the server. For example, domain
            ' CORP and server DC1 give "DCORP\DC1". When either part is empty, "" is passed
            ' instead.
            strDirectPath = "D" & strDomainName & "\" & strServerName
            ' The path must exist as either a directory or a file. VB's And evaluates both Exists
            ' calls.
            If Directory.Exists(strFolder) = False And File.Exists(strFolder) = False Then
                MsgBox("Unable to access """ & strFolder & """", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                GoTo CleanUp
            End If
            Me.FnAddTextToListView(SourceGrid, strFolder, _accountCollection, strDirectPath, bOKClicked)
        Else
            If Directory.Exists(strFolder) = False And File.Exists(strFolder) = False Then
                MsgBox("Unable to access """ & strFolder & """", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                GoTo CleanUp
            End If
            Me.FnAddTextToListView(SourceGrid, strFolder, _accountCollection, "", bOKClicked)
        End If
        ' The columns are resized and the box cleared only when a row was added.
        fnAdjustColumns()
        txtFolderPath.Text = vbNullString
CleanUp:
        ' Domain objects are released on both the success path and the access-failure path. The
        ' error handler path skips this step.
        If IsNothing(vDomainObjects) = False Then
            vDomainObjects = Nothing
        End If
        Exit Sub
ErrHandler:
        ' Errors are logged under cmdAddFolder_Click, and no message is shown to the user.
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "cmdAddFolder_Click")
    End Sub

End Class
End Namespace
