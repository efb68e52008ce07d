' Drives the report wizard from one page to the next and saves the task on the last step.
' RefreshWizardPage first locks window drawing and hides every step frame. It then sets which
' option controls are shown from the selected report id, and shows the frame for NextStepIndex.
' Share reports run 7 steps and server reports run 6, so the same page sits at different step
' numbers for each. PreviousStepIndex holds the total step count. When NextStepIndex reaches it,
' Next becomes Finish, and the next call saves the task, writes the schedule settings and closes
' the form. State passes between calls through form fields such as CustomFields, the Selected*
' strings, _taskDetails and gTaskSettings.
Imports NTFSSecurityManagementSuiteCommon
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Namespace NtfsSecurityReports
Partial Friend Class ReportWizardForm
    Inherits System.Windows.Forms.Form
    Private Sub RefreshWizardPage()
        ' Holds the numeric part of the report id, for example 213 from "Report213", used to set
        ' the list-selection flags on Finish.
        Dim m_int_RepNumber As Short
        Dim chkShow As Boolean
        Dim blnIsHighlight As Boolean
        Dim lWndHandle As IntPtr
        ' Only the Finish call does the slow saving work, so only it gets the wait cursor here.
        If cmdNext.Text = "&Finish" Then
            Cursor.Current = Cursors.WaitCursor
        End If
        ' These flags are cleared on every refresh and set again only by the pages that need them.
        ' IsAccountSelected stays True only while the share list page is shown, and IsInitializing
        ' only while the schedule page is shown.
        IsInitializing = False
        IsAccountSelected = False
        ' Drawing of the form is suspended while frames are hidden and shown. Both exits of this
        ' method release it with LockWindowUpdate(0), one before Close and one at the end.
        lWndHandle = Me.Handle 'lock window update for "Hide"
        ReportHelpers.LockWindowUpdate(lWndHandle.ToInt32)
        ' SetNext and txtSchedule_Leave are called again in step 2, after the step count has been
        ' set.
        SetNext()
        txtSchedule_Leave()
        ' Every step frame is hidden so that the Select Case below leaves only one page visible.
        fraReports.Visible = False
        fraDomainReport.Visible = False
        fraServerReport.Visible = False
        fraExportSettings.Visible = False
        fraCriteria.Visible = False
        fraServerSelForUserList.Visible = False
        fraUserListSelection.Visible = False
        fraServerSelForShareList.Visible = False
        fraScheduleSettings.Visible = False
        fraSummary.Visible = False
        fravalidateerrors.Visible = False
        ' The report id is the tree node Name, such as "Report213", and every visibility rule
        ' below compares it as a string.
        Me.ReportCategoryName = Me.tvwReports.SelectedNode.Name
        ' The visibility blocks below run in order and later ones override earlier ones. For
        ' "Report210", the first three blocks hide membership, SID, member and filter controls,
        ' and the fourth then hides the highlight group and shows a disabled chkIncludefiles.
        If Me.ReportCategoryName = "Report213" Or Me.ReportCategoryName = "Report214" Or Me.ReportCategoryName = "Report215" Or Me.ReportCategoryName = "Report224" Or Me.ReportCategoryName = "Report225" Or Me.ReportCategoryName = "Report210" Then
            Me.chkIncludeMembership.Visible = False
            chkIncludeSid.Visible = False
            Me.frmforhighlight.Visible = False

        Else
            chkIncludeMembership.Visible = True
            chkIncludeSid.Visible = True
            Me.frmforhighlight.Visible = True
            btnCustomize.Visible = True
            Me.lblHideIdenticalPerm.Visible = True
            Me.chkHideIdenticalPermissions.Visible = True
            chkIncludefiles.Visible = False
        End If
        ' "Report213" and "Report210" also lose the Member checkbox and the highlight frame. For
        ' every other report this block shows them again, even after the first block hid them.
        If Me.ReportCategoryName = "Report213" Or Me.ReportCategoryName = "Report210" Then
            chkIncludeMember.Visible = False
            Me.frmforhighlight.Visible = False
        Else
            chkIncludeMember.Visible = True
            Me.frmforhighlight.Visible = True
            btnCustomize.Visible = True
            Me.lblHideIdenticalPerm.Visible = True
            Me.chkHideIdenticalPermissions.Visible = True
            chkIncludefiles.Visible = False
        End If
        ' Reports 211 to 215 show user filtering. For 222 and 223 the filter controls are only
        ' disabled, so their visibility stays as the earlier state left it.
        If Me.ReportCategoryName = "Report211" Or Me.ReportCategoryName = "Report212" Or Me.ReportCategoryName = "Report213" Or Me.ReportCategoryName = "Report214" Or Me.ReportCategoryName = "Report215" Then
            Me.chkFilterUsers.Visible = True
            Me.btnFilter.Visible = True
            btnCustomize.Visible = True
            Me.lblHideIdenticalPerm.Visible = True
            Me.chkHideIdenticalPermissions.Visible = True
            chkIncludefiles.Visible = False
        ElseIf Me.ReportCategoryName = "Report222" Or Me.ReportCategoryName = "Report223" Then
            chkFilterUsers.Enabled = False
            btnFilter.Enabled = False
            btnCustomize.Visible = True
            Me.lblHideIdenticalPerm.Visible = True
            Me.chkHideIdenticalPermissions.Visible = True
            chkIncludefiles.Visible = False
        Else
            chkFilterUsers.Visible = False
            btnFilter.Visible = False
            chkIncludefiles.Visible = False
        End If
        ' "Report210" is the only report that offers chkIncludefiles. It is shown at a fixed
        ' position but disabled, and hidden again past step 2. Its member, membership, SID and
        ' highlight checkboxes are unticked so hidden options are not saved as on.
        If Me.ReportCategoryName = "Report210" Then
            Me.lblHideIdenticalPerm.Visible = False
            Me.chkHideIdenticalPermissions.Visible = False
            chkIncludefiles.Visible = True
            Me.chkIncludefiles.Location = New Point(11, 262)
            chkIncludefiles.Enabled = False
            btnCustomize.Visible = False
            chkExcludeInheritedPermissions.Visible = False
            chkIncludeMember.Visible = False
            chkIncludeMembership.Visible = False
            chkIncludeSid.Visible = False
            Me.chkHighlightItems.Visible = False
            Me.GroupBox3.Visible = False
            Me.chkHighlightItems.Checked = False
            chkIncludeMember.Checked = False
            chkIncludeMembership.Checked = False
            chkIncludeSid.Checked = False
            If NextStepIndex > 2 Then
                chkIncludefiles.Visible = False
            End If
        Else
            chkHighlightItems.Visible = True
            Me.GroupBox3.Visible = True
        End If
        ' An unticked filter drops any saved filter text. A ticked one re-enables btnFilter, which
        ' also overrides the disable applied above for 222 and 223.
        If chkFilterUsers.Checked = False Then
            Me.FilterConditions = String.Empty
        Else
            btnFilter.Enabled = True
        End If
        ' Default report columns are loaded only in Create mode and only while CustomFields is
        ' still empty. In Edit mode, or when columns were already chosen, the current list is
        ' kept.
        If gTaskSettings.Mode <> "Edit" Then
            If gTaskSettings.Mode = "Create" Then
                If String.IsNullOrEmpty(Me.CustomFields) Then
                    Me.Fields.Clear()
                    Me.CustomFields = ""
                    Me.CustomFields = GetReportFields(Me.ReportCategoryName)
                End If
            End If
        End If
        ' These controls are shown on every refresh. The Report210 check keeps the highlight
        ' option hidden for that report, matching the branch above.
        chkValidateError.Visible = True
        optSkipDataCollection.Visible = True
        optCollectData.Visible = True
        Label31.Visible = True
        If Me.ReportCategoryName <> "Report210" Then
            chkHighlightItems.Visible = True
        End If
        chkIncludeErrors.Visible = True


        ' Finish branch: the task is saved, registered and reloaded, and the form closes. The step
        ' pages below are not reached.
        If cmdNext.Text = "&Finish" Then
            fraSummary.Visible = True
            gTaskSettings.IsDirty = True
            ' The trimmed task name is copied both into the shared settings and into _taskDetails,
            ' whose schedule was loaded on the schedule page.
            gTaskSettings.TaskName = Trim(Me.TxtTaskName.Text)
            _taskDetails.m_strTaskName = Trim(Me.TxtTaskName.Text)
            gTaskSettings.HasCustomData = (Me.CurrentStepIndex >= 0)
            _taskDetails.m_strTaskParameters = Trim(Me.TxtTaskName.Text)
            My.Forms.MainForm.msg.Text = "Saving task details..."
            Dim blnResult As Boolean
            ' TaskError is the inverse of the save result. Registration and report loading below
            ' still run when the save fails; only the success message and the Schedules.XML entry
            ' depend on blnResult.
            blnResult = SaveTask(gTaskSettings.Mode)
            gTaskSettings.TaskError = Not blnResult
            If gTaskSettings.Mode = "Create" Then
                RegisterNewTask(Trim(Me.TxtTaskName.Text), IsCancelled)
            End If

            ' When editing, reports are loaded for the named task. When creating, an empty name is
            ' passed.
            If gTaskSettings.Mode <> "Create" Then
                LoadTaskReports(Me.cboReports, IsCancelled, Trim(TxtTaskName.Text), gTaskSettings.HasCustomData)
            Else
                LoadTaskReports(Me.cboReports, IsCancelled, "", gTaskSettings.HasCustomData)
            End If
            ' IsDomainReport is set True on step 2, so any task that reached that page saves its
            ' report entry here with the current SecondaryStep.
            If Me.IsDomainReport Then
                ReportHelpers.SaveTaskReport(Trim(Me.TxtTaskName.Text), tvwReports.SelectedNode.Name, tvwReports.SelectedNode.Text, SecondaryStep)
            End If
            chkShow = CBool(IIf(gTaskSettings.TaskType = ReportHelpers.TaskKind.TaskTypeStandard, True, False))
            If Me.tvwReports.SelectedNode IsNot Nothing Then
                ' Example: "Report223" gives 223, so both list-selection flags become True.
                ' "Report213" gives 213, so only the shares flag is True. 220 and values up to 200
                ' leave both flags unchanged.
                m_int_RepNumber = CShort(Replace(Me.tvwReports.SelectedNode.Name, "Report", "", 1, Compare:=CompareMethod.Binary))
                If m_int_RepNumber > 220 Then
                    gTaskSettings.HasReportRequiringUsersListSelection = True
                    gTaskSettings.HasReportRequiringSharesListSelection = True
                ElseIf m_int_RepNumber > 200 And m_int_RepNumber < 220 Then
                    gTaskSettings.HasReportRequiringUsersListSelection = False
                    gTaskSettings.HasReportRequiringSharesListSelection = True
                End If
            End If
            Call ReportHelpers.MoveDataForTaskEx("Source", gTaskSettings)
            My.Forms.MainForm.msg.Text = ""
            If blnResult Then
                Dim strrepdbtype As String = String.Empty
                Dim blnSQLDBCreationType As Boolean = False
                ' The database type is "MDB" for Access or "SQL" for SQL Server. The creation flag
                ' is True only for SQL Server with SQLDatabaseCreation equal to 0, and any other
                ' backend passes an empty type and False.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    strrepdbtype = "MDB"
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    strrepdbtype = "SQL"
                    If ADConnectionManager.SQLDatabaseCreation = 0 Then
                        blnSQLDBCreationType = True
                    Else
                        blnSQLDBCreationType = False
                    End If
                End If
                If gTaskSettings.Mode = "Create" Then
                    MsgBox("Task created successfully.", vbInformation, mVariables.GStr_MsgCap)
                Else
                    MsgBox(NTFSSecurityManagementSuiteCommon.mGlob.Quotes(Trim(Me.TxtTaskName.Text)) & " has been updated.", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                End If
                ' The task's entry in Schedules.XML is created or checked with the database type
                ' worked out above.
                mGlob.CheckandCreateTaskSettings(mGlob.CurrentPath("Schedules.XML", True), Trim(Me.TxtTaskName.Text), strrepdbtype, blnSQLDBCreationType)
            End If
            ' Drawing is released here because Exit Sub skips the release at the end of the
            ' method. IsPermissionsReport is set back to True for the closed wizard.
            ReportHelpers.LockWindowUpdate(0)
            IsPermissionsReport = True
            Close()
            Exit Sub
        End If

        ' Page order for share reports: 1 reports, 2 user list, 3 share list, 4 validation, 5
        ' export, 6 schedule, 7 save and summary. For server reports: 1 reports, 2 share list, 3
        ' validation, 4 export, 5 schedule, 6 save and summary.
        Select Case NextStepIndex
            Case 1
                ' The report tree is built and a default chosen only on the first visit;
                ' IsFinished then stays True.
                If Me.IsFinished = False Then
                    Call LoadReports("Report")
                    Me.IsFinished = True
                    SelectDefaultReport()
                End If
                ' The first page has no Back.
                Me.cmdBack.Enabled = False
                Me.fraReports.Visible = True
                Me.fraReports.BringToFront()
            Case 2
                ' The report category cannot change once past step 1, and the grey background
                ' shows it as locked.
                Me.cboReportCategory.Enabled = False
                Me.cboReportCategory.BackColor = System.Drawing.SystemColors.Control
                IsSaving = False
                IsLoadingReports = False
                IsDomainReport = True
                ' Options and filters load only when IsNextEnabled is set. The flag is cleared at
                ' the end of this case, so a repeat visit to step 2 does not reload them unless
                ' the flag is set again.
                If IsNextEnabled Then
                    LoadReportOptions()
                    LoadFilterOptions()
                    ' The hide-identical label names folders or files to match the report's object
                    ' type. Any other type keeps the current text.
                    ReportNodeSelection = ReportHelpers.GetPermReportObjectTypeForID(Me.tvwReports.SelectedNode.Name)
                    If ReportNodeSelection = NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum.ObjectTypeFolders Then
                        Me.lblHideIdenticalPerm.Text = "&Do not display folders that have the same permissions as the parent folder"
                    ElseIf ReportNodeSelection = NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum.ObjectTypeFiles Then
                        Me.lblHideIdenticalPerm.Text = "&Do not display files that have the same permissions as the parent folder"
                    End If
                End If
                ' PreviousStepIndex is reset to 0 so the checks below always assign the total.
                ' Example: a share report gets 7, and the caption reads "Step 2 of 7".
                PreviousStepIndex = 0
                If SelectedAccountsCollection Is Nothing Then
                    SelectedAccountsCollection = New Collection
                End If
                If Me.IsShareReport Then
                    If PreviousStepIndex = 0 Then
                        PreviousStepIndex = 7
                    End If
                Else
                    If Me.IsServerReport Then
                        If PreviousStepIndex = 0 Then
                            PreviousStepIndex = 6
                        End If
                    End If
                End If
                lblInfo.Text = "Step " & CStr(NextStepIndex) & " of " & CStr(PreviousStepIndex)
                SetNext()
                txtSchedule_Leave()
                ' lblAction is placed 10 twips past the right edge of lblInfo. For example, with
                ' lblInfo at left 20 px and width 100 px at 15 twips per pixel, this gives 300 +
                ' 1500 + 10 = 1810 twips, which CInt turns into 121 px.
                Me.lblAction.Left = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.lblInfo.Left) + VB6.PixelsToTwipsX(Me.lblInfo.Width) + 10))
                If Me.IsShareReport Then
                    fraUserListSelection.Visible = True
                    fraUserListSelection.BringToFront()
                    If Me.IsShareReport Then
                        ' The account grid is filled from the stored task only when editing and
                        ' mail is not enabled. Otherwise it keeps its current rows.
                        If gTaskSettings.Mode = "Edit" And Not IsMailEnabled Then
                            ' The database name comes from DbName on Access and from
                            ' SingleSQLDbName on SQL Server. The same choice is made in every data
                            ' call of this method.
                            ReportHelpers.LoadAccountsListForScanProfilePowerExport(grdSelectedAccounts, Trim(TxtTaskName.Text), tvwReports.SelectedNode.Name, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("TempScheduleInfo"), StartupModule.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")), StartupModule.GObj_DataHandler.GetTableResName("TempScheduleInfo"))
                            RefreshAccountsList()
                        End If
                    End If
                ElseIf Me.IsServerReport Then
                    Cursor.Current = Cursors.WaitCursor
                    ' If the enumerated shares changed, the stored selection for this report is
                    ' cleared before the grid reloads. The saved selection is applied only once,
                    ' after which IsFolderSelected stays True.
                    Dim blnRefreshShares As Boolean = IsShareListChanged(tvwReports.SelectedNode.Name, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), StartupModule.GObj_DataHandler.GetTableResName("Enumerator"))
                    If blnRefreshShares Then
                        ClearShareSelection(tvwReports.SelectedNode.Name)
                    End If
                    LoadShareList(grdFolders, tvwReports.SelectedNode.Name, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), SelectedAccountsCollection, StartupModule.GObj_DataHandler.GetTableResName("Enumerator"))
                    If Not IsFolderSelected Then
                        LoadSelectedShares(grdFolders, tvwReports.SelectedNode.Name, SelectedAccountsCollection)
                        IsFolderSelected = True
                    End If
                    UpdateShareListButtons()
                    Cursor.Current = Cursors.Default
                    fraServerSelForShareList.Visible = True
                    IsAccountSelected = True
                    txtFolderPath.Focus()
                End If
                ' Clearing the flag is what stops the option reload at the top of this case on
                ' later visits.
                If IsNextEnabled Then
                    IsNextEnabled = False
                End If
            Case 3
                ' Same share list page as server step 2; only the step number differs.
                If Me.IsShareReport Then
                    Cursor.Current = Cursors.WaitCursor
                    Dim blnRefreshShares As Boolean = IsShareListChanged(tvwReports.SelectedNode.Name, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), StartupModule.GObj_DataHandler.GetTableResName("Enumerator"))
                    If blnRefreshShares Then
                        ClearShareSelection(tvwReports.SelectedNode.Name)
                    End If
                    LoadShareList(grdFolders, tvwReports.SelectedNode.Name, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), SelectedAccountsCollection, StartupModule.GObj_DataHandler.GetTableResName("Enumerator"))
                    If Not IsFolderSelected Then
                        LoadSelectedShares(grdFolders, tvwReports.SelectedNode.Name, SelectedAccountsCollection)
                        IsFolderSelected = True
                    End If
                    UpdateShareListButtons()
                    Cursor.Current = Cursors.Default
                    fraServerSelForShareList.Visible = True
                    fraServerSelForShareList.BringToFront()
                    IsAccountSelected = True
                ElseIf Me.IsServerReport Then
                    fravalidateerrors.Visible = True
                    ' The server validation page keeps "skip data collection" if it was chosen and
                    ' otherwise defaults to collecting. The share page at step 4 always selects
                    ' collecting.
                    If optSkipDataCollection.Checked = False Then
                        optCollectData.Checked = True
                    End If
                End If
            Case 4
                If Me.IsServerReport Then
                    ' The export page loads its settings for the current SecondaryStep and marks
                    ' the wizard as validating.
                    ShowExportSettings(Me.SecondaryStep)
                    Me.fraExportSettings.Visible = True
                    Me.ChkExport.Focus()
                    Me.IsValidating = True
                End If
                If Me.IsShareReport Then
                    fravalidateerrors.Visible = True
                    optCollectData.Checked = True
                End If
            Case 5
                If Me.IsShareReport Then
                    ShowExportSettings(Me.SecondaryStep)
                    Me.fraExportSettings.Visible = True
                    Me.ChkExport.Focus()
                    Me.IsValidating = True
                End If
                If Me.IsServerReport Then
                    ' The schedule is loaded only when no existing scheduled task is picked in
                    ' cboScheduleTask. _taskDetails is replaced with defaults in Create mode, or
                    ' with the saved schedule for the task name otherwise.
                    If cboScheduleTask.SelectedIndex = -1 Then
                        _taskDetails = New ReportSettings()
                        If gTaskSettings.Mode = "Create" Then
                            Call LoadDefaultSchedule(_taskDetails)
                        Else
                            LoadTaskSchedule(Trim(TxtTaskName.Text), _taskDetails)
                        End If
                        ShowScheduleSettings()
                    End If
                    Me.fraScheduleSettings.Visible = True
                    ' IsInitializing is raised after the schedule page is filled, and cleared
                    ' again on the next refresh.
                    IsInitializing = True
                    Me.TxtTaskName.Focus()
                End If
            Case 6
                If Me.IsShareReport Then
                    If cboScheduleTask.SelectedIndex = -1 Then
                        _taskDetails = New ReportSettings()
                        If gTaskSettings.Mode = "Create" Then
                            Call LoadDefaultSchedule(_taskDetails)
                        Else
                            LoadTaskSchedule(Trim(TxtTaskName.Text), _taskDetails)
                        End If
                        ShowScheduleSettings()
                    End If
                    Me.fraScheduleSettings.Visible = True
                    IsInitializing = True
                    Me.TxtTaskName.Focus()
                End If
                If Me.IsServerReport Then
                    ' And binds tighter than Or, so highlighting is on when the highlight box is
                    ' ticked, or when errors are selected and included. Example: highlight
                    ' unticked, errors "x" and included gives True.
                    ReportHelpers.SaveTaskShares(grdFolders, Trim(TxtTaskName.Text), tvwReports.SelectedNode.Name)
                    If chkHighlightItems.Checked = True Or Me.SelectedErrors.Length > 0 And chkIncludeErrors.Checked = True Then
                        blnIsHighlight = True
                    Else
                        blnIsHighlight = False
                    End If
                    ' Selections under unticked options are cleared so stale values are not
                    ' written by the save below.
                    If chkHighlightItems.Checked = False Then
                        Me.SelectedPermissions = String.Empty
                        Me.SelectedAccountcategory = String.Empty
                    End If
                    If chkIncludeErrors.Checked = False Then
                        Me.SelectedErrors = String.Empty
                    End If
                    If Me.chkFilterUsers.Checked = False Then Me.FilterConditions = String.Empty
                    ' Optional columns are appended in the order SID, membership columns, Member
                    ' of. Example: "[Name]" with SID and Member of checked becomes "[Name], [SID],
                    ' [Member of]". An empty CustomFields gives a string starting with ", ". A column
                    ' already in the list (a visit before Back, or a saved task) is not added again.
                    If Me.chkIncludeSid.Checked And Not CustomFields.Contains("[SID]") Then
                        Me.CustomFields = CustomFields & ", "
                        Me.CustomFields = CustomFields & "[SID]"
                    End If
                    If Me.chkIncludeMember.Checked And Not CustomFields.Contains("[Members]") Then
                        Me.CustomFields = CustomFields & ", "
                        Me.CustomFields = CustomFields & "[Members], [Member Type], [Sub-Group Members]"
                    End If
                    If Me.chkIncludeMembership.Checked And Not CustomFields.Contains("[Member of]") Then
                        Me.CustomFields = CustomFields & ", "
                        Me.CustomFields = CustomFields & "[Member of]"
                    End If
                    ' Hide-identical is hidden for "Report210", so it is forced off before saving.
                    If Me.ReportCategoryName = "Report210" Then
                        Me.chkHideIdenticalPermissions.Checked = False
                    End If
                    ' chkValidateError is stored as "Y"/"N", and optCollectData is stored inverted:
                    ' checked saves "N".
                    ReportHelpers.SaveFolderPermBuiltinReportLevelOptions(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("TempScheduleInfo"), StartupModule.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")), Me.tvwReports.SelectedNode.Name, (chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Checked), StartupModule.GObj_DataHandler.GetTableResName("TempScheduleInfo"), (Me.chkIncludeMembership.CheckState = System.Windows.Forms.CheckState.Checked), (Me.chkIncludeSid.CheckState = System.Windows.Forms.CheckState.Checked), IIf(Me.chkValidateError.Checked, "Y", "N"), IIf(Me.optCollectData.Checked = True, "N", "Y"), Me.ValidationMailServer, Me.ValidationMailSubject, Me.ValidationMailBody, Me.ValidationFromAddress, Me.ValidationToAddress, blnIsHighlight, Me.SelectedErrors, Me.SelectedPermissions, Me.SelectedAccountcategory, Me.chkIncludeErrors.Checked, Me.chkExcludeInheritedPermissions.Checked, Me.FilterConditions, Me.CustomFields, Me.chkIncludeMember.CheckState = CheckState.Checked, Me.UnknownAccounts, Me.DisabledAccounts, Me.ExpiredAccounts, Me.chkIncludefiles.CheckState = System.Windows.Forms.CheckState.Checked)
                    ' The summary page follows the save, and focus goes to the schedule text.
                    ShowSummary()
                    Me.fraSummary.Visible = True
                    Me.txtSchedule.Focus()
                End If
            Case 7
                If Me.IsShareReport Then
                    ' Share-report save page: the same steps as server step 6, including the
                    ' column append for SID, members and Member of.
                    ReportHelpers.SaveTaskShares(grdFolders, Trim(TxtTaskName.Text), tvwReports.SelectedNode.Name)

                    If chkHighlightItems.Checked = True Or Me.SelectedErrors.Length > 0 And chkIncludeErrors.Checked = True Then
                        blnIsHighlight = True
                    Else
                        blnIsHighlight = False
                    End If
                    If chkHighlightItems.Checked = False Then
                        Me.SelectedPermissions = String.Empty
                        Me.SelectedAccountcategory = String.Empty
                    End If
                    If chkIncludeErrors.Checked = False Then
                        Me.SelectedErrors = String.Empty
                    End If

                    If Me.chkFilterUsers.Checked = False Then Me.FilterConditions = String.Empty
                    If Me.chkIncludeSid.Checked And Not CustomFields.Contains("[SID]") Then
                        Me.CustomFields = CustomFields & ", "
                        Me.CustomFields = CustomFields & "[SID]"
                    End If
                    If Me.chkIncludeMember.Checked And Not CustomFields.Contains("[Members]") Then
                        Me.CustomFields = CustomFields & ", "
                        Me.CustomFields = CustomFields & "[Members], [Member Type], [Sub-Group Members]"
                    End If
                    If Me.chkIncludeMembership.Checked And Not CustomFields.Contains("[Member of]") Then
                        Me.CustomFields = CustomFields & ", "
                        Me.CustomFields = CustomFields & "[Member of]"
                    End If


                    ReportHelpers.SaveFolderPermBuiltinReportLevelOptions(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("TempScheduleInfo"), StartupModule.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")), Me.tvwReports.SelectedNode.Name, (chkHideIdenticalPermissions.CheckState = System.Windows.Forms.CheckState.Checked), StartupModule.GObj_DataHandler.GetTableResName("TempScheduleInfo"), (Me.chkIncludeMembership.CheckState = System.Windows.Forms.CheckState.Checked), (Me.chkIncludeSid.CheckState = System.Windows.Forms.CheckState.Checked), IIf(Me.chkValidateError.Checked, "Y", "N"), IIf(Me.optCollectData.Checked = True, "N", "Y"), Me.ValidationMailServer, Me.ValidationMailSubject, Me.ValidationMailBody, Me.ValidationFromAddress, Me.ValidationToAddress, blnIsHighlight, Me.SelectedErrors, Me.SelectedPermissions, Me.SelectedAccountcategory, Me.chkIncludeErrors.Checked, Me.chkExcludeInheritedPermissions.Checked, Me.FilterConditions, Me.CustomFields, Me.chkIncludeMember.CheckState = System.Windows.Forms.CheckState.Checked, Me.UnknownAccounts, Me.DisabledAccounts, Me.ExpiredAccounts, Me.chkIncludefiles.CheckState = System.Windows.Forms.CheckState.Checked)
                    ' Only the share path also saves the hide-identical setting as a display
                    ' option for the task.
                    ReportHelpers.SaveReportDisplayOptions(Trim(Me.TxtTaskName.Text), Me.tvwReports.SelectedNode.Name, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("TempScheduleInfo"), StartupModule.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo")), StartupModule.GObj_DataHandler.GetTableResName("TempScheduleInfo"), Me.chkHideIdenticalPermissions.Checked)
                    ShowSummary()
                    Me.fraSummary.Visible = True
                    Me.txtSchedule.Focus()
                End If
            ' No page is defined for step 8.
            Case 8
        End Select
        ' On the last page Next becomes Finish. The next call then takes the save branch at the
        ' top.
        If NextStepIndex = PreviousStepIndex Then
            cmdNext.Text = "&Finish"
            IsPermissionsReport = False
        End If
        ' The normal exit restores the cursor and releases the drawing lock taken at the start.
        Cursor.Current = Cursors.Default
        ReportHelpers.LockWindowUpdate(0)
    End Sub
End Class
End Namespace
