' Fills and edits the wizard's two selection grids, one for shared folders and one for user or
' group accounts. Each grid keeps a placeholder row whose first cell holds a fixed "Click here to
' add…" text. Clicking that cell opens a picker dialog, while blue underlined "Edit..." and
' "Remove" cells act as links. Accounts can also be preloaded from a saved report's accounts table
' through either an ADODB Access connection or the helper-managed backend connection. Tree-based
' picks are stored in _selectionTree and handed to objStatusUpdater by method name, and a tree
' walk gathers marked nodes into _accountsByServer.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmBRWizardForPermission
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads every accounts-table row for strReportID and appends each name to column 0 of
    ''' objListView, with a "Remove" link in column 2. Names already in the grid are skipped, and so
    ''' is the "Same as parent" entry in any letter case. Opening and closing go through the helper
    ''' pair that matches the configured backend. Errors are logged, not rethrown, so rows added
    ''' before a failure stay in the grid.
    ''' </summary>
    Public Sub LoadSelectedAccountsListToListView(ByRef objListView As DataGridView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String, ByVal strResName As String)
        Dim blnOK As Boolean
        Dim objConn As Object = Nothing
        Dim objRs As Object = Nothing
        Dim intRow As Integer = Nothing
        Dim blnRSOpen As Boolean
        blnOK = False
        blnRSOpen = False
        Try
            ' The Access path creates the late-bound ADODB connection here; the other path leaves
            ' creation to OpenDBConnectionEx.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConn = CreateObject("ADODB.Connection")
                blnOK = ReportHelpers.OpenConnection(objConn, strDBName)
            Else
                blnOK = ReportHelpers.OpenDBConnectionEx(objConn, strDBName)
            End If
            If blnOK = True Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objRs = CreateObject("ADODB.Recordset")
                    ' The report id goes through mGlob.Quotes before it is joined into the SQL
                    ' text; a forward-only cursor is enough because the rows are read once, in
                    ' order.
                    blnRSOpen = ReportHelpers.OpenRecordSet(objRs, "Select * from [tblAccountsList] where [Reportid]= " & mGlob.Quotes(strReportID), objConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else
                    ' For non-Access backends the table name is built as the GetSQLTablesName
                    ' prefix, then strResName, then "tblAccountsList".
                    blnRSOpen = mGlob.OpenRecordsetEx(objConn, objRs, "Select * from [" & ADConnectionManager.GetSQLTablesName & strResName & "tblAccountsList] where [Reportid]= " & mGlob.Quotes(strReportID))
                End If
                If blnRSOpen = True Then
                    Do Until objRs.Eof
                        ' Because this uses And, both tests always run for each row; a row is
                        ' added only when the name is absent from the grid and is not "Same as
                        ' parent".
                        If ReportHelpers.ListItemPresentBR(objListView, objRs("Account Name").Value) = False And (Not String.Equals(objRs("Account Name").Value, "Same as parent", StringComparison.InvariantCultureIgnoreCase)) Then
                            intRow = objListView.Rows.Add()
                            objListView.Rows(intRow).Cells(0).Value = objRs("Account Name").Value
                            ' Column 2 is styled like a hyperlink; the account grid's click
                            ' handler removes the row when this column is clicked, and its
                            ' mouse-move handler shows a hand cursor over "Remove".
                            objListView.Rows(intRow).Cells(2).Value = "Remove"
                            objListView.Rows(intRow).Cells(2).Style.ForeColor = Color.Blue
                            objListView.Rows(intRow).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                        End If
                        objRs.MoveNext()
                    Loop
                    ' The recordset is closed only when it opened, and it is closed with the
                    ' helper that matches the one that opened it.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(objRs, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(objRs)
                    End If
                End If
                ' This runs only when the connection opened, so a failed open has nothing to
                ' close.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objConn)
                Else
                    ReportHelpers.CloseDBConnectionEx(objConn)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "LoadSelectedAccountsListToListView")
        End Try
    End Sub
#Region "Confirmation Tab - Modes Tab"

#End Region

#Region " Report Permissions Tab Code "

    Private Sub HandleFolderGridRefresh(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    ''' <summary>
    ''' Folder grid columns: 0 share path (or the placeholder), 1 include-subfolders flag, 2
    ''' subfolder level, 3 "Edit...", 4 "Remove". A click on column 3 edits the row, a click on
    ''' column 4 removes rows, and a click on the placeholder's column 0 adds shares. Any click on a
    ''' real row index ends with UpdateControlStates.
    ''' </summary>
    Private Sub HandleFolderCellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grdFolders.CellClick
        Dim strSharePath As String = ""
        Dim strDomain As String = ""
        Dim objRs As Object = Nothing
        Dim objShareList As New Collection
        grdFolders.Focus()
        Try
            If e.RowIndex <> -1 Then
                If e.ColumnIndex = 3 Then
                    ' The placeholder row cannot be edited.
                    If Not grdFolders.Rows(e.RowIndex).Cells(0).Value = "Click here to add server or shared folder" Then
                        Dim GenObj As New SharedFolderInfo
                        GenObj.SharedFolderName = grdFolders.Rows(e.RowIndex).Cells(0).Value
                        GenObj.IncludeSubFolders = grdFolders.Rows(e.RowIndex).Cells(1).Value
                        ' Both "All" and "Not Applicable" map to level 0; any other text is
                        ' converted implicitly, so a cell holding "3" gives level 3.
                        If grdFolders.Rows(e.RowIndex).Cells(2).Value = "All" Or grdFolders.Rows(e.RowIndex).Cells(2).Value = "Not Applicable" Then
                            GenObj.SubFolderLevel = 0
                        Else
                            GenObj.SubFolderLevel = grdFolders.Rows(e.RowIndex).Cells(2).Value
                        End If
                        ' The options dialog gets the row's current values together with
                        ' _selectedShares and the folder grid itself.
                        GenObj.SharedFoldersListCollection = Me._selectedShares
                        GenObj.SourceSharedFoldersDataGridView = grdFolders
                        frmFolderOptions.gSharedFolderInfo = GenObj
                        frmFolderOptions.ShowDialog()
                        ' Clearing the default form instance after the modal dialog closes means
                        ' the next edit gets a new form rather than one still holding the previous
                        ' row's state.
                        frmFolderOptions = Nothing
                    End If
                ElseIf e.ColumnIndex = 4 Then
                    If Not grdFolders.Rows(e.RowIndex).Cells(0).Value = "Click here to add server or shared folder" Then
                        ' With a selection, every selected row is removed, not only the clicked
                        ' one; with none, only the clicked row goes. The selection handler never
                        ' lets the placeholder stay selected, so it is not removed this way.
                        If grdFolders.Rows.Count > 0 Then
                            If grdFolders.SelectedRows.Count > 0 Then
                                For Each objRow As DataGridViewRow In grdFolders.SelectedRows
                                    grdFolders.Rows.Remove(objRow)
                                Next
                            Else
                                grdFolders.Rows.RemoveAt(e.RowIndex)
                                grdFolders.ClearSelection()
                            End If
                        End If
                    End If
                ElseIf e.ColumnIndex = 0 And grdFolders.Rows(e.RowIndex).Cells(0).Value = "Click here to add server or shared folder" Then
                    ReportHelpers.IsInputAlreadyGiven = True
                    Dim frmEdit As New frmShareSelection
                    frmShareSelection.blnNotEnumerateShare = True
                    Dim dlg As DialogResult = Nothing
                    grdFolders.ClearSelection()
                    dlg = frmEdit.ShowDialog()
                    If dlg = DialogResult.OK Then
                        ' The picker's SelectedButtonIndex chooses the source: 0 is either a typed
                        ' path or all shares found for a host, 1 is the rows of its share grid,
                        ' and 2 and 3 are checked trees processed in the background.
                        If frmEdit.SelectedButtonIndex = 0 Then
                            If frmEdit.SpecificSharesRadio.Checked = True Then
                                Dim Path As String
                                Path = Trim(frmEdit.DomainComboBox.Text)
                                ' On a duplicate path a warning is shown and Exit Sub returns
                                ' before UpdateControlStates runs.
                                If ReportHelpers.ListItemPresentBR(grdFolders, Path) Then
                                    MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                    Exit Sub
                                Else
                                    AddShareRow(grdFolders, Path, Me._selectedShares, frmEdit.DomainName)
                                End If
                            ElseIf frmEdit.AllSharesRadio.Checked = True Then
                                Dim hostshareInfoList As List(Of HostShareInfo) = frmEdit.mHostShareInfo
                                AddItemsToListView(hostshareInfoList)
                            End If
                        ElseIf frmEdit.SelectedButtonIndex = 1 Then
                            ' Each picked row supplies its path from cell 0 and its domain from
                            ' the row Tag.
                            For Each objItem As DataGridViewRow In frmEdit.ShareGrid.Rows
                                AddShareRow(grdFolders, objItem.Cells(0).Value, Me._selectedShares, objItem.Tag)
                            Next
                        ElseIf frmEdit.SelectedButtonIndex = 3 Then
                            ' StartProcess receives only a method name, so the chosen tree is
                            ' handed over through the _selectionTree field.
                            Me._selectionTree = frmEdit.FavoritesTree
                            objStatusUpdater.StartProcess(Nothing, "CollectSelectedShares", Nothing)
                        ElseIf frmEdit.SelectedButtonIndex = 2 Then
                            Me._selectionTree = frmEdit.PermissionTree
                            objStatusUpdater.StartProcess(Nothing, "CollectSelectedShares", Nothing)
                        End If
                    End If
                    frmEdit = Nothing
                End If
                UpdateControlStates()
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "grdFolders_CellContentClick")
        End Try
    End Sub

    ''' <summary>
    ''' Restores the normal cursor when the pointer leaves a cell, undoing any hand cursor set on
    ''' mouse move.
    ''' </summary>
    Private Sub HandleFolderCellLeave(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grdFolders.CellMouseLeave
        grdFolders.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Shows a hand cursor over link-like cells: the placeholder text in column 0, column 4 when it
    ''' reads "Remove", and column 3 when either column 3 reads "Edit..." or column 4 reads
    ''' "Remove". Header row moves (index -1) leave the cursor unchanged.
    ''' </summary>
    Private Sub HandleFolderCellMouseMove(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles grdFolders.CellMouseMove
        Try
            If e.RowIndex <> -1 Then
                If e.ColumnIndex = 0 Then
                    If grdFolders.Rows(e.RowIndex).Cells(0).Value = "Click here to add server or shared folder" Then
                        grdFolders.Cursor = Cursors.Hand
                    Else
                        grdFolders.Cursor = Cursors.Default
                    End If
                ElseIf e.ColumnIndex = 3 Then
                    If grdFolders.Rows(e.RowIndex).Cells(3).Value = "Edit..." Or grdFolders.Rows(e.RowIndex).Cells(4).Value = "Remove" Then
                        grdFolders.Cursor = Cursors.Hand
                    Else
                        grdFolders.Cursor = Cursors.Default
                    End If
                ElseIf e.ColumnIndex = 4 Then
                    If grdFolders.Rows(e.RowIndex).Cells(4).Value = "Remove" Then
                        grdFolders.Cursor = Cursors.Hand
                    Else
                        grdFolders.Cursor = Cursors.Default
                    End If
                Else
                    grdFolders.Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "grdFolders_CellMouseMove")
        End Try
    End Sub

    ''' <summary>
    ''' If the selection includes the placeholder row, the whole selection is cleared, so the
    ''' placeholder can never stay selected. Errors here are ignored without logging.
    ''' </summary>
    Private Sub HandleFolderSelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles grdFolders.SelectionChanged
        Dim blnFound As Boolean
        Dim i As DataGridViewRow
        Try
            For Each i In grdFolders.SelectedRows
                If i.Cells(0).Value = "Click here to add server or shared folder" Then
                    blnFound = True
                End If
            Next
            If blnFound = True Then
                grdFolders.ClearSelection()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Account grid clicks: column 2 removes the row, and column 0 on the placeholder opens the
    ''' user picker. Removal happens only while more than one row exists, so the last remaining row
    ''' is never removed. For example, with the placeholder plus one account, clicking that
    ''' account's Remove leaves only the placeholder.
    ''' </summary>
    Private Sub HandleSelectedAccountCellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grdSelectedAccounts.CellClick
        Dim dlg As DialogResult = Nothing
        Dim intRow As Integer
        Dim strAccountName As String
        Try
            If e.RowIndex <> -1 Then
                If e.ColumnIndex = 2 Then
                    If Not grdSelectedAccounts.Rows(e.RowIndex).Cells(0).Value = "Click here to add user or group accounts" Then
                        If grdSelectedAccounts.Rows.Count > 1 Then
                            grdSelectedAccounts.Rows.RemoveAt(e.RowIndex)
                        End If
                    End If
                ElseIf e.ColumnIndex = 0 And grdSelectedAccounts.Rows(e.RowIndex).Cells(0).Value = "Click here to add user or group accounts" Then
                    Dim frmEdit As New frmUserSelection
                    dlg = frmEdit.ShowDialog()
                    If dlg = DialogResult.OK Then
                        If frmEdit.SelectedButtonIndex = 0 Then
                            ' Button 0 copies each picked account into the grid, stored
                            ' lower-cased, so "CORP\Staff" becomes "corp\staff"; the duplicate
                            ' check is made with the name as picked.
                            For Each objItem As DataGridViewRow In frmEdit.SelectedAccountsGrid.Rows
                                strAccountName = objItem.Cells(0).Value
                                If ReportHelpers.ListItemPresentBR(grdSelectedAccounts, strAccountName) = False Then
                                    intRow = grdSelectedAccounts.Rows.Add()
                                    grdSelectedAccounts.Rows(intRow).Cells(0).Value = LCase(strAccountName)
                                    grdSelectedAccounts.Rows(intRow).Cells(2).Value = "Remove"
                                    grdSelectedAccounts.Rows(intRow).Cells(2).Style.ForeColor = Color.Blue
                                    grdSelectedAccounts.Rows(intRow).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                Else
                                    ' Each duplicate gets its own message, and the loop goes on
                                    ' with the remaining accounts.
                                    Dim strMessage As String
                                    strMessage = mGlob.Quotes(strAccountName) + " already exists in the list."
                                    MessageBox.Show(strMessage, mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                End If
                            Next
                            grdSelectedAccounts.ClearSelection()
                        ElseIf frmEdit.SelectedButtonIndex = 2 Then
                            Me._selectionTree = frmEdit.ScanProfilesTree
                            objStatusUpdater.StartProcess(Nothing, "CollectSelectedUsers", Nothing)
                        ElseIf frmEdit.SelectedButtonIndex = 1 Then
                            Me._selectionTree = frmEdit.UserDomainTree
                            objStatusUpdater.StartProcess(Nothing, "CollectSelectedUsers", Nothing)
                        End If
                    End If
                    frmEdit = Nothing
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "grdSelectedAccounts_CellContentClick")
        End Try
    End Sub


    Private Sub HandleSelectedAccountCellLeave(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grdSelectedAccounts.CellMouseLeave
        grdSelectedAccounts.Cursor = Cursors.Default
    End Sub
    Private Sub HandleSelectedAccountCellMouseMove(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles grdSelectedAccounts.CellMouseMove
        Try
            If e.RowIndex <> -1 Then
                If e.ColumnIndex = 0 Then
                    If grdSelectedAccounts.Rows(e.RowIndex).Cells(0).Value = "Click here to add user or group accounts" Then
                        grdSelectedAccounts.Cursor = Cursors.Hand
                    Else
                        grdSelectedAccounts.Cursor = Cursors.Default
                    End If
                ElseIf e.ColumnIndex = 2 Then
                    If grdSelectedAccounts.Rows(e.RowIndex).Cells(2).Value = "Remove" Then
                        grdSelectedAccounts.Cursor = Cursors.Hand
                    Else
                        grdSelectedAccounts.Cursor = Cursors.Default
                    End If
                Else
                    grdSelectedAccounts.Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "grdSelectedAccounts_CellMouseMove")
        End Try
    End Sub

    Private Sub HandleSelectedAccountSelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles grdSelectedAccounts.SelectionChanged
        Dim blnFound As Boolean
        Dim i As DataGridViewRow
        Try
            For Each i In grdSelectedAccounts.SelectedRows
                If i.Cells(0).Value = "Click here to add user or group accounts" Then
                    blnFound = True
                End If
            Next
            If blnFound = True Then
                grdSelectedAccounts.ClearSelection()
            End If
        Catch ex As Exception
        End Try
    End Sub


#Region "Shared Management"
#Region "Shared Folders Selected Tab - Shared Folders List Displaying Functions and Events"
    ''' <summary>
    ''' Sends each host share to AddShareRow with its path and domain, in list order. An exception
    ''' stops the loop, so later shares are not added, and it is logged with ex.Message.
    ''' </summary>
    Private Sub AddItemsToListView(ByVal hostShareInfos As List(Of HostShareInfo))

        Dim Index As List(Of Integer)
        Dim item As ListViewItem = Nothing
        Index = New List(Of Integer)
        Try
            For Each shareInfo As HostShareInfo In hostShareInfos
                AddShareRow(grdFolders, shareInfo.SharePath, Me._selectedShares, shareInfo.DomainName)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "AddItemsToListView")
        End Try

    End Sub

#End Region
#End Region

#End Region

    ''' <summary>
    ''' Double-clicking any node except the "Permissions" node or a root node selects it and moves
    ''' the wizard on, just as the next-step action does.
    ''' </summary>
    Private Sub HandleTreeNodeMouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwBuiltinReport.NodeMouseDoubleClick

        Try
            If Not e.Node.Text = "Permissions" And Not IsNothing(e.Node.Parent) Then
                Me.tvwBuiltinReport.SelectedNode = e.Node
                GoToNextStep(sender, e)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "tvwBuiltinReport_NodeMouseDoubleClick")
        End Try
    End Sub

    ''' <summary>
    ''' Walks the top-level nodes of the tree. A node counts as picked when its ImageKey is
    ''' "checked1" and its Tag is neither "server" nor "scanserver". If the walk is not cancelled
    ''' and the Tag begins with the "*$^&amp;@" marker, _accountsByServer gets an entry keyed by the
    ''' node text. Its value is a two-item list: the Tag without the marker, then the parent node's
    ''' text. The first node seen for a given text wins, and later ones are ignored.
    ''' </summary>
    Public Sub CollectSelectedUsers1(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim numOfNodes As Boolean
        Dim intfind As Integer
        Dim value As String
        Dim selectedRoot As String = String.Empty
        Dim selectedShare As String = String.Empty
        Dim objCurrentNode As TreeNode
        numOfNodes = False
        intfind = 0

        Try
            For Each objCurrentNode In trvShareFolder.Nodes
                If objCurrentNode IsNot Nothing And objCurrentNode.ImageKey = "checked1" And Not (objCurrentNode.Tag = "server" Or objCurrentNode.Tag = "scanserver") Then
                    selectedShare = objCurrentNode.Tag
                End If
                If (objCurrentNode.ImageKey = "checked1") And Not (objCurrentNode.Tag = "server" Or objCurrentNode.Tag = "scanserver") Then
                    selectedRoot = objCurrentNode.Tag
                    ' Replace removes every copy of the marker before trimming, so a Tag of "*$^&@
                    ' alpha " gives "alpha".
                    value = selectedRoot.Replace("*$^&@", "").Trim()
                    If blnIsCanelled = False AndAlso (Not String.IsNullOrEmpty(selectedRoot) AndAlso selectedRoot.StartsWith("*$^&@")) Then
                        If Not _accountsByServer.ContainsKey(objCurrentNode.Text) Then
                            Dim list As New List(Of String)
                            list.Add(value)
                            list.Add(objCurrentNode.Parent.Text)
                            _accountsByServer.Add(objCurrentNode.Text, list)
                        End If
                    End If

                End If
                ' Child nodes are searched for every top-level node, whether or not it is checked.
                SearchSharesSubNodesUsers1(objCurrentNode, blnIsCanelled, blnCollect)
            Next

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "CollectSelectedUsers1")
        End Try
    End Sub

End Class
End Namespace
