' Drives a multi-step report export wizard: each Next or Finish press runs NavigateWizard, which
' shows the panel for the step held in _currentStep, and which panel that is depends on the report
' node selected in tvwReports. Report238 and reports 231, 235 and 236 pass through an extra
' account selection panel, so their export settings, schedule and summary pages come one step
' later than for other reports. On Finish the task is saved through SaveTask, and in Create mode
' is also inserted into the schedule table by SaveTaskInDb, which signals failure only through
' gTaskSettings.TaskError. Report options are written to the TempScheduleInfo store of whichever
' back end ADConnectionManager.BackEndDatabase names, and Schedules.XML is updated only when
' saving succeeded.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
    Partial Friend Class PowerExportForm
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Summary page, shown as the final wizard step and again when the Finish path starts
        ''' saving.
        ''' </summary>
        Public WithEvents fraSummary As System.Windows.Forms.Panel
        ''' <summary>
        ''' Export settings page, shown at step 3 or 4 depending on the report, with
        ''' _exportSettingsShown set to True at the same time.
        ''' </summary>
        Public WithEvents fraExportSettings As System.Windows.Forms.Panel
        ''' <summary>
        ''' Gets the focus each time the export settings page is shown.
        ''' </summary>
        Public WithEvents ChkExport As System.Windows.Forms.CheckBox
        ''' <summary>
        ''' Its checked state is passed to SaveFolderPermBuiltinReportLevelOptions; the box is
        ''' hidden for Report233, Report234, Report237 and Report239.
        ''' </summary>
        Public WithEvents chkIncludeMember As System.Windows.Forms.CheckBox
        ''' <summary>
        ''' Handed to InsertToListSettingsOptionsTable when the task is finished.
        ''' </summary>
        Public WithEvents cboReports As System.Windows.Forms.ComboBox

#Region "Private Methods"

        ''' <summary>
        ''' Reads _currentStep, which it never changes, so the step must already be set when this
        ''' runs. Any exception is logged and swallowed, leaving the current page showing and the
        ''' button caption unchanged.
        ''' </summary>
        Private Sub NavigateWizard()
            Dim intReportType As Short

            Try
                ' The Finish path saves to the database, so the wait cursor is set before that
                ' work; every other step calls FormToggleCursor instead.
                If cmdNext.Text = "&Finish" Then
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                End If

                'Do the actual movement
                _isInitialized = False

                ToggleBackButton()
                ToggleNextButton()

                If cmdNext.Text = "&Finish" Then
                Else
                    FormToggleCursor()
                End If

                ' The report key is the node's Name, for example "Report233"; every later branch
                ' compares _selectedReportName against keys of this form.
                If tvwReports.SelectedNode IsNot Nothing Then

                    _selectedReportName = tvwReports.SelectedNode.Name
                    ' The include-member option is hidden for these four reports, but its checked
                    ' state is still read when folder options are saved.
                    If _selectedReportName = "Report233" Or _selectedReportName = "Report234" Or _selectedReportName = "Report237" _
                        Or _selectedReportName = "Report239" Then
                        chkIncludeMember.Visible = False
                    Else
                        chkIncludeMember.Visible = True

                    End If

                End If


                If cmdNext.Text = "&Finish" Then

                    Dim result1 As Boolean

                    ' Finish path: show the summary, copy the trimmed task name into the global
                    ' settings and the current task, save everything, then close the form.
                    fraSummary.Visible = True


                    '~~~> Fill the details
                    gTaskSettings.IsDirty = True
                    gTaskSettings.TaskName = Trim(TxtTaskName.Text)

                    ' The trimmed task name goes into both the name field and the parameters
                    ' field.
                    _currentTask.m_strTaskName = Trim(TxtTaskName.Text)
                    _currentTask.m_strTaskParameters = Trim(TxtTaskName.Text)

                    My.Forms.MainForm.msg.Text = "Saving task details..."

                    'Let's save it.
                    result1 = SaveTask(gTaskSettings.Mode)

                    'Note any error, if any.
                    gTaskSettings.TaskError = Not result1

                    ' SaveTaskInDb reports failure only by setting TaskError, so that flag is
                    ' folded back into result1 here; a successful SaveTask followed by a failed
                    ' insert ends as False.
                    If gTaskSettings.Mode = "Create" Then
                        SaveTaskInDb(Trim(TxtTaskName.Text))
                        result1 = result1 And Not gTaskSettings.TaskError
                    End If

                    ' In Create mode an empty name is passed instead of the typed task name.
                    If gTaskSettings.Mode <> "Create" Then
                        InsertToListSettingsOptionsTable(cboReports, False, Trim(TxtTaskName.Text), gTaskSettings.HasCustomData)
                    Else
                        InsertToListSettingsOptionsTable(cboReports, False, "", gTaskSettings.HasCustomData)
                    End If

                    ReportHelpers.SaveTaskReport(Trim(TxtTaskName.Text), tvwReports.SelectedNode.Name, tvwReports.SelectedNode.Text, _exportState)

                    If tvwReports.SelectedNode IsNot Nothing Then

                        ' The report type is the node name with "Report" removed, so "Report237"
                        ' becomes 237; a remainder that is not numeric throws and ends in the
                        ' Catch block.
                        intReportType = CShort(Replace(tvwReports.SelectedNode.Name, "Report", "", , , CompareMethod.Binary))
                        ' These six types clear the users-list requirement and keep the shares
                        ' list; every other type requires both lists. The shares list is required
                        ' in either case.
                        If intReportType = 232 Or intReportType = 233 Or intReportType = 234 Or intReportType = 237 Or intReportType = 239 Or intReportType = 240 Then
                            gTaskSettings.HasReportRequiringUsersListSelection = False
                            gTaskSettings.HasReportRequiringSharesListSelection = True

                        Else
                            gTaskSettings.HasReportRequiringUsersListSelection = True
                            gTaskSettings.HasReportRequiringSharesListSelection = True

                        End If

                    End If

                    gTaskSettings.HasReportRequiringSpecificFolderLevelOption = True

                    MoveDataForTaskEx("Source", gTaskSettings)

                    My.Forms.MainForm.msg.Text = ""

                    ' The confirmation message and the Schedules.XML update happen only after a
                    ' successful save; on failure the form still closes, but without a message.
                    If result1 Then
                        Dim strDatabase As String = String.Empty
                        Dim blnCreateSchema As Boolean = False
                        ' strDatabase becomes "MDB" for Access or "SQL" for SQL Server, and schema
                        ' creation is requested only for a single-database SQL Server setup. Any
                        ' other back end leaves an empty string and False.
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            strDatabase = "MDB"
                        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                            strDatabase = "SQL"
                            If ADConnectionManager.SQLDatabaseCreation = mGlob.SQLDatabaseCreation.SingleDB Then
                                blnCreateSchema = True
                            Else
                                blnCreateSchema = False
                            End If
                        End If
                        If gTaskSettings.Mode = "Create" Then
                            MsgBox("Task created successfully.", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                        Else
                            MsgBox(Quotes(Trim(TxtTaskName.Text)) & " has been updated.", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                        End If

                        mGlob.CheckandCreateTaskSettings(mGlob.CurrentPath("Schedules.XML", True), Trim(TxtTaskName.Text), strDatabase, blnCreateSchema)
                    End If

                    ' LockWindowUpdate(0) releases any locked window painting so the screen can
                    ' redraw before the form closes.
                    LockWindowUpdate(0)

                    ' Set before Close is called, so it is already True while the form's closing
                    ' events run.
                    _closeRequested = True

                    Me.Close()

                Else
                    ' Panels per step. Report238: user list (2), shares (3), export settings (4),
                    ' schedule (5), summary (6). Reports 231, 235 and 236 show shares at 2 and the
                    ' user list at 3, then follow the same order. All others: shares (2), export
                    ' settings (3), schedule (4), summary (5).
                    Select Case _currentStep
                        Case 1
                            cmdBack.Enabled = False
                            fraReports.Visible = True
                            fraReports.BringToFront()

                        Case 2
                            If _selectedReportName = "Report238" Then

                                ' _isTreeLoading and _isRefreshing are set as a pair for each
                                ' panel: True/False for the user list, False/True for the server
                                ' share list and False/False for export settings.
                                _isTreeLoading = True
                                _isRefreshing = False
                                fraReports.Visible = False

                                ' Saved accounts are reloaded only in Edit mode. IIf evaluates
                                ' both DbName and SingleSQLDbName before it returns the Access or
                                ' the SQL Server name.
                                If gTaskSettings.Mode = "Edit" Then LoadAccountsListForScanProfilePowerExport(grdSelectedAccounts, Trim(TxtTaskName.Text), tvwReports.SelectedNode.Name, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("TempScheduleInfo"), GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")), GObj_DataHandler.GetTableResName("TempScheduleInfo"))

                                fraUserListSelection.Visible = True
                                fraUserListSelection.BringToFront()

                            Else

                                _isTreeLoading = False
                                _isRefreshing = True

                                ' Any mode other than Create reloads saved accounts into
                                ' grdFolders here, whereas the Report238 share page at step 3
                                ' reloads only in Edit mode.
                                If gTaskSettings.Mode <> "Create" Then
                                    LoadAccountsListtoGrid(grdFolders, tvwReports.SelectedNode.Name, _selectedAccounts)
                                End If

                                fraServerSelForShareList.Visible = True
                                fraServerSelForShareList.BringToFront()

                                GetServerListValue()
                            End If


                        Case 3
                            If _selectedReportName = "Report238" Then
                                'for Power Report

                                fraReports.Visible = False

                                If gTaskSettings.Mode = "Edit" Then LoadAccountsListtoGrid(grdFolders, tvwReports.SelectedNode.Name, _selectedAccounts)
                                fraServerSelForShareList.Visible = True
                                fraServerSelForShareList.BringToFront()
                                _isTreeLoading = False
                                _isRefreshing = True
                                GetServerListValue()

                            ElseIf _selectedReportName = "Report231" Or _selectedReportName = "Report235" Or _selectedReportName = "Report236" Then

                                _isTreeLoading = True
                                _isRefreshing = False
                                ' The user list page replaces export settings at this step, so the
                                ' flag is cleared.
                                _exportSettingsShown = False

                                fraReports.Visible = False
                                fraServerSelForShareList.Visible = False
                                If gTaskSettings.Mode = "Edit" Then LoadAccountsListForScanProfilePowerExport(grdSelectedAccounts, Trim(TxtTaskName.Text), tvwReports.SelectedNode.Name, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("TempScheduleInfo"), GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")), GObj_DataHandler.GetTableResName("TempScheduleInfo"))


                                fraUserListSelection.Visible = True
                                fraUserListSelection.BringToFront()
                            Else
                                _isTreeLoading = False
                                _isRefreshing = False

                                ' Builds the export settings view from _exportState before the
                                ' panel is made visible.
                                GetFolderPowerReportsPrivBrowseHTML(_exportState)

                                fraExportSettings.Visible = True
                                ChkExport.Focus()
                                _exportSettingsShown = True

                            End If

                        Case 4
                            If _selectedReportName = "Report231" Or _selectedReportName = "Report235" Or _selectedReportName = "Report236" Or _selectedReportName = "Report238" Then

                                GetFolderPowerReportsPrivBrowseHTML(_exportState)
                                fraExportSettings.Visible = True
                                ChkExport.Focus()
                                _exportSettingsShown = True
                                _isInitialized = False

                            Else
                                ' A new ReportSettings is built only when cboScheduleTask has no
                                ' selection (index -1): defaults in Create mode, otherwise the
                                ' schedule stored under the task name. An existing selection
                                ' leaves _currentTask as it is.
                                If cboScheduleTask.SelectedIndex = -1 Then
                                    _currentTask = New ReportSettings
                                    If gTaskSettings.Mode = "Create" Then
                                        ApplyDefaultSchedule(_currentTask)
                                    Else
                                        LoadScheduleTask(Trim(TxtTaskName.Text), _currentTask)
                                    End If

                                    UpdateScheduleSummary()

                                End If
                                _exportSettingsShown = False

                                fraScheduleSettings.Visible = True
                                ' _isInitialized is True only while the schedule page is showing,
                                ' because every navigation clears it at the start.
                                _isInitialized = True

                                TxtTaskName.Focus()

                            End If

                        Case 5
                            If _selectedReportName = "Report231" Or _selectedReportName = "Report235" Or _selectedReportName = "Report236" Or _selectedReportName = "Report238" Then
                                If cboScheduleTask.SelectedIndex = -1 Then
                                    _currentTask = New ReportSettings
                                    If gTaskSettings.Mode = "Create" Then
                                        ApplyDefaultSchedule(_currentTask)
                                    Else
                                        LoadScheduleTask(Trim(TxtTaskName.Text), _currentTask)
                                    End If

                                    UpdateScheduleSummary()

                                End If
                                fraScheduleSettings.Visible = True
                                _isInitialized = True

                                TxtTaskName.Focus()
                            Else
                                ' Reports without the account step write their accounts and
                                ' folder-level options to TempScheduleInfo here, before the
                                ' summary; the four account-step reports do the same at step 6.
                                LoadSelectedAccountsForTask(grdFolders, tvwReports.SelectedNode.Name, Trim(TxtTaskName.Text), _selectedAccounts _
                                                , IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("TempScheduleInfo"), GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")), GObj_DataHandler.GetTableResName("TempScheduleInfo"))

                                SaveFolderLevelOptionsForSecurityVulnerabilities(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("TempScheduleInfo"), GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")), Trim(TxtTaskName.Text), tvwReports.SelectedNode.Name, _
                                                                  GObj_DataHandler.GetTableResName("TempScheduleInfo"), IncludeUptoNlevel, IncludeonNlevel, IncludeafterNlevel, _
                                                                  IncludeLeafNodes, Subfolderlevel, IncludeSuffix, _selectedAccounts)
                                ' Most arguments are fixed (False, "N" or empty strings); only the
                                ' hide-identical-permissions, share, include-member and files
                                ' checkbox states and the validation and selection values vary.
                                SaveFolderPermBuiltinReportLevelOptions(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("TempScheduleInfo"), GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")), tvwReports.SelectedNode.Name, chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Checked, _
                                                                       GObj_DataHandler.GetTableResName("TempScheduleInfo"), False, False, "N", "N", ValidationMailServer _
                                                                         , ValidationMailSubject, ValidationMailBody, ValidationFromAddress, ValidationToAddress, False, SelectedErrors, SelectedPermissions, SelectedAccountcategory _
                                                                         , False, ShareCheckBox.Checked, "", "", chkIncludeMember.CheckState = System.Windows.Forms.CheckState.Checked, False, False, _
                                                                    False, chkFiles.CheckState = System.Windows.Forms.CheckState.Checked)
                                ' The export message is built after the options are saved and just
                                ' before the summary is shown.
                                ConstructExportMessage()

                                fraSummary.Visible = True
                                fraSummary.BringToFront()
                            End If

                        Case 6
                            LoadSelectedAccountsForTask(grdFolders, tvwReports.SelectedNode.Name, Trim(TxtTaskName.Text), _selectedAccounts _
                           , IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("TempScheduleInfo"), GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")), GObj_DataHandler.GetTableResName("TempScheduleInfo"))

                            ' Only the step 6 route also saves display options, passing the
                            ' hide-identical-permissions state.
                            ReportHelpers.SaveReportDisplayOptions(Trim(TxtTaskName.Text), tvwReports.SelectedNode.Name, _
                                                       IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("TempScheduleInfo"), GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")), GObj_DataHandler.GetTableResName("TempScheduleInfo"), IIf(chkHideIdenticalPermissions.Checked = True, True, False))

                            SaveFolderLevelOptionsForSecurityVulnerabilities(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("TempScheduleInfo"), GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")), Trim(TxtTaskName.Text), tvwReports.SelectedNode.Name, _
                                                     GObj_DataHandler.GetTableResName("TempScheduleInfo"), IncludeUptoNlevel, IncludeonNlevel, IncludeafterNlevel, _
                                                     IncludeLeafNodes, Subfolderlevel, IncludeSuffix, _selectedAccounts)

                            SaveFolderPermBuiltinReportLevelOptions(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("TempScheduleInfo"), GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")), tvwReports.SelectedNode.Name, chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Checked, _
                                                                                GObj_DataHandler.GetTableResName("TempScheduleInfo"), False, False, "N", "N", ValidationMailServer _
                                                                         , ValidationMailSubject, ValidationMailBody, ValidationFromAddress, ValidationToAddress, False, SelectedErrors, SelectedPermissions, SelectedAccountcategory _
                                                                         , False, ShareCheckBox.Checked, "", "", chkIncludeMember.CheckState = System.Windows.Forms.CheckState.Checked, False, False, _
                                                                    False, chkFiles.CheckState = System.Windows.Forms.CheckState.Checked)
                            ConstructExportMessage()

                            fraSummary.Visible = True
                            fraSummary.BringToFront()

                    End Select

                    ToggleBackButton()
                    ToggleNextButton()

                    '~~~> Change the name of the Finish Button If we are at Last
                    If _currentStep = _lastWizardStep Then
                        cmdNext.Text = "&Finish"
                    Else
                        cmdNext.Text = "&Next"
                    End If

                End If

            Catch ex As Exception
                ' The error is logged and otherwise ignored, so navigation simply stops at the
                ' point of failure.
                mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-frmPowerExport", "ToggleFramesForSecurityVulnerabilities")
            End Try
        End Sub

        ''' <summary>
        ''' Saving the information in DB
        ''' </summary>
        ''' <param name="strTaskname">Task name</param>
        ''' <remarks></remarks>
        Private Sub SaveTaskInDb(ByRef strTaskname As String)
            On Error GoTo ErrorHandler

            Dim ObjRecordSet As Object = Nothing
            Dim blnOpenConnection As Boolean = False
            Dim strTableName As String = String.Empty

            ' Access opens a new ADODB.Connection on the Schedule database; SQL Server takes its
            ' connection from OpenDBConnectionEx and a table-name prefix from GetTableResName,
            ' which stays empty for Access.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ObjRecordSet = CreateObject("ADODB.Connection")
                blnOpenConnection = OpenConnection(ObjRecordSet, GObj_DataHandler.DbName("Schedule"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnOpenConnection = OpenDBConnectionEx(ObjRecordSet, GObj_DataHandler.SingleSQLDbName("Schedule"))
                strTableName = GObj_DataHandler.GetTableResName("Schedule")
            End If

            Dim strReportResult As String = "Security Vulnerabilities"

            If blnOpenConnection Then
                Dim objCommand As Object = CreateObject("ADODB.Command")
                objCommand.ActiveConnection = ObjRecordSet
                ' The table name joins GetSQLTablesName(), the prefix and tblScheduleMain; the two
                ' values are supplied as positional parameters.
                objCommand.CommandText = "Insert Into [" & ADConnectionManager.GetSQLTablesName() & strTableName & "tblScheduleMain] Values (?, ?)"
                ' Both parameters are Unicode string inputs (ADO type 202, direction 1). The size
                ' is at least 1, so an empty task name is declared with size 1 instead of 0.
                objCommand.Parameters.Append(objCommand.CreateParameter("TaskName", 202, 1, Math.Max(1, Len(strTaskname)), strTaskname))
                ' The declared size is the fixed text's length, which is 24.
                objCommand.Parameters.Append(objCommand.CreateParameter("ReportResult", 202, 1, Len(strReportResult), strReportResult))
                ' adExecuteNoRecords tells ADO that the insert returns no rowset.
                Call objCommand.Execute(, , adExecuteNoRecords)


                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(ObjRecordSet)
                Else
                    CloseDBConnectionEx(ObjRecordSet)
                End If
            End If

' CleanUp runs after both the normal path and the error handler, so the connection is closed on
' either route.
CleanUp:
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(ObjRecordSet)
            Else
                CloseDBConnectionEx(ObjRecordSet)
            End If
            Exit Sub
ErrorHandler:
            ' The error is logged and noted in the task settings so the caller sees that the insert failed.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerExport", "SaveTaskInDB")
            gTaskSettings.TaskError = True
            ' Resume CleanUp clears the pending error and carries on at CleanUp.
            Resume CleanUp
        End Sub
#End Region

    End Class
End Namespace
