' Drives a report-task wizard. Each call to UpdateWizardStep hides every page panel. It then
' either saves the task, when the Next button reads "&Finish", or shows the panel for
' NextStepIndex. Which panel a step shows depends on IsSaving and IsBackNavigation, which step 2
' sets from the checked domain and server report categories, so the wizard is seven steps long
' with both report trees and six otherwise. The flags IsFinished, IsDirty, IsNextEnabled and
' IsLoadingReports limit loads to the first or the forward visit, so stepping back keeps earlier
' choices. Form redraw is locked for the whole update and released before each exit.
Imports NTFSSecurityManagementSuiteCommon
Imports Microsoft.VisualBasic.Compatibility.VB6

Namespace NtfsSecurityReports
Partial Friend Class ReportWizardForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each fra* panel is one wizard page. UpdateWizardStep hides all of them and then shows at
    ''' most one per step; the tvw* trees and grd* grids are the contents it fills on those pages.
    ''' </summary>
    Public WithEvents cboReports As ComboBox
    Public WithEvents lblAction As Label
    Public WithEvents lblInfo As Label
    Public WithEvents cmdBack As Button
    Public WithEvents cmdNext As Button
    ''' <summary>
    ''' fraServerSelForUserList, fraUserListSelection and fravalidateerrors are hidden at the start
    ''' of every call, and no branch of UpdateWizardStep makes them visible.
    ''' </summary>
    Public WithEvents fraServerSelForUserList As Panel
    Public WithEvents fraUserListSelection As Panel
    Public WithEvents fraServerSelForShareList As Panel
    Public WithEvents TxtTaskName As TextBox
    Public WithEvents cboScheduleTask As ComboBox
    Public WithEvents fraScheduleSettings As Panel
    Public WithEvents cboReportCategory As ComboBox
    Public WithEvents fraReports As Panel
    Public WithEvents tvwDomainReports As TreeView
    Public WithEvents fraDomainReport As Panel
    Public WithEvents tvwServerReports As TreeView
    Public WithEvents fraServerReport As Panel
    Public WithEvents tvwCriteriaSettings As TreeView
    Public WithEvents fraCriteria As Panel
    Public WithEvents ChkExport As CheckBox
    Public WithEvents fraExportSettings As Panel
    Public WithEvents txtSchedule As TextBox
    Public WithEvents fraSummary As Panel
    Public WithEvents grdDomains As DataGridView
    Public WithEvents grdServers As DataGridView
    Public WithEvents tvwReports As TreeView
    Public WithEvents fravalidateerrors As Panel

    'Note : 
    'cmdBack button is disabled in screen1.

    'Hide all frames and redisplay frames according to next click and back click. Next all enabled frames will be visible.
    '1.Back click will show the previous selection.
    '2.Next Click will show the next selection.
    Private Sub UpdateWizardStep()
        ' bStandardTask is set only on the finish path. tvwTreeView and nTreeViewFlag record which
        ' report tree the current step shows: 0 for the domain tree, 1 for the server tree.
        Dim bStandardTask As Boolean
        Dim bFlg As Boolean
        Dim nTreeViewFlag As Short
        Dim objTN As TreeNode = Nothing
        Dim tvwTreeView As TreeView = Nothing
        ' Saving on finish can take a while, so the wait cursor is shown before any work starts.
        If cmdNext.Text = "&Finish" Then
            Cursor.Current = Cursors.WaitCursor
        End If
        ' IsInitializing is cleared on every call and set True again only after the schedule page
        ' has been shown and filled.
        IsInitializing = False
        Dim IsSharepointDatabase As Boolean
        Dim strDBConnString As String
        Dim i_ReportCounter As Integer
        ' Redraw of the form is suspended while the panels are hidden and reshown, and both exit
        ' paths pass 0 to release it.
        ReportHelpers.LockWindowUpdate(Me.Handle.ToInt32)

        ' Criteria availability is refreshed here before the step is chosen, and again in step 2
        ' after the report trees are rebuilt.
        EnableOrDisableServerCriteria()

        EnableOrDisableDomainCriteria()

        ' All pages start hidden, so only the branch taken below decides which page, if any, is
        ' visible.
        fraReports.Visible = False
        fraDomainReport.Visible = False
        fraServerReport.Visible = False
        fraExportSettings.Visible = False
        fraCriteria.Visible = False
        fraServerSelForUserList.Visible = False
        fraUserListSelection.Visible = False
        fraServerSelForShareList.Visible = False
        fravalidateerrors.Visible = False
        fraScheduleSettings.Visible = False
        fraSummary.Visible = False


        'Finish button is clicked.       
        If cmdNext.Text = "&Finish" Then
            fraSummary.Visible = True
            gTaskSettings.IsDirty = True 'Set the flag, the user changes the task info and it to be stored in the InfoStore.
            gTaskSettings.TaskName = Trim(TxtTaskName.Text)
            _taskDetails.m_strTaskName = Trim(TxtTaskName.Text)
            ' HasCustomData is True whenever CurrentStepIndex is 0 or more, and it is passed on to
            ' LoadTaskReports below.
            gTaskSettings.HasCustomData = (CurrentStepIndex >= 0)
            _taskDetails.m_strTaskParameters = Trim(TxtTaskName.Text)
            Global.My.Forms.MainForm.msg.Text = "Saving task details..."

            ' TaskError holds the inverse of the save result, and the confirmation messages
            ' further down appear only when SaveTask returned True.
            bFlg = SaveTask(gTaskSettings.Mode)
            gTaskSettings.TaskError = Not bFlg
            If gTaskSettings.Mode = "Create" Then
                ' Only a new task is registered. When editing, its name is passed to
                ' LoadTaskReports to reload the list; on create an empty name is passed instead.
                RegisterNewTask(Trim(TxtTaskName.Text), IsCancelled)
            End If
            'update the cboReports list.
            If gTaskSettings.Mode <> "Create" Then
                LoadTaskReports(cboReports, IsCancelled, Trim(TxtTaskName.Text), gTaskSettings.HasCustomData)
            Else
                LoadTaskReports(cboReports, IsCancelled, "", gTaskSettings.HasCustomData)
            End If
            'if the task is modified then the value in the info store will get reflected.
            If IsSaving Then
                ' Each report tree is refreshed only if step 2 found its kind of report checked.
                RefreshReportTree(tvwDomainReports, IsCancelled, False)
            End If
            If IsBackNavigation Then
                RefreshReportTree(tvwServerReports, IsCancelled, False)
            End If
            bStandardTask = CBool(IIf(gTaskSettings.TaskType = ReportHelpers.TaskKind.TaskTypeStandard, True, False))
            gTaskSettings.HasReportRequiringSharesListSelection = False
            gTaskSettings.HasReportRequiringUsersListSelection = False
            ReportHelpers.MoveDataForTaskEx("Source", gTaskSettings)
            Global.My.Forms.MainForm.msg.Text = ""

            ' On a successful save, the back end is encoded for CheckandCreateTaskSettings: "MDB"
            ' for MS Access, "SQL" for SQL Server, and an empty string for any other back end. The
            ' last argument is True only for a single-database SQL setup.
            If bFlg = True Then
                strDBConnString = String.Empty
                IsSharepointDatabase = False
                'chk Backend database
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    strDBConnString = "MDB"
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    strDBConnString = "SQL"
                    ' This is True only for a SQL back end that keeps all data in a single database.
                    If ADConnectionManager.SQLDatabaseCreation = mGlob.SQLDatabaseCreation.SingleDB Then
                        IsSharepointDatabase = True
                    Else
                        IsSharepointDatabase = False
                    End If
                End If
                ' Both branches write the same Schedules.XML entry; only the confirmation message
                ' differs between creating and updating a task.
                If gTaskSettings.Mode = "Create" Then
                    mGlob.CheckandCreateTaskSettings(mGlob.CurrentPath("Schedules.XML", True), Trim(TxtTaskName.Text), strDBConnString, IsSharepointDatabase)
                    MsgBox("Task created successfully.", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                Else
                    mGlob.CheckandCreateTaskSettings(mGlob.CurrentPath("Schedules.XML", True), Trim(TxtTaskName.Text), strDBConnString, IsSharepointDatabase)
                    MsgBox(NTFSSecurityManagementSuiteCommon.mGlob.Quotes(Trim(TxtTaskName.Text)) & " has been updated.", MsgBoxStyle.Information, mVariables.GStr_MsgCap)
                End If
            End If
            ' The lock is released here because this path returns before the common cleanup at the
            ' end of the method.
            ReportHelpers.LockWindowUpdate(0)
            ' IsPermissionsReport is True after finishing, and is set False again when a later run
            ' reaches its last step.
            IsPermissionsReport = True
            Me.Close()
            Exit Sub
        End If

        Select Case NextStepIndex
            Case 1
                'Report selection screen

                If IsFinished = False Then
                    ' IsFinished guards a one-time reset: criteria are cleared to "unchecked" and
                    ' Validate1 runs only on the first showing of step 1, so returning to this
                    ' step keeps the user's selections.
                    ResetCriteriaValues("unchecked")
                    IsFinished = True
                    Validate1()
                End If
                cmdBack.Enabled = False 'cmdBack is disabled.
                fraReports.Visible = True
                fraReports.BringToFront()

            Case 2
                'Domains and Servers selection screen                
                cboReportCategory.Enabled = False 'Category combobox is disabled.
                cboReportCategory.BackColor = SystemColors.Control
                ' IsDomainReport is cleared on every visit to step 2, before the report trees are
                ' examined.
                IsDomainReport = False

                ' IsNextEnabled is cleared at the end of this case. The trees are therefore
                ' rebuilt only when step 2 is reached by Next, not when the user comes back to it.
                If IsNextEnabled = True Then
                    LoadCriteriaPropertyArray()
                    If ScheduleDescription = "Domains" Then
                        ' IsSaving becomes True when ReportHasCriteria, called with 3, returns
                        ' True for the Domains category; any other ScheduleDescription leaves it
                        ' False.
                        IsSaving = ReportHasCriteria(tvwReports.Nodes("Domains"), 3)
                    Else
                        IsSaving = False
                    End If
                    IsBackNavigation = False 'disable flag 
                    ' For "Domains", the loop starts at the category after the domain reports, so
                    ' IsBackNavigation marks a checked server report only.
                    If ScheduleDescription <> "Domains" Then
                        objTN = tvwReports.Nodes(0) 'TV Root Node
                    Else
                        objTN = tvwReports.Nodes("Domains").NextNode
                    End If
                    ' The loop stops at the first category for which ReportHasCriteria returns
                    ' True, or after the last sibling. For a description other than "Domains" it
                    ' starts at the first root node, which can be the Domains node itself.
                    Do Until objTN Is Nothing Or IsBackNavigation
                        IsBackNavigation = ReportHasCriteria(objTN, 3)
                        objTN = objTN.NextNode
                    Loop
                    If IsSaving Then
                        VisibleTrueorFalse(False)
                        PopulateReportTree(tvwDomainReports)
                    End If
                    If IsBackNavigation Then
                        VisibleTrueorFalse1(False)
                        PopulateReportTree(tvwServerReports)
                        ' With both trees present, only the domain grid is loaded in this step;
                        ' IsLoadingReports defers loading the server grid to step 3.
                        IsLoadingReports = True
                    End If
                End If

                ' PreviousStepIndex holds the number of the last step, so the label reads as "Step
                ' 2 of 7": 7 with both report trees, 6 with one (the step map above).
                PreviousStepIndex = IIf(IsSaving And IsBackNavigation, 7, 6)
                lblInfo.Text = "Step " & CStr(NextStepIndex) & " of " & CStr(PreviousStepIndex)
                EnableOrDisableServerCriteria()
                EnableOrDisableDomainCriteria()

                ' Places lblAction 10 twips right of lblInfo's right edge. For example, with Left
                ' 8 px and Width 100 px at 15 twips per pixel: 120 + 1500 + 10 = 1630 twips, which
                ' converts back to about 108.7 px, and CInt gives 109.
                lblAction.Left = CInt(Support.TwipsToPixelsX(Support.PixelsToTwipsX(lblInfo.Left) + Support.PixelsToTwipsX(lblInfo.Width) + 10))
                ' Domain reports take precedence: with both kinds checked, this step shows the
                ' domain tree and the server tree waits for step 3. With neither kind checked, no
                ' report page is shown.
                If IsSaving = True Then

                    fraDomainReport.Visible = True
                    tvwDomainReports.Focus()
                    tvwTreeView = tvwDomainReports
                    nTreeViewFlag = 0
                ElseIf IsBackNavigation = True Then

                    fraServerReport.Visible = True
                    tvwServerReports.Focus()
                    tvwTreeView = tvwServerReports
                    nTreeViewFlag = 1
                End If


                If IsNextEnabled = True AndAlso (IsSaving Or IsBackNavigation) Then
                    ' The grid for the tree's selected node is loaded only when
                    ' bSelectSiblingTreeNode returns False.
                    If bSelectSiblingTreeNode(tvwTreeView, IsCancelled) = False Then
                        If IsSaving = True Then
                            Call LoadDomainGrid(grdDomains, tvwTreeView.SelectedNode.Name, IsCancelled)
                        ElseIf IsBackNavigation = True Then
                            Call LoadServerGrid(grdServers, tvwTreeView.SelectedNode.Name, IsCancelled)
                        End If
                    End If
                End If

                If IsNextEnabled = True Then
                    IsNextEnabled = False
                End If


            Case 3

                ' IsDirty makes the criteria tree build only once, so later visits to step 3 keep
                ' the user's criteria.
                If IsDirty = False Then
                    LoadMainCriteriaPropertyTree(tvwCriteriaSettings)
                    IsDirty = True
                End If

                ' When editing an existing task, every server report category is updated from the
                ' database by its node name, on each visit to this step.
                If gTaskSettings.Mode <> "Create" Then
                    For i_ReportCounter = 0 To tvwServerReports.Nodes.Count - 1
                        ReportCategoryName = tvwServerReports.Nodes(i_ReportCounter).Name
                        TreeViewUpdationFromDB(ReportCategoryName)
                    Next
                End If
                ' With both trees, step 3 is the server tree page, and its grid loads only on the
                ' first arrival after step 2 set IsLoadingReports. With one tree, step 3 is
                ' already the criteria page.
                If IsSaving And IsBackNavigation Then
                    fraServerReport.Visible = True
                    tvwServerReports.Focus()
                    tvwTreeView = tvwServerReports
                    nTreeViewFlag = 1
                    If IsLoadingReports = True Then
                        If bSelectSiblingTreeNode(tvwTreeView, IsCancelled) = False Then
                            Call LoadServerGrid(grdServers, tvwServerReports.SelectedNode.Name, IsCancelled)
                        End If
                        IsLoadingReports = False
                    End If
                Else
                    If IsSaving Or IsBackNavigation Then
                        fraCriteria.Visible = True
                        tvwCriteriaSettings.Focus()
                    End If
                End If

            ' With both trees, criteria are step 4, export 5, schedule 6 and summary 7; with one
            ' tree, each of these pages comes one step earlier.
            Case 4
                If IsSaving And IsBackNavigation Then
                    fraCriteria.Visible = True
                    tvwCriteriaSettings.Focus()
                Else
                    If IsSaving Or IsBackNavigation Then
                        ShowExportSettings(SecondaryStep)
                        fraExportSettings.Visible = True
                        ' IsValidating is set only when the export page is shown.
                        IsValidating = True
                        ChkExport.Focus()
                    Else
                        ' With no report tree, the page depends on IsDomainReport, IsShareReport
                        ' and IsServerReport. A share report gets the share-list server page here,
                        ' and its export, schedule and summary pages at steps 6, 7 and 8.
                        If IsDomainReport Then
                            If IsShareReport Then
                                fraServerSelForShareList.Visible = True
                            Else
                                If IsServerReport Then
                                    fraExportSettings.Visible = True
                                End If
                            End If
                        End If
                    End If
                End If

            Case 5
                If IsSaving And IsBackNavigation Then
                    ShowExportSettings(SecondaryStep)
                    fraExportSettings.Visible = True
                    IsValidating = True
                    ChkExport.Focus()
                Else
                    If IsSaving Or IsBackNavigation Then
                        ' A schedule is built only while no schedule entry is selected: defaults
                        ' for a new task, or the stored schedule for an existing one. Otherwise
                        ' the values already on the page are kept as the user steps back and
                        ' forth.
                        If cboScheduleTask.SelectedIndex = -1 Then
                            _taskDetails = New ReportSettings
                            If gTaskSettings.Mode = "Create" Then
                                LoadDefaultSchedule(_taskDetails)
                            Else
                                LoadTaskSchedule(Trim(TxtTaskName.Text), _taskDetails)
                            End If
                            ShowScheduleSettings()
                        End If
                        fraScheduleSettings.Visible = True
                        IsInitializing = True
                        TxtTaskName.Focus()
                    End If
                End If

            Case 6
                If IsSaving And IsBackNavigation Then
                    If cboScheduleTask.SelectedIndex = -1 Then
                        _taskDetails = New ReportSettings

                        If gTaskSettings.Mode = "Create" Then
                            LoadDefaultSchedule(_taskDetails)
                        Else
                            LoadTaskSchedule(Trim(TxtTaskName.Text), _taskDetails)
                        End If
                        ShowScheduleSettings()
                    End If
                    fraScheduleSettings.Visible = True
                    IsInitializing = True
                    TxtTaskName.Focus()
                Else
                    If IsSaving Or IsBackNavigation Then
                        ShowSummary()
                        fraSummary.Visible = True
                        txtSchedule.Focus()
                    Else
                        If IsDomainReport Then
                            If IsShareReport Then


                                fraExportSettings.Visible = True
                                ChkExport.Focus()
                                IsValidating = True
                            Else
                                If IsServerReport Then

                                    ShowSummary()
                                    fraSummary.Visible = True
                                    txtSchedule.Focus()
                                End If
                            End If

                        End If
                    End If
                End If
            Case 7
                If IsSaving Or IsBackNavigation Then

                    ShowSummary()
                    fraSummary.Visible = True
                    txtSchedule.Focus()
                Else
                    If IsDomainReport Then
                        If IsShareReport Then

                            If cboScheduleTask.SelectedIndex = -1 Then

                                _taskDetails = New ReportSettings

                                If gTaskSettings.Mode = "Create" Then
                                    LoadDefaultSchedule(_taskDetails)
                                Else
                                    LoadTaskSchedule(Trim(TxtTaskName.Text), _taskDetails)
                                End If
                                ShowScheduleSettings()
                            End If
                            fraScheduleSettings.Visible = True
                            IsInitializing = True
                            TxtTaskName.Focus()
                        End If

                    End If

                End If
            ' Only the share-report path has an eighth page, which shows its summary.
            Case 8
                If IsDomainReport Then
                    If IsShareReport Then
                        ShowSummary()
                        fraSummary.Visible = True
                        txtSchedule.Focus()
                    End If
                End If
        End Select

        ' PreviousStepIndex holds the last step number, so reaching it relabels Next as Finish,
        ' and the next call takes the save path at the top. With both trees, for example, this
        ' happens when step 7, the summary, is shown.
        If NextStepIndex = PreviousStepIndex Then
            'Wizards finished. We have to update the changes and the next button becomes the finish button.
            cmdNext.Text = "&Finish"
            IsPermissionsReport = False
        End If
        ' Normal exit: the cursor is restored and the redraw lock taken at the start is released.
        Cursor.Current = Cursors.Default
        ReportHelpers.LockWindowUpdate(0)
    End Sub
End Class
End Namespace
