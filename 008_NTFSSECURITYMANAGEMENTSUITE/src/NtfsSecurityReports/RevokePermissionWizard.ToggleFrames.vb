' Moves a wizard form between its panels, finishes it, and writes a list of shared folders to a
' database table. ToggleFrames first checks whether the cmdCancel button already reads "&Finish".
' If it does, it saves the search or the scheduled task and closes the form. Otherwise it shows
' the panel for the step held in _currentFrame, picking among variants by RevokeMode and by the
' OptPrimary and OptSecondary options. A step that reaches _finalFrame sets the captions to
' "&Finish" and "&Close", so the next call takes a closing path. SaveSharedFolderList replaces a
' report's rows in tblSharedFoldersList and signals an incomplete save with an exception.
Imports VB = Microsoft.VisualBasic
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Friend Class RevokePermissionWizard
    Inherits System.Windows.Forms.Form

#Region " Declarations "

#End Region

#Region " Procedures & Functions "

    ''' <summary>
    ''' Shows the wizard step for _currentFrame or, once cmdCancel reads "&amp;Finish", saves and
    ''' closes. Between calls, the caption of cmdCancel is the state flag: step handlers that reach
    ''' _finalFrame set it, and the Finish branches test it. Any exception is logged and swallowed.
    ''' A failing step therefore leaves the panels in whatever state they had reached.
    ''' </summary>
    Public Sub ToggleFrames()
        Dim intFrame As Short
        Dim strRptName As String = ""
        Dim strTaskName As String = ""
        Dim intFolderLevel As Short = 0
        Dim ArraySelUsers As New List(Of String)
        Dim dictSelUsers As New Dictionary(Of String, List(Of String))
        Dim blnRet As Boolean
        Try
            ' intFrame is 255 here, so the range test below always passes and the Finish checks
            ' run on every call.
            intFrame = 255
            strRptName = SearchReportName
            If ((intFrame > 200) And (intFrame < 300)) Then
                ' Finish with a loaded search and no schedule saves the search under its existing
                ' name and closes with DialogResult.Yes. VB's And evaluates all three tests, not
                ' just the first false one.
                If ((cmdCancel.Text = "&Finish") And (IsSearchLoaded = True) And (IsblnSchedule = False)) Then
                    cmdCancel.Enabled = False
                    AddAccountButton.Visible = False
                    TestButton.Visible = False
                    ' SourceGrid is grouped only for RevokeMode 0 or when the once option is
                    ' checked, and always before the search is saved.
                    If (RevokeMode = 0 Or OnceRadioButton.Checked = True) Then
                        Grouping(SourceGrid)
                    End If
                    SaveSearch(False, strRptName)
                    ' The edit is stored over the template Saved Templates opened.
                    SaveTemplate(strRptName)
                    _searchInfo.IsSearchReport = True
                    Me.DialogResult = System.Windows.Forms.DialogResult.Yes
                    _isClosing = True
                    Me.Close()
                    Exit Sub
                ElseIf ((cmdCancel.Text = "&Finish") And (IsblnSchedule = False)) Then
                    ' Finish with no schedule and no loaded search. An empty report name means a
                    ' new search, added from SourceGrid and CheckableFolderTree under the
                    ' placeholder name "<New search(unsaved)>". A non-empty name is saved as in
                    ' the branch above, but without the template save.
                    If (String.IsNullOrEmpty(strRptName)) Then
                        strRptName = "<New search(unsaved)>"
                        cmdCancel.Enabled = False
                        AddAccountButton.Visible = False
                        TestButton.Visible = False
                        AddSearch(REPORT_ID, SourceGrid, CheckableFolderTree, strRptName)
                        Me.DialogResult = System.Windows.Forms.DialogResult.Yes
                        _isClosing = True
                        Me.Close()
                    Else
                        AddAccountButton.Visible = False
                        TestButton.Visible = False
                        cmdCancel.Enabled = False
                        If (RevokeMode = 0 Or OnceRadioButton.Checked = True) Then
                            Grouping(SourceGrid)
                        End If
                        SaveSearch(False, strRptName)
                        _searchInfo.IsSearchReport = True
                        Me.DialogResult = System.Windows.Forms.DialogResult.Yes
                        _isClosing = True
                        Me.Close()
                    End If
                    Exit Sub

                    ' Me.Close does not leave this Sub, so the non-scheduled Finish paths leave
                    ' with Exit Sub above. The frame numbers below are not reached from those
                    ' paths.
                    If (RevokeMode = 0) Then
                        _currentFrame = 5
                    ElseIf ((RevokeMode = 1) Or (RevokeMode = 2)) Then
                        _currentFrame = 6
                    End If
                ElseIf ((cmdCancel.Text = "&Finish") And (IsblnSchedule = True)) Then
                    ' Finish for a scheduled task: saves the task details, validates them, moves
                    ' the revoke data, reports the outcome and records the schedule in
                    ' Schedules.XML.
                    Me.fraSummary.Visible = True

                    ' _domainFilter gets the fixed key "Report222" before it is passed to
                    ' ValidateTaskDetails below.
                    _domainFilter = "Report222"
                    gTaskSettings.IsDirty = True
                    ' The trimmed text of TxtTaskName becomes the task name in both gTaskSettings
                    ' and _credentials, and also the task parameters.
                    gTaskSettings.TaskName = Trim(TxtTaskName.Text)
                    _credentials.m_strTaskName = Trim(TxtTaskName.Text)
                    ScheduleTaskName = "Revoke Permissions"
                    _credentials.m_strTaskParameters = Trim(TxtTaskName.Text)
                    ' Status text shown in the main form while the save runs; it is cleared once
                    ' the data has been moved.
                    My.Forms.MainForm.msg.Text = "Saving task details..."
                    blnRet = SaveTaskDetailsInSchedule(gTaskSettings.Mode)
                    ' TaskError holds the inverse of the save result. Validation and the data move
                    ' still run after a failed save, but the message and the Schedules.XML update
                    ' run only after a successful one.
                    gTaskSettings.TaskError = Not blnRet
                    If (gTaskSettings.Mode = "Create") Then
                        ' Only new tasks (Mode "Create") go through ValidateName; edits of
                        ' existing tasks skip it.
                        ValidateName(Trim(TxtTaskName.Text), _isFolderMode)
                    End If
                    ValidateTaskDetails(Trim(TxtTaskName.Text), _domainFilter, _isFolderMode, False, ScheduleTaskName, ScheduleTaskName)
                    MoveDataForRevokeTask("Source", gTaskSettings)
                    My.Forms.MainForm.msg.Text = ""
                    If blnRet = True Then
                        Dim strSQLServerName As String = String.Empty
                        Dim blnSetupDB As Boolean = False

                        ' The backend tag is "MDB" for Access and "SQL" for SQL Server. blnSetupDB
                        ' is True only when the SQL Server database already exists. For any other
                        ' backend the tag stays empty and the flag stays False.
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then 'Access
                            strSQLServerName = "MDB"
                        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then 'SQL
                            strSQLServerName = "SQL"
                            If ADConnectionManager.SQLDatabaseCreation = mGlob.SQLDatabaseCreation.ALREADY_EXISTS Then
                                blnSetupDB = True
                            Else
                                blnSetupDB = False
                            End If
                        End If
                        If (gTaskSettings.Mode = "Create") Then
                            MsgBox("Task created successfully.", MsgBoxStyle.Information, GStr_MsgCap)
                        Else
                            MsgBox(Quotes(Trim(TxtTaskName.Text)) + " has been updated.", MsgBoxStyle.Information, GStr_MsgCap)
                        End If
                        ' Runs only after a successful save, with the trimmed task name, the
                        ' backend tag and the setup flag chosen above.
                        CheckandCreateTaskSettings(CurrentPath("Schedules.XML", True), Trim(TxtTaskName.Text), strSQLServerName, blnSetupDB)
                    End If
                    ' Passing 0 to LockWindowUpdate releases any window locked against drawing,
                    ' before the form closes.
                    LockWindowUpdate(0)

                    _isClosing = True
                    Me.Close()
                    ' Like the other Finish paths, the scheduled path leaves here, so no frame
                    ' switching runs after Close.
                    Exit Sub
                End If
            End If
            ' Reached only when none of the Finish branches ran; between them those branches cover
            ' every value of IsblnSchedule once the caption reads "&Finish".
            EnableButtons()

            If blnEditSchedule = False Then
                If (_permissionManagerInfo.ReportKey <> "") Then
                    ' A key such as "Report222" becomes 222 once "Report" is removed. A remainder
                    ' that is not a number makes CShort throw, and the Catch ends the call before
                    ' any panel is switched.
                    intFrame = CShort(Replace(_permissionManagerInfo.ReportKey, "Report", ""))
                End If
            End If

            ' Each step hides the other panels and brings its own to the front. AddAccountButton
            ' and TestButton are shown only on the steps that collect permissions. On this first
            ' step cmdOK is disabled.
            If _currentFrame = 1 Then 'About       
                cmdOK.Enabled = False
                OptionsPanel.Visible = True
                pnlFolders.Visible = False
                WeeklyOptionsPanel.Visible = False
                AccountListPanel.Visible = False
                SummaryPanel.Visible = False
                FolderDetailsPanel.Visible = False
                OptionsPanel.BringToFront()
                AddAccountButton.Visible = False
                TestButton.Visible = False
            ElseIf _currentFrame = 2 Then 'selecting folder  
                pnlFolders.Visible = True
                OptionsPanel.Visible = False
                WeeklyOptionsPanel.Visible = False
                AccountListPanel.Visible = False
                SummaryPanel.Visible = False
                FolderDetailsPanel.Visible = False
                pnlFolders.BringToFront()
                AddAccountButton.Visible = False
                TestButton.Visible = False
                ' RevokeMode 2 hides the audit, read-only, export and folder-level controls on the
                ' folder step; every other mode shows them.
                If (RevokeMode <> 2) Then
                    AuditCheckBox.Visible = True
                    ReadOnlyCheckBox.Visible = True
                    ExportButton.Visible = True
                    cmdEditFolderLevels.Visible = True
                Else
                    AuditCheckBox.Visible = False
                    ReadOnlyCheckBox.Visible = False
                    ExportButton.Visible = False
                    cmdEditFolderLevels.Visible = False
                End If
            ElseIf _currentFrame = 3 Then 'selecting permission pt1
                ' The target grid selection is cleared on step 3 for every mode.
                TargetGrid.ClearSelection()
                If RevokeMode = 1 Then
                    WeeklyOptionsPanel.Visible = True
                    OptionsPanel.Visible = False
                    pnlFolders.Visible = False
                    AccountListPanel.Visible = False
                    SummaryPanel.Visible = False
                    FolderDetailsPanel.Visible = False
                    WeeklyOptionsPanel.BringToFront()
                    AddAccountButton.Visible = False
                    TestButton.Visible = False
                ElseIf RevokeMode = 0 Then
                    ' When the caption already reads "&Finish", mode 0 shows nothing on this step.
                    If (String.Equals(cmdCancel.Text, "&Finish") = True) Then

                    Else
                        ' Schedule settings are loaded only for a fresh wizard, meaning no loaded
                        ' search and no entry picked in cboScheduleTask (SelectedIndex -1). A new
                        ' ReportSettings replaces _credentials. It gets defaults in Create mode,
                        ' or the stored task named in TxtTaskName otherwise, and then
                        ' LoadTaskDetails() runs.
                        If (IsSearchLoaded = False) Then
                            If (cboScheduleTask.SelectedIndex = -1) Then
                                _credentials = New ReportSettings
                                If (gTaskSettings.Mode = "Create") Then
                                    GetDefaultSchedule(_credentials)
                                Else
                                    LoadTaskDetails(Trim(TxtTaskName.Text), _credentials)
                                End If

                                LoadTaskDetails()
                            End If
                        End If

                        SummaryPanel.Visible = True
                        pnlFolders.Visible = False
                        OptionsPanel.Visible = False
                        WeeklyOptionsPanel.Visible = False
                        AccountListPanel.Visible = False
                        FolderDetailsPanel.Visible = False
                        AddAccountButton.Visible = False
                        TestButton.Visible = False
                        SummaryPanel.BringToFront()
                    End If
                ElseIf RevokeMode = 2 Then
                    ' Not applies only to the name test. The branch needs a real saved name (not
                    ' the unsaved placeholder) and a loaded search.
                    If Not (ReportName = "<New search(unsaved)>") And (IsSearchLoaded = True) Then

                        ' blnLoadEntries keeps the rebuild of ViewGroups from SourceGrid to a
                        ' single run until the flag is reset. Coming back to this step keeps the
                        ' groups already built.
                        If (blnLoadEntries = False) Then
                            Me.ViewGroups.Rows.Clear()
                            For Each c As DataGridViewRow In Me.SourceGrid.Rows
                                ' The grid row whose first cell reads "Click here to add shared
                                ' folder" is the placeholder and never becomes an entry.
                                If Not (c.Cells(0).Value = "Click here to add shared folder") Then
                                    AddSharedFolderEntry(c.Cells(0).Value)
                                End If
                            Next

                            Grouping()
                            blnLoadEntries = True
                        End If

                        InitializeSelectedEntriesForReplacePerm(strRptName)
                    ElseIf (blnEditSchedule = True And gTaskSettings.Mode <> "Create") Then
                        ' Editing an existing schedule (Mode other than "Create") rebuilds the
                        ' groups the same way, then uses the schedule variant of the entry setup.
                        If (blnLoadEntries = False) Then
                            Me.ViewGroups.Rows.Clear()
                            For Each c As DataGridViewRow In Me.SourceGrid.Rows
                                If Not (c.Cells(0).Value = "Click here to add shared folder") Then
                                    AddSharedFolderEntry(c.Cells(0).Value)
                                End If
                            Next

                            Grouping()
                            blnLoadEntries = True
                        End If

                        InitializeSelectedEntriesForReplacePermForSchedule()
                    End If
                    ' With no group rows the user is warned and the step is refused.
                    If (Me.ViewGroups.Rows.Count = 0) Then
                        MessageBox.Show("Select shared folder(s) or file(s) with atleast one permission entry.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ' The step counter goes back by one. Return leaves before the final-frame
                        ' check, so the captions stay unchanged.
                        _currentFrame = _currentFrame - 1
                        Return
                    End If
                    PnlTree.Visible = True
                    OptionsPanel.Visible = False
                    pnlFolders.Visible = False
                    AccountListPanel.Visible = False
                    SummaryPanel.Visible = False
                    FolderDetailsPanel.Visible = False
                    PnlTree.BringToFront()
                    AddAccountButton.Visible = False
                    TestButton.Visible = False
                End If

            ElseIf _currentFrame = 4 Then
                If RevokeMode = 1 Then
                    AccountListPanel.Visible = True
                    OptionsPanel.Visible = False
                    pnlFolders.Visible = False
                    WeeklyOptionsPanel.Visible = False
                    SummaryPanel.Visible = False
                    FolderDetailsPanel.Visible = False
                    AccountListPanel.BringToFront()

                    ' ExpandAll and selecting Nodes(0) need a non-empty tree. An empty tree
                    ' throws, and the Catch logs it.
                    CheckableFolderTree.ExpandAll()
                    CheckableFolderTree.SelectedNode = CheckableFolderTree.Nodes(0)

                    AddAccountButton.Visible = False
                    TestButton.Visible = False
                ElseIf RevokeMode = 0 Then
                    If (String.Equals(cmdCancel.Text, "&Finish") = True) Then


                    Else
                        If String.Equals(cmdCancel.Text, "&Finish") = False Then
                            ' Permissions are gathered before the panel is chosen. OptSecondary
                            ' and the fallback both show FolderDetailsPanel with the Excel
                            ' instructions. OptPrimary instead gathers the replacement users, sets
                            ' up entries and credentials, and shows fraSummary.
                            CollectSelectedPermissions()
                            If (OptSecondary.Checked = True) Then
                                ShowBodyInstructionInExcel()
                                AddAccountButton.Visible = True
                                TestButton.Visible = True
                                AccountListPanel.Visible = False
                                OptionsPanel.Visible = False
                                pnlFolders.Visible = False
                                WeeklyOptionsPanel.Visible = False
                                SummaryPanel.Visible = False
                                FolderDetailsPanel.Visible = True
                                FolderDetailsPanel.BringToFront()
                            ElseIf (OptPrimary.Checked = True) Then
                                CollectReplaceUsers()
                                InitializeSelectedEntriesForReplacePerm()
                                AddAccountButton.Visible = True
                                TestButton.Visible = True
                                InitializeUserCredentials()
                                AccountListPanel.Visible = False
                                OptionsPanel.Visible = False
                                pnlFolders.Visible = False
                                WeeklyOptionsPanel.Visible = False
                                SummaryPanel.Visible = False
                                FolderDetailsPanel.Visible = False
                                Me.fraSummary.Visible = True
                                Me.fraSummary.BringToFront()
                            Else
                                ShowBodyInstructionInExcel()
                                AddAccountButton.Visible = True
                                TestButton.Visible = True
                                AccountListPanel.Visible = False
                                OptionsPanel.Visible = False
                                pnlFolders.Visible = False
                                WeeklyOptionsPanel.Visible = False
                                SummaryPanel.Visible = False
                                FolderDetailsPanel.Visible = True
                                FolderDetailsPanel.BringToFront()
                            End If
                            ' Jumping to _finalFrame and setting the "&Finish" caption sends the
                            ' next call down a Finish path.
                            _currentFrame = _finalFrame 'skip loading UDT from database again
                            cmdCancel.Text = "&Finish"
                        End If
                    End If
                ElseIf RevokeMode = 2 Then
                    ' Mode 2 on step 4 shows PnlOptions and selects the first node of FolderTree;
                    ' an empty tree throws as above.
                    PnlOptions.Visible = True
                    OptionsPanel.Visible = False
                    pnlFolders.Visible = False
                    WeeklyOptionsPanel.Visible = False
                    SummaryPanel.Visible = False
                    FolderDetailsPanel.Visible = False
                    PnlOptions.BringToFront()
                    FolderTree.ExpandAll()
                    FolderTree.SelectedNode = FolderTree.Nodes(0)
                    AddAccountButton.Visible = False
                    TestButton.Visible = False
                End If

            ElseIf _currentFrame = 5 Then
                ' Step 5 is the schedule summary. It uses the same load rule as mode 0 on step 3:
                ' settings load only for a fresh wizard with nothing picked in cboScheduleTask.
                If String.Equals(cmdCancel.Text, "&Finish") = False Then
                    If (IsSearchLoaded = False) Then
                        If (cboScheduleTask.SelectedIndex = -1) Then
                            _credentials = New ReportSettings
                            If (gTaskSettings.Mode = "Create") Then
                                GetDefaultSchedule(_credentials)
                            Else
                                LoadTaskDetails(Trim(TxtTaskName.Text), _credentials)
                            End If

                            LoadTaskDetails()
                        End If
                    End If

                    AddAccountButton.Visible = False
                    TestButton.Visible = False
                    pnlFolders.Visible = False
                    WeeklyOptionsPanel.Visible = False
                    AccountListPanel.Visible = False
                    OptionsPanel.Visible = False
                    FolderDetailsPanel.Visible = False
                    SummaryPanel.Visible = True
                    SummaryPanel.BringToFront()
                End If
            ElseIf _currentFrame = 6 Then
                ' Mode 1 on step 6 collects permissions and shows the same panels as mode 0 on
                ' step 4. It leaves _currentFrame unchanged, so only the final-frame check below
                ' can set the Finish caption.
                If RevokeMode = 1 Then
                    CollectSelectedPermissions()
                    If (OptSecondary.Checked = True) Then
                        ShowBodyInstructionInExcel()
                        AddAccountButton.Visible = True
                        TestButton.Visible = True
                        pnlFolders.Visible = False
                        WeeklyOptionsPanel.Visible = False
                        AccountListPanel.Visible = False
                        SummaryPanel.Visible = False
                        OptionsPanel.Visible = False
                        FolderDetailsPanel.Visible = True
                        FolderDetailsPanel.BringToFront()
                    ElseIf (OptPrimary.Checked = True) Then
                        CollectReplaceUsers()
                        InitializeSelectedEntriesForReplacePerm()
                        AddAccountButton.Visible = True
                        TestButton.Visible = True
                        InitializeUserCredentials()
                        pnlFolders.Visible = False
                        WeeklyOptionsPanel.Visible = False
                        AccountListPanel.Visible = False
                        SummaryPanel.Visible = False
                        OptionsPanel.Visible = False
                        FolderDetailsPanel.Visible = False
                        Me.fraSummary.Visible = True
                        Me.fraSummary.BringToFront()
                    Else
                        ShowBodyInstructionInExcel()
                        AddAccountButton.Visible = True
                        TestButton.Visible = True
                        pnlFolders.Visible = False
                        WeeklyOptionsPanel.Visible = False
                        AccountListPanel.Visible = False
                        SummaryPanel.Visible = False
                        OptionsPanel.Visible = False
                        FolderDetailsPanel.Visible = True
                        FolderDetailsPanel.BringToFront()
                    End If
                Else
                    If String.Equals(cmdCancel.Text, "&Finish") = False Then
                        If String.Equals(cmdCancel.Text, "&Finish") = False Then
                            ' Modes other than 1 use the replace variant of permission collection,
                            ' and for OptPrimary the schedule variant of the entry setup.
                            CollectSelectedPermissionsForReplace()
                            If (OptSecondary.Checked = True) Then
                                ShowBodyInstructionInExcel()
                                AddAccountButton.Visible = True
                                TestButton.Visible = True
                                AccountListPanel.Visible = False
                                OptionsPanel.Visible = False
                                pnlFolders.Visible = False
                                WeeklyOptionsPanel.Visible = False
                                SummaryPanel.Visible = False
                                FolderDetailsPanel.Visible = True
                                FolderDetailsPanel.BringToFront()
                            ElseIf (OptPrimary.Checked = True) Then
                                CollectReplaceUsers()
                                InitializeSelectedEntriesForReplacePermForSchedule()
                                AddAccountButton.Visible = True
                                TestButton.Visible = True
                                InitializeUserCredentials()
                                AccountListPanel.Visible = False
                                OptionsPanel.Visible = False
                                pnlFolders.Visible = False
                                WeeklyOptionsPanel.Visible = False
                                SummaryPanel.Visible = False
                                FolderDetailsPanel.Visible = False
                                Me.fraSummary.Visible = True
                                Me.fraSummary.BringToFront()
                            Else
                                ShowBodyInstructionInExcel()
                                AddAccountButton.Visible = True
                                TestButton.Visible = True
                                AccountListPanel.Visible = False
                                OptionsPanel.Visible = False
                                pnlFolders.Visible = False
                                WeeklyOptionsPanel.Visible = False
                                SummaryPanel.Visible = False
                                FolderDetailsPanel.Visible = True
                                FolderDetailsPanel.BringToFront()
                            End If
                            ' As on step 4, the jump to _finalFrame makes the next call finish
                            ' instead of showing another step.
                            _currentFrame = _finalFrame 'skip loading UDT from database again
                            cmdCancel.Text = "&Finish"
                        End If
                    End If
                End If

            End If

            ' special case
            If _currentFrame = _finalFrame Then
                ' Any step that lands on _finalFrame gets the Finish and Close captions, including
                ' the steps that set _currentFrame to it above.
                cmdCancel.Text = "&Finish"
                cmdClose.Text = "&Close"
            End If
        Catch ex As Exception
            ' Inside a Catch block the VB Err object reflects the caught exception, so its number
            ' and description go to the log. The exception is not rethrown.
            WriteToLog(VB.Err.Number, VB.Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "ToggleFrames")
        End Try
    End Sub


    ''' <summary>
    ''' Replaces the tblSharedFoldersList rows for strReportID with one row per ListView item whose
    ''' text is a key in colFolders. The ByRef parameters are only read, never reassigned.
    ''' </summary>
    Private Sub SaveSharedFolderList(ByRef lvwFolders As ListView, ByRef strReportID As String, ByRef colFolders As VB.Collection, ByRef strConnection As String)

        ' Errors do not stop the method. Each failing statement is skipped and the next one runs;
        ' a row with a failed write is cancelled and reported when the method ends.
        On Error Resume Next

        ' Only a failed row write sets blnFailed. If the connection or recordset fails to open,
        ' the flag stays False and no exception is raised.
        Dim blnFailed As Boolean = False

        Dim intNode As Short
        Dim objConnection As Object = Nothing
        Dim objFolderInfo As SharedFolderInfo
        Dim objRecordset As Object = Nothing

        ' The delete runs before the connection is opened. If the connection or recordset then
        ' cannot be opened, the report is left with no rows.
        DeleteTableRows("tblSharedFoldersList", strConnection, "[ReportID] = " & Quotes(strReportID))
        objConnection = CreateObject("ADODB.Connection")

        If OpenConnection(objConnection, strConnection) Then

            objRecordset = CreateObject("ADODB.Recordset")

            ' "where 1=2" matches no rows, which gives an empty recordset carrying the table's
            ' columns for AddNew to append to.
            If OpenRecordSet(objRecordset, "Select * from [tblSharedFoldersList] where 1=2", objConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic) Then

                Dim intDefault As Integer = 0
                ' Runs from index 0 over every item; an empty list writes no rows.
                For intNode = (intDefault) To (lvwFolders.Items.Count - 1)
                    Err.Clear()
                    ' Err is cleared first so Err.Number reflects only this lookup. An item with
                    ' no entry in colFolders raises an error and is skipped without being counted
                    ' as a failure.
                    objFolderInfo = colFolders.Item(lvwFolders.Items(intNode).Text)
                    If Err.Number = 0 Then
                        objRecordset.AddNew()
                        ' Takes the server name from a UNC path. For "\\SRV01\Share", InStr from
                        ' position 3 finds "\" at 8, giving length 8 - 3 = 5, and Mid from 3
                        ' returns "SRV01". With no backslash after the server, InStr returns 0 and
                        ' the negative length raises an error.
                        Dim strServerName As String = Mid(lvwFolders.Items(intNode).Text, 3, InStr(3, lvwFolders.Items(intNode).Text, "\", CompareMethod.Binary) - 3)
                        ' The domain name comes from the item's ImageKey.
                        Dim strDomain As String = lvwFolders.Items(intNode).ImageKey
                        ' A passed-over Mid error is no failed write.
                        Err.Clear()
                        ' Err is not cleared between the field writes and Update. An error from
                        ' any of these assignments or from Update therefore marks the row as
                        ' failed.
                        objRecordset("ServerName") = strServerName
                        objRecordset("Folder Path") = lvwFolders.Items(intNode).Text
                        objRecordset("Include subFolders") = objFolderInfo.IncludeSubFolders
                        objRecordset("Folder Level") = objFolderInfo.SubFolderLevel
                        objRecordset("ReportID") = strReportID
                        objRecordset("DomainName") = strDomain
                        objRecordset.Update()
                        ' CancelUpdate drops the pending new row, so the next AddNew starts from a
                        ' clean record.
                        If Err.Number <> 0 Then
                            blnFailed = True
                            objRecordset.CancelUpdate()
                        End If
                    End If
                Next intNode

                ' The recordset is closed before the connection, after every item has been tried.
                CloseRecordset(objRecordset, True)
            End If

            CloseConnection(objConnection)

        End If

        ' On Error GoTo 0 switches off Resume Next, so the Throw below reaches the caller instead
        ' of being skipped.
        On Error GoTo 0
        If blnFailed Then
            Throw New ApplicationException("The shared folder list for report " & strReportID & " was not saved completely.")
        End If

    End Sub

#End Region

End Class
End Namespace
