' Drives the step-by-step power search wizard: it sets each step's banner and subtitle text,
' builds the folder and account grids, validates input before moving forward, and adds typed UNC
' paths to the folder list. The three step-text routines read the shared _currentStep counter and
' turn the report key into a page number that chooses the wording. NextButton_Click checks the
' current step's input, may add a typed folder path instead of moving on, then advances
' _currentStep and calls ToggleFrames. AddFolderButton_Click checks a path, resolves its domain
' and hands it to AddShareRow, which records it in _selectedShares and GridFolderList.
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPowerSearchWizard
    Inherits Form



    ''' <summary>
    ''' Sets the banner, the subtitle and the optional rich-text note for the current search step.
    ''' The page number is the report key with "Report" removed, so "Report231" gives 231. Only
    ''' pages 221–299 get the four-step wording, and pages 201–220 get the seven-step wording at
    ''' step 3 only. When _currentStep is 0 or less, iPage stays 0 and no branch matches, so the
    ''' labels keep their old text. A key that does not reduce to a number makes CShort throw, and
    ''' with no handler here the exception reaches the caller.
    ''' </summary>
    Private Sub UpdateSearchStepText()
        Dim iPage As Short
        If _currentStep > 0 Then
            Dim currStep As String = _reportKey
            iPage = CShort(Replace(currStep, "Report", ""))
        End If
        ' Within each step, the inner checks split pages into two bands: 201–220 and 221–299.
        If _currentStep = 3 Then
            If iPage > 200 And iPage < 300 Then
                If iPage > 220 Then
                    lblBanner.Text = "Step 3 of 4: Configure User/Group Account(s) (Optional)"
                    SubtitleLabel.Text = "This step is optional. Click 'Click here to add user or group accounts' option to add the user / group accounts to report their permissions on files/folders."
                    ' In "ACL" mode this step searches for what is missing, so the banner is
                    ' replaced and a note explains that the results leave out the selected
                    ' accounts.
                    If ACEOption = "ACL" Then
                        RtbSearchSummary.Visible = True
                        lblBanner.Text = "Step 3 of 4: Search for ACLs that do not have the following accounts (Optional)"
                        RtbSearchSummary.Text = "Select Accounts and search for folders/files not having these accounts. The search results will contain only ACLs of those folders/files that do not have the selected accounts."
                        ' Find returns the index of the first "not" in the note. Selecting those
                        ' three characters and setting an underlined font marks that one word. The
                        ' selection length is then set back to 0, so later text changes do not
                        ' take the underline.
                        Dim idx As Integer = RtbSearchSummary.Find("not")
                        RtbSearchSummary.SelectionStart = idx
                        RtbSearchSummary.SelectionLength = 3
                        RtbSearchSummary.SelectionFont = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Underline)
                        RtbSearchSummary.SelectionLength = 0
                    End If
                Else
                    ' Pages 201–220 at step 3 show the seven-step server/share wording and reuse
                    ' the shared add-server help text.
                    lblBanner.Text = "Step 2 of 7: Configure server or shared folder-list"
                    SubtitleLabel.Text = _addServerHelp
                End If
            End If
        ElseIf _currentStep = 1 Then
            If iPage > 200 And iPage < 300 Then
                If iPage > 220 Then
                    ' Going back to step 1 hides the note that step 2 or 3 may have shown in ACL
                    ' mode.
                    RtbSearchSummary.Visible = False
                    lblBanner.Text = "Step 1 of 4: Select Shared Folder(s) / Files"
                    SubtitleLabel.Text = _addServerHelp
                End If
            End If
        ElseIf _currentStep = 2 Then
            If iPage > 200 And iPage < 300 Then
                If iPage > 220 Then
                    ' The step-2 wording depends on the search mode: "DACL" for access entries,
                    ' "SACL" for audit entries, or "ACL" for entries that are missing. Any other
                    ' value leaves the labels unchanged.
                    If ACEOption = "DACL" Then
                        lblBanner.Text = "Step 2 of 4: Select Access Control Entry Type and Permissions"
                        SubtitleLabel.Text = "Select ACE type and permissions to search in the Access Control List of the selected share(s) / folder(s) / file(s)."
                    ElseIf ACEOption = "SACL" Then
                        lblBanner.Text = "Step 2 of 4: Select Audit Type and Permissions"
                        SubtitleLabel.Text = "Select Audit type and permissions to search in the Audit Control List of the selected share(s) / folder(s) / file(s)."
                    ElseIf ACEOption = "ACL" Then
                        RtbSearchSummary.Visible = True
                        lblBanner.Text = "Step 2 of 4: Search for ACLs that do not have the following permissions"
                        RtbSearchSummary.Text = "Select ACE Type and Permissions. Search for folders/files not having these permissions. The search results will contain only those folders/files that do not have the selected permissions."
                        ' Underlines the first "not" in the note, the same way as the step-3 ACL
                        ' note.
                        Dim idx As Integer = RtbSearchSummary.Find("not")
                        RtbSearchSummary.SelectionStart = idx
                        RtbSearchSummary.SelectionLength = 3
                        RtbSearchSummary.SelectionFont = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Underline)
                        RtbSearchSummary.SelectionLength = 0
                    End If
                End If
            End If
        ElseIf _currentStep = 4 Then
            If iPage > 200 And iPage < 300 Then
                If iPage > 220 Then
                    ' The save step has no use for the ACL note, so it is hidden here.
                    RtbSearchSummary.Visible = False
                    lblBanner.Text = "Step 4 of 4: Save Search"
                    SubtitleLabel.Text = "Enter a name and description for the search."
                End If
            End If
        ElseIf _currentStep = 7 Then
            If iPage > 200 And iPage < 300 Then
                If iPage > 220 Then
                    lblBanner.Text = "Step 7 of 7: Summary"
                    SubtitleLabel.Text = "Shows the details of the inputs selected for the report. Navigate through the tabs for changing the inputs."
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The built-in-report version of the step text. Its step values go beyond a plain count (11,
    ''' 51, 44 and 41 appear as well as 1–4 and 7), so each value names a panel rather than a
    ''' position. The page number comes from _reportKey in the same way as in UpdateSearchStepText.
    ''' Step 11 is the only case that does not look at the page.
    ''' </summary>
    Private Sub UpdateBuiltinStepText()
        Dim iPage As Short
        If _currentStep > 0 Then
            Dim currStep As String = _reportKey
            iPage = CShort(Replace(currStep, "Report", ""))
        End If
        ' Step 11 is the report picker, which appears before a report is chosen, so its text does
        ' not depend on the page.
        If _currentStep = 11 Then
            lblBanner.Text = "Step 1 of 7: Select Report"
            SubtitleLabel.Text = "This window shows the list of Built-in reports available for the selected Built-in report category. Select any Report to proceed."
        ElseIf _currentStep = 51 Then
            ' At step 51, pages 221–299 ask for a source of users and groups, and pages 201–220
            ' ask for servers for the share list.
            If iPage > 200 And iPage < 300 Then
                If iPage > 220 Then
                    lblBanner.Text = "Step 1 of 7 : Select a server to view users and groups"
                    SubtitleLabel.Text = "Select a server or a Scan Profile (Computers) or a Scan Profile (Users/Groups) to retrieve available users and groups from."
                Else
                    lblBanner.Text = "Step 1 of 7: Select server(s) for Shared Folders-list"
                    SubtitleLabel.Text = _addServerHelp
                End If
            End If
        ElseIf _currentStep = 3 Then
            ' At step 3 the two page bands differ: 221–299 asks for accounts and 201–220 asks for
            ' shared folders.
            If iPage > 200 And iPage < 300 Then
                If iPage > 220 Then
                    lblBanner.Text = "Step 3 of 4: Select User/Group Account(s)"
                    SubtitleLabel.Text = "Select the user and/or group accounts for which you would like to view the permissions on files/folders."
                Else
                    lblBanner.Text = "Step 2 of 7: Select Shared Folder(s)"
                    SubtitleLabel.Text = _addServerHelp
                End If
            End If
        ElseIf _currentStep = 1 Then
            If iPage > 200 And iPage < 300 Then
                If iPage > 220 Then
                    lblBanner.Text = "Step 1 of 4: Select Shared Folder(s) / Files"
                    SubtitleLabel.Text = _addServerHelp
                End If
            End If
        ElseIf _currentStep = 44 Then
            If iPage > 200 And iPage < 300 Then
                If iPage > 220 Then
                    lblBanner.Text = "Step 4 of 7: Select Shared Folder(s)"
                    SubtitleLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If
            End If
        ElseIf _currentStep = 2 Then
            If iPage > 200 And iPage < 300 Then
                If iPage > 220 Then
                    lblBanner.Text = "Step 2 of 4: Select Access Control Type and Permissions"
                    SubtitleLabel.Text = "Select the access control type and permissions to search in ACE of the selected folder(s). "
                End If
            End If
        ElseIf _currentStep = 41 Then
            If iPage > 200 And iPage < 300 Then
                If iPage > 220 Then
                    lblBanner.Text = "Step 4 of 4: Select Permissions"
                    SubtitleLabel.Text = "Select the list of permissions, for which you want to search ACE list and reports to be generated. Click Advanced Permissions, to select advanced permissions for searching."
                End If
            End If
        ElseIf _currentStep = 4 Then
            If iPage > 200 And iPage < 300 Then
                If iPage > 220 Then
                    lblBanner.Text = "Step 4 of 4: Save Search"
                    SubtitleLabel.Text = "Enter a name and description for the search."
                End If
            End If
        ElseIf _currentStep = 7 Then
            If iPage > 200 And iPage < 300 Then
                If iPage > 220 Then
                    lblBanner.Text = "Step 7 of 7: Summary"
                    SubtitleLabel.Text = "Shows the details of the inputs selected for the report. Navigate through the tabs for changing the inputs."
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the step text for the report flow using _reportSelection.ReportKey. The page is parsed
    ''' only from step 2 on, because step 1 is where the report is picked and the key may not exist
    ''' yet. Both labels are cleared first, so any step or page that matches no branch shows blank
    ''' labels instead of the previous step's text. An example: at step 4 with page 210, both labels
    ''' end up empty.
    ''' </summary>
    Private Sub UpdateReportStepText()
        Dim iPage As Short
        If _currentStep > 1 Then
            Dim currStep As String = _reportSelection.ReportKey
            iPage = CShort(Replace(currStep, "Report", ""))
        End If
        lblBanner.Text = ""
        SubtitleLabel.Text = ""
        ' Step 1 does not use iPage, so it works even though the key was not parsed.
        If _currentStep = 1 Then
            lblBanner.Text = ":  Select Report"
            SubtitleLabel.Text = "This window shows the list of Built-in reports available for the selected Built-in report category. Select any Report to proceed."
        ElseIf _currentStep = 2 Then
            ' At step 2, pages 221–299 ask for a server for users and groups, and pages 201–220
            ' ask for servers for the share list.
            If iPage > 200 And iPage < 300 Then
                If iPage > 220 Then
                    lblBanner.Text = ":  Select a server  to view users and groups"
                    SubtitleLabel.Text = "Select a server, to retrieve available users and groups from."
                Else
                    lblBanner.Text = ":  Select server(s) for Shared Folders-list"
                    SubtitleLabel.Text = "Select a server, to retrieve available Shared Folders-list from."
                End If
            End If
        ElseIf _currentStep = 3 Then
            If iPage > 200 And iPage < 300 Then
                If iPage > 220 Then
                    lblBanner.Text = ":  Select User/Group Account(s)"
                    SubtitleLabel.Text = "Select the user and/or group accounts for which you would like to view the permissions on files/folders."
                Else
                    lblBanner.Text = ": Select Shared Folder(s)"
                    SubtitleLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If
            End If
        ElseIf _currentStep = 4 Then
            ' Steps 4 and 5 have text only for pages 221–299, so pages 201–220 leave the cleared
            ' labels blank.
            If iPage > 200 And iPage < 300 Then
                If iPage > 220 Then
                    lblBanner.Text = ":  Select server(s) for Shared Folders-list"
                    SubtitleLabel.Text = "Select one or more servers to retrieve available shares."
                End If
            End If
        ElseIf _currentStep = 5 Then
            If iPage > 200 And iPage < 300 Then
                If iPage > 220 Then
                    lblBanner.Text = ":  Select Shared Folder(s)"
                    SubtitleLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds the given grid as a five-column, read-only folder list. Rows and columns are
    ''' cleared first, so calling it again starts from an empty grid. When bLoad is False, a blue
    ''' underlined "Click here" row is added at index 0, and the step checks and
    ''' AddFolderButton_Click rely on that row being there. When bLoad is True, the grid is left
    ''' empty. Any exception is written to the log through mGlob.WriteToLog, with this routine's
    ''' name.
    ''' </summary>
    Private Sub InitializeFolderListView(ByRef grid As DataGridView, Optional ByVal bLoad As Boolean = False)
        Try
            grid.Refresh()
            grid.AllowUserToAddRows = False
            grid.AllowUserToResizeRows = False
            grid.ReadOnly = True
            grid.RowHeadersVisible = False
            grid.Rows.Clear()
            grid.Columns.Clear()
            ' Each column's name and header text are the same, so later code can look up a column
            ' by its header text.
            grid.Columns.Add("Server/Shared folder path", "Server/Shared folder path")
            grid.Columns.Add("Include sub-folders", "Include sub-folders")
            grid.Columns.Add("Folder level", "Folder level")
            grid.Columns.Add("Folder options", "Folder options")
            grid.Columns.Add("Remove", "Remove")
            ' Sorting is turned off, so a click on a header cannot move the placeholder row away
            ' from index 0.
            grid.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
            grid.Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
            grid.Columns(2).SortMode = DataGridViewColumnSortMode.NotSortable
            grid.Columns(3).SortMode = DataGridViewColumnSortMode.NotSortable
            grid.Columns(4).SortMode = DataGridViewColumnSortMode.NotSortable
            ' Converting the width to twips and back to pixels cancels out, so each column gets
            ' about the stated share of the grid width. On a grid 600 pixels wide, column 0 gets
            ' 600 × 0.43 = 258 pixels. The five shares add up to 0.995, which leaves a thin margin
            ' on the right.
            grid.Columns(0).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(grid.Width) * 0.43))
            grid.Columns(1).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(grid.Width) * 0.2))
            grid.Columns(2).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(grid.Width) * 0.15))
            grid.Columns(3).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(grid.Width) * 0.135))
            grid.Columns(4).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(grid.Width) * 0.08))
            ' The placeholder row is styled like a link so it reads as an action rather than as
            ' data.
            If Not bLoad Then
                grid.Rows.Add("Click here to add server or shared folder")
                grid.Rows(0).Cells(0).Style.ForeColor = Color.Blue
                grid.Rows(0).Cells(0).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                grid.ClearSelection()
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "InitializeFolderListView")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the two three-column account grids, GridSearchResults and GridAccountList. Each gets
    ''' the same blue "Click here to add user or group accounts" row at index 0. Any exception is
    ''' caught and nothing is logged or reported, so a failure partway leaves a grid only partly set
    ''' up.
    ''' </summary>
    Private Sub InitializeAccountListViews()
        Try
            GridSearchResults.AllowUserToAddRows = False
            GridSearchResults.AllowUserToResizeRows = False
            GridSearchResults.ReadOnly = True
            GridSearchResults.RowHeadersVisible = False
            GridSearchResults.Rows.Clear()
            GridSearchResults.Columns.Clear()
            GridSearchResults.Columns.Add("Account Name", "Account Name")
            GridSearchResults.Columns.Add("Account Type", "Account Type")
            GridSearchResults.Columns.Add("Remove", "Remove")
            GridSearchResults.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
            GridSearchResults.Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
            GridSearchResults.Columns(2).SortMode = DataGridViewColumnSortMode.NotSortable
            ' These three shares add up to 0.995 of the grid width. On a 400-pixel grid the
            ' account-name column gets 240 pixels.
            GridSearchResults.Columns(0).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(GridSearchResults.Width) * 0.6))
            GridSearchResults.Columns(1).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(GridSearchResults.Width) * 0.315))
            GridSearchResults.Columns(2).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(GridSearchResults.Width) * 0.08))
            GridSearchResults.Rows.Add("Click here to add user or group accounts")
            GridSearchResults.Rows(0).Cells(0).Style.ForeColor = Color.Blue
            GridSearchResults.Rows(0).Cells(0).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
            GridSearchResults.ClearSelection()
            GridAccountList.AllowUserToAddRows = False
            GridAccountList.AllowUserToResizeRows = False
            GridAccountList.ReadOnly = True
            GridAccountList.RowHeadersVisible = False
            GridAccountList.Rows.Clear()
            GridAccountList.Columns.Clear()
            GridAccountList.Columns.Add("Account Name", "Account Name")
            GridAccountList.Columns.Add("Account Type", "Account Type")
            GridAccountList.Columns.Add("Remove", "Remove")
            GridAccountList.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
            GridAccountList.Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
            GridAccountList.Columns(2).SortMode = DataGridViewColumnSortMode.NotSortable
            ' GridAccountList's column widths are worked out from GridSearchResults.Width, not
            ' from its own width. The shares add up to 0.937.
            GridAccountList.Columns(0).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(GridSearchResults.Width) * 0.542))
            GridAccountList.Columns(1).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(GridSearchResults.Width) * 0.315))
            GridAccountList.Columns(2).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(GridSearchResults.Width) * 0.08))
            ' NextButton_Click treats a Rows.Count of 1 in this grid as "no accounts added",
            ' because this placeholder row is always there.
            GridAccountList.Rows.Add("Click here to add user or group accounts")
            GridAccountList.Rows(0).Cells(0).Style.ForeColor = Color.Blue
            GridAccountList.Rows(0).Cells(0).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
            GridAccountList.ClearSelection()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Marks the shared report selection as cancelled, so whatever reads _reportSelection after the
    ''' form closes can tell that the user left the wizard.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click
        Me._reportSelection.IsDialogCancelled = True
        Me.Close()
    End Sub


    ''' <summary>
    ''' Clears the tree and adds two top-level nodes. Each node's key is the same as its text, so
    ''' callers can find them by "shares" or "dc".
    ''' </summary>
    Private Sub PopulateSourceTree(ByRef tree As TreeView)
        tree.Nodes.Clear()
        tree.Nodes.Add("shares", "shares")
        tree.Nodes.Add("dc", "dc")
    End Sub


    ''' <summary>
    ''' Handles cmdCancel's Click event and works as the wizard's forward button. It checks the
    ''' current step's input and stops with a message if the check fails. Otherwise it either adds a
    ''' pending folder path or moves _currentStep forward by one, up to _lastStep, and then calls
    ''' ToggleFrames to show the matching panel. Errors jump to ErrHandler and are logged under the
    ''' name "cmdCancel_Click".
    ''' </summary>
    Private Sub NextButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        On Error GoTo ErrHandler

        ' Clears all tooltips first, so tips from the step being left do not stay on screen over
        ' the next step's controls.
        Me.HeaderToolTip.RemoveAll()
        Me.FieldToolTip.RemoveAll()
        Me.TipToolTip.RemoveAll()

        ' At step 2, each search mode needs at least one box ticked from its own set before the
        ' wizard moves on.
        If _currentStep = 2 Then
            If ACEOption = "DACL" Then
                ' Both radio choices apply the same check. If neither radio button is checked,
                ' nothing is checked here.
                If Me.SelectedFoldersRadioButton.Checked Then
                    If Me.IncludeSubfoldersCheckBox.Checked = False And Me.IncludeFilesCheckBox.Checked = False Then
                        MessageBox.Show("Select atleast one ACE type to search", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                ElseIf Me.AllFoldersRadioButton.Checked Then
                    If Me.IncludeSubfoldersCheckBox.Checked = False And Me.IncludeFilesCheckBox.Checked = False Then
                        MessageBox.Show("Select atleast one ACE type to search", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                End If
            ElseIf ACEOption = "SACL" Then
                If Me.OwnerCheckBox.Checked = False And Me.GroupCheckBox.Checked = False And Me.DenyCheckBox.Checked = False Then
                    MessageBox.Show("Select atleast one audit type to search", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            ElseIf ACEOption = "ACL" Then
                If Me.ParentRadioButton.Checked Then
                    If Me.SystemCheckBox.Checked = False And Me.AuditCheckBox.Checked = False Then
                        MessageBox.Show("Select atleast one ACE type to search", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                ElseIf Me.OwnRadioButton.Checked Then
                    If Me.SystemCheckBox.Checked = False And Me.AuditCheckBox.Checked = False Then
                        MessageBox.Show("Select atleast one ACE type to search", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                End If
            End If
        ElseIf _currentStep = 3 Then
            If ACEOption = "DACL" Then
                ' In DACL mode at step 3, the "all" choice needs at least one real account beyond
                ' the placeholder row, and the "other" choice needs one of its two boxes ticked.
                ' The "specific" choice has no extra check.
                If Me.RadioSpecificPermissions.Checked = True Or Me.RadioOtherPermissions.Checked = True Or Me.RadioAllPermissions.Checked = True Then
                    If Me.RadioAllPermissions.Checked = True Then
                        If Me.GridAccountList.Rows.Count = 1 Then
                            MessageBox.Show("Add atleast one account to search", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If
                    ElseIf Me.RadioOtherPermissions.Checked = True Then
                        If Me.CheckAuditPermissions.Checked = False And Me.CheckDenyPermissions.Checked = False Then
                            MessageBox.Show("Select an account type to search", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If
                    End If

                End If
            End If
        ElseIf _currentStep = 4 Then
            ' At the save step, a search that was loaded must keep a non-empty name. A new search
            ' may have an empty name, but a non-empty name must pass IsValidSearchReport, and
            ' failing it is reported as "already exists".
            If Me.IsSearchLoaded Then
                If String.IsNullOrEmpty(ExcludeTextBox.Text.Trim) = True Then
                    MessageBox.Show("Enter a name for the report", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            Else
                If String.IsNullOrEmpty(ExcludeTextBox.Text.Trim) = False Then
                    If IsValidSearchReport(ExcludeTextBox.Text.Trim) = False Then
                        MessageBox.Show("Search already exists.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                End If
            End If
        End If

        ' If the folder-path box has focus and contains text, the click adds that path and does
        ' not advance. A typed path is added before the step changes, and the user must click
        ' again to move on.
        If Not Me.ActiveControl Is Nothing Then
            If LCase(Me.ActiveControl.Name) = "txtfolderpath" Then
                If Len(Trim(txtFolderPath.Text)) <> 0 Then
                    AddFolderButton_Click(cmdAddFolder, New System.EventArgs())
                    Exit Sub
                End If
            End If
        End If
        ' The step stops at _lastStep, but cmdOK is still enabled and ToggleFrames is still called
        ' even at the final step.
        If _currentStep < _lastStep Then
            _currentStep = _currentStep + 1
        End If
        cmdOK.Enabled = True
        ToggleFrames()
        Exit Sub
ErrHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "cmdCancel_Click")
    End Sub

    ''' <summary>
    ''' Checks the path typed in txtFolderPath and adds it to GridFolderList and _selectedShares
    ''' through AddShareRow. It stops with a message if the path is not a valid UNC path, is already
    ''' listed, or (in paths below the server) cannot be reached. On success it updates the button
    ''' states and clears the text box. Errors are logged under the name "cmdAddFolder_Click".
    ''' </summary>
    Private Sub AddFolderButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddFolder.Click
        On Error GoTo ErrHandler
        Dim computerName As String = ""
        Dim domainName As String
        Dim computerAccount As String = ""
        Dim loadUsers As Object = Nothing
        Dim errString As String = ""
        domainName = ""
        Dim folderPath As String = Trim(txtFolderPath.Text)
        ' Removes one trailing backslash, so "\\srv\share\" becomes "\\srv\share". This lets the
        ' duplicate check match entries written either way.
        If Microsoft.VisualBasic.Right(folderPath, 1) = "\" Then
            folderPath = Microsoft.VisualBasic.Mid(folderPath, 1, Len(folderPath) - 1)
        End If

        If Not NtfsSecurityReports.ReportHelpers.IsValidUNCPathBR(folderPath) Then
            MsgBox("The Server/Shared folder UNC path UNC path is incorrect.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            Exit Sub
        End If

        Dim shareKey As String
        If NtfsSecurityReports.ReportHelpers.ListItemPresentBR(Me.GridFolderList, folderPath) Then
            MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            Exit Sub
        End If
        ' When GB_FullVersion is False, the computer's domain must be resolved before anything is
        ' added. A failed lookup, or an empty domain, stops the add with a message.
        If Not mGlob.GB_FullVersion Then
            If mGlob.GetComputerNameFromUncPath(folderPath, computerName) Then
                ' When the lookup fails, loadUsers may come back holding error details, and
                ' element 1 is shown as the error text. If it stays Nothing, a generic message is
                ' used.
                If mGlob.GetComputerDomainName(computerName, Nothing, Nothing, True, Handle.ToInt32, domainName, computerAccount, loadUsers) Then
                    If Not mGlob.ISEmpty(domainName) Then
                    Else
                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                        Exit Sub
                    End If
                Else
                    errString = "An unknown error occurred."
                    If Not IsNothing(loadUsers) Then
                        errString = CStr(loadUsers(1))
                        loadUsers = Nothing
                    End If
                    MsgBox("Unable to determine domain name to which the computer belongs." & ControlChars.CrLf & ControlChars.CrLf & "The following error occurred while connecting to " & Trim(computerName) & ":" & ControlChars.CrLf & errString, MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
            Else
                ' When no computer name can be taken from the path, the whole path minus its
                ' leading backslashes is used as the computer name, so "\\srv" becomes "srv".
                computerName = folderPath.TrimStart("\"c)
                If mGlob.GetComputerDomainName(computerName, Nothing, Nothing, True, Handle.ToInt32, domainName, computerAccount, loadUsers) Then
                    If Not mGlob.ISEmpty(domainName) Then
                    Else
                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                        Exit Sub
                    End If
                Else
                    errString = "An unknown error occurred."
                    If Not IsNothing(loadUsers) Then
                        errString = CStr(loadUsers(1))
                        loadUsers = Nothing
                    End If
                    MsgBox("Unable to determine domain name to which the computer belongs." & ControlChars.CrLf & ControlChars.CrLf & "The following error occurred while connecting to " & Trim(computerName) & ":" & ControlChars.CrLf & errString, MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
            End If
        End If

        ' This lookup runs in every edition, and its result only refills domainName and
        ' computerAccount for the steps below. Either way, _selectedShares is created if it does
        ' not exist yet, so AddShareRow always receives a collection.
        mGlob.GetComputerNameFromUncPath(folderPath, computerName)
        If mGlob.GetComputerDomainName(computerName, Nothing, Nothing, True, Handle.ToInt32, domainName, computerAccount, loadUsers) Then
            If _selectedShares Is Nothing Then _selectedShares = New Collection
        Else
            If _selectedShares Is Nothing Then _selectedShares = New Collection
        End If

        ' A domain is passed to AddShareRow only when both the domain and the computer account
        ' were resolved. Otherwise the row is added with an empty domain.
        If Not mGlob.ISEmpty(domainName) And Not mGlob.ISEmpty(computerAccount) Then
            shareKey = String.Empty
            shareKey = "D" & domainName & "\" & computerAccount
            ' InStr starting at position 3 looks for a backslash after the leading "\\". In
            ' "\\srv\share" it finds one at position 6, so the path is checked on disk. A bare
            ' "\\srv" returns 0 and skips the check, because a server name alone is not a folder
            ' or file.
            If InStr(3, folderPath, "\") > 2 Then
                If Not System.IO.Directory.Exists(folderPath) And Not System.IO.File.Exists(folderPath) Then
                    MsgBox("Unable to access """ & folderPath & """", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
            End If
            AddShareRow(Me.GridFolderList, folderPath, _selectedShares, domainName)
        Else
            If InStr(3, folderPath, "\") > 2 Then
                If Not System.IO.Directory.Exists(folderPath) And Not System.IO.File.Exists(folderPath) Then
                    MsgBox("Unable to access """ & folderPath & """", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                    Exit Sub
                End If
            End If
            AddShareRow(Me.GridFolderList, folderPath, _selectedShares, "")
        End If

        ' The new row changes what the wizard's buttons should allow, so their states are
        ' refreshed before the text box is cleared for the next entry.
        UpdateButtonStates()
        txtFolderPath.Text = vbNullString
        If Not IsNothing(loadUsers) Then
            loadUsers = Nothing
        End If
        Exit Sub
ErrHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "cmdAddFolder_Click")
    End Sub
End Class
End Namespace
