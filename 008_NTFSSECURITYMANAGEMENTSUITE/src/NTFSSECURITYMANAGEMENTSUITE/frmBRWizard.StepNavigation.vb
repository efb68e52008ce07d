' Drives the built-in report wizard's step navigation: the Next/Finish button (cmdCancel)
' validates the current step, advances _currentStep up to _maxStep and calls ToggleFrames to show
' the matching frame. ToggleFrames calls UpdateStepCaption first, then chooses frames from the
' step and from a report number taken from _reportSelection.ReportKey by stripping "Report".
' Numbers 201–299 follow a server/share flow, and within it numbers above 220 add a users step.
' Below 200 the flow uses criteria or account trees. The step that ToggleFrames ends on labels the
' button "&Finish", and the next click then runs the finish pass that stores the report
' selections.
#Region " References "
Imports NtfsSecurityReports
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
#End Region
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmBRWizard
    Inherits System.Windows.Forms.Form

#Region " Declarations; Variables etc. "

#End Region

#Region "Server Grid and Captions"
    ''' <summary>
    ''' Rebuilds ReportGrid as a read-only, unsortable two-column list with a single link-styled
    ''' placeholder row. Later code treats a grid holding only that row as having no servers
    ''' configured.
    ''' </summary>
    Private Sub ConfigureServerGrid()
        Dim btnRemoveColumn As New System.Windows.Forms.DataGridViewButtonColumn
        ReportGrid.Refresh()
        ReportGrid.AllowUserToAddRows = False
        ReportGrid.AllowUserToResizeRows = False
        ReportGrid.ReadOnly = True
        ReportGrid.RowHeadersVisible = False
        ReportGrid.Rows.Clear()
        ReportGrid.Columns.Clear()
        ReportGrid.Columns.Add("Server/Domain Name", "Server Name")
        ReportGrid.Columns.Add("Remove", "Remove")
        ReportGrid.Columns(0).SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        ReportGrid.Columns(1).SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        ' Width is converted pixels to twips and back, so the net effect is 60% of the grid width
        ' (8% for the Remove column below). For example, a 500-pixel grid gives widths of 300 and
        ' 40.
        ReportGrid.Columns(0).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(ReportGrid.Width) * 0.6))
        ReportGrid.Columns(1).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(ReportGrid.Width) * 0.08))
        ' Row 0 is always this placeholder, so a grid with Rows.Count = 1 means the user has added
        ' no servers.
        ReportGrid.Rows.Add(New Object() {"Click here to add servers"})
        ReportGrid.Rows(0).Cells(0).Style.ForeColor = System.Drawing.Color.Blue
        ReportGrid.Rows(0).Cells(0).Style.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Underline)
        ReportGrid.ClearSelection()
    End Sub

    ''' <summary>
    ''' Sets the header and description text from _currentStep and the report number. Step 1 needs
    ''' no report, so the number is parsed only from step 2 on.
    ''' </summary>
    Private Sub UpdateStepCaption()
        Dim shortReportNo As Short
        If _currentStep > 1 Then
            Dim strKey As String
            strKey = _reportSelection.ReportKey
            ' Implicit string-to-Short conversion: a key of "Report230" becomes 230.
            shortReportNo = Replace(strKey, "Report", "")
        End If
        If _currentStep = 1 Then
            HeaderLabel.Text = ": Select Report"
            lblDescription.Text = "This window shows the list of Built-in reports available for the selected Built-in report category. Select any Report to proceed."
        ElseIf _currentStep = 2 Then
            ' Bounds are exclusive, so 200 and 300 take the generic server/criteria captions. For
            ' example, 230 at step 2 gets the users-list caption and 210 gets the shared-folders
            ' caption.
            If shortReportNo > 200 And shortReportNo < 300 Then
                If shortReportNo > 220 Then
                    HeaderLabel.Text = ":  Select a server for Users-list"
                    lblDescription.Text = "Select a server, to retrieve available users and groups from."
                Else
                    HeaderLabel.Text = ":  Select server(s) for Shared Folders-list"
                    lblDescription.Text = "Select a server, to retrieve available users and groups from."
                End If
            Else
                HeaderLabel.Text = ":  Configure Server(s)"
                lblDescription.Text = "Use the link 'Click here to add servers' to add the name of the servers. This will bring up a dialog to input servers in serveral different ways."
            End If
        ElseIf _currentStep = 3 Then
            If shortReportNo > 200 And shortReportNo < 300 Then
                If shortReportNo > 220 Then
                    HeaderLabel.Text = ":  Select User/Group Account(s)"
                    lblDescription.Text = "Select the user and/or group accounts for which you would like to view the permissions on files."
                Else
                    HeaderLabel.Text = ": Select Shared Folder(s)"
                    lblDescription.Text = "Select one or more servers to retrieve available shares."
                End If
            Else
                HeaderLabel.Text = ":  Select Report Criteria"
                lblDescription.Text = " To view the part of the report that is of more significance, change the report criteria settings. Only the data that matches the specified criteria will be displayed in the generated report. "
            End If
        ElseIf _currentStep = 4 Then
            If shortReportNo > 200 And shortReportNo < 300 Then
                If shortReportNo > 220 Then
                    HeaderLabel.Text = ":  Select server(s) for Shared Folders-list"
                    lblDescription.Text = "Select one or more servers to retrieve available shares."
                End If
            End If
        ElseIf _currentStep = 5 Then
            If shortReportNo > 200 And shortReportNo < 300 Then
                If shortReportNo > 220 Then
                    HeaderLabel.Text = ":  Select Shared Folder(s)"
                    lblDescription.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add."
                End If
            End If
        End If
    End Sub
#End Region

#Region "Control Events"

    ''' <summary>
    ''' Handles the cmdCancel click, which acts as Next/Finish. Each check that fails returns before
    ''' _currentStep changes, so the user stays on the same step. At _maxStep the step is not
    ''' incremented, and ToggleFrames sees the "&amp;Finish" caption and runs the finish pass.
    ''' </summary>
    Private Sub GoToNextStep(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        On Error GoTo ErrorHandler
        Dim strTmpTargetRootDir As String
        Dim strTmpRelDomSerParam As String
        Dim strTemp As Object
        strTmpTargetRootDir = ""
        strTmpRelDomSerParam = ""
        HintToolTip.RemoveAll()
        StatusToolTip.RemoveAll()
        ' In the evaluation (non-full) version, a "Selected" host choice must pass
        ' EnumerateAndValidateHostSelection on tvwDomServers, or the domain restriction message is
        ' shown and navigation stops.
        If Not NTFSSecurityManagementSuiteCommon.mGlob.GB_FullVersion Then
            If Me.fraServer.Visible Then
                If _currentStep = 2 And GetOption() = "All" Then
                End If
                If _currentStep = 2 And GetOption() = "Selected" Then
                    Dim retVal As Boolean
                    retVal = Me.EnumerateAndValidateHostSelection(Me.tvwDomServers, False)
                    If Not retVal Then
                        ReportHelpers.ShowAppEvalDomainRestrictionMessage()
                        Exit Sub
                    End If
                End If
            End If
            If _currentStep = 2 Then
            End If
        End If
        ' With the single-profile option, a real profile must be chosen. In the evaluation
        ' version, the profile's domain list must also pass IsValidScanProfileDomainList. If
        ' SelectedItem is Nothing, ToString raises an error that goes to ErrorHandler, so the step
        ' does not advance.
        If _currentStep = 2 And GetOption() = "Single" Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            If Me.ProfileComboBox.SelectedItem.ToString() = "--Select a Profile--" Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                MsgBox("Please select a scan profile.", MsgBoxStyle.Information, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                Exit Sub
            ElseIf Not NTFSSecurityManagementSuiteCommon.mGlob.GB_FullVersion Then
                If (Not (Me.ProfileComboBox.SelectedItem.ToString() = "--Select a Profile--") And Not (Me.ProfileComboBox.SelectedItem.ToString() = "")) Then
                    If Not ReportHelpers.IsValidScanProfileDomainList(Me.ProfileComboBox.SelectedItem.ToString()) Then
                        ReportHelpers.ShowAppEvalDomainRestrictionMessage()
                        Exit Sub
                    End If
                End If
            End If

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End If
        ' Applies to every option at step 2: if only the placeholder row is present, no server has
        ' been added and navigation stops.
        If _currentStep = 2 And ReportGrid.Rows.Count = 1 Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            MsgBox("Please configure atleast one server", MsgBoxStyle.Information, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
            Exit Sub
        End If
        If Not Me.ActiveControl Is Nothing Then
            If (VB.LCase(Me.ActiveControl.Name) = "txtfolderpath") Then

            End If
        End If
        ' Capped so that repeated clicks at the last step leave _currentStep at _maxStep.
        If _currentStep < _maxStep Then
            _currentStep = _currentStep + 1
        End If
        ' When the wizard is opened from the action pane, one step is not counted in the label.
        ' For example, _currentStep 3 with _maxStep 4 shows "Step 2 of 3".
        If IsInputFromActionPane = True Then
            lblInfo.Text = "Step " & _currentStep - 1 & " of " & CStr(_maxStep - 1)
        Else
            lblInfo.Text = "Step " & CStr(_currentStep) & " of " & CStr(_maxStep)
        End If
        cmdOK.Enabled = True

        ' ToggleFrames is always called after the increment, so it sees the new step number.
        Call ToggleFrames()
        Exit Sub
' Any runtime error is logged under the "cmdCancel_Click" tag and the method returns without
' advancing.
ErrorHandler:
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(VB.Err.Number, VB.Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizard", "cmdCancel_Click")
    End Sub

    ''' <summary>
    ''' Follows the same flow as GoToNextStep, but in the evaluation version it rejects the "All"
    ''' option outright. It also runs no ReportGrid placeholder check. Errors are logged under
    ''' "cmdCancel_Click_test".
    ''' </summary>
    Private Sub GoToNextStepChecked(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        On Error GoTo ErrorHandler
        Dim strTmpTargetRootDir As String
        Dim strTmpRelDomSerParam As String
        strTmpRelDomSerParam = ""
        strTmpTargetRootDir = ""

        If Not NTFSSecurityManagementSuiteCommon.mGlob.GB_FullVersion Then
            If Me.fraServer.Visible Then
                If _currentStep = 2 And GetOption() = "All" Then
                    Call ReportHelpers.ShowAppEvalDomainRestrictionMessage()
                    Exit Sub
                End If
                If _currentStep = 2 And GetOption() = "Selected" Then
                    Dim retVal As Boolean
                    retVal = Me.EnumerateAndValidateHostSelection(Me.tvwDomServers, False)
                    If Not retVal Then
                        ReportHelpers.ShowAppEvalDomainRestrictionMessage()
                        Exit Sub
                    End If
                End If
            End If
            If _currentStep = 2 Then
            End If
        End If
        If _currentStep = 2 And GetOption() = "Single" Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            If Me.ProfileComboBox.SelectedItem.ToString() = "--Select a Profile--" Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                MsgBox("Please select a scan profile.", MsgBoxStyle.Information, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                Exit Sub
            ElseIf Not NTFSSecurityManagementSuiteCommon.mGlob.GB_FullVersion Then
                ' In the evaluation single-profile case, strTmpRelDomSerParam is checked against
                ' the application's evaluation domain list. An empty value stops navigation with a
                ' message that the computer's domain could not be determined.
                If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strTmpRelDomSerParam) Then
                    Dim RetValue As Boolean
                    RetValue = mGlob.LookupEvaluationDomainList(CStr(strTmpRelDomSerParam), NTFSSecurityManagementSuiteCommon.mVariables.gvarAppEvaluationDomainList)
                    If RetValue = False Then
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                        ReportHelpers.ShowAppEvalDomainRestrictionMessage()
                        Exit Sub
                    End If
                Else
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                    MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                    Exit Sub
                End If
            Else
                Dim strReturn As String
                Dim objRetVal As Object
                strReturn = "An unknown error occurred."

                If (Not IsNothing(objRetVal)) Then
                    strReturn = objRetVal(1)
                    objRetVal = Nothing

                End If
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                Exit Sub
            End If

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End If
        If Not Me.ActiveControl Is Nothing Then
            If (VB.LCase(Me.ActiveControl.Name) = "txtfolderpath") Then

            End If
        End If
        ' Same capped advance and step-label logic as GoToNextStep, followed by the ToggleFrames
        ' call.
        If _currentStep < _maxStep Then
            _currentStep = _currentStep + 1
        End If
        If IsInputFromActionPane = True Then
            lblInfo.Text = "Step " & _currentStep - 1 & " of " & CStr(_maxStep - 1)
        Else
            lblInfo.Text = "Step " & CStr(_currentStep) & " of " & CStr(_maxStep)
        End If
        cmdOK.Enabled = True

        Call ToggleFrames()
        Exit Sub
ErrorHandler:
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(VB.Err.Number, VB.Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizard", "cmdCancel_Click_test")
    End Sub

    ''' <summary>
    ''' Maps the three domain/server radio buttons to "All", "Selected" or "Single". If none is
    ''' checked, the function returns Nothing, which ToggleFrames handles with IsNothing during the
    ''' finish pass.
    ''' </summary>
    Public Function GetOption() As String
        If Me.optDomServers0.Checked Then
            GetOption = "All"
        ElseIf Me.optDomServers1.Checked Then
            GetOption = "Selected"
        ElseIf Me.optDomServers2.Checked Then
            GetOption = "Single"
        End If
    End Function
#End Region

#Region "Toggle Frames"
    ''' <summary>
    ''' Shows the frame for _currentStep and sets button states. The finish pass runs first when the
    ''' button already reads "&amp;Finish", that is, after an earlier call reached _maxStep.
    ''' </summary>
    Public Sub ToggleFrames()

        ' Captions are refreshed before any frame changes, using the same report-number ranges.
        UpdateStepCaption()
        Dim shortTemp As Short
        shortTemp = Replace(_reportSelection.ReportKey, "Report", "")

        Dim shortreportno As Short
        ' The caption is set to "&Finish" only by this method when _currentStep equals _maxStep,
        ' so this branch runs on the click after the last step is shown.
        If cmdCancel.Text = "&Finish" Then
            _currentStep = _maxStep
            shortTemp = Replace(_reportSelection.ReportKey, "Report", "")
            Dim hwndMain As System.IntPtr
            hwndMain = Me.Handle                                        ' Get current handle
            ' Window painting stays locked while frames are hidden and the buttons are disabled.
            ReportHelpers.LockWindowUpdate(CInt(hwndMain.ToInt32))                ' Disable window updates
            fraGroupsList.Visible = False
            cmdOK.Enabled = False
            cmdClose.Enabled = False
            cmdCancel.Enabled = False
            fraCriteria.Visible = False
            fraServer.Visible = False
            ' Passing 0 releases the lock before the database work, so the hidden frames are
            ' repainted.
            ReportHelpers.LockWindowUpdate(0)


            shortTemp = Replace(_reportSelection.ReportKey, "Report", "")
            ' Report numbers 201–299 save nothing here. All other reports store their selections
            ' and then call GetTreeElements.
            If shortTemp > 200 And shortTemp < 300 Then
            Else
                Dim Parse As String
                Parse = GetOption()

                ' Before saving, rows with a null TaskName are removed from the report config
                ' table of whichever backend is active (Access or SQL Server), so that only the
                ' new selection remains.
                If Parse = "Selected" Then
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.DeleteTableRows("tblReportConfig", StartupModule.GObj_DataHandler.DbName("Reports"), "[TaskName] is null")
                    ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        ReportHelpers.ZapSQLTable("[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "BRtblReportConfig]", NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "[TaskName] is null")
                    End If
                    ' For "Selected", saving happens only when EnumerationMode is 0. The second
                    ' argument is True for numbers of 200 and below and False for 300 and above,
                    ' for example Report105 gives True and Report310 gives False.
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = 0 Then SaveReportSelections(_reportSelection.ReportKey, shortTemp < 300, Nothing)
                ElseIf IsNothing(Parse) Then
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.DeleteTableRows("tblReportConfig", StartupModule.GObj_DataHandler.DbName("Reports"), "[TaskName] is null")
                    ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        ReportHelpers.ZapSQLTable("[" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "BRtblReportConfig]", NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "[TaskName] is null")
                    End If
                    SaveReportSelections(_reportSelection.ReportKey, shortTemp < 300, Nothing)
                End If

                GetTreeElements()
            End If
            ' cmdCancel stays disabled after finishing. Only cmdOK and cmdClose are re-enabled,
            ' and _isFinishing is cleared before returning.
            cmdOK.Enabled = True
            cmdClose.Enabled = True
            _isFinishing = False
            Exit Sub
        End If
        If _reportSelection.ReportKey <> "" Then
            shortTemp = Replace(_reportSelection.ReportKey, "Report", "")
        End If
        ' Step 1 shows only the report list. cmdOK is disabled because there is no earlier step.
        If _currentStep = 1 Then
            fraServer.Visible = False
            fraGroupsList.Visible = False
            fraCriteria.Visible = False
            fraReportSelection.Visible = True
            cmdOK.Enabled = False
        ElseIf _currentStep = 2 Then
            ' These three strings are reset each time step 2 is shown and refilled only for
            ' reports that can also run per server.
            _selectedReport = ""
            _selectedServer = ""
            _selectedDomain = ""
            If shortTemp > 200 And shortTemp < 300 Then
            Else
                ' Clears earlier selections for non-2xx reports so that a changed report choice
                ' does not keep old items.
                If _selectedItems Is Nothing = False Then Call ClearCollection(_selectedItems)
                If tvwDomServers.Nodes.Count = 0 Or tvwDomServers.Nodes.Count <> 0 Then
                    Dim objStatus As Object
                    objStatus = New NTFSAuditorManager.Reports

                    ' Asks NTFSAuditorManager.Reports whether the report is domain-only. The
                    ' answer sets the option label and fills the server hint strings used
                    ' elsewhere.
                    _isDomainReport = CBool(objStatus.IsOnlyDomainReport(_reportSelection.ReportKey))
                    If _isDomainReport = True Then
                        Me.optDomServers1.Text = "&Select Domain"
                    Else
                        Me.optDomServers1.Text = "&Select Domain/Server"
                        _selectedReport = "/server"
                        _selectedServer = "/Server"
                        _selectedDomain = " This report can also be generated specifically for a single server by selecting the Server option."
                    End If
                    Me.lblDescription.Text = "Use the link 'Click here to add servers' to add the name of the servers. This will bring up a dialog to input servers in serveral different ways."
                    objStatus = Nothing
                    ReservedStub(_isDomainReport)
                    If Me.optDomServers0.Checked Then
                        shortreportno = 0
                    ElseIf Me.optDomServers1.Checked Then
                        shortreportno = 1
                    ElseIf Me.optDomServers2.Checked Then
                        shortreportno = 2
                    End If
                    ' The criteria count restarts whenever the server step is shown again.
                    _criteriaCount = 0
                End If
            End If
            ' For 201–299 the server frame stays hidden at this step.
            If shortTemp > 200 And shortTemp < 300 Then
            Else
                fraServer.Visible = True
            End If

            fraGroupsList.Visible = False
            fraCriteria.Visible = False
            fraReportSelection.Visible = False
            'Disable the button if it is the Action pane report scenario
            If IsInputFromActionPane Then
                cmdOK.Enabled = False
            Else
                cmdOK.Enabled = True
            End If
            ' When step 2 is already the last step, the button becomes "&Finish" and loading is
            ' marked done.
            If _currentStep = _maxStep Then
                _isLoading = False
                cmdCancel.Text = "&Finish"
            End If
        ElseIf _currentStep = 3 Then
            'this is the third step Selection of Data
            If _reportSelection.ReportKey <> "" Then
                shortTemp = Replace(_reportSelection.ReportKey, "Report", "")
            End If
            ' Trees and accounts load only while _isLoading is set. It is cleared right after, so
            ' going back and forward does not reload them.
            If _isLoading Then
                If shortTemp < 200 Then
                    LoadCriteriaTrees()
                End If
                If shortTemp > 100 And shortTemp < 200 Then
                    LoadAccounts()
                    cmdRemove.Enabled = False
                End If
            End If
            _isLoading = False
            fraServer.Visible = False
            ' Below 100 the criteria frame is shown and the counts are refreshed for
            ' UpdateCancelButtonState. A number of exactly 100 matches neither branch and only
            ' hides the server frame.
            If shortTemp < 100 Then
                fraCriteria.Visible = True
                Me.lblDescription.Text = " To view the part of the report that is of more significance, change the report criteria settings. Only the data that matches the specified criteria will be displayed in the generated report. "
                CountCriteria1Checked()
                Call CountCheckedNodes(tvwCriteria2)
                UpdateCancelButtonState()
            ElseIf shortTemp > 100 And shortTemp < 200 Then
                fraCriteria.Visible = False
                fraReportSelection.Visible = False
                fraGroupsList.Visible = True
                CountCheckedNodes(tvwAccounts)
                cmdCancel.Enabled = _criteria2CheckedCount > 0
            End If
        ElseIf _currentStep = 4 Then
            fraServer.Visible = False
            fraReportSelection.Visible = False
            fraGroupsList.Visible = False
            If shortTemp > 200 And shortTemp < 300 Then
                If shortTemp > 220 Then
                End If
            Else
                fraCriteria.Visible = True
                Me.lblDescription.Text = " To view the part of the report that is of more significance, change the report criteria settings. Only the data that matches the specified criteria will be displayed in the generated report. "
                CountCriteria1Checked()
                UpdateCancelButtonState()
            End If
        ElseIf _currentStep = 5 Then
        End If
        ' Whichever step is reached, being at _maxStep makes the next click run the finish pass
        ' above.
        If _currentStep = _maxStep Then
            cmdCancel.Text = "&Finish"
        End If
    End Sub
#End Region

End Class
End Namespace
