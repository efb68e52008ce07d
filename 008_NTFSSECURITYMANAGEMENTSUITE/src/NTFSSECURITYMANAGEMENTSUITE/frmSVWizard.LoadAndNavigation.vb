' Drives a security-vulnerabilities report wizard. On load it prepares the back-end tables and
' grids. It then either shows a report tree to choose from, or, when `IsInputFromActionPane` is
' set with a report already chosen, skips the selection step. `_currentStep`, `_totalSteps` and
' `_selectedReport` are shared form state that `UpdateStepBanner` and `OnNextClicked` read to
' choose the visible frame, the banner text and the button labels. `cmdOK` acts as Back and
' `cmdCancel` as Next; once the last step is reached `cmdCancel` reads "&Finish", so the next
' `OnNextClicked` call saves the settings to the Access or SQL Server back end.
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmSVWizard
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Load handler that builds the initial wizard state. From the action pane the step count is 3
    ''' for reports 231, 235, 236 and 238 and 2 for any other report; from the report tree it stays
    ''' at 3.
    ''' </summary>
    Private Sub OnFormLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        Cursor.Current = Cursors.WaitCursor

        tvwSecurityReport.ImageList = My.Forms.MainForm.ImgListTvw
        Dim LngReportID As Integer
        ' With an Access back end in enumeration mode 0, the domain and server tables in the list
        ' database are emptied on each load. Other modes and SQL Server keep their rows.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If ADConnectionManager.EnumerationMode = 0 Then
                ReportHelpers.DeleteTableRows("tblDomains", mGlob.CurrentPath("NTFSSAMain.lst", True), "")
                ReportHelpers.DeleteTableRows("tblServers", mGlob.CurrentPath("NTFSSAMain.lst", True), "")
            End If
        End If


        ' Default is three steps; the action-pane branch below may lower this to two.
        _currentStep = 1
        _totalSteps = 3

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            GObj_DataHandler.CheckDb("Vulnerabilities")
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            GObj_DataHandler.CheckSQLDBTables("Vulnerabilities")
        End If
        If IsInputFromActionPane Then
            If _selectedReport.ReportKey <> "" Then
                ' Strips the prefix to leave the numeric id, e.g. "Report235" becomes 235. With an
                ' empty key the id stays 0, which matches no listed report and gives two steps.
                LngReportID = Replace(_selectedReport.ReportKey, "Report", "")
            End If
            If LngReportID = "231" Or LngReportID = "235" Or LngReportID = "236" Or LngReportID = "238" Then
                _totalSteps = 3
            Else
                _totalSteps = 2
            End If
            ' `UpdateStepBanner` runs next with `_currentStep` still 1, so it overwrites
            ' `lblBanner` with the select-report text.
            Me.lblBanner.Text = "Step " & _currentStep & " of " & _totalSteps
            UpdateStepBanner()
        Else
            Me.lblInfo.Text = "Step " & _currentStep & " of " & _totalSteps
            UpdateStepBanner()
        End If
        ' The buttons are relabelled, so `cmdOK` serves as Back and `cmdCancel` as Next. Both
        ' start disabled until a later step enables them.
        Me.cmdOK.Text = "&Back"
        Me.cmdCancel.Text = "&Next"
        Me.cmdOK.Enabled = False
        Me.cmdCancel.Enabled = False

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            GObj_DataHandler.CheckDb("Enumerator")
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            GObj_DataHandler.CheckSQLDBTables("Enumerator")
        End If
        ' Passing False adds the clickable prompt row to the folder grid.
        InitializeFolderListView(FolderGridView, False)


        Call InitializeAccountsGrid()
        cmdAddFolder.Enabled = False
        ' Report 238 collects accounts before folders, so its first visible frame is the accounts
        ' frame; every other report starts with folders.
        If IsInputFromActionPane Then
            fraReportSelection.Visible = False
            frFolders.Visible = False
            frSelectAccounts.Visible = False
            If _selectedReport.ReportKey = "Report238" Then
                frSelectAccounts.Visible = True
                frFolders.Visible = False
                frSelectAccounts.BringToFront()
            Else
                frFolders.Visible = True
                frSelectAccounts.Visible = False
                frFolders.BringToFront()
            End If
            Me.Text = "Security Vulnerabilities - " & _selectedReport.ReportName
            ReportHelpers.LoadSavedProfiles(ScopeComboBox)
            ReportHelpers.LoadSavedAccountProfiles(OutputFormatComboBox)
            ReportHelpers.LoadSavedAccountProfiles(DomainComboBox)
            ' Errors from the simulated Next click are resumed past instead of stopping the load.
            On Error Resume Next
            ' Simulates a click on `cmdCancel` (the Next button), moving past the report selection
            ' the action pane already made.
            GoToNextStep(cmdCancel, New EventArgs())
        Else
            fraReportSelection.Visible = True
            fraReportSelection.BringToFront()
            _totalSteps = 3
            frFolders.Visible = False
            frSelectAccounts.Visible = False
            ' Fills the tree for the chosen category, then selects the root node so there is
            ' always a current node at step 1.
            LoadReportTree(_selectedReport.ReportCategory)
            tvwSecurityReport.ExpandAll()
            tvwSecurityReport.SelectedNode = tvwSecurityReport.Nodes(0)
            UpdateStepBanner()
            ReportHelpers.LoadSavedProfiles(ScopeComboBox)
            ReportHelpers.LoadSavedAccountProfiles(OutputFormatComboBox)
            ReportHelpers.LoadSavedAccountProfiles(DomainComboBox)
            Me.lblInfo.Text = "Step " & _currentStep & " of " & _totalSteps
        End If

    End Sub

    ''' <summary>
    ''' Resets the accounts grid to three read-only, unsortable columns with a single prompt row.
    ''' Calling it again discards any accounts already listed.
    ''' </summary>
    Private Sub InitializeAccountsGrid()

        AccountGridView.AllowUserToAddRows = False
        AccountGridView.AllowUserToResizeRows = False
        AccountGridView.ReadOnly = True
        AccountGridView.RowHeadersVisible = False
        AccountGridView.Rows.Clear()
        AccountGridView.Columns.Clear()
        AccountGridView.Columns.Add("Account Name", "Account Name")
        AccountGridView.Columns.Add("Account Type", "Account Type")
        AccountGridView.Columns.Add("Remove", "Remove")
        AccountGridView.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
        AccountGridView.Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
        AccountGridView.Columns(2).SortMode = DataGridViewColumnSortMode.NotSortable
        ' Widths are fractions of the grid width (60%, 31.5%, 8%), converted to twips and back.
        ' For example, a 500-pixel grid gives a first column of about 300 pixels.
        AccountGridView.Columns.Item(0).Width = TwipsToPixelsX(PixelsToTwipsX(AccountGridView.Width) * 0.6)
        AccountGridView.Columns.Item(1).Width = TwipsToPixelsX(PixelsToTwipsX(AccountGridView.Width) * 0.315)
        AccountGridView.Columns.Item(2).Width = TwipsToPixelsX(PixelsToTwipsX(AccountGridView.Width) * 0.08)

        ' Row 0 is not an account but a prompt styled like a link. Any code reading the rows must
        ' expect it at index 0.
        AccountGridView.Rows.Add("Click here to add user or group accounts")
        AccountGridView.Rows.Item(0).Cells(0).Style.ForeColor = Color.Blue
        AccountGridView.Rows.Item(0).Cells(0).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
        ' Clearing the selection stops the prompt row from appearing highlighted.
        AccountGridView.ClearSelection()
    End Sub

    ''' <summary>
    ''' Resets a folder grid to five read-only, unsortable columns. `BlnHideHeaders` controls only
    ''' whether the prompt row is added; the column headers are created either way.
    ''' </summary>
    Private Sub InitializeFolderListView(ByRef LvwFolderList As DataGridView, Optional ByVal BlnHideHeaders As Boolean = False)
        Dim EXC As Exception
        Try
            LvwFolderList.Refresh()
            LvwFolderList.AllowUserToAddRows = False
            LvwFolderList.AllowUserToResizeRows = False
            LvwFolderList.ReadOnly = True
            LvwFolderList.RowHeadersVisible = False
            LvwFolderList.Rows.Clear()
            LvwFolderList.Columns.Clear()
            LvwFolderList.Columns.Add("Server/Shared Folder Path", "Server/Shared Folder Path")
            LvwFolderList.Columns.Add("Include sub-folders", "Include sub-folders")
            LvwFolderList.Columns.Add("Folder level", "Folder level")
            LvwFolderList.Columns.Add("Folder options", "Folder options")
            LvwFolderList.Columns.Add("Remove", "Remove")
            LvwFolderList.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
            LvwFolderList.Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
            LvwFolderList.Columns(2).SortMode = DataGridViewColumnSortMode.NotSortable
            LvwFolderList.Columns(3).SortMode = DataGridViewColumnSortMode.NotSortable
            LvwFolderList.Columns(4).SortMode = DataGridViewColumnSortMode.NotSortable


            ' Column fractions are 43%, 20%, 15%, 13.5% and 8%, totalling 99.5% of the grid width.
            LvwFolderList.Columns.Item(0).Width = TwipsToPixelsX(PixelsToTwipsX(LvwFolderList.Width) * 0.43)
            LvwFolderList.Columns.Item(1).Width = TwipsToPixelsX(PixelsToTwipsX(LvwFolderList.Width) * 0.2)
            LvwFolderList.Columns.Item(2).Width = TwipsToPixelsX(PixelsToTwipsX(LvwFolderList.Width) * 0.15)
            LvwFolderList.Columns.Item(3).Width = TwipsToPixelsX(PixelsToTwipsX(LvwFolderList.Width) * 0.135)
            LvwFolderList.Columns.Item(4).Width = TwipsToPixelsX(PixelsToTwipsX(LvwFolderList.Width) * 0.08)

            ' When True, the grid is left with columns but no rows.
            If BlnHideHeaders = False Then
                LvwFolderList.Rows.Add("Click here to add server or shared folder")
                LvwFolderList.Rows.Item(0).Cells(0).Style.ForeColor = Color.Blue
                LvwFolderList.Rows.Item(0).Cells(0).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                LvwFolderList.ClearSelection()
            End If

        Catch EXC
            ' Errors are written to the log and not rethrown, so a failure midway can leave the
            ' grid partly configured.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "InitializeFolderListView")
        End Try
    End Sub

    ''' <summary>
    ''' Builds one root node named after the category and adds one child node per report title under
    ''' it.
    ''' </summary>
    Private Sub LoadReportTree(ByVal Categories As String)
        Dim lngreportcount As Short
        Dim VntReportList As Object
        Dim ListofCategories As NTFSAuditorManager.Reports
        Dim StrCategory As String
        ListofCategories = New NTFSAuditorManager.Reports
        ListofCategories.GObj_DataHandler = GObj_DataHandler


        Dim NodCategoryNode As TreeNode
        ' The root node has an empty key; "Permissions" is used as both its image and
        ' selected-image key.
        NodCategoryNode = tvwSecurityReport.Nodes.Add("", Categories, "Permissions", "Permissions")

        ' Set on the handler shared with the `Reports` object before the titles are requested, to
        ' the tab text "Reports-" followed by the category.
        GObj_DataHandler.GStr_Tab = "Reports" & "-" & Categories
        VntReportList = ListofCategories.GetReportTitles
        Dim NodReportNode As TreeNode
        ' The loop runs from 0 to `UBound` of the returned list. Each entry must contain a ';',
        ' otherwise the computed `Mid` length is -1 and an error is raised here, where it is not
        ' caught.
        For lngreportcount = 0 To (UBound(VntReportList))
            ' Text before the first ';' becomes the node text and text after it the node key. For
            ' example, "Title;Key" gives text "Title" and key "Key".
            StrCategory = Mid(VntReportList(lngreportcount), 1, InStr(VntReportList(lngreportcount), ";") - 1)
            Dim rptdesc As String = Mid(VntReportList(lngreportcount), InStr(VntReportList(lngreportcount), ";") + 1)
            ' "Report" is both the image and selected-image key. The report description, looked up
            ' by the node key, is stored in `Tag`.
            NodReportNode = NodCategoryNode.Nodes.Add(rptdesc, StrCategory, "Report", "Report")
            NodReportNode.Tag = ListofCategories.GetReportDescription(rptdesc)
        Next
        ListofCategories = Nothing
        VntReportList = Nothing
        Dim arrnode() As String = Nothing
    End Sub
    ''' <summary>
    ''' Sets `lblBanner` and `InfoLabel` for the current step. The report id is parsed only after
    ''' step 1, so at step 1 it stays 0 and an empty key is never converted.
    ''' </summary>
    Private Sub UpdateStepBanner()
        Dim LngReportID As Short
        If _currentStep > 1 Then
            Dim StrTemp As String = (_selectedReport.ReportKey)
            LngReportID = CShort(Replace(StrTemp, "Report", ""))
        End If
        If _currentStep = 1 Then
            Me.lblBanner.Text = ": Select Report"
            Me.InfoLabel.Text = "Select a report from the list of Security Vulnerabilities Reports."
        ElseIf _currentStep = 2 Then
            ' Report 238 collects accounts at step 2; every other report collects folders.
            If LngReportID = "238" Then
                lblBanner.Text = ":  Configure User/Group Account(s)"
                InfoLabel.Text = "Click 'Click here to add user or group accounts' option to add the user / group accounts to report their permissions on files/folders."
            Else
                Me.lblBanner.Text = ": Configure server or shared folder-list"
                Me.InfoLabel.Text = FolderHelpText
            End If
            ' These reports get the folder-list text at step 2, the same text the Else branch
            ' above already gives them.
            If LngReportID = "232" Or LngReportID = "233" Or LngReportID = "234" Or LngReportID = "237" Or LngReportID = "239" Then
                Me.lblBanner.Text = ": Configure server or shared folder-list"
                Me.InfoLabel.Text = FolderHelpText
            End If
        ElseIf _currentStep = 3 Then
            ' At step 3 the order is reversed: report 238 now shows folders, and the other reports
            ' show the optional accounts step.
            If LngReportID = "238" Then
                Me.lblBanner.Text = ": Configure server or shared folder-list"
                Me.InfoLabel.Text = FolderHelpText
            Else
                ' `InfoLabel` is rewritten only for 231, 235 and 236; for any other id it keeps
                ' its previous text.
                Me.lblBanner.Text = ":  Configure User/Group Account(s) (Optional)"
                If LngReportID = "231" Then
                    Me.InfoLabel.Text = "This step is optional. Click 'Click here to add user or group accounts' option to add the user / group accounts to report their explicit permissions on files/folders."
                ElseIf LngReportID = "235" Then
                    Me.InfoLabel.Text = "This step is optional. Click 'Click here to add user or group accounts' option to add the user / group accounts to report their destructive access permissions on files/folders."
                ElseIf LngReportID = "236" Then
                    Me.InfoLabel.Text = "This step is optional. Click 'Click here to add user or group accounts' option to add the user / group accounts to report their deny access permissions on files/folders."
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the frame for the current `_currentStep` value, or saves all settings when the Next
    ''' button reads "&amp;Finish". Any exception is caught below but reported only while saving.
    ''' </summary>
    Private Sub OnNextClicked()
        Dim lngReportID As Short
        Dim StrServerListFile As String = ""
        Dim StrAccountsListFile As String = ""
        Dim StrServerList As New List(Of String)
        Dim MLst_tvwSecurity As New Dictionary(Of String, List(Of String))
        Dim blnSaving As Boolean = False
        Dim blnBackEnabled As Boolean
        Dim blnFoldersVisible As Boolean
        Dim blnAccountsVisible As Boolean
        Try
            ' The banner is refreshed first, so it reflects the step before the frames are
            ' switched.
            UpdateStepBanner()
            ' Requires a key of the form "Report" plus digits. An empty or non-numeric key raises
            ' here, and the Catch below ignores it because `blnSaving` is still False.
            lngReportID = CShort(Replace(_selectedReport.ReportKey, "Report", ""))
            ' The include-member option is hidden for reports 233, 234, 237 and 239 and shown for
            ' all others.
            If _selectedReport.ReportKey = "Report233" Or _selectedReport.ReportKey = "Report234" Or _selectedReport.ReportKey = "Report237" Or _selectedReport.ReportKey = "Report239" Then
                chkIncludeMember.Visible = False
            Else
                chkIncludeMember.Visible = True
            End If

            ' Finish path: stores the accounts, permission-level options, shared folders and
            ' folder-level options for this report, then collects the selected folders and exits
            ' without changing frames.
            If cmdCancel.Text = "&Finish" Then
                _currentStep = _totalSteps
                lngReportID = CShort(Replace(_selectedReport.ReportKey, "Report", ""))
                blnSaving = True
                ' Records button and frame state before changing it, so the Catch can restore the
                ' form if saving fails.
                blnBackEnabled = cmdOK.Enabled
                blnFoldersVisible = frFolders.Visible
                blnAccountsVisible = frSelectAccounts.Visible
                ' Freezes redrawing of the form while frames are hidden and data is saved; the
                ' lock is released with `LockWindowUpdate(0)` in the Catch.
                ReportHelpers.LockWindowUpdate(Me.Handle.ToInt32)
                cmdOK.Enabled = False
                cmdClose.Enabled = False
                cmdCancel.Enabled = False
                frFolders.Visible = False
                frSelectAccounts.Visible = False
                ' The prompt row counts as a row. Only a grid with no rows at all makes the Else
                ' branch delete this report's stored account list.
                If AccountGridView.Rows.Count > 0 Then
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        SaveAccountsListForVulnerabilities(AccountGridView, String.Empty, _selectedReport.ReportKey, GObj_DataHandler.DbName("Vulnerabilities"), IIf(chkHideIdenticalPermissions.Checked = True, True, False))
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        SaveAccountsListForVulnerabilitiesSQL(AccountGridView, String.Empty, _selectedReport.ReportKey, ADConnectionManager.GetSQLDBName(), IIf(chkHideIdenticalPermissions.Checked, True, False))
                    End If
                Else
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.DeleteTableRows("tblAccountsList", GObj_DataHandler.DbName("Vulnerabilities"), "[ReportID] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_selectedReport.ReportKey))
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        ReportHelpers.ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & "SVtblAccountsList]", ADConnectionManager.GetSQLDBName(), "[ReportID] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(_selectedReport.ReportKey))
                    End If
                End If
                ' Any back end other than Access takes the SQL path for these two saves, whereas
                ' the account and shared-folder saves test for SQL Server explicitly.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    SaveFolderPermLevelForSecurityVulnerabilities(GObj_DataHandler.DbName("Vulnerabilities"), _selectedReport.ReportKey, GObj_DataHandler.GetTableResName("Vulnerabilities"), ShowAccessCheckBox.CheckState = CheckState.Checked, chkIncludeMember.CheckState = CheckState.Checked)
                Else
                    SaveFolderPermLevelForSecurityVulnerabilitiesSql(ADConnectionManager.GetSQLDBName(), _selectedReport.ReportKey, GObj_DataHandler.GetTableResName("Vulnerabilities"), ShowAccessCheckBox.CheckState = CheckState.Checked, chkIncludeMember.CheckState = CheckState.Checked)
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    SaveSharedFolders(FolderGridView, _selectedReport.ReportKey, SharedFolders, GObj_DataHandler.DbName("Vulnerabilities"))
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    SaveSharedFoldersSql(FolderGridView, _selectedReport.ReportKey, SharedFolders, ADConnectionManager.GetSQLDBName())
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    SaveFolderLevelOptions(GObj_DataHandler.DbName("Vulnerabilities"), _selectedReport.ReportKey, GObj_DataHandler.GetTableResName("Vulnerabilities"), Me.IncludeUptoNlevel, Me.IncludeonNlevel, Me.IncludeafterNlevel, Me.IncludeLeafNodes, Me.Subfolderlevel, Me.IncludeSuffix, SharedFolders)
                Else
                    SaveFolderLevelOptionsSql(ADConnectionManager.GetSQLDBName(), _selectedReport.ReportKey, GObj_DataHandler.GetTableResName("Vulnerabilities"), Me.IncludeUptoNlevel, Me.IncludeonNlevel, Me.IncludeafterNlevel, Me.IncludeLeafNodes, Me.Subfolderlevel, Me.IncludeSuffix, SharedFolders)
                End If
                ' Runs only after all saves succeed; an exception in an earlier save skips it.
                Call CollectSelectedFolders(_selectedReport.ReportKey, FolderGridView)
                Exit Sub
            End If
            If _selectedReport.ReportKey <> "" Then
                lngReportID = CShort(Replace(_selectedReport.ReportKey, "Report", ""))
            End If
            ' Step 1 shows only the report selection and disables Back.
            If _currentStep = 1 Then
                fraReportSelection.Visible = True
                frSelectAccounts.Visible = False
                frFolders.Visible = False
                cmdOK.Enabled = False
            ElseIf _currentStep = 2 Then
                fraReportSelection.Visible = False
                ' Before showing the accounts frame, the account list is cleared and the
                ' Enumerator database is recreated when `Dir` finds no file under that name,
                ' including hidden, read-only or system files.
                If _selectedReport.ReportKey = "Report238" Then
                    frSelectAccounts.Visible = True
                    frFolders.Visible = False
                    frSelectAccounts.BringToFront()
                    lvwAccountsList.Items.Clear()
                    StrAccountsListFile = GObj_DataHandler.DbName("Enumerator")
                    If Len(Dir(StrAccountsListFile, vbHidden + vbReadOnly + vbSystem)) = 0 Then
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            GObj_DataHandler.CheckDb("Enumerator")
                        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                            GObj_DataHandler.CheckSQLDBTables("Enumerator")
                        End If
                    End If
                    If IsInputFromActionPane Then
                        cmdCancel.Enabled = True
                    End If
                    cmdOK.Enabled = True
                    cmdOK.Text = "&Back"
                Else
                    frSelectAccounts.Visible = False
                    frFolders.Visible = True
                    frFolders.BringToFront()
                    If SharedFolders Is Nothing Then SharedFolders = New Collection
                    ProcessSpecicUserShareInput()
                End If
                ' This overrides the Back state set above: from the action pane there is no
                ' selection step to return to, so Back stays disabled at step 2.
                If IsInputFromActionPane Then
                    cmdOK.Enabled = False
                Else
                    cmdOK.Enabled = True
                End If
            ElseIf _currentStep = 3 Then
                ' Mirrors step 2 with the frames swapped, so report 238 reaches folders here and
                ' the others reach accounts.
                If _selectedReport.ReportKey = "Report238" Then
                    frSelectAccounts.Visible = False
                    frFolders.Visible = True
                    frFolders.BringToFront()
                    If SharedFolders Is Nothing Then SharedFolders = New Collection
                    ProcessSpecicUserShareInput()
                Else
                    frSelectAccounts.Visible = True
                    frFolders.Visible = False
                    frSelectAccounts.BringToFront()
                    lvwAccountsList.Items.Clear()
                    StrAccountsListFile = GObj_DataHandler.DbName("Enumerator")
                    If Len(Dir(StrAccountsListFile, vbHidden + vbReadOnly + vbSystem)) = 0 Then
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            GObj_DataHandler.CheckDb("Enumerator")
                        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                            GObj_DataHandler.CheckSQLDBTables("Enumerator")
                        End If
                    End If
                    cmdOK.Enabled = True
                    cmdOK.Text = "&Back"
                End If
            End If

            ' Reaching the last step relabels Next as "&Finish", which routes the next call into
            ' the save path above.
            If _currentStep = _totalSteps Then
                cmdCancel.Text = "&Finish"
            End If
        Catch MYEXC As Exception
            ' Only save failures are handled: the window lock is released, the saved button and
            ' frame states are restored, Close and Next are re-enabled, and the error is logged
            ' and shown.
            If blnSaving Then
                mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "OnNextClicked")
                ReportHelpers.LockWindowUpdate(0)
                frFolders.Visible = blnFoldersVisible
                frSelectAccounts.Visible = blnAccountsVisible
                cmdOK.Enabled = blnBackEnabled
                cmdClose.Enabled = True
                cmdCancel.Enabled = True
                MsgBox("The report settings could not be saved. " & MYEXC.Message, MsgBoxStyle.Exclamation)
            End If
        End Try
    End Sub
End Class
End Namespace
