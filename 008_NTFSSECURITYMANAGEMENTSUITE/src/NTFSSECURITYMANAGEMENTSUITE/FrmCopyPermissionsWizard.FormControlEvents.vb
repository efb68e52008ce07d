' Runs a six-tab wizard that copies selected permissions from one source share or folder to one or
' more target shares or folders. Each tab's Enter handler checks the input from the step before
' it. On failure it shows a message and calls WizardTabs.SelectTab to send the user back; on
' success it sets the step caption and description. The CheckedChanged handlers keep the rule
' radio buttons and the BrowseButton2 and StartButton controls enabled or disabled together. Load
' builds both grids with a leading "Click here to add shared folder" link row, so every row-count
' test here compares with 1 rather than 0. ReportHelpers.IsInputAlreadyGiven is set by browsing
' and by activation, and is cleared when the form closes.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class FrmCopyPermissionsWizard
    Inherits System.Windows.Forms.Form

#Region " Form Control Events "

    ''' <summary>
    ''' Runs when the permissions tab is entered. It blocks that step if a target repeats the source
    ''' or if no target has been added.
    ''' </summary>
    Private Sub ValidateTargetShares(ByVal e As System.Object, ByVal m As System.EventArgs) Handles PermissionsTab.Enter
        Try

            ' check for source share\folder duplicated with target share/folder
            Dim DGRTemp As DataGridViewRow

            ' Column 0 of each target row holds its path. The link row holds its caption text
            ' there, so it is compared as well.
            For Each DGRTemp In TargetGrid.Rows
                ' The match ignores case, so "\\SRV\Share" and "\\srv\share" count as the same
                ' path.
                If String.Equals(CStr(DGRTemp.Cells(0).Value), GetCheckedItem, StringComparison.InvariantCultureIgnoreCase) Then
                    MsgBox("Source share/folder exists in target share(s)/folder(s) list.", MsgBoxStyle.Information, GStr_MsgCap)
                    WizardTabs.SelectTab(1)
                    Exit Sub
                End If
            Next

            Dim intTotalCount As Integer
            ' Subtracts the link row. With the link row and two targets, Count is 3 and
            ' intTotalCount is 2. With the link row alone the result is 0 and the user is sent
            ' back to the target tab.
            intTotalCount = TargetGrid.Rows.Count - 1
            If intTotalCount = 0 Then
                MsgBox("Add at least one target share/folder to the list.", MsgBoxStyle.Information, GStr_MsgCap)
                WizardTabs.SelectTab(1)
                Exit Sub
            End If

            lblStep.Text = "Step 3 of 6: Select Permissions/Access Control Entries"
            lblDescription.Text = "The following list displays the permissions/access control list of source Share/folder. Select the permissions to copy to the target share(s)/folder(s)."
        Catch oError As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "permissions/ACL selection")
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the summary-side tab is entered. The wizard moves on only when at least one
    ''' permission entry is checked in FoldersListView.
    ''' </summary>
    Private Sub ValidatePermissionSelection(ByVal e As System.Object, ByVal m As System.EventArgs) Handles SummaryTab.Enter
        Try

            If FoldersListView.CheckedItems.Count = 0 Then
                MsgBox("Select at least one permission/access control entry from the list to copy.", MsgBoxStyle.Information, GStr_MsgCap)
                WizardTabs.SelectTab(2)
                Exit Sub
            End If
            lblStep.Text = "Step 4 of 6: Apply Rules "
            lblDescription.Text = "Select the rules using which you would like to copy permissions to the selected target shared folder(s)\file(s) permission list."

        Catch oError As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "Apply Rules")
        End Try
    End Sub

    ''' <summary>
    ''' Checks the rule choices on leaving the rules tab. Each failed check sends the user back to
    ''' tab 3, and the checks run in order, so only the first failure is reported.
    ''' </summary>
    Private Sub ValidateAssignmentRules(ByVal e As System.Object, ByVal m As System.EventArgs) Handles OptionsTab.Enter
        Try

            ' The assignment check passes if any one of the three radio buttons is checked.
            If SkipExistingRadioButton.Checked = False And CopyAllRadioButton.Checked = False And AllowOverwriteRadioButton.Checked = False Then
                MsgBox("Select at least one assignment rule.", MsgBoxStyle.Information, GStr_MsgCap)
                WizardTabs.SelectTab(3)
                Exit Sub
            End If

            ' The inheritance options are required only while ReplaceExistingCheckBox is checked.
            ' With the box cleared, this check and its four radio buttons are ignored.
            If ReplaceExistingCheckBox.Checked = True And InheritRadioButton.Checked = False And ReplaceRadioButton.Checked = False And ModeRadioButton.Checked = False And PreviewRadioButton.Checked = False Then
                MsgBox("Select at least one inheritance rule.", MsgBoxStyle.Information, GStr_MsgCap)
                WizardTabs.SelectTab(3)
                Exit Sub

            End If

            ' Choosing the block-inheritance option (ReplaceRadioButton) also requires
            ' ModeRadioButton or PreviewRadioButton to be checked.
            If ReplaceRadioButton.Checked = True And ModeRadioButton.Checked = False And PreviewRadioButton.Checked = False Then
                MsgBox("Select at least one option to block inheritance.", MsgBoxStyle.Information, GStr_MsgCap)
                WizardTabs.SelectTab(3)
                Exit Sub
            End If

            lblStep.Text = "Step 5 of 6: Save as Template(Optional)"
            lblDescription.Text = "Enter a name and description to save the input settings as a template. You may reuse this template later."

        Catch oError As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "Save Template")
        End Try
    End Sub

    ''' <summary>
    ''' Turns the inheritance option group on or off with ReplaceExistingCheckBox.
    ''' </summary>
    Private Sub OnInheritanceToggled(ByVal e As System.Object, ByVal m As System.EventArgs) Handles ReplaceExistingCheckBox.CheckedChanged

        If ReplaceExistingCheckBox.Checked Then
            InheritRadioButton.Enabled = True
            ReplaceRadioButton.Enabled = True


            ClearButton2.Enabled = True

        Else

            ' Checks are cleared before the controls are disabled, so no hidden selection can
            ' satisfy the inheritance checks in ValidateAssignmentRules.
            ModeRadioButton.Checked = False
            PreviewRadioButton.Checked = False

            ' Clearing InheritRadioButton or ReplaceRadioButton raises their CheckedChanged
            ' handlers, which can re-enable ModeRadioButton, PreviewRadioButton, BrowseButton2 and
            ' StartButton. The disables that follow must come after these lines so the final state
            ' is off.
            InheritRadioButton.Checked = False
            ReplaceRadioButton.Checked = False


            InheritRadioButton.Enabled = False
            ReplaceRadioButton.Enabled = False
            ModeRadioButton.Enabled = False
            PreviewRadioButton.Enabled = False

            ClearButton2.Enabled = False

            BrowseButton2.Enabled = False
            StartButton.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Inheritance and the mode/preview options exclude each other.
    ''' </summary>
    Private Sub UpdateRuleOptionStates(ByVal e As System.Object, ByVal m As System.EventArgs) Handles InheritRadioButton.CheckedChanged

        ' While InheritRadioButton is checked, the mode and preview options are cleared and
        ' locked, and StartButton stays disabled. Any other state unlocks them.
        If InheritRadioButton.Checked Then

            ModeRadioButton.Enabled = False
            PreviewRadioButton.Enabled = False
            ModeRadioButton.Checked = False
            PreviewRadioButton.Checked = False
            BrowseButton2.Enabled = False
            StartButton.Enabled = False
        Else
            ModeRadioButton.Enabled = True
            PreviewRadioButton.Enabled = True

            BrowseButton2.Enabled = True
            StartButton.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' When ModeRadioButton becomes checked, InheritRadioButton is cleared. Both branches leave
    ''' InheritRadioButton enabled, so the user can still switch back.
    ''' </summary>
    Private Sub OnMirrorRuleChanged(ByVal e As System.Object, ByVal m As System.EventArgs) Handles ModeRadioButton.CheckedChanged
        If ModeRadioButton.Checked Then
            InheritRadioButton.Checked = False
            InheritRadioButton.Enabled = True
        Else
            InheritRadioButton.Enabled = True

        End If

    End Sub
    ''' <summary>
    ''' Attached to PreviewRadioButton, but it tests ModeRadioButton's state. Whichever branch runs,
    ''' InheritRadioButton ends up enabled.
    ''' </summary>
    Private Sub OnMirrorRuleStateChanged(ByVal e As System.Object, ByVal m As System.EventArgs) Handles PreviewRadioButton.CheckedChanged
        If ModeRadioButton.Checked Then
            InheritRadioButton.Checked = False
            InheritRadioButton.Enabled = True
        Else
            InheritRadioButton.Enabled = True

        End If

    End Sub
    ''' <summary>
    ''' ModeRadioButton, PreviewRadioButton, BrowseButton2 and StartButton follow
    ''' ReplaceRadioButton's checked state exactly.
    ''' </summary>
    Private Sub OnBlockInheritanceChanged(ByVal e As System.Object, ByVal m As System.EventArgs) Handles ReplaceRadioButton.CheckedChanged
        '*****************************************
        ' Enable the Option Buttons
        If ReplaceRadioButton.Checked Then
            ModeRadioButton.Enabled = True
            PreviewRadioButton.Enabled = True
            BrowseButton2.Enabled = True
            StartButton.Enabled = True
        Else
            ModeRadioButton.Enabled = False
            PreviewRadioButton.Enabled = False
            BrowseButton2.Enabled = False
            StartButton.Enabled = False

        End If
    End Sub

    ''' <summary>
    ''' Checking CopyAllRadioButton clears and locks the other assignment choices. Nothing happens
    ''' here when it is cleared; OnAssignmentRuleToggled unlocks them again when
    ''' CopySelectedRadioButton is checked.
    ''' </summary>
    Private Sub OnNoAssignmentRuleChecked(ByVal e As System.Object, ByVal m As System.EventArgs) Handles CopyAllRadioButton.CheckedChanged
        '******************************************************
        ' allow only one at a time
        If CopyAllRadioButton.Checked Then
            SkipExistingRadioButton.Checked = False
            AllowOverwriteRadioButton.Checked = False
            SkipExistingRadioButton.Enabled = False
            AllowOverwriteRadioButton.Enabled = False
            TargetRadioButton.Checked = False
        End If

    End Sub

    ''' <summary>
    ''' The three finer assignment choices are usable only under CopySelectedRadioButton. Leaving
    ''' that option clears and disables all three.
    ''' </summary>
    Private Sub OnAssignmentRuleToggled(ByVal e As System.Object, ByVal m As System.EventArgs) Handles CopySelectedRadioButton.CheckedChanged
        If CopySelectedRadioButton.Checked Then
            SkipExistingRadioButton.Enabled = True
            AllowOverwriteRadioButton.Enabled = True
            TargetRadioButton.Enabled = True

        ElseIf Not CopySelectedRadioButton.Checked Then
            SkipExistingRadioButton.Enabled = False
            AllowOverwriteRadioButton.Enabled = False
            TargetRadioButton.Enabled = False

            SkipExistingRadioButton.Checked = False
            AllowOverwriteRadioButton.Checked = False
            TargetRadioButton.Checked = False

        End If

    End Sub

    ''' <summary>
    ''' Scans the source grid's checkbox column. It returns False at the first row whose value is
    ''' True.
    ''' </summary>
    Private ReadOnly Property HasNoSourceSelected() As Boolean
        Get
            Dim bStatus As Boolean
            Dim objDgr As DataGridViewRow
            For Each objDgr In SourceGrid.Rows
                ' A row holding False sets the result to True. A row matching neither case leaves
                ' it unchanged. For rows [link, False, True] the loop stops on the third row with
                ' False; for [link, False, False] it returns True.
                Select Case objDgr.Cells(0).Value
                    Case False
                        bStatus = True
                    Case True
                        bStatus = False
                        Exit For
                End Select
            Next
            Return bStatus
        End Get
    End Property

    ''' <summary>
    ''' Runs when the target tab is entered. It sends the user back to the source tab unless a
    ''' source share is listed, selected and has readable permissions.
    ''' </summary>
    Private Sub ValidateSourceSelection(ByVal e As System.Object, ByVal m As System.EventArgs) Handles TargetSelectionTab.Enter
        Try
            Dim intIndex As Integer

            ' Subtracts the link row, so 0 means no share has been added yet.
            intIndex = SourceGrid.Rows.Count() - 1
            If intIndex = 0 Then
                MsgBox("Add source share/folder to the list.", MsgBoxStyle.Information, GStr_MsgCap)
                WizardTabs.SelectTab(0)
                RemoveButton.Enabled = False
                Exit Sub
            End If

            ' The listed shares must also have one checked in column 0.
            If HasNoSourceSelected = True Then

                MsgBox("Select a source share/folder from the list.", MsgBoxStyle.Information, GStr_MsgCap)
                WizardTabs.SelectTab(0)
                RemoveButton.Enabled = False
                Exit Sub
            End If

            ' An empty permission list for the chosen source is reported as access denied.
            If FoldersListView.Items.Count = 0 Then
                MsgBox("You do not have permissions to use this selected share/folder. Access is denied.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                WizardTabs.SelectTab(0)
                RemoveButton.Enabled = False
                Exit Sub
            End If

            ' RemoveButton is enabled only after every check passes. Each failure path above
            ' disables it.
            RemoveButton.Enabled = True
            lblStep.Text = "Step 2 of 6: Configure Target shared folder-list"
            lblDescription.Text = "Use the link 'Click here to add shared folder' to add the name of the specific target share folders. This will bring up a dialog to input shares in several different ways. After selection, your list of shared folders will be displayed here."

        Catch oError As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "Target folder selection")
        End Try
    End Sub

    ''' <summary>
    ''' Resets the source step. DeselectAllButton acts as the forward button here and is labelled
    ''' "&amp;Next"; ShowSummaryStep relabels it "&amp;Finish".
    ''' </summary>
    Private Sub ShowSourceStep(ByVal e As System.Object, ByVal m As System.EventArgs) Handles SourceSelectionTab.Enter
        Try
            DeselectAllButton.Text = "&Next"
            RemoveButton.Enabled = False
            lblStep.Text = "Step 1 of 6: Configure Source shared folder-list"
            lblDescription.Text = "Use the link 'Click here to add shared folder' to add the name of the specific source share folders. This will bring up a dialog to input shares in several different ways. After selection, your list of shared folders will be displayed here."
        Catch oError As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "Source folder selection")
        End Try
    End Sub

    ''' <summary>
    ''' Activated fires each time the form gains focus, so every condition is re-tested on each
    ''' activation. The flag is set at most once, because an already-set flag skips the body.
    ''' </summary>
    Private Sub AutoAdvanceFirstTab(ByVal e As System.Object, ByVal m As System.EventArgs) Handles Me.Activated

        ' Only the report key that OnWizardLoad assigns qualifies, and only when no saved search
        ' was loaded.
        If _permissionManagerInfo.ReportKey = REPORT_ID And IsSearchLoaded = False Then

            If ReportHelpers.IsInputAlreadyGiven = False Then

                If Me.Visible = True Then
                    ' An error in the tab lookup below skips to the next statement instead of
                    ' leaving the handler.
                    On Error Resume Next

                    If WizardTabs.SelectedTab.Text = "1" Then
                        Dim oError As New Object
                        ' The flag is set here only when the source grid holds no share beside
                        ' its link row.
                        If SourceGrid.Rows.Count <= 1 Then
                            ReportHelpers.IsInputAlreadyGiven = True
                        End If
                    End If

                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Clears the flag that browsing and activation set, so the next wizard instance starts without
    ''' it.
    ''' </summary>
    Private Sub OnWizardClosed(ByVal e As System.Object, ByVal m As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ReportHelpers.IsInputAlreadyGiven = False

    End Sub

    ''' <summary>
    ''' Asks for confirmation only when a cancel request set IsDialogCancelled. Other close paths
    ''' close silently.
    ''' </summary>
    Private Sub ConfirmWizardClose(ByVal e As System.Object, ByVal m As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If _permissionManagerInfo.IsDialogCancelled = True Then
            Dim ResultValue As System.Windows.Forms.DialogResult
            ResultValue = MessageBox.Show("Are you sure you want to close the Copy Permissions wizard?", GStr_MsgCap, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            ' Answering No cancels the close and keeps the flag set, so a later cancel request
            ' prompts again. Answering Yes lets the form close.
            If ResultValue = System.Windows.Forms.DialogResult.No Then
                m.Cancel = True
                _permissionManagerInfo.IsDialogCancelled = True
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            End If
        End If

    End Sub
    ''' <summary>
    ''' Handles SelectAllButton, which acts as cancel. Setting the flag before calling Close is what
    ''' makes ConfirmWizardClose show its prompt.
    ''' </summary>
    Private Sub OnCancelClicked(ByVal e As System.Object, ByVal m As System.EventArgs) Handles SelectAllButton.Click
        _permissionManagerInfo.IsDialogCancelled = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs when the last tab is entered. It checks the template name, then fills the summary.
    ''' </summary>
    Private Sub ShowSummaryStep(ByVal e As System.Object, ByVal m As System.EventArgs) Handles ConfirmationTab.Enter
        Try


            ' The template check is skipped when the wizard was opened from a saved search.
            If IsSearchLoaded = False Then

                ' A blank or whitespace-only name means no template, so it is not checked.
                If Not String.IsNullOrEmpty(CommentTextBox.Text.Trim) = True Then
                    ' When IsValidSearchReport returns False, the name is reported as a duplicate
                    ' and the user goes back to tab 4.
                    If IsValidSearchReport(CommentTextBox.Text.Trim) = False Then
                        MessageBox.Show("Template already exists.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        WizardTabs.SelectTab(4)
                        Exit Sub
                    End If
                End If
            End If

            LoadSelectionSummary()
            lblStep.Text = "Step 6 of 6: Summary Report"
            lblDescription.Text = "Shows the details of all inputs provided in the wizard"
            ' The forward button becomes the Finish action on this step.
            DeselectAllButton.Text = "&Finish"

        Catch oError As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "Show SummaryReport")
        End Try
    End Sub

    ''' <summary>
    ''' Checks or clears every permission entry to match SelectAllCheckBox, based on its state when
    ''' the click is handled.
    ''' </summary>
    Private Sub ToggleSelectAllPermissions(ByVal e As System.Object, ByVal m As System.EventArgs) Handles SelectAllCheckBox.Click
        Try

            Dim intTotalCount As Integer


            intTotalCount = FoldersListView.Items.Count

            If SelectAllCheckBox.Checked Then
                ' Selecting all also clears ReplaceCheckBox and InheritCheckBox2.
                ReplaceCheckBox.Checked = False
                InheritCheckBox2.Checked = False
                For RowIndex = 0 To intTotalCount - 1
                    FoldersListView.Items(RowIndex).Checked = True
                Next RowIndex

            ElseIf Not SelectAllCheckBox.Checked Then
                For RowIndex = 0 To intTotalCount - 1
                    FoldersListView.Items(RowIndex).Checked = False
                Next RowIndex
            End If

            ' When every item ends up checked, the box is forced to checked. With an empty list
            ' both counts are 0, so trying to clear the box leaves it checked.
            If FoldersListView.Items.Count = FoldersListView.CheckedItems.Count Then
                SelectAllCheckBox.Checked = True
            End If
        Catch oError As Exception

            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "SelectAll Permissions")
        End Try
    End Sub


    ''' <summary>
    ''' Records a share in objCollection and appends a grid row. The row layout depends on whether
    ''' the grid is the target or the source grid.
    ''' </summary>
    Private Sub AddFolderRow(ByRef grdTemp As DataGridView, ByRef strSharePath As String, ByRef objCollection As Collection, ByVal strUniqueKey As String, Optional ByVal IsTargetFolder As Boolean = False)
        ' Any failing step is passed over and the next one still runs.
        On Error Resume Next
        Dim blnIsSubfolderIncluded As Boolean
        Dim intRowNo As Integer
        Dim sintSubFolderLevel As Short
        Dim strSeparator() As String
        If grdTemp Is Nothing = False Then


            Err.Clear()
            If strSeparator Is Nothing = True Then
                Err.Clear()
                ' A SharedFolderInfo holding only the path is created. Its IncludeSubFolders and
                ' SubFolderLevel values are read back into locals.
                Dim objFolderInfo As New SharedFolderInfo
                objFolderInfo.SharedFolderName = strSharePath
                blnIsSubfolderIncluded = objFolderInfo.IncludeSubFolders
                sintSubFolderLevel = objFolderInfo.SubFolderLevel
                ' The key is the lowercased path. A path already present under the same key makes
                ' Collection.Add raise an error; execution continues past it, so the grid row is
                ' still appended.
                objCollection.Add(objFolderInfo, LCase(strSharePath), Nothing, Nothing)
                objFolderInfo = Nothing
                If IsTargetFolder = True Then

                    ' Target layout: the path in column 0 and an underlined blue "Remove" link in
                    ' column 1, matching the two columns built in InitializeFolderListViews.
                    intRowNo = grdTemp.Rows.Add()
                    grdTemp.Rows(intRowNo).Cells(0).Value = strSharePath
                    grdTemp.Rows(intRowNo).Cells(1).Value = "Remove"
                    grdTemp.Rows(intRowNo).Cells(1).Style.ForeColor = System.Drawing.Color.Blue
                    grdTemp.Rows(intRowNo).Cells(1).Style.Font = New System.Drawing.Font("Arial", 8, System.Drawing.FontStyle.Underline)

                    ' The row's Tag carries the caller's unique key for the share.
                    grdTemp.Rows(intRowNo).Tag = strUniqueKey

                Else

                    ' Source layout: an unchecked selection box in column 0, the path in column 1
                    ' and the "Remove" link in column 2.
                    intRowNo = grdTemp.Rows.Add()
                    grdTemp.Rows(intRowNo).Cells(0).Value = False
                    grdTemp.Rows(intRowNo).Cells(1).Value = strSharePath
                    grdTemp.Rows(intRowNo).Cells(2).Value = "Remove"
                    grdTemp.Rows(intRowNo).Cells(2).Style.ForeColor = Color.Blue
                    grdTemp.Rows(intRowNo).Cells(2).Style.Font = New Font("Arial", 8, FontStyle.Underline)

                    grdTemp.Rows(intRowNo).Tag = strUniqueKey

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Carries the grid, the path and the new row index into a parameterless method, because
    ''' MethodInvoker passes no arguments to Control.Invoke.
    ''' </summary>
    Private Class FolderRowInvoker
        Public _rowIndex As Integer
        Public _sharePath As String
        Public _targetGrid As DataGridView

        ''' <summary>
        ''' Builds a row in the target-grid layout and stores the new row index in _rowIndex.
        ''' </summary>
        Public Sub AddSharedFolderRow()
            _rowIndex = _targetGrid.Rows.Add()
            _targetGrid.Rows(_rowIndex).Cells(0).Value = _sharePath
            _targetGrid.Rows(_rowIndex).Cells(1).Value = "Remove"
            _targetGrid.Rows(_rowIndex).Cells(1).Style.ForeColor = System.Drawing.Color.Blue
            _targetGrid.Rows(_rowIndex).Cells(1).Style.Font = New System.Drawing.Font("Arial", 8, System.Drawing.FontStyle.Underline)
        End Sub

        ''' <summary>
        ''' Builds a row in the source-grid layout (checkbox, path, link). It differs from
        ''' AddSharedFolderRow only in column order.
        ''' </summary>
        Public Sub AddPermissionRow()
            _rowIndex = _targetGrid.Rows.Add()
            _targetGrid.Rows(_rowIndex).Cells(0).Value = False
            _targetGrid.Rows(_rowIndex).Cells(1).Value = _sharePath
            _targetGrid.Rows(_rowIndex).Cells(2).Value = "Remove"
            _targetGrid.Rows(_rowIndex).Cells(2).Style.ForeColor = Color.Blue
            _targetGrid.Rows(_rowIndex).Cells(2).Style.Font = New Font("Arial", 8, FontStyle.Underline)
        End Sub
    End Class

    ''' <summary>
    ''' Does the same work as AddFolderRow, but marshals the grid update to the grid's own thread
    ''' when called from another thread. Rows added here get no Tag.
    ''' </summary>
    Private Sub AddFolderRowSafe(ByRef grdTemp As DataGridView, ByRef strSharePath As String, ByRef objCollection As Collection, ByVal strUniqueKey As String, Optional ByVal IsTargetFolder As Boolean = False)
        Dim objInvoker As New FolderRowInvoker
        On Error Resume Next
        Dim blnIsSubfolderIncluded As Boolean
        Dim sintSubFolderLevel As Short
        Dim strSeparator() As String
        If grdTemp Is Nothing = False Then

            Err.Clear()
            If strSeparator Is Nothing = True Then
                Err.Clear()
                Dim objFolderInfo As New SharedFolderInfo
                objFolderInfo.SharedFolderName = strSharePath
                blnIsSubfolderIncluded = objFolderInfo.IncludeSubFolders
                sintSubFolderLevel = objFolderInfo.SubFolderLevel
                objCollection.Add(objFolderInfo, LCase(strSharePath), Nothing, Nothing)
                objFolderInfo = Nothing
                If IsTargetFolder = True Then

                    ' InvokeRequired is True when the calling thread does not own the grid's
                    ' handle. Invoke then runs AddSharedFolderRow on the owning thread and waits
                    ' for it to finish.
                    If grdTemp.InvokeRequired Then
                        objInvoker._targetGrid = grdTemp
                        objInvoker._sharePath = strSharePath
                        grdTemp.Invoke(New MethodInvoker(AddressOf objInvoker.AddSharedFolderRow))

                    Else

                        ' On the owning thread the row is built directly, with the same layout the
                        ' invoker method uses.
                        objInvoker._rowIndex = grdTemp.Rows.Add()
                        grdTemp.Rows(objInvoker._rowIndex).Cells(0).Value = strSharePath
                        grdTemp.Rows(objInvoker._rowIndex).Cells(1).Value = "Remove"
                        grdTemp.Rows(objInvoker._rowIndex).Cells(1).Style.ForeColor = System.Drawing.Color.Blue
                        grdTemp.Rows(objInvoker._rowIndex).Cells(1).Style.Font = New System.Drawing.Font("Arial", 8, System.Drawing.FontStyle.Underline)

                    End If
                Else

                    ' The same marshalling as above, applied to the source layout.
                    If grdTemp.InvokeRequired Then
                        objInvoker._targetGrid = grdTemp
                        objInvoker._sharePath = strSharePath
                        grdTemp.Invoke(New MethodInvoker(AddressOf objInvoker.AddPermissionRow))
                    Else
                        objInvoker._rowIndex = grdTemp.Rows.Add()
                        grdTemp.Rows(objInvoker._rowIndex).Cells(0).Value = False
                        grdTemp.Rows(objInvoker._rowIndex).Cells(1).Value = strSharePath
                        grdTemp.Rows(objInvoker._rowIndex).Cells(2).Value = "Remove"
                        grdTemp.Rows(objInvoker._rowIndex).Cells(2).Style.ForeColor = Color.Blue
                        grdTemp.Rows(objInvoker._rowIndex).Cells(2).Style.Font = New Font("Arial", 8, FontStyle.Underline)
                    End If



                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A count above 1 means at least one target row besides the link row. Only then is
    ''' CancelButton enabled.
    ''' </summary>
    Private Sub UpdateRemoveButtonState()
        If TargetGrid.Rows.Count > 1 Then
            CancelButton.Enabled = True
        Else
            CancelButton.Enabled = False
        End If


    End Sub

    ' Changes the buttons 
    ' this is called after userclicks on add and closes the search form
    Private Sub UpdateWizardButtons()
        ' Both branches set the same states. Any count of 1 or more, including the link row alone,
        ' locks the source-input controls and enables PreviousButton and DeselectAllButton. A
        ' count of 0 changes nothing.
        If SourceGrid.Rows.Count > 1 Then
            BrowseButton.Enabled = False
            SourcePathTextBox.Enabled = False
            NextButton.Enabled = False
            FinishButton.Enabled = False
            LoadButton.Enabled = False
            RefreshButton.Enabled = False
            SourceDriveComboBox.Enabled = False
            ImportButton.Enabled = False
            PreviousButton.Enabled = True
            DeselectAllButton.Enabled = True

        ElseIf SourceGrid.Rows.Count = 1 Then
            BrowseButton.Enabled = False
            SourcePathTextBox.Enabled = False
            NextButton.Enabled = False
            FinishButton.Enabled = False
            LoadButton.Enabled = False
            RefreshButton.Enabled = False
            SourceDriveComboBox.Enabled = False
            ImportButton.Enabled = False
            PreviousButton.Enabled = True
            DeselectAllButton.Enabled = True


        End If
    End Sub

#End Region


    ''' <summary>
    ''' Prepares the database tables, sets the report key, builds the grids and, when a saved search
    ''' is being reopened, loads it.
    ''' </summary>
    Private Sub OnWizardLoad(ByVal e As System.Object, ByVal m As System.EventArgs) Handles MyBase.Load
        Dim returnStatus As Boolean
        Dim strGenReportName As String = String.Empty
        Try

            ' The table check runs against whichever backend is configured. Other backend values
            ' skip it.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            ' This key is the value AutoAdvanceFirstTab compares against, and it is what
            ' OnBrowseSharesClicked passes to the share dialog.
            _permissionManagerInfo.ReportKey = REPORT_ID


            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GObj_DataHandler.CheckDb("Permission Manager")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                GObj_DataHandler.CheckSQLDBTables("Permission Manager")
            End If

            ' IIf evaluates both of its arguments, so DbName and SingleSQLDbName are both called
            ' before one result is chosen.
            GetFolderPermBuiltinReportLevelOptions(CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Power Search"), GObj_DataHandler.SingleSQLDbName("Power Search"))), strGenReportName, returnStatus, GObj_DataHandler.GetTableResName("Power Search"), "")

            ' The time text has its colons replaced with dots, so "14:05:09" becomes "14.05.09"
            ' and the temporary name holds no colons.
            TempReportName = VB6.Format(Today, "yyyy-mm-dd") & " " & Replace(TimeOfDay, ":", ".")

            ' The grids must exist before LoadExistingSearch fills them.
            InitializeFolderListViews()

            If IsSearchLoaded = True Then
                LoadExistingSearch(SearchReportName)
            End If

        Catch oError As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "Load CopyPermissionWizard")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds both grids from scratch. Row 0 of each is the clickable link row that the count
    ''' checks elsewhere subtract.
    ''' </summary>
    Private Sub InitializeFolderListViews()

        Dim COlumn0 As New DataGridViewCheckBoxColumn
        Try

            SourceGrid.Refresh()
            SourceGrid.AllowUserToAddRows = False
            SourceGrid.AllowUserToResizeRows = False
            SourceGrid.ReadOnly = True
            SourceGrid.RowHeadersVisible = False
            SourceGrid.Rows.Clear()
            SourceGrid.Columns.Clear()

            ' Source columns are a checkbox, the path and the Remove link. This is the order
            ' AddFolderRow writes.
            SourceGrid.Columns.Add(COlumn0)
            SourceGrid.Columns(0).Name = " "

            SourceGrid.Columns.Add("Folder path", "Folder path")

            SourceGrid.Columns.Add("Remove", "Remove")

            SourceGrid.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
            SourceGrid.Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
            SourceGrid.Columns(2).SortMode = DataGridViewColumnSortMode.NotSortable
            SourceGrid.Columns(0).Width = 5
            SourceGrid.Columns(1).Width = 100
            ' The Remove column is 8% of the grid width, converted to twips and back. A 500-pixel
            ' grid gives about 40 pixels.
            SourceGrid.Columns(2).Width = (VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(SourceGrid.Width) * 0.08))
            SourceGrid.Rows.Add()
            ' The link row's checkbox cell is greyed and read-only, so it cannot be selected as a
            ' source.
            SourceGrid.Rows(0).Cells(0).ReadOnly = True
            SourceGrid.Rows(0).Cells(0).Style.BackColor = System.Drawing.Color.LightGray
            SourceGrid.Rows(0).Cells(0).Style.ForeColor = System.Drawing.Color.DarkGray
            SourceGrid.Rows(0).Cells(1).Value = "Click here to add shared folder"
            SourceGrid.Rows(0).Cells(1).Style.ForeColor = System.Drawing.Color.Blue
            SourceGrid.Rows(0).Cells(1).Style.Font = New System.Drawing.Font("Tahoma", 9, System.Drawing.FontStyle.Underline)
            SourceGrid.Rows(0).Cells(0).ReadOnly = True

            TargetGrid.Refresh()
            TargetGrid.AllowUserToAddRows = False
            TargetGrid.AllowUserToResizeRows = False
            TargetGrid.ReadOnly = True
            TargetGrid.RowHeadersVisible = False
            TargetGrid.Rows.Clear()
            TargetGrid.Columns.Clear()

            ' Target columns are the path and the Remove link only, with no checkbox.
            TargetGrid.Columns.Add("Folder path", "Folder path")

            TargetGrid.Columns.Add("Remove", "Remove")
            TargetGrid.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
            TargetGrid.Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
            TargetGrid.Columns(0).Width = 100
            TargetGrid.Columns(1).Width = (VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(TargetGrid.Width) * 0.08))
            TargetGrid.Rows.Add("Click here to add shared folder")
            TargetGrid.Rows(0).Cells(0).Style.ForeColor = System.Drawing.Color.Blue
            TargetGrid.Rows(0).Cells(0).Style.Font = New System.Drawing.Font("Tahoma", 9, System.Drawing.FontStyle.Underline)

            ' Clears the default selection so the link rows do not start highlighted.
            SourceGrid.ClearSelection()
            TargetGrid.ClearSelection()

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmCopyPermissionWizard", "InitializeFolderListView")
        End Try
    End Sub

    ''' <summary>
    ''' Handles FinishButton, which opens the share-selection dialog. The chosen shares are then
    ''' collected into the wizard.
    ''' </summary>
    Private Sub OnBrowseSharesClicked(ByVal e As System.Object, ByVal m As System.EventArgs) Handles FinishButton.Click
        ' Failing steps are passed over, so the button refresh at the end still runs.
        On Error Resume Next

        Dim blnIsFirstFolder As Boolean
        Dim dlgresult As DialogResult

        ' Setting this flag stops AutoAdvanceFirstTab from acting on later activations.
        ReportHelpers.IsInputAlreadyGiven = True

        EvaluationLimitWarned = False
        _searchInfo.IsPermissionsReport = True
        _searchInfo.ReportID = _permissionManagerInfo.ReportKey

        _searchInfo.EnableApplyToOption = False
        _searchInfo.OperationMode = True
        _searchInfo.ReportName = _permissionManagerInfo.ReportKey
        _searchInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection

        ' The report keys listed here set EnumObjectType to "1". Every other key sets it to "2".
        If _permissionManagerInfo.ReportKey = "Report213" Or _permissionManagerInfo.ReportKey = "Report222" Or _permissionManagerInfo.ReportKey = "Report211" Or _permissionManagerInfo.ReportKey = "Report213" Or _permissionManagerInfo.ReportKey = "Report214" Then
            _searchInfo.EnumObjectType = CStr(1)
        Else
            _searchInfo.EnumObjectType = CStr(2)
        End If

        frmEnterpriseWithShares.gobjReportInfo = _searchInfo

        ' The dialog reads its settings from gobjReportInfo, so that field must be assigned before
        ' ShowDialog.
        dlgresult = frmEnterpriseWithShares.ShowDialog

        ' On Cancel the dialog reference is released and nothing is collected.
        If dlgresult = Windows.Forms.DialogResult.Cancel Then
            frmEnterpriseWithShares = Nothing

            Exit Sub
        End If

        blnIsFirstFolder = False
        ' When CollectedShares is still empty, this is passed on as the first-folder case.
        If CollectedShares.Count = 0 Then
            blnIsFirstFolder = True
        Else
            blnIsFirstFolder = False
        End If

        ' The tree read depends on the dialog's selected tab: index 0 uses tvwEnterprise, and any
        ' other tab uses ReportTreeView. It must be read before the reference is released on the
        ' next line.
        Me.CollectSelectedShares(CType(IIf(frmEnterpriseWithShares.MainTabs.SelectedIndex = 0, frmEnterpriseWithShares.tvwEnterprise, frmEnterpriseWithShares.ReportTreeView), TreeView), False, blnIsFirstFolder, False)
        frmEnterpriseWithShares = Nothing

        ' The follow-up processing is skipped when IsInputFromProgram is set. Otherwise the four
        ' listed keys take the user-share path and all others take the server-share path.
        If Not IsInputFromProgram Then
            If _permissionManagerInfo.ReportKey = "Report222" Or _permissionManagerInfo.ReportKey = "Report223" Or _permissionManagerInfo.ReportKey = "Report224" Or _permissionManagerInfo.ReportKey = "Report225" Then
                ProcessSpecicUserShareInput()
            Else
                ProcessServerShareInput()
            End If
        End If

        ' Both buttons are refreshed after collection so they reflect the new grid contents.
        UpdateWizardButtons()
        UpdateButtonStates()

    End Sub


End Class
End Namespace
