' Drives a four-step Power Search wizard: folders, ACE type and permissions, accounts, then a name
' for the saved search. The Load handler checks the backend tables, builds the folder and account
' grids and, when a saved search is being edited, loads it. The buttons named cmdCancel and cmdOK
' serve as Next and Back, and the step number in _currentStep runs from 1 up to _initialStep.
' HandleNextClick validates the current step, advances _currentStep and calls ToggleFrames, which
' shows the matching panel and, once the Next caption reads "&Finish", saves the search and closes
' the form. IsDialogCancelled in _reportSelection tells FormClosing whether to ask for
' confirmation.
#Region "Imports"

Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NtfsSecurityReports.StartupModule
Imports NTFSSecurityManagementSuiteCommon.mVariables
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports.ReportHelpers
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility.VB6
#End Region

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmManagerPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Asks for confirmation only when the close came through CancelWizard, which sets
    ''' IsDialogCancelled first. Closes after a successful Finish skip the prompt. Answering No
    ''' cancels the close and keeps the flag set, so the next close attempt prompts again. Answering
    ''' Yes lets the close continue.
    ''' </summary>
    Private Sub HandleFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If _reportSelection.IsDialogCancelled = True Then
            Dim dlg As DialogResult = MessageBox.Show("Are you sure you want to close the Power Search Wizard?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If dlg = DialogResult.No Then
                e.Cancel = True
                _reportSelection.IsDialogCancelled = True
                Me.DialogResult = DialogResult.Cancel
            End If
        End If
    End Sub

    ''' <summary>
    ''' Prepares the form before it is shown. Table checks must come before the grids and saved
    ''' options are read. Any exception is logged rather than shown, so a failure partway through
    ''' leaves the form partly set up.
    ''' </summary>
    Public Sub frmBRWizardForPermission_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Const SSUBKEY As String = ""
        Dim SSKEYVALUENAME As String
        Dim blnIsAdmin As Boolean
        Try

            ' Check in the DB if the data already exists before running
            cmdAddFolder.Enabled = False
            ' Each backend has its own routine for checking that the tables exist. A backend that
            ' is neither Access nor SQL Server skips both checks.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Gobj_Manager_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                Gobj_Manager_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            ' UpdateBannerFromReportKey and ToggleFrames parse this key to choose text and
            ' behaviour, so it is set before either can run.
            _reportSelection.ReportKey = REPORT_ID

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Gobj_Manager_DataHandler.CheckDb("Manager Power Search")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                Gobj_Manager_DataHandler.CheckSQLDBTables("Manager Power Search")
            End If

            ' Both grids are rebuilt from scratch with a link-style placeholder in row 0, which
            ' the Next validation relies on.
            Call InitFolderGrid(Me.ResultsGrid)
            Call InitAccountGrid()

            LoadSavedAccountProfiles(DomainComboBox)

            Me.Text = "Power Search"

            chkHideIdenticalPermissions.CheckState = CheckState.Checked

            ' The option key name is the Access database name or the single SQL database name, so
            ' saved report-level options are read from whichever store is active.
            SSKEYVALUENAME = CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, Gobj_Manager_DataHandler.DbName("Manager Power Search"), Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search")))
            Call GetFolderPermBuiltinReportLevelOptions(SSKEYVALUENAME, SSUBKEY, blnIsAdmin, Gobj_Manager_DataHandler.GetTableResName("Manager Power Search"), "")
            ' Builds a default report name from today's date and the time of day, with colons
            ' swapped for dots.
            TempReportName = Support.Format(Today, "yyyy-mm-dd") & " " & Replace(TimeOfDay, ":", ".")

            ' On this form cmdOK acts as Back and cmdCancel acts as Next, and the captions set
            ' here reflect that. Both start disabled.
            cmdOK.Text = "&Back"
            cmdCancel.Text = "&Next"
            cmdOK.Enabled = False
            cmdCancel.Enabled = False
            ' Step 4 is the last step: HandleNextClick never moves past _initialStep, and
            ' ToggleFrames switches Next to Finish when it is reached.
            _initialStep = 4
            _currentStep = 1

            UpdateWizardBanner()

            pnlFolders.BringToFront()
            pnlFolders.Visible = True
            pnlAccountsSelection.Visible = False
            AdvancedPanel.Visible = False
            ScopeFolderRadioButton.Checked = True
            ScopeDefaultRadioButton.Checked = True
            ' Only a new search gets inherited and system ACEs ticked by default. When editing,
            ' LoadExistingSearch sets these from the saved search instead.
            If IsSearchLoaded = False Then
                IncludeInheritedCheckBox.Checked = True
                IncludeSystemCheckBox.Checked = True
            End If

            If IsSearchLoaded Then
                Me.Text = "Power Search Wizard - Edit [" & SearchReportName & "]"
                LoadExistingSearch(SearchReportName)
            End If
            PreviousButton.Enabled = ResultsGrid.Rows.Count > 0

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "frmPowerSearch_Load")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the banner and help text for steps 1, 2, 3, 4 and 7 from the numeric part of REPORT_ID.
    ''' For example, "Report255" becomes 255, which is in the 221–299 band that the four-step texts
    ''' need. IDs from 201 to 220 only change the text on step 3. Any other ID, or any other step,
    ''' leaves the labels as they were.
    ''' </summary>
    Private Sub UpdateWizardBanner()
        Dim intRepID As Short
        ' CShort throws if what remains after removing "Report" is not numeric. Callers catch that
        ' in their Try blocks.
        If _currentStep > 0 Then intRepID = CShort(Replace(REPORT_ID, "Report", "", 1, -1, CompareMethod.Binary))
        If _currentStep = 3 Then 'Accounts
            If intRepID > 200 And intRepID < 300 Then
                If intRepID > 220 Then
                    lblBanner.Text = "Step 3 of 4: Configure User/Group Account(s) (Optional)"
                    WarningLabel.Text = " This step is optional. Use the link ‘Click here to add user or group accounts’ to add Users and Groups to view the permissions on files/folders."
                Else
                    lblBanner.Text = "Step 2 of 7: Select Shared Folder(s)"
                    WarningLabel.Text = FolderHelpText
                End If
            End If
        ElseIf _currentStep = 1 Then 'Folders
            If intRepID > 200 And intRepID < 300 Then
                If intRepID > 220 Then
                    lblBanner.Text = "Step 1 of 4: Configure shared folder-list"
                    WarningLabel.Text = FolderHelpText
                End If
            End If
        ElseIf _currentStep = 2 Then
            If intRepID > 200 And intRepID < 300 Then
                If intRepID > 220 Then
                    lblBanner.Text = "Step 2 of 4: Select Access Control Entry Type and Permissions"
                    WarningLabel.Text = "Select ACE type and permissions to search in the Access Control List of the selected share(s) / folder(s) / file(s)."
                End If
            End If
        ElseIf _currentStep = 4 Then
            If intRepID > 200 And intRepID < 300 Then
                If intRepID > 220 Then
                    lblBanner.Text = "Step 4 of 4: Save Search"
                    WarningLabel.Text = "Enter a name and description for the search."
                End If
            End If
            'Summary
        ElseIf _currentStep = 7 Then
            If intRepID > 200 And intRepID < 300 Then
                If intRepID > 220 Then
                    lblBanner.Text = "Step 7 of 7: Summary"
                    WarningLabel.Text = "Shows the details of the inputs selected for the report. Navigate through the tabs for changing the inputs."
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same ID bands as UpdateWizardBanner but also handles step codes 11, 51, 44 and 41.
    ''' Step 11 sets its text whatever the report ID is. Steps that match no branch leave the labels
    ''' unchanged.
    ''' </summary>
    Private Sub UpdatePermissionsBanner()
        Dim s As Short
        If _currentStep > 0 Then s = CShort(Replace(REPORT_ID, "Report", "", 1, -1, CompareMethod.Binary))
        If _currentStep = 11 Then 'Select Report
            lblBanner.Text = "Step 1 of 7: Select Report"
            WarningLabel.Text = "This window shows the list of Built-in reports available for the selected Built-in report category. Select any Report to proceed."
        ElseIf _currentStep = 51 Then
            If s > 200 And s < 300 Then
                If s > 220 Then
                    lblBanner.Text = "Step 1 of 7 : Select a server to view users and groups"
                    WarningLabel.Text = "Select a server or a Scan Profile (Computers) or a Scan Profile (Users/Groups) to retrieve available users and groups from."
                Else
                    lblBanner.Text = "Step 1 of 7: Select server(s) for Shared Folders-list"
                    WarningLabel.Text = FolderHelpText
                End If
            End If
        ElseIf _currentStep = 3 Then 'Accounts
            If s > 200 And s < 300 Then
                If s > 220 Then
                    lblBanner.Text = "Step 3 of 4: Configure User/Group Account(s)"
                    WarningLabel.Text = "Use the link ‘Click here to add user or group accounts’ to add Users and Groups to view the permissions on files/folders."
                Else
                    lblBanner.Text = "Step 2 of 7: Select Shared Folder(s)"
                    WarningLabel.Text = FolderHelpText
                End If
            End If
        ElseIf _currentStep = 1 Then 'Folders
            If s > 200 And s < 300 Then
                If s > 220 Then
                    lblBanner.Text = "Step 1 of 4: Select Shared Folder(s) / Files"
                    WarningLabel.Text = FolderHelpText
                End If
            End If
        ElseIf _currentStep = 44 Then 'Folders
            If s > 200 And s < 300 Then
                If s > 220 Then
                    lblBanner.Text = "Step 4 of 7: Select Shared Folder(s)"
                    WarningLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If
            End If
        ElseIf _currentStep = 2 Then
            If s > 200 And s < 300 Then
                If s > 220 Then
                    lblBanner.Text = "Step 2 of 4: Select Access Control Type and Permissions"
                    WarningLabel.Text = "Select the access control type and permissions to search in ACE of the selected folder(s). "
                End If
            End If
        ElseIf _currentStep = 41 Then 'permissions
            If s > 200 And s < 300 Then
                If s > 220 Then
                    lblBanner.Text = "Step 4 of 4: Select Permissions"
                    WarningLabel.Text = "Select the list of permissions, for which you want to search ACE list and reports to be generated. Click Advanced Permissions, to select advanced permissions for searching."
                End If
            End If
        ElseIf _currentStep = 4 Then
            If s > 200 And s < 300 Then
                If s > 220 Then
                    lblBanner.Text = "Step 4 of 4: Save Search"
                    WarningLabel.Text = "Enter a name and description for the search."
                End If
            End If
            'Summary
        ElseIf _currentStep = 7 Then
            If s > 200 And s < 300 Then
                If s > 220 Then
                    lblBanner.Text = "Step 7 of 7: Summary"
                    WarningLabel.Text = "Shows the details of the inputs selected for the report. Navigate through the tabs for changing the inputs."
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears both labels first, so a step or report key that matches no branch leaves them blank.
    ''' The ID comes from _reportSelection.ReportKey rather than REPORT_ID.
    ''' </summary>
    Private Sub UpdateBannerFromReportKey()
        Dim intRepID As Short

        ' On step 1 the key is not parsed because that branch ignores the ID, so its value does
        ' not matter there.
        If _currentStep > 1 Then intRepID = CShort(Replace(_reportSelection.ReportKey, "Report", "", 1, -1, CompareMethod.Binary))
        lblBanner.Text = ""
        WarningLabel.Text = ""

        If _currentStep = 1 Then 'Select Report
            lblBanner.Text = ":  Select Report"
            WarningLabel.Text = "This window shows the list of Built-in reports available for the selected Built-in report category. Select any Report to proceed."
        ElseIf _currentStep = 2 Then 'Computer
            If intRepID > 200 And intRepID < 300 Then
                If intRepID > 220 Then
                    lblBanner.Text = ":  Select a server  to view users and groups"
                    WarningLabel.Text = "Select a server, to retrieve available users and groups from."
                Else
                    lblBanner.Text = ":  Select server(s) for Shared Folders-list"
                    WarningLabel.Text = "Select a server, to retrieve available Shared Folders-list from."
                End If
            End If
        ElseIf _currentStep = 3 Then 'Accounts
            If intRepID > 200 And intRepID < 300 Then
                If intRepID > 220 Then
                    lblBanner.Text = ":  Select User/Group Account(s)"
                    WarningLabel.Text = "Select the user and/or group accounts for which you would like to view the permissions on files/folders."
                Else
                    lblBanner.Text = ": Select Shared Folder(s)"
                    WarningLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If
            End If
        ElseIf _currentStep = 4 Then 'Folders
            If intRepID > 200 And intRepID < 300 Then
                If intRepID > 220 Then
                    lblBanner.Text = ":  Select server(s) for Shared Folders-list"
                    WarningLabel.Text = "Select one or more servers to retrieve available shares."
                End If
            End If
        ElseIf _currentStep = 5 Then 'Folders
            If intRepID > 200 And intRepID < 300 Then
                If intRepID > 220 Then
                    lblBanner.Text = ":  Select Shared Folder(s)"
                    WarningLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resets the grid to five read-only, unsortable columns and adds the clickable "add shared
    ''' folder" placeholder as row 0. Columns are cleared before they are added, so calling this
    ''' again does not duplicate them.
    ''' </summary>
    Private Sub InitFolderGrid(ByRef objgrid As DataGridView)
        objgrid.Refresh()
        objgrid.AllowUserToAddRows = False
        objgrid.AllowUserToResizeRows = False
        objgrid.ReadOnly = True

        objgrid.RowHeadersVisible = False

        objgrid.Rows.Clear()
        objgrid.Columns.Clear()


        objgrid.Columns.Add("Folder Path", "Folder Path")
        objgrid.Columns.Add("Include sub-folders", "Include sub-folders")
        objgrid.Columns.Add("Folder level", "Folder level")
        objgrid.Columns.Add("Folder options", "Folder options")
        objgrid.Columns.Add("Remove", "Remove")
        objgrid.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
        objgrid.Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
        objgrid.Columns(2).SortMode = DataGridViewColumnSortMode.NotSortable
        objgrid.Columns(3).SortMode = DataGridViewColumnSortMode.NotSortable
        objgrid.Columns(4).SortMode = DataGridViewColumnSortMode.NotSortable

        ' Widths are fractions of the grid width converted through twips and back: 43%, 20%, 15%,
        ' 13.5% and 8%, which add up to 99.5%. For example, a 500-pixel grid gives column 0 about
        ' 215 pixels.
        objgrid.Columns(0).Width = CInt(TwipsToPixelsX(PixelsToTwipsX(objgrid.Width) * 0.43))
        objgrid.Columns(1).Width = CInt(TwipsToPixelsX(PixelsToTwipsX(objgrid.Width) * 0.2))
        objgrid.Columns(2).Width = CInt(TwipsToPixelsX(PixelsToTwipsX(objgrid.Width) * 0.15))
        objgrid.Columns(3).Width = CInt(TwipsToPixelsX(PixelsToTwipsX(objgrid.Width) * 0.135))
        objgrid.Columns(4).Width = CInt(TwipsToPixelsX(PixelsToTwipsX(objgrid.Width) * 0.08))
        ' This placeholder row is why HandleNextClick treats a row count of 1 as "no folder
        ' added".
        objgrid.Rows.Add("Click here to add shared folder")
        objgrid.Rows(0).Cells(0).Style.ForeColor = Color.Blue
        objgrid.Rows(0).Cells(0).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
        objgrid.ClearSelection()
    End Sub
    ''' <summary>
    ''' Sets up SummaryGrid for accounts in the same way: three columns at 60%, 31.5% and 8% of the
    ''' width, plus an "add accounts" placeholder row. Any exception is swallowed without logging.
    ''' </summary>
    Private Sub InitAccountGrid()
        Try
            SummaryGrid.AllowUserToAddRows = False
            SummaryGrid.AllowUserToResizeRows = False
            SummaryGrid.ReadOnly = True
            SummaryGrid.RowHeadersVisible = False
            SummaryGrid.Rows.Clear()
            SummaryGrid.Columns.Clear()
            SummaryGrid.Columns.Add("Account Name", "Account Name")
            SummaryGrid.Columns.Add("Account Type", "Account Type")
            SummaryGrid.Columns.Add("Remove", "Remove")
            SummaryGrid.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
            SummaryGrid.Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
            SummaryGrid.Columns(2).SortMode = DataGridViewColumnSortMode.NotSortable
            SummaryGrid.Columns(0).Width = CInt(TwipsToPixelsX((PixelsToTwipsX(SummaryGrid.Width) * 0.6)))
            SummaryGrid.Columns(1).Width = CInt(TwipsToPixelsX(PixelsToTwipsX(SummaryGrid.Width) * 0.315))
            SummaryGrid.Columns(2).Width = CInt(TwipsToPixelsX(PixelsToTwipsX(SummaryGrid.Width) * 0.08))

            SummaryGrid.Rows.Add("Click here to add user or group accounts")
            SummaryGrid.Rows(0).Cells(0).Style.ForeColor = Color.Blue
            SummaryGrid.Rows(0).Cells(0).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
            SummaryGrid.ClearSelection()
        Catch ex As Exception

        End Try
        Exit Sub

    End Sub

    ''' <summary>
    ''' Setting the flag before Close makes HandleFormClosing ask the user to confirm.
    ''' </summary>
    Private Sub CancelWizard(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        _reportSelection.IsDialogCancelled = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Handles the button captioned Next. It checks that the current step is complete, advances one
    ''' step up to _initialStep and redraws through ToggleFrames. Any runtime error goes to the log
    ''' via ErrorHandler.
    ''' </summary>
    Private Sub HandleNextClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        On Error GoTo ErrorHandler

        Dim strLocProfilePath As Object = Nothing
        Dim bln As Boolean

        ToolTipHelp.RemoveAll()
        ' Row 0 is always the placeholder, so a count of exactly 1 means no folder has been added
        ' yet.
        If _currentStep = 1 And ResultsGrid.Rows.Count = 1 Then
            MessageBox.Show("Select at least one shared folder", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        ElseIf _currentStep = 2 Then
            ' Which tree is checked depends on the scope: FolderTreeView for folder scope,
            ' PermissionsTreeView for the all scope. If any node is ticked, at least one ACE type
            ' checkbox must also be ticked. If no node is ticked, the step is refused only when
            ' ListAllCheckBox is checked.
            If ScopeFolderRadioButton.Checked = True Then
                bln = HasCheckedNodes(FolderTreeView)
                If bln = True Then
                    If IncludeInheritedCheckBox.Checked = False And IncludeSystemCheckBox.Checked = False And ReadOnlyCheckBox.Checked = False And DenyPermissionsCheckBox.Checked = False Then
                        MessageBox.Show("Select at least one ACE type to search", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                Else
                    If ListAllCheckBox.Checked = True Then
                        MessageBox.Show("Select at least one basic permission to search", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                End If
            ElseIf ScopeAllRadioButton.Checked = True Then
                bln = HasCheckedNodes(PermissionsTreeView)
                If bln = True Then
                    If IncludeInheritedCheckBox.Checked = False And IncludeSystemCheckBox.Checked = False And ReadOnlyCheckBox.Checked = False And DenyPermissionsCheckBox.Checked = False Then
                        MessageBox.Show("Select at least one ACE type to search", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                Else
                    If ListAllCheckBox.Checked = True Then
                        MessageBox.Show("Select at least one advanced permission to search", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                End If
            End If
        ElseIf _currentStep = 4 Then
            ' When editing, a name is required. For a new search a blank name is allowed, because
            ' ToggleFrames then saves under "<New search(unsaved)>". A name that is given must
            ' pass IsValidSearchReport.
            If IsSearchLoaded Then
                If String.IsNullOrEmpty(SearchEndTextBox.Text.Trim) = True Then
                    MessageBox.Show("Enter a name for the report", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            Else
                If String.IsNullOrEmpty(SearchEndTextBox.Text.Trim) = False Then
                    If IsValidSearchReport(SearchEndTextBox.Text.Trim) = False Then
                        MessageBox.Show("Search already exists.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                End If
            End If
        End If

        ' If focus is in the folder path box and it holds text, Next adds that folder instead of
        ' advancing. Len returns the trimmed length, and any non-zero length counts as True.
        If Not (Me.ActiveControl Is Nothing) Then
            If LCase(Me.ActiveControl.Name) = "txtfolderpath" Then
                If Len(Trim(txtFolderPath.Text)) Then
                    AddFolderClick(Me.cmdAddFolder, New System.EventArgs())
                    Exit Sub
                End If
            End If
        End If
        ' On the last step the counter stays at 4. The second Next there reaches ToggleFrames with
        ' the caption already set to "&Finish", which triggers the save. Trace: step 3, Next moves
        ' to step 4 and sets the caption to Finish; Next again stays on step 4, then saves and
        ' closes.
        If _currentStep < _initialStep Then _currentStep += 1
        cmdOK.Enabled = True
        Call ToggleFrames()

        Exit Sub
ErrorHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "cmdCancel_Click")
    End Sub

    ''' <summary>
    ''' Adds the UNC path typed in txtFolderPath as a row in ResultsGrid and to
    ''' _sharedFolderCollection. It tags the row with the domain of the host machine when that can
    ''' be resolved. Errors jump to L1 and are logged.
    ''' </summary>
    Private Sub AddFolderClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddFolder.Click
        On Error GoTo L1

        Dim strMachineName As String = ""
        Dim strDomainName As String = ""
        Dim strNetBIOSDomainName As String = ""
        Dim strErrorDescription As String
        Dim strLocPath As String
        Dim objDomainList As Object = Nothing
        Dim strFolderBasedValue As String

        strErrorDescription = ""

        'Perform basic validations to ensure that the folder path exists.

        strLocPath = Trim(txtFolderPath.Text)
        ' Strips one trailing backslash, so "\\srv\share\" becomes "\\srv\share" before the UNC
        ' and duplicate checks compare it.
        If Strings.Right(strLocPath, 1) = "\" Then
            strLocPath = Mid(strLocPath, 1, Len(strLocPath) - 1)
        End If
        If IsValidUNCPath(strLocPath) = False Then
            MsgBox("The share/folder UNC path is incorrect.", MsgBoxStyle.Exclamation, GStr_MsgCap)
            Exit Sub
        Else
            If ListItemPresentBR(ResultsGrid, strLocPath) = True Then
                MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                Exit Sub
            Else
                ' When GB_FullVersion is False, the host machine's domain must be resolvable or
                ' the folder is refused. When it is True, this block is skipped and the domain is
                ' only looked up at L2.
                If GB_FullVersion = False Then
                    If GetComputerNameFromUncPath(strLocPath, strMachineName) = True Then
                        If GetComputerDomainName(strMachineName, Nothing, Nothing, True, Me.Handle.ToInt32, strNetBIOSDomainName, strDomainName, objDomainList) = True Then
                            If ISEmpty(strNetBIOSDomainName) = False Then
                                GoTo L2
                            Else
                                MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, GStr_MsgCap)
                                Exit Sub
                            End If
                        Else
                            strErrorDescription = "An unknown error occurred."
                            If IsNothing(objDomainList) = False Then
                                ' When the lookup fails, element 1 of the returned list holds the
                                ' error text. Otherwise the generic message set above is shown.
                                strErrorDescription = objDomainList(1)
                                objDomainList = Nothing
                            End If
                            MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf &
                                   "The following error occurred while connecting to " & Trim(strMachineName) & ":" & vbCrLf & strErrorDescription, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, GStr_MsgCap)
                            Exit Sub
                        End If
                    End If
                End If
' Both editions arrive here. In the non-full edition the machine name and domain are looked up a
' second time.
L2:
                GetComputerNameFromUncPath(strLocPath, strMachineName)
                If GetComputerDomainName(strMachineName, Nothing, Nothing, True, Me.Handle.ToInt32, strNetBIOSDomainName, strDomainName, objDomainList) = True Then
                    If ISEmpty(strNetBIOSDomainName) = False And ISEmpty(strDomainName) = False Then
                        strFolderBasedValue = String.Empty
                        ' Builds the domain tag as "D", then the NetBIOS name, a backslash and the
                        ' DNS name. For example, NetBIOS "X" and DNS "x.local" give "DX\x.local".
                        ' The tag is only built when both names are non-empty.
                        strFolderBasedValue = "D" & strNetBIOSDomainName & "\" & strDomainName

                        ' In every branch the path must exist as a directory or a file before it
                        ' is added. If domain resolution fails, the row is still added, with an
                        ' empty tag.
                        If Directory.Exists(strLocPath) = False And File.Exists(strLocPath) = False Then
                            MsgBox("Unable to access """ & strLocPath & """", MsgBoxStyle.Exclamation, GStr_MsgCap)
                            GoTo LExitOnError
                        Else
                            AddSharedFolderRow(ResultsGrid, strLocPath, _sharedFolderCollection, strFolderBasedValue)
                        End If
                    Else
                        If Directory.Exists(strLocPath) = False And File.Exists(strLocPath) = False Then
                            MsgBox("Unable to access """ & strLocPath & """", MsgBoxStyle.Exclamation, GStr_MsgCap)
                            GoTo LExitOnError
                        Else
                            AddSharedFolderRow(ResultsGrid, strLocPath, _sharedFolderCollection, "")
                        End If
                    End If
                Else
                    If Directory.Exists(strLocPath) = False And File.Exists(strLocPath) = False Then
                        MsgBox("Unable to access """ & strLocPath & """", MsgBoxStyle.Exclamation, GStr_MsgCap)
                        GoTo LExitOnError
                    Else
                        AddSharedFolderRow(ResultsGrid, strLocPath, _sharedFolderCollection, "")
                    End If
                End If
                ' Runs only after a row was added: refreshes dependent controls and clears the
                ' input box for the next path.
                Call UpdateControlStates()
                txtFolderPath.Text = Nothing
            End If
        End If
' Reached after a successful add and after an inaccessible path. It releases the domain list in
' both cases.
LExitOnError:
        If Not IsNothing(objDomainList) Then
            objDomainList = Nothing
        End If
        Exit Sub
L1:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "cmdAddFolder_Click")
    End Sub

    ''' <summary>
    ''' Replaces all nodes in the given tree with two root nodes, keyed and labelled "shares" and
    ''' "dc".
    ''' </summary>
    Private Sub PopulateTreeRoots(ByRef objtree As TreeView)
        objtree.Nodes.Clear()
        objtree.Nodes.Add("shares", "shares")
        objtree.Nodes.Add("dc", "dc")
    End Sub

    ''' <summary>
    ''' Shows the panel for _currentStep and handles Finish. It first refreshes the banner, then
    ''' saves and closes if the Next button already reads "&amp;Finish". It then picks the panel
    ''' and, on the last step, switches the Next caption to "&amp;Finish". Exceptions are logged.
    ''' </summary>
    Public Sub ToggleFrames()
        Dim strMachineName As String = ""
        Dim strDomainName As String = ""
        Dim strFolderBasedValue As String = ""
        Dim intRepID As Short
        Dim dctFolderLevel As Integer = 0
        Dim lstLocPath As New List(Of String)
        Dim dctLocpaths As New Dictionary(Of String, List(Of String))
        Try
            UpdateWizardBanner()
            ' The fixed value 255 always falls in the 201–299 band, so whether to finish depends
            ' only on the button caption.
            intRepID = CShort(255)
            If intRepID > 200 And intRepID < 300 Then
                If cmdCancel.Text = "&Finish" Then
                    Dim reportname As String
                    reportname = SearchEndTextBox.Text.Trim
                    If String.IsNullOrEmpty(reportname) Then reportname = "<New search(unsaved)>"
                    ' The blank-name fallback here matches the Next validation, which allows an
                    ' empty name for a new search.
                    Call SaveSearch(False, reportname)
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK
                    Me.Close()
                End If
            End If
            ' The ID is re-read from the report key set in the Load handler, and it decides below
            ' whether step 1 processes share input. An empty key leaves 255 in place.
            If _reportSelection.ReportKey <> "" Then intRepID = CShort(Replace(_reportSelection.ReportKey, "Report", "", 1, -1, CompareMethod.Binary))
            If _currentStep = 1 Then 'Select Folder
                pnlFolders.Visible = True
                pnlFolders.BringToFront()
                pnlAccountsSelection.Visible = False
                AdvancedPanel.Visible = False

                ' Only reports with an ID above 220 run ProcessSpecicUserShareInput when the
                ' folder panel is shown.
                If intRepID > 200 And intRepID < 300 Then
                    If intRepID > 220 Then
                        If ResultsGrid.Rows.Count = 0 Then
                            Dim objTest As New Object
                            IsInputFromProgram = True
                            IsInputFromProgram = False
                        End If
                        ProcessSpecicUserShareInput()
                    End If
                End If


            ElseIf _currentStep = 2 Then 'permissions 
                AdvancedPanel.Visible = True
                AdvancedPanel.BringToFront()
                PermissionsTreeView.ExpandAll()
                pnlFolders.Visible = False
                pnlAccountsSelection.Visible = False
            ElseIf _currentStep = 3 Then 'Username
                pnlFolders.Visible = False
                AdvancedPanel.Visible = False
                pnlAccountsSelection.Visible = True
                pnlAccountsSelection.BringToFront()

            ElseIf _currentStep = 4 Then
                ' Step 4 brings SearchOptionsPanel to the front without hiding the other panels.
                ' BringToFront alone is what puts it on top.
                SearchOptionsPanel.Visible = True
                SearchOptionsPanel.BringToFront()

            End If

            ' Setting the caption here, after the save check above, means the first arrival at the
            ' last step only shows it. Only the next Next click saves.
            If _currentStep = _initialStep Then
                cmdCancel.Text = "&Finish"
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "ToggleFrames")
        End Try
    End Sub
End Class
End Namespace
