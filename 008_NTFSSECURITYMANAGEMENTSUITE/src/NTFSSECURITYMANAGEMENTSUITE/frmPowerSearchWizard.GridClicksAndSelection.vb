' Handles the mouse and keyboard events of the wizard's three selection grids: the folder list,
' the search account list and the ACL account list. Each grid has a placeholder row whose first
' cell holds a fixed "Click here..." text. Clicking that cell opens a picker dialog. Depending on
' the picker's SelectedButtonIndex, the chosen items are either added to the grid at once or
' stored in _collectedTreeView before a named background process is started through
' objStatusUpdater. The tree-walking routines are called with those stored trees and feed
' AddShareRow or the _accountsByServer dictionary. Hover handlers show a hand cursor over
' clickable cells, and selection handlers keep the placeholder row from staying selected.
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports Pelvera.NTFSManager.Collector
Imports Pelvera.NTFSManager.DynamicAccessControl
Imports System.Windows.Forms
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.NTFSSuite.DomainScanner
Imports System.xml
Imports System.Math
Imports Pelvera.NTFSManager.Analyser
Imports Pelvera.Windows.Application.UI
Imports Pelvera.NTFSAuditor.Analyser
Imports Pelvera.NTFSAuditor.Collector
Imports Pelvera.NTFSChangeAuditor.Analyser
Imports Pelvera.NTFSChangeAuditor.Collector
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

#Region "Private Varibles"

#End Region

#Region "Toolstip ToolTipText Changer"
    ''' <summary>
    ''' Wired to CellClick rather than CellContentClick, so a click anywhere in a cell counts, not
    ''' just on its text. Column 3 edits a row, column 4 removes it, and the placeholder text in
    ''' column 0 adds new shares. Row 0 is never edited or removed. The Finally block calls
    ''' UpdateButtonStates, so the buttons are refreshed even on the early Exit Sub paths and after
    ''' a logged exception.
    ''' </summary>
    Private Sub HandleFoldersCellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridFolderList.CellClick
        Dim strSharePath As String = ""
        Dim mySharedFolderInfo As SharedFolderInfo
        Dim hddesc As String = ""
        Dim dlgResult As DialogResult
        Try
            If e.RowIndex = -1 Then Exit Sub

            ' Edit: the row's cells are copied into a SharedFolderInfo, which is handed to the
            ' folder options dialog before it is shown modally.
            If e.ColumnIndex = 3 Then
                'Edit
                If e.RowIndex = 0 Then Exit Sub

                mySharedFolderInfo = New SharedFolderInfo()
                mySharedFolderInfo.SharedFolderName = GridFolderList.Rows(e.RowIndex).Cells(0).Value
                mySharedFolderInfo.IncludeSubFolders = GridFolderList.Rows(e.RowIndex).Cells(1).Value
                ' Depth text "All" or "Not Applicable" becomes level 0. Any other cell text, for
                ' example "2", is converted implicitly to the numeric level, so a non-numeric
                ' value here would raise an exception that the Catch block logs.
                If GridFolderList.Rows(e.RowIndex).Cells(2).Value = "All" Or GridFolderList.Rows(e.RowIndex).Cells(2).Value = "Not Applicable" Then
                    mySharedFolderInfo.SubFolderLevel = 0
                Else
                    mySharedFolderInfo.SubFolderLevel = GridFolderList.Rows(e.RowIndex).Cells(2).Value
                End If
                ' The dialog receives both the backing share collection and the grid itself, along
                ' with the row values.
                mySharedFolderInfo.SharedFoldersListCollection = _selectedShares
                mySharedFolderInfo.SourceSharedFoldersDataGridView = GridFolderList
                My.Forms.frmFolderOptions.gSharedFolderInfo = mySharedFolderInfo
                My.Forms.frmFolderOptions.ShowDialog()
                ' Setting the My.Forms default instance to Nothing discards it, so the next edit
                ' builds a fresh dialog rather than reusing the old state.
                My.Forms.frmFolderOptions = Nothing
            ElseIf e.ColumnIndex = 4 Then
                'Remove
                If e.RowIndex = 0 Then Exit Sub
                ' A row is removed only while the grid holds more than one row, so the last row
                ' always stays.
                If GridFolderList.Rows.Count > 1 Then
                    GridFolderList.Rows.RemoveAt(e.RowIndex)
                    GridFolderList.ClearSelection()
                End If
            ElseIf e.ColumnIndex = 0 And GridFolderList.Rows(e.RowIndex).Cells(0).Value = "Click here to add server or shared folder" Then
                Dim _frmShareSelection As New frmShareSelection()
                dlgResult = New DialogResult()
                frmShareSelection.blnNotEnumerateShare = True
                GridFolderList.ClearSelection()
                dlgResult = _frmShareSelection.ShowDialog()
                ' Nothing is added unless the dialog returns OK. Either way, the dialog is
                ' disposed afterwards.
                If dlgResult = Windows.Forms.DialogResult.OK Then
                    If _frmShareSelection.SelectedButtonIndex = 0 Then
                        'Manually entered option
                        If _frmShareSelection.SpecificSharesRadio.Checked = True Then
                            ' The manually typed path is trimmed before the duplicate check, so "
                            ' \\srv\share " and "\\srv\share" are compared as the same text.
                            strSharePath = Trim(_frmShareSelection.DomainComboBox.Text)
                            ' On a duplicate, the user is warned and the dialog is disposed here
                            ' because Exit Sub skips the disposal further down. UpdateButtonStates
                            ' still runs from the Finally block.
                            If NtfsSecurityReports.ReportHelpers.ListItemPresentBR(GridFolderList, strSharePath) Then
                                MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, GStr_MsgCap)
                                _frmShareSelection.Dispose()
                                Exit Sub
                            End If
                            AddShareRow(GridFolderList, strSharePath, _selectedShares, _frmShareSelection.DomainName)
                            'Selected from domain network view option
                        ElseIf _frmShareSelection.AllSharesRadio.Checked = True Then
                            ' The host shares picked in the domain view are added one row each
                            ' through AddItemsToListView.
                            Dim selectedHostShareInfo As List(Of HostShareInfo) = _frmShareSelection.mHostShareInfo
                            AddItemsToListView(selectedHostShareInfo)
                        End If
                    ElseIf _frmShareSelection.SelectedButtonIndex = 1 Then
                        'Selected folders or FQDN
                        For Each selectedRows As DataGridViewRow In _frmShareSelection.ShareGrid.Rows
                            ' Each row of the picker's ShareGrid supplies its path from cell 0 and
                            ' passes its Tag as the domain argument of AddShareRow.
                            AddShareRow(GridFolderList, selectedRows.Cells(0).Value, _selectedShares, selectedRows.Tag)
                        Next
                    ElseIf _frmShareSelection.SelectedButtonIndex = 3 Then
                        'Collect selected searched shares
                        _collectedTreeView = _frmShareSelection.FavoritesTree
                        ' Index 3 and index 2 differ only in which picker tree is stored. The tree
                        ' goes into _collectedTreeView before the process named
                        ' "CollectSelectedShares" is started.
                        objStatusUpdater.StartProcess(Nothing, "CollectSelectedShares", Nothing)
                    ElseIf _frmShareSelection.SelectedButtonIndex = 2 Then
                        _collectedTreeView = _frmShareSelection.PermissionTree
                        objStatusUpdater.StartProcess(Nothing, "CollectSelectedShares", Nothing)
                    End If
                End If
                ' The picker is disposed whatever the dialog result was, then UpdateButtonStates
                ' refreshes the buttons for the new row count.
                _frmShareSelection.Dispose()
                _frmShareSelection = Nothing
                UpdateButtonStates()
            End If
        Catch ex As Exception
            ' Errors are logged through the VB Err object under this handler's log name and are
            ' not shown to the user.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "grdFolders_CellContentClick")
        Finally
            UpdateButtonStates()
        End Try
    End Sub

    ''' <summary>
    ''' Handles clicks in the search account grid. Column 2 removes a row, and the placeholder text
    ''' in column 0 opens the user picker. Row 0 is never removed.
    ''' </summary>
    Private Sub HandleSelectedAccountsCellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridSearchResults.CellContentClick
        Dim dlgResult As DialogResult
        dlgResult = New DialogResult()

        Dim LstIndex As Integer

        Dim _frmUserSelection As frmUserSelection
        Dim mRow As DataGridViewRow
        Dim accountName As String


        Try
            If e.RowIndex = -1 Then Exit Sub

            If e.ColumnIndex = 2 Then
                'Remove
                If e.RowIndex = 0 Then Exit Sub
                ' Removal needs more than one row, so the grid is never emptied by this handler.
                If GridSearchResults.Rows.Count > 1 Then
                    GridSearchResults.Rows.RemoveAt(e.RowIndex)
                End If
                If GridSearchResults.Rows.Count = 0 Then
                    cmdCancel.Enabled = False
                End If
            ElseIf e.ColumnIndex = 0 And GridSearchResults.Rows(e.RowIndex).Cells(0).Value = "Click here to add user or group accounts" Then

                _frmUserSelection = New frmUserSelection()

                dlgResult = _frmUserSelection.ShowDialog()
                If dlgResult = Windows.Forms.DialogResult.OK Then
                    ' Index 0 adds the accounts listed in the picker's grid at once. Indexes 1 and
                    ' 2 store a picker tree and start the "CollectSelectedUsers" process instead.
                    If _frmUserSelection.SelectedButtonIndex = 0 Then
                        For Each mRow In _frmUserSelection.SelectedAccountsGrid.Rows
                            accountName = mRow.Cells(0).Value
                            ' New accounts are stored in lower case. Their column 2 cell becomes a
                            ' blue, underlined "Remove" link in Tahoma 9, which the hover and
                            ' click handlers look for.
                            If NtfsSecurityReports.ReportHelpers.ListItemPresentBR(GridSearchResults, accountName) = False Then
                                LstIndex = GridSearchResults.Rows.Add()
                                GridSearchResults.Rows.Item(LstIndex).Cells(0).Value = LCase(accountName)
                                GridSearchResults.Rows.Item(LstIndex).Cells(2).Value = "Remove"
                                GridSearchResults.Rows.Item(LstIndex).Cells(2).Style.ForeColor = Drawing.Color.Blue
                                GridSearchResults.Rows.Item(LstIndex).Cells(2).Style.Font = New Drawing.Font("Tahoma", 9, FontStyle.Underline)
                            Else
                                ' A duplicate is reported and skipped, and the loop goes on with
                                ' the remaining picked accounts.
                                MessageBox.Show(mGlob.Quotes(accountName) & " already exists in the list.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                            ' Selection is cleared after each picked account, so no newly added
                            ' row is left selected.
                            GridSearchResults.ClearSelection()
                        Next
                    ElseIf _frmUserSelection.SelectedButtonIndex = 2 Then
                        'Advanced Search Treeview
                        _collectedTreeView = _frmUserSelection.ScanProfilesTree
                        objStatusUpdater.StartProcess(Nothing, "CollectSelectedUsers", Nothing)
                    ElseIf _frmUserSelection.SelectedButtonIndex = 1 Then
                        'Selected from network
                        _collectedTreeView = _frmUserSelection.UserDomainTree
                        objStatusUpdater.StartProcess(Nothing, "CollectSelectedUsers", Nothing)
                    End If

                End If
                ' The picker is disposed on every path that opened it, whatever the dialog result
                ' was.
                _frmUserSelection.Dispose()
                _frmUserSelection = Nothing
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "grdSelectedAccounts_CellContentClick")
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the search account handler, but for the ACL account grid. The tree-based
    ''' choices start "CollectSelectedUsersForACL" instead of "CollectSelectedUsers".
    ''' </summary>
    Private Sub HandleAclAccountsCellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridAccountList.CellContentClick
        Dim dlgResult As DialogResult
        dlgResult = New DialogResult()

        Dim LstIndex As Integer
        Dim _frmUserSelection As frmUserSelection
        Dim mRow As DataGridViewRow
        Dim accountName As String


        Try
            If e.RowIndex = -1 Then Exit Sub

            If e.ColumnIndex = 2 Then
                'Remove
                If e.RowIndex = 0 Then Exit Sub
                ' As in the other grids, a row is removed only while more than one row remains.
                If GridAccountList.Rows.Count > 1 Then
                    GridAccountList.Rows.RemoveAt(e.RowIndex)
                End If
                If GridAccountList.Rows.Count = 0 Then
                    cmdCancel.Enabled = False
                End If
            ElseIf e.ColumnIndex = 0 And GridAccountList.Rows(e.RowIndex).Cells(0).Value = "Click here to add user or group accounts" Then

                _frmUserSelection = New frmUserSelection()

                dlgResult = _frmUserSelection.ShowDialog()
                If dlgResult = Windows.Forms.DialogResult.OK Then
                    'Manually entered/browsed option
                    If _frmUserSelection.SelectedButtonIndex = 0 Then
                        For Each mRow In _frmUserSelection.SelectedAccountsGrid.Rows
                            accountName = mRow.Cells(0).Value
                            ' The duplicate check runs on the picked name. If it is new, the name
                            ' is added in lower case with a styled "Remove" link in column 2.
                            If NtfsSecurityReports.ReportHelpers.ListItemPresentBR(GridAccountList, accountName) = False Then
                                LstIndex = GridAccountList.Rows.Add()
                                GridAccountList.Rows.Item(LstIndex).Cells(0).Value = LCase(accountName)
                                GridAccountList.Rows.Item(LstIndex).Cells(2).Value = "Remove"
                                GridAccountList.Rows.Item(LstIndex).Cells(2).Style.ForeColor = Drawing.Color.Blue
                                GridAccountList.Rows.Item(LstIndex).Cells(2).Style.Font = New Drawing.Font("Tahoma", 9, FontStyle.Underline)
                            Else
                                MessageBox.Show(mGlob.Quotes(accountName) & " already exists in the list.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                        Next
                        ' Here the selection is cleared once, after all picked accounts are added,
                        ' rather than per row.
                        GridAccountList.ClearSelection()
                        'User selected advanced search users
                    ElseIf _frmUserSelection.SelectedButtonIndex = 2 Then
                        'Advanced search treeview
                        _collectedTreeView = _frmUserSelection.ScanProfilesTree
                        objStatusUpdater.StartProcess(Nothing, "CollectSelectedUsersForACL", Nothing)
                    ElseIf _frmUserSelection.SelectedButtonIndex = 1 Then
                        'Selected from network
                        _collectedTreeView = _frmUserSelection.UserDomainTree
                        objStatusUpdater.StartProcess(Nothing, "CollectSelectedUsersForACL", Nothing)
                    End If
                End If
                _frmUserSelection.Dispose()
                _frmUserSelection = Nothing
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "grdACLSelectedAccounts_CellContentClick")
        End Try
    End Sub

    ''' <summary>
    ''' Pressing Enter in the search filter box runs AddAccountToList, with ButtonLoadProfile passed
    ''' as the sender, the same as if that button had been used.
    ''' </summary>
    Private Sub HandleEnterKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextSearchFilter.KeyDown
        If e.KeyValue = Keys.Enter Then
            AddAccountToList(ButtonLoadProfile, New EventArgs())
        End If
    End Sub

    ''' <summary>
    ''' Restores the normal cursor when the pointer leaves a cell, so a hand cursor set by the
    ''' mouse-move handler does not linger.
    ''' </summary>
    Private Sub ResetFoldersGridCursor(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridFolderList.CellMouseLeave
        GridFolderList.Cursor() = Cursors.Default
    End Sub

    ''' <summary>
    ''' Shows a hand cursor only over cells that the click handler acts on: the placeholder text in
    ''' column 0 and the link texts in columns 3 and 4. Any other cell gets the default cursor.
    ''' </summary>
    Private Sub HandleFoldersCellMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles GridFolderList.CellMouseMove
        Try

            ' Header cells report row -1 and are ignored.
            If e.RowIndex = -1 Then Exit Sub

            If e.ColumnIndex = 0 Then
                If GridFolderList.Rows(e.RowIndex).Cells(0).Value = "Click here to add server or shared folder" Then
                    GridFolderList.Cursor() = Cursors.Hand
                Else
                    GridFolderList.Cursor() = Cursors.Default
                End If
            ElseIf e.ColumnIndex = 3 Then
                If GridFolderList.Rows(e.RowIndex).Cells(3).Value = "Edit..." Or GridFolderList.Rows(e.RowIndex).Cells(4).Value = "Remove" Then
                    GridFolderList.Cursor() = Cursors.Hand
                Else
                    GridFolderList.Cursor() = Cursors.Default
                End If
            ElseIf e.ColumnIndex = 4 Then
                If GridFolderList.Rows(e.RowIndex).Cells(4).Value = "Remove" Then
                    GridFolderList.Cursor() = Cursors.Hand
                Else
                    GridFolderList.Cursor() = Cursors.Default
                End If
            Else
                GridFolderList.Cursor() = Cursors.Default
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "grdFolders_CellMouseMove")
        End Try
    End Sub

    ''' <summary>
    ''' Adds one folder grid row per HostShareInfo, passing its share path and domain to
    ''' AddShareRow. If an exception occurs partway, the rows already added stay and the error
    ''' message is logged.
    ''' </summary>
    Private Sub AddItemsToListView(ByVal hostShareInfoCol As List(Of HostShareInfo))
        'This function adds the files/folders seleted by the end user into the datagridview
        Dim hashtableItem As ListViewItem = Nothing
        Dim _collectionindex As New List(Of Integer)

        Try
            'add all the selected nodes to the datagridview
            For Each item As HostShareInfo In hostShareInfoCol
                AddShareRow(GridFolderList, item.SharePath, _selectedShares, item.DomainName)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "AddItemsToListView")
        End Try
    End Sub
    ''' <summary>
    ''' Walks every top-level node of the tree and adds each checked node's text as a share row with
    ''' an empty domain. Every node is then searched for checked descendants, even when the node
    ''' itself is unchecked. Any exception is swallowed, so rows added before the failure remain.
    ''' </summary>
    Public Sub CollectSelectedSharesFromTreeview(ByRef tvwEnterprise As TreeView)
        Dim node As TreeNode
        Try
            For Each node In tvwEnterprise.Nodes
                If node.Checked Then
                    AddShareRow(GridFolderList, node.Text, _selectedShares, "")
                End If
                ' Recursion runs for unchecked nodes too, so a checked share under an unchecked
                ' server is still collected.
                SearchSubSelectedSharesFromTreeview(node)
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Depth-first helper for CollectSelectedSharesFromTreeview. A parent's row is added before the
    ''' rows of its children, so grid order follows the tree's pre-order.
    ''' </summary>
    Public Sub SearchSubSelectedSharesFromTreeview(ByRef presentNode As TreeNode)
        Dim node As TreeNode
        Try
            If presentNode.Nodes.Count > 0 Then
                For Each node In presentNode.Nodes
                    If node.Checked Then
                        AddShareRow(GridFolderList, node.Text, _selectedShares, "")
                    End If
                    SearchSubSelectedSharesFromTreeview(node)
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ResetSelectedAccountsGridCursor(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridSearchResults.CellMouseLeave
        GridSearchResults.Cursor() = Cursors.Default
    End Sub

    Private Sub HandleSelectedAccountsCellMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles GridSearchResults.CellMouseMove
        Try

            If e.RowIndex = -1 Then Exit Sub

            If e.ColumnIndex = 0 Then
                If GridSearchResults.Rows(e.RowIndex).Cells(0).Value = "Click here to add user or group accounts" Then
                    GridSearchResults.Cursor() = Cursors.Hand
                Else
                    GridSearchResults.Cursor() = Cursors.Default
                End If
            ElseIf e.ColumnIndex = 2 Then
                If GridSearchResults.Rows(e.RowIndex).Cells(2).Value = "Remove" Then
                    GridSearchResults.Cursor() = Cursors.Hand
                Else
                    GridSearchResults.Cursor() = Cursors.Default
                End If
            Else
                GridSearchResults.Cursor() = Cursors.Default
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "grdSelectedAccounts_CellMouseMove")
        End Try
    End Sub


    Private Sub ResetAclAccountsGridCursor(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles GridAccountList.CellMouseLeave
        GridAccountList.Cursor() = Cursors.Default
    End Sub

    Private Sub HandleAclAccountsCellMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles GridAccountList.CellMouseMove
        Try
            If e.RowIndex = -1 Then Exit Sub

            If e.ColumnIndex = 0 Then
                If GridAccountList.Rows(e.RowIndex).Cells(0).Value = "Click here to add user or group accounts" Then
                    GridAccountList.Cursor() = Cursors.Hand
                Else
                    GridAccountList.Cursor() = Cursors.Default
                End If
            ElseIf e.ColumnIndex = 2 Then
                If GridAccountList.Rows(e.RowIndex).Cells(2).Value = "Remove" Then
                    GridAccountList.Cursor() = Cursors.Hand
                Else
                    GridAccountList.Cursor() = Cursors.Default
                End If
            Else
                GridAccountList.Cursor() = Cursors.Default
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "grdACLSelectedAccounts_CellMouseMove")
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' If any selected row in the ACL account grid is the placeholder row, the whole selection is
    ''' cleared so the placeholder never appears selected. The clear raises SelectionChanged again,
    ''' but then nothing is selected and the handler does nothing.
    ''' </summary>
    Private Sub ClearAclAccountsRowsSelection(sender As Object, e As EventArgs) Handles GridAccountList.SelectionChanged
        Try
            Dim dGridRow As DataGridViewRow
            Dim isSelectedRow As Boolean
            For Each dGridRow In Me.GridAccountList.SelectedRows
                If dGridRow.Cells(0).Value = "Click here to add user or group accounts" Then
                    isSelectedRow = True
                End If
            Next
            If isSelectedRow = True Then Me.GridAccountList.ClearSelection()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same placeholder guard as above, applied to the search account grid.
    ''' </summary>
    Private Sub ClearSelectedAccountsRowsSelection(sender As Object, e As EventArgs) Handles GridSearchResults.SelectionChanged
        Try
            Dim dGridRow As DataGridViewRow
            Dim isSelectedRow As Boolean
            For Each dGridRow In Me.GridSearchResults.SelectedRows
                If dGridRow.Cells(0).Value = "Click here to add user or group accounts" Then
                    isSelectedRow = True
                End If
            Next
            If isSelectedRow = True Then Me.GridSearchResults.ClearSelection()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same placeholder guard, applied to the folder grid with its own placeholder text.
    ''' </summary>
    Private Sub ClearFoldersRowsSelection(sender As Object, e As EventArgs) Handles GridFolderList.SelectionChanged
        Try
            Dim dGridRow As DataGridViewRow
            Dim isSelectedRow As Boolean
            For Each dGridRow In Me.GridFolderList.SelectedRows
                If dGridRow.Cells(0).Value = "Click here to add server or shared folder" Then
                    isSelectedRow = True
                End If
            Next
            If isSelectedRow = True Then Me.GridFolderList.ClearSelection()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Scans the top-level nodes of the tree for nodes whose ImageKey is "checked1" and whose Tag
    ''' is neither "server" nor "scanserver". Then it hands every top-level node to
    ''' SearchSharesSubNodesUsers1 with the same flags. Entries are added to _accountsByServer only
    ''' when blnIsCanelled is False.
    ''' </summary>
    Public Sub CollectSelectedUsers1(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean, Optional ByVal IsDACL As Boolean = False)
        Dim servershare As String = String.Empty
        Dim strOldServerPath As String = String.Empty
        Dim fqdnStr As String
        Dim blnserver As Boolean = False
        Dim stI As Integer = 0
        Dim listOulist As List(Of String)
        Try
            For Each nodeTree As TreeNode In trvShareFolder.Nodes
                If Not nodeTree Is Nothing And nodeTree.ImageKey = "checked1" And Not (nodeTree.Tag = "server" Or nodeTree.Tag = "scanserver") Then
                    strOldServerPath = nodeTree.Tag
                End If
                If nodeTree.ImageKey = "checked1" And Not (nodeTree.Tag = "server" Or nodeTree.Tag = "scanserver") Then
                    servershare = nodeTree.Tag
                    ' The marker prefix is removed from the tag and the result trimmed to form the
                    ' first list entry. The raw tag must still begin with the marker for the node
                    ' to be recorded.
                    fqdnStr = servershare.Replace("*$^&@", "").Trim
                    If blnIsCanelled = False Then
                        If Not String.IsNullOrEmpty(servershare) AndAlso servershare.StartsWith("*$^&@") Then
                            ' Keyed by the node's display text, so a second node with the same
                            ' text is skipped rather than raising a duplicate-key error. The value
                            ' list holds the stripped tag, then the parent node's text, or an
                            ' empty string for a root node.
                            If _accountsByServer.ContainsKey(nodeTree.Text) = False Then
                                listOulist = New List(Of String)
                                listOulist.Add(fqdnStr)
                                listOulist.Add(If(nodeTree.Parent Is Nothing, String.Empty, nodeTree.Parent.Text))
                                _accountsByServer.Add(nodeTree.Text, listOulist)
                            End If
                        End If
                    End If
                End If
                ' Runs for every top-level node, whether or not it was recorded above.
                SearchSharesSubNodesUsers1(nodeTree, blnIsCanelled, blnCollect, IsDACL)
            Next

        Catch ex As Exception
            ' Errors are logged, and entries added to _accountsByServer before the failure remain.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "CollectSelectedUsers1")
        End Try
    End Sub

End Class
End Namespace
