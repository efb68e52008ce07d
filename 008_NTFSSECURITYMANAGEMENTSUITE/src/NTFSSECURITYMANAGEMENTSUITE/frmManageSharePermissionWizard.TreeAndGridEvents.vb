' Handles the tree and grid events of the share-permission wizard. Checking a tree node with
' children pushes its check state down to its direct children, and clicking a leaf recomputes its
' parent's state. A combo box choice shows one of the account tree, folder tree or accounts grid
' panel, and sets the shared mode flags the wizard reads later. Two grids keep a prompt row at
' index 0. Clicking that row opens a selection dialog, and the results are either added as rows or
' left in _selectionTree for the background "CollectSelectedShares" or "CollectSelectedUsers"
' process started through statusupdater.
Imports System.Windows.Forms
Imports NTFSSECURITYMANAGEMENTSUITE.NTFSSecurityManagementSuiteCommon
Imports NTFSSECURITYMANAGEMENTSUITE.NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSECURITYMANAGEMENTSUITE.NTFSSecurityManagementSuiteCommon.mVariables
Imports Pelvera.Windows.Application.UI
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmManageSharePermissionWizard
    Inherits Form

    ''' <summary>
    ''' Affects only the direct children of tnd, not deeper descendants. Callers pass only nodes
    ''' with at least one child, so FirstNode is not Nothing below.
    ''' </summary>
    Private Sub SetChildrenChecked(ByRef tnd As TreeNode, ByVal vld As Boolean)
        Dim TestSubNodes As TreeNode
        If Not tnd Is Nothing Then
            TestSubNodes = tnd.FirstNode
            If TestSubNodes.Checked = True Or TestSubNodes.Checked = False Then
                ' Walks the sibling chain through NextNode until it runs out. Setting Checked in
                ' code raises AfterCheck but not NodeMouseClick, so these handlers do not
                ' re-enter.
                Do While Not TestSubNodes Is Nothing
                    If vld = True Then
                        TestSubNodes.Checked = True
                    Else
                        TestSubNodes.Checked = False
                    End If
                    TestSubNodes = TestSubNodes.NextNode
                Loop
            End If
        End If
    End Sub
    ''' <summary>
    ''' Counts checked nodes among the direct children only. The result is 0 when tnd is Nothing or
    ''' has no children.
    ''' </summary>
    Private Function CountCheckedChildren(ByRef tnd As TreeNode) As Short
        Dim i As Integer = 0
        If Not tnd Is Nothing Then
            Dim TestSubNodes As TreeNode
            TestSubNodes = tnd.FirstNode
            Do While Not TestSubNodes Is Nothing
                If TestSubNodes.Checked = True Then
                    i = i + 1
                End If
                TestSubNodes = TestSubNodes.NextNode
            Loop
        End If
        CountCheckedChildren = i
    End Function
    ''' <summary>
    ''' The parent ends up checked only when every direct child is checked. For example, with 3
    ''' children and 2 checked, i = 2 and j = 3, so the parent is unchecked. Only one level is
    ''' updated; the grandparent keeps its state. A root node has no parent, so nothing happens.
    ''' </summary>
    Private Sub UpdateParentChecked(ByRef tnd As TreeNode)
        Dim tnp As TreeNode
        tnp = tnd.Parent
        If Not tnp Is Nothing Then
            Dim i As Integer
            Dim j As Integer

            ' Both counts use only direct children, so i and j are comparable.
            i = CountCheckedChildren(tnp) 'Checked Nodes
            j = tnp.GetNodeCount(False) 'TOTAL Nodes

            If Not i = j Then
                tnp.Checked = False
            Else
                tnp.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fires on any mouse click on a node and acts on the node's current Checked state. A node with
    ''' children only pushes its state down and never updates its own parent.
    ''' </summary>
    Private Sub OnAccountTreeNodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles _accountTree.NodeMouseClick
        Dim tvw_nd As TreeNode

        tvw_nd = e.Node

        With tvw_nd

            Try
                ' A leaf changes only its parent, through UpdateParentChecked.
                If .GetNodeCount(False) = 0 Then 'there are no subnodes, only single node
                    UpdateParentChecked(tvw_nd)
                Else 'when we check an node, have to check / uncheck all the child nodes
                    If .Checked = True Then
                        SetChildrenChecked(tvw_nd, True)
                    Else
                        SetChildrenChecked(tvw_nd, False)
                    End If
                End If
            Catch ex As Exception
                ' The log entry carries the tag text as written, not this handler's name.
                WriteToLog(Err.Number, ex.Message, MODULE_NAME, "tvwRemoveUsers_AfterCheck")
            End Try
        End With
    End Sub


    ''' <summary>
    ''' Same cascade rules as the account tree, applied to the folder tree.
    ''' </summary>
    Private Sub OnFolderTreeNodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles _folderTree.NodeMouseClick
        Dim tvw_nd As TreeNode

        tvw_nd = e.Node

        With tvw_nd

            Try
                If .GetNodeCount(False) = 0 Then 'there are no subnodes, only single node
                    UpdateParentChecked(tvw_nd)
                Else 'when we check an node, have to check / uncheck all the child nodes
                    If .Checked = True Then
                        SetChildrenChecked(tvw_nd, True)
                    Else
                        SetChildrenChecked(tvw_nd, False)
                    End If
                End If
            Catch ex As Exception
                ' The log entry carries the same tag text as the account-tree handler, so log
                ' entries from the two trees share it.
                WriteToLog(Err.Number, ex.Message, MODULE_NAME, "tvwRemoveUsers_AfterCheck")
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Runs when the _domainComboBox selection changes. Each index writes all six flags, so earlier
    ''' choices leave nothing behind. Index 0 shows nothing and sets ApplyPermExistingAccounts.
    ''' Index 1 shows the folder tree and sets SelectAccountToApplyPerm. Index 2 shows the grid
    ''' panel and sets AddAccounts. Index 3 shows nothing and sets RemoveAccountWithSamePerm.
    ''' Indexes 4 and 5 both show the account tree and set RemoveSpecificAccounts.
    ''' blnRemoveAllAccounts is cleared in every branch. An index of -1 or above 5 changes nothing.
    ''' Exceptions are swallowed without logging.
    ''' </summary>
    Private Sub OnWizardPageChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _domainComboBox.SelectedIndexChanged
        Try
            If _domainComboBox.SelectedIndex = 0 Then
                _accountTree.Visible = False
                _folderTree.Visible = False
                _accountsGridPanel.Visible = False
                blnApplyPermExistingAccounts = True
                blnSelectAccountToApplyPerm = False
                blnAddAccounts = False
                blnRemoveAccountWithSamePerm = False
                blnRemoveAllAccounts = False
                blnRemoveSpecificAccounts = False
            ElseIf _domainComboBox.SelectedIndex = 1 Then
                _accountTree.Visible = False
                _folderTree.Visible = True
                _accountsGridPanel.Visible = False
                blnApplyPermExistingAccounts = False
                blnSelectAccountToApplyPerm = True
                blnAddAccounts = False
                blnRemoveAccountWithSamePerm = False
                blnRemoveAllAccounts = False
                blnRemoveSpecificAccounts = False
            ElseIf _domainComboBox.SelectedIndex = 2 Then
                _accountTree.Visible = False
                _folderTree.Visible = False
                _accountsGridPanel.Visible = True
                blnApplyPermExistingAccounts = False
                blnSelectAccountToApplyPerm = False
                blnAddAccounts = True
                blnRemoveAccountWithSamePerm = False
                blnRemoveAllAccounts = False
                blnRemoveSpecificAccounts = False
            ElseIf _domainComboBox.SelectedIndex = 3 Then
                _accountTree.Visible = False
                _folderTree.Visible = False
                _accountsGridPanel.Visible = False
                blnApplyPermExistingAccounts = False
                blnSelectAccountToApplyPerm = False
                blnAddAccounts = False
                blnRemoveAccountWithSamePerm = True
                blnRemoveAllAccounts = False
                blnRemoveSpecificAccounts = False
            ElseIf _domainComboBox.SelectedIndex = 4 Then
                _accountTree.Visible = True
                _folderTree.Visible = False
                _accountsGridPanel.Visible = False
                blnApplyPermExistingAccounts = False
                blnSelectAccountToApplyPerm = False
                blnAddAccounts = False
                blnRemoveAccountWithSamePerm = False
                blnRemoveAllAccounts = False
                blnRemoveSpecificAccounts = True
            ElseIf _domainComboBox.SelectedIndex = 5 Then
                _accountTree.Visible = True
                _folderTree.Visible = False
                _accountsGridPanel.Visible = False
                blnApplyPermExistingAccounts = False
                blnSelectAccountToApplyPerm = False
                blnAddAccounts = False
                blnRemoveAccountWithSamePerm = False
                blnRemoveAllAccounts = False
                blnRemoveSpecificAccounts = True
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs on _refreshButton.Click and anchors a help balloon on _accountFilterBox that explains
    ''' the account name formats.
    ''' </summary>
    Private Sub OnSpecifyAccountsHelpClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _refreshButton.Click
        ShowToolTip("Enter user or group account names for which you" & vbCrLf & "would like to Replace permissions in the files/folders. " & vbCrLf & vbCrLf & "Example. " & vbCrLf & "For Builtin account, BUILTIN\Administrators" & vbCrLf & "For domain account, <Domain Name>\<Account Name>" & vbCrLf & "For Local account, <Server Name>\<Account name>", _accountFilterBox, "Specify User/Group Accounts", ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' Every call resets the title and icon, so nothing from an earlier balloon carries over. The
    ''' balloon stays up for 15000 ms, which is 15 seconds.
    ''' </summary>
    Private Sub ShowToolTip(ByVal strMessage As String, ByRef objWindow As IWin32Window, Optional ByVal strTitle As String = "", Optional ByRef enmIcon As ToolTipIcon = ToolTipIcon.None)
        With _helpToolTip2
            .ToolTipTitle = strTitle
            .ToolTipIcon = enmIcon
            .ShowAlways = False
            .BackColor = Color.AliceBlue
            .Show(strMessage, objWindow, 15000)
        End With
    End Sub

    ''' <summary>
    ''' Column 1 holds "Remove" links and column 0 holds the share path. The row whose first cell
    ''' equals Share_folder is the prompt that opens the share picker. Header clicks, where RowIndex
    ''' is -1, are ignored.
    ''' </summary>
    Private Sub OnSharePathCellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles _shareFoldersGrid.CellClick
        Dim blnResult As Boolean
        Try
            If e.RowIndex = -1 Then Exit Sub
            _shareFoldersGrid.Focus()
            If e.ColumnIndex = 1 Then
                ' Row 0 can never be removed, and the count check keeps at least one row in the
                ' grid.
                If e.RowIndex = 0 Then Exit Sub
                If _shareFoldersGrid.Rows.Count > 1 Then
                    _shareFoldersGrid.Rows.RemoveAt(e.RowIndex)
                End If
            Else
                ' VB's And does not short-circuit, so cell 0 of the clicked row is read even when
                ' another column was clicked.
                If e.ColumnIndex = 0 And _shareFoldersGrid.Rows(e.RowIndex).Cells(0).Value = Share_folder Then
                    NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven = True
                    Dim result As DialogResult
                    Dim objshartvw As New frmShareSelection
                    objshartvw.FileServerNotRequire = True
                    result = New DialogResult
                    ' Sets a shared field on the frmShareSelection class, not on the objshartvw
                    ' instance, before the dialog is shown.
                    frmShareSelection.blnNotEnumerateShare = False
                    objshartvw.IsSharePath = True
                    objshartvw.Text = "Select Share(s)"
                    result = objshartvw.ShowDialog

                    Dim rw As DataGridViewRow
                    If result = Windows.Forms.DialogResult.OK Then
                        ' The collection is created on the first accepted dialog and then reused
                        ' across later picks.
                        If IsNothing(_collectedFolders) Then
                            _collectedFolders = New Collection
                        End If
                        ' Button 0 adds the dialog's grid rows straight away and skips any path
                        ' ListItemPresentBR already finds in this grid. Each row's Tag is passed
                        ' along with the path.
                        If objshartvw.SelectedButtonIndex = 0 Then
                            For Each rw In objshartvw.ShareGrid.Rows
                                If Not ListItemPresentBR(_shareFoldersGrid, rw.Cells(0).Value) Then
                                    AddSharedFolderRow(_shareFoldersGrid, rw.Cells(0).Value, _collectedFolders, rw.Tag, blnResult)
                                End If
                            Next
                        ElseIf objshartvw.SelectedButtonIndex = 2 Then
                            ' The favorites tree is handed over through _selectionTree, and
                            ' _isBusy is cleared before the background collection starts.
                            _selectionTree = objshartvw.FavoritesTree
                            _isBusy = False
                            statusupdater.StartProcess(Nothing, "CollectSelectedShares", Nothing)
                        ElseIf objshartvw.SelectedButtonIndex = 1 Then
                            ' Unlike the favorites branch, this branch leaves _isBusy unchanged.
                            _selectionTree = objshartvw.PermissionTree
                            statusupdater.StartProcess(Nothing, "CollectSelectedShares", Nothing)
                        End If
                    End If
                    ' The dialog is disposed on every path after it closes, whether OK was pressed
                    ' or not.
                    objshartvw.Dispose()
                    objshartvw = Nothing
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grdFolderPath_CellContentClick")
        End Try
    End Sub

    ''' <summary>
    ''' Resets the cursor when the pointer leaves a cell, so the hand cursor set in CellMouseMove
    ''' does not stay behind.
    ''' </summary>
    Private Sub OnSharePathCellMouseLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles _shareFoldersGrid.CellMouseLeave
        _shareFoldersGrid.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Shows a hand cursor only over the prompt cell in column 0 or a "Remove" cell in column 1.
    ''' Header cells, where RowIndex is -1, leave the cursor unchanged.
    ''' </summary>
    Private Sub OnSharePathCellMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles _shareFoldersGrid.CellMouseMove
        Try

            If e.RowIndex <> -1 Then
                If e.ColumnIndex = 0 Then
                    If _shareFoldersGrid.Rows(e.RowIndex).Cells(0).Value = Share_folder Then
                        _shareFoldersGrid.Cursor = Cursors.Hand
                    Else
                        _shareFoldersGrid.Cursor = Cursors.Default
                    End If
                ElseIf e.ColumnIndex = 1 Then
                    If _shareFoldersGrid.Rows(e.RowIndex).Cells(1).Value = "Remove" Then
                        _shareFoldersGrid.Cursor = Cursors.Hand
                    Else
                        _shareFoldersGrid.Cursor = Cursors.Default
                    End If
                Else
                    _shareFoldersGrid.Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grdSharePath_CellMouseMove")
        End Try
    End Sub

    ''' <summary>
    ''' If the prompt row is among the selected rows, the whole selection is cleared, including any
    ''' other rows selected with it. The prompt row therefore never stays highlighted.
    ''' </summary>
    Private Sub OnSharePathSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _shareFoldersGrid.SelectionChanged
        Try
            Dim blnSelectedHeader As Boolean
            Dim ro As Windows.Forms.DataGridViewRow

            For Each ro In _shareFoldersGrid.SelectedRows
                If ro.Cells(0).Value = Share_folder Then
                    blnSelectedHeader = True
                End If
            Next
            If blnSelectedHeader = True Then
                _shareFoldersGrid.ClearSelection()
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Despite its name, _selectedFoldersGrid holds accounts here. Column 0 holds the account name
    ''' or the prompt text, and column 2 holds "Remove" links. CellContentClick fires only when the
    ''' cell's content is clicked.
    ''' </summary>
    Private Sub OnAccountCellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles _selectedFoldersGrid.CellContentClick
        Dim result As DialogResult = Nothing

        Try
            If e.RowIndex <> -1 Then
                If e.ColumnIndex = 2 Then
                    ' As in the share grid, the prompt row 0 is protected and at least one row is
                    ' kept.
                    If e.RowIndex = 0 Then Exit Sub
                    If _selectedFoldersGrid.Rows.Count > 1 Then
                        _selectedFoldersGrid.Rows.RemoveAt(e.RowIndex)
                    End If
                Else
                    If e.ColumnIndex = 0 And _selectedFoldersGrid.Rows(e.RowIndex).Cells(0).Value = "Click here to add user or group accounts" Then
                        Dim objaccountselection As New frmUserSelection
                        Dim rw As DataGridViewRow
                        Dim sAccount As String

                        ' The selection is cleared before the modal dialog opens, so no row stays
                        ' highlighted behind it.
                        _selectedFoldersGrid.ClearSelection()
                        result = objaccountselection.ShowDialog()
                        If result = Windows.Forms.DialogResult.OK Then
                            ' Button 0 adds accounts directly. Each duplicate brings up its own
                            ' message box, so a batch with several duplicates shows several
                            ' dialogs.
                            If objaccountselection.SelectedButtonIndex = 0 Then
                                For Each rw In objaccountselection.SelectedAccountsGrid.Rows
                                    sAccount = rw.Cells(0).Value
                                    ' The duplicate check is given the name before lowercasing,
                                    ' while the stored value is lowercased.
                                    If Not ListItemPresentBR(_selectedFoldersGrid, sAccount) Then
                                        Dim m As Integer
                                        m = _selectedFoldersGrid.Rows.Add()
                                        _selectedFoldersGrid.Rows(m).Cells(0).Value = LCase(sAccount)
                                        ' The new row gets a blue, underlined "Remove" link in
                                        ' column 2. CellMouseMove and the click handler both look
                                        ' for that text.
                                        _selectedFoldersGrid.Rows(m).Cells(2).Value = "Remove"
                                        _selectedFoldersGrid.Rows(m).Cells(2).Style.ForeColor = Color.Blue
                                        _selectedFoldersGrid.Rows(m).Cells(2).Style.Font = New System.Drawing.Font("Arial", 8, FontStyle.Underline)
                                        ' Rows added here get an empty-string Tag.
                                        _selectedFoldersGrid.Rows(m).Tag = ""
                                    Else
                                        MessageBox.Show(mGlob.Quotes(sAccount) & " already exists in the list.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                    End If
                                Next
                                _selectedFoldersGrid.ClearSelection()
                            ElseIf objaccountselection.SelectedButtonIndex = 2 Then
                                ' Button 2 hands over the scan profiles tree and button 1 the
                                ' domain tree. Both start the same "CollectSelectedUsers" process,
                                ' which reads the tree from _selectionTree.
                                _selectionTree = objaccountselection.ScanProfilesTree
                                statusupdater.StartProcess(Nothing, "CollectSelectedUsers", Nothing)
                            ElseIf objaccountselection.SelectedButtonIndex = 1 Then
                                _selectionTree = objaccountselection.UserDomainTree
                                statusupdater.StartProcess(Nothing, "CollectSelectedUsers", Nothing)
                            End If
                        End If
                        objaccountselection.Dispose()
                        objaccountselection = Nothing
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "grdAccounts_CellContentClick")
        End Try
    End Sub

    Private Sub OnAccountCellMouseLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles _selectedFoldersGrid.CellMouseLeave
        _selectedFoldersGrid.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Shows a hand cursor only over the prompt cell in column 0 or a "Remove" cell in column 2.
    ''' </summary>
    Private Sub OnAccountCellMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles _selectedFoldersGrid.CellMouseMove
        Try

            If e.RowIndex <> -1 Then
                If e.ColumnIndex = 0 Then
                    If _selectedFoldersGrid.Rows(e.RowIndex).Cells(0).Value = "Click here to add user or group accounts" Then
                        _selectedFoldersGrid.Cursor = Cursors.Hand
                    Else
                        _selectedFoldersGrid.Cursor = Cursors.Default
                    End If
                ElseIf e.ColumnIndex = 2 Then
                    If _selectedFoldersGrid.Rows(e.RowIndex).Cells(2).Value = "Remove" Then
                        _selectedFoldersGrid.Cursor = Cursors.Hand
                    Else
                        _selectedFoldersGrid.Cursor = Cursors.Default
                    End If
                Else
                    _selectedFoldersGrid.Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grdAccounts_CellMouseMove")
        End Try
    End Sub

    ''' <summary>
    ''' Clears the whole selection whenever the prompt row is among the selected rows. Exceptions
    ''' are swallowed.
    ''' </summary>
    Private Sub OnAccountSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _selectedFoldersGrid.SelectionChanged
        Try
            Dim blnSelectedHeader As Boolean
            Dim ro As Windows.Forms.DataGridViewRow

            For Each ro In _selectedFoldersGrid.SelectedRows
                If ro.Cells(0).Value = "Click here to add user or group accounts" Then
                    blnSelectedHeader = True
                End If
            Next
            If blnSelectedHeader = True Then
                _selectedFoldersGrid.ClearSelection()
            End If
        Catch ex As Exception
        End Try
    End Sub


End Class
End Namespace
