' Fills the revoke-permission wizard's account grid and removes rows from it. Accounts come from a
' backend table of accounts per server, from typed input, or from a browse dialog. Rows loaded
' from the database go through AddAccountRow, which runs on the grid's UI thread and gives each
' row a name, a type, a "Remove" link cell and the server name in its Tag. Typed accounts fill
' only the first cell, in lowercase. The file also walks checked share nodes of a tree to fill
' SourceGrid and _accountCollection. Database loading checks _cancelRequested between records, and
' caught exceptions are either passed to WriteToLog or dropped, so the user sees no error.
Imports NTFSSecurityManagementSuiteCommon.mVariables
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports NTFSSecurityManagementSuiteCommon
Imports Microsoft.VisualBasic.Compatibility.VB6
Namespace NtfsSecurityReports
Partial Friend Class RevokePermissionWizard
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Loads the accounts recorded for one server from the backend database into TargetGrid,
    ''' skipping names already listed and selecting each newly added row. The backend type picks
    ''' both the query and the connection helpers; when it is neither Access nor SQL Server, nothing
    ''' is loaded.
    ''' </summary>
    Public Sub AddDCAllAccountsListToListView(ByRef strServerName As String, ByRef strDBName As String)
        ' Any runtime error moves on to the next statement instead of leaving the method, so a
        ' failed open or a bad field leaves the grid partly filled without any report.
        On Error Resume Next
        Dim strGetAccount As String = [String].Empty
        Dim adoConn As Object = Nothing
        Dim adoRs As Object = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' Server names are stored with a leading double backslash, so "FS01" is matched as
            ' "\\FS01". For Access the table name carries no database prefix; the connection
            ' opened with strDBName supplies it.
            strGetAccount = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = " + Quotes("\\" + strServerName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' For SQL Server, strDBName names the database whose dbo schema holds the enumeration
            ' table, and it is spliced into the text as given.
            strGetAccount = "Select [Account Name],[Account Type],[ServerName] from [" + strDBName + "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] = " + Quotes("\\" + strServerName)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            adoConn = CreateObject("ADODB.Connection")
            adoRs = CreateObject("ADODB.Recordset")
            If OpenConnection(adoConn, strDBName) Then
                ' Forward-only cursor: the records are read once, in order, by the loop below.
                If OpenRecordSet(adoRs, strGetAccount, adoConn, CursorTypes.adOpenForwardOnly, LockTypes.adLockBatchOptimistic) = True Then
                    Do While Not adoRs.EOF
                        ' The cancel flag is checked once per record, so a cancel stops loading
                        ' before the next row but keeps the rows already added.
                        If _cancelRequested = True Then
                            Exit Do
                        End If
                        If Not (ListItemPresentBR(TargetGrid, adoRs("Account Name").value.ToString)) Then
                            AddAccountRow(TargetGrid, adoRs("Account Name").value.ToString, adoRs("Account Type").value.ToString, adoRs("ServerName").value.ToString)
                            ' AddAccountRow clears the selection after adding, so the new last row
                            ' is selected again here; rows skipped as duplicates cause no
                            ' selection change.
                            TargetGrid.Rows(TargetGrid.Rows.Count - 1).Selected = True
                        End If
                        adoRs.MoveNext()
                    Loop
                End If
            End If
            ' The Access connection is closed even when it failed to open, whereas the SQL Server
            ' connection below is closed only after a successful open.
            CloseConnection(adoConn)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If OpenDBConnectionEx(adoConn, strDBName) Then
                If OpenRecordsetEx(adoConn, adoRs, strGetAccount) Then
                    Do While Not adoRs.EOF
                        If _cancelRequested = True Then
                            Exit Do
                        End If
                        If Not (ListItemPresentBR(TargetGrid, adoRs("Account Name").value.ToString)) Then
                            AddAccountRow(TargetGrid, adoRs("Account Name").value.ToString, adoRs("Account Type").value.ToString, adoRs("ServerName").value.ToString)
                            TargetGrid.Rows(TargetGrid.Rows.Count - 1).Selected = True
                        End If
                        adoRs.MoveNext()
                    Loop
                End If
                CloseDBConnectionEx(adoConn)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds one fully formed account row: name in column 0, type in column 1, blue underlined
    ''' "Remove" text in column 2, and the server name in the row Tag. Any exception is dropped.
    ''' </summary>
    Private Sub AddAccountRow(ByRef dgvAccounts As DataGridView, strAccName As String, strAccType As String, strServerName As String)
        Dim intRow As Integer
        Dim dgvTarget As DataGridView
        Try
            ' Called from a worker thread, the method re-runs itself on the grid's UI thread
            ' through Invoke, which blocks until the row is added; the Else branch is the path
            ' that does the work.
            If (dgvAccounts.InvokeRequired) Then
                ' A ByRef parameter cannot be captured by a lambda in Visual Basic, so the grid
                ' reference is copied to a local first.
                dgvTarget = dgvAccounts
                dgvAccounts.Invoke(New MethodInvoker(Sub() AddAccountRow(dgvTarget, strAccName, strAccType, strServerName)))
            Else
                intRow = dgvAccounts.Rows.Add()
                dgvAccounts.Rows(intRow).Cells(0).Value = strAccName
                dgvAccounts.Rows(intRow).Cells(1).Value = strAccType
                dgvAccounts.Rows(intRow).Cells(2).Value = "Remove"
                dgvAccounts.Rows(intRow).Cells(2).Style.ForeColor = Color.Blue
                dgvAccounts.Rows(intRow).Cells(2).Style.Font = New Font("Tahoma", 9, System.Drawing.FontStyle.Underline)
                dgvAccounts.Rows(intRow).Tag = strServerName
                ' Every add clears the whole grid selection, so callers that want the new row
                ' selected must select it afterwards.
                dgvAccounts.ClearSelection()
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Copies into lvwTarget every source item whose text is not yet there, carrying the source's
    ''' second subitem text and Tag along. Each source item needs at least two subitems; otherwise
    ''' the index throws, the remaining items are skipped and the error is logged.
    ''' </summary>
    Private Sub MergeListViewAccounts(ByRef lvwSource As ListView, ByRef lvwTarget As ListView)
        Dim objitem1 As New ListViewItem()
        Dim strKey As String
        Dim strAccName As String = [String].Empty
        strKey = [String].Empty
        Try
            For Each itm As ListViewItem In lvwSource.Items
                If Not ListItemPresent(lvwTarget, itm.Text) Then
                    ' The new item uses the source text as both key and text and gets an empty
                    ' image key, so it starts with a single subitem holding the item text.
                    objitem1 = lvwTarget.Items.Add(itm.Text, itm.Text, "")
                    ' When the new item already has more than two subitems, the first subitem's
                    ' text and Tag are overwritten with the source's second subitem; otherwise a
                    ' copy of that subitem is inserted at position 1, after the item text.
                    If objitem1.SubItems.Count > 2 Then
                        strAccName = itm.SubItems(1).Text
                        strKey = CStr(itm.SubItems(1).Tag)
                        objitem1.SubItems(0).Text = strAccName
                        objitem1.SubItems(0).Tag = strKey
                    Else
                        Dim lvwSubItem As New ListViewItem.ListViewSubItem()
                        strAccName = itm.SubItems(1).Text
                        lvwSubItem.Text = strAccName
                        lvwSubItem.Tag = itm.SubItems(1).Tag
                        objitem1.SubItems.Insert(1, lvwSubItem)
                    End If
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "AllSelectedEnumAccounts")
        End Try
    End Sub
    ''' <summary>
    ''' Wired to ShowPermissionsButton, this removes every selected TargetGrid row and then moves
    ''' the selection so that one row stays selected while any remain.
    ''' </summary>
    Private Sub RemoveAccountsClick(sender As System.Object, e As System.EventArgs) Handles ShowPermissionsButton.Click
        Dim intCnt As Integer = Nothing
        Try
            If (TargetGrid.Rows.Count > 0) Then
                If (TargetGrid.SelectedRows.Count > 0) Then
                    ' Selected rows are removed and the row now at the same index is selected. With
                    ' nothing selected, the last row becomes selected.
                    For Each vrData As DataGridViewRow In TargetGrid.SelectedRows
                        ' The index is read before removal because a removed row no longer reports
                        ' its grid position.
                        intCnt = vrData.Index
                        TargetGrid.Rows.Remove(vrData)
                        If TargetGrid.Rows.Count > 0 Then
                            ' Example: with five rows and row 2 selected, removal leaves four rows
                            ' and the new row 2 is selected; removing index 4 of five selects
                            ' index 3 instead.
                            If TargetGrid.Rows.Count > intCnt Then
                                TargetGrid.Rows(intCnt).Selected = True
                            Else
                                TargetGrid.Rows(TargetGrid.Rows.Count - 1).Selected = True
                            End If
                        End If
                    Next
                Else
                    If (TargetGrid.Rows.Count > 0) Then
                        TargetGrid.Rows(TargetGrid.Rows.Count - 1).Selected = True
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "cmdRemoveAccounts.Click")
        End Try
    End Sub
    ''' <summary>
    ''' Validates the typed account and appends it to TargetGrid in lowercase. Unlike AddAccountRow,
    ''' only the first cell is filled, so the row has no type, no "Remove" text and no server Tag.
    ''' </summary>
    Private Sub AddAccountFromInput(sender As System.Object, e As System.EventArgs) Handles AddAccountButton.Click
        Dim blnValidAccountName As Boolean = Nothing
        Dim strMessage As String = [String].Empty
        Dim strAccountName As String = Trim(AccountInputTextBox.Text)
        ' An empty or blank input leaves the flag False, which falls through to the invalid-name
        ' message below.
        If (Not String.IsNullOrEmpty(strAccountName)) Then
            ' "Everyone" in any letter case is accepted without calling IsValidAccountName.
            If (Not String.Equals("Everyone", strAccountName, StringComparison.InvariantCultureIgnoreCase)) Then
                blnValidAccountName = IsValidAccountName(strAccountName)
            Else
                blnValidAccountName = True
            End If
        End If
        If (blnValidAccountName) Then
            ' The duplicate check uses the text as typed, while the stored value is lowercased.
            If (Not ListItemPresentBR(TargetGrid, strAccountName)) Then
                TargetGrid.Rows.Add(LCase(strAccountName))
                ' The input box is cleared only after a successful add, so a rejected name stays
                ' for correction.
                AccountInputTextBox.Text = String.Empty
            Else
                MessageBox.Show(Quotes(strAccountName) + " already exists in the list.", _
                      GStr_MsgCap, _
                       MessageBoxButtons.OK, _
                       MessageBoxIcon.Information)
            End If
        Else
            MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        ' Row 0 is deselected after every attempt, added or not, and focus returns to the input
        ' only when it can take it.
        If (TargetGrid.Rows.Count > 0) Then
            TargetGrid.Rows(0).Selected = False
        End If
        If (AccountInputTextBox.Enabled) Then
            AccountInputTextBox.Focus()
        End If
    End Sub
    Private Sub CreateProfileClick(sender As System.Object, e As System.EventArgs)
        CreateAccountProfile(FolderLevelComboBox)
    End Sub
    ''' <summary>
    ''' Opens the account profile named by the selected FolderLevelComboBox entry for editing.
    ''' Nothing happens with an empty list, no selection, or an entry whose item data is -1.
    ''' </summary>
    Private Sub EditProfileClick(sender As System.Object, e As System.EventArgs)
        Dim strProfName As String = String.Empty
        Dim strProfDesc As String = String.Empty
        Try
            If (FolderLevelComboBox.Items.Count > 0) Then
                If (FolderLevelComboBox.SelectedIndex >= 0) Then
                    If GetItemData(FolderLevelComboBox, FolderLevelComboBox.SelectedIndex) <> -1 Then
                        strProfName = GetItemString(FolderLevelComboBox, FolderLevelComboBox.SelectedIndex)
                        EditAccountProfile(strProfName)
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "cmdEditUserProf_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Wired to ClearAccountsButton, this shows a tooltip on AccountInputTextBox listing the
    ''' accepted account name formats rather than clearing anything.
    ''' </summary>
    Private Sub ShowAccountHelpTip(sender As System.Object, e As System.EventArgs) Handles ClearAccountsButton.Click
        ShowHelpTooltip("Enter user or group account names for which you" + vbCrLf + _
            "would like to Revoke permissions on files/folders. " + vbCrLf + vbCrLf + _
             "Example. " + vbCrLf + _
             "For Builtin account, BUILTIN\Administrators" + vbCrLf + _
             "For domain account, <Domain Name>\<account Name>" + vbCrLf + _
             "For Local account, <Server Name>\<Account name>", AccountInputTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)
    End Sub
    ''' <summary>
    ''' Shows the account-loading dialog modally and, on OK, collects the checked users from
    ''' whichever tree the dialog's active tab shows. Account controls are refreshed afterwards
    ''' whatever the result.
    ''' </summary>
    Private Sub BrowseAccountsClick(sender As System.Object, e As System.EventArgs) Handles BrowseFolderButton.Click
        Dim dlgBrowse As DialogResult
        Dim objAccLoadDlg As New NTFSSECURITYMANAGEMENTSUITE.frmAccLoadDlg()
        dlgBrowse = New Windows.Forms.DialogResult()
        Try
            dlgBrowse = objAccLoadDlg.ShowDialog()
            If (dlgBrowse = Windows.Forms.DialogResult.OK) Then
                ' Tab 0 selects the server account tree and any other tab the scan profiles tree;
                ' IIf returns Object, hence the cast to TreeView. Both False flags go unchanged to
                ' CollectSelectedUsers.
                CollectSelectedUsers(CType(IIf(objAccLoadDlg.FileServerTabs.SelectedIndex = 0, objAccLoadDlg.tvwUserListServers, objAccLoadDlg.ScanProfilesTree), TreeView), False, False)
            End If
            ' The dialog is disposed here because a form shown with ShowDialog is not disposed
            ' when it closes.
            objAccLoadDlg.Dispose()
            objAccLoadDlg = Nothing
            UpdateAccountControls()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "cmdBrowse_Click_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Walks the top-level nodes of a share tree. A node counts as checked when its ImageKey is
    ''' "checked1" and its Tag is neither "server" nor "scanserver". Checked share nodes can be
    ''' stored in _accountCollection and added to SourceGrid, then each top-level node is handed to
    ''' SearchSharesSubNodes with the same flags.
    ''' </summary>
    Public Sub CollectSelectedShares34(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim blnIncludeSubfolder As Boolean
        Dim intSubFolderLevel As Integer
        Dim objSharedFolderInfo As SharedFolderInfo
        Dim strServRoot As String
        Dim strNodinfo As String = [String].Empty
        strServRoot = [String].Empty
        blnIncludeSubfolder = False
        intSubFolderLevel = 0
        Try
            For Each ndeData As TreeNode In trvShareFolder.Nodes
                If Not ndeData Is Nothing And ndeData.ImageKey = "checked1" And Not (ndeData.Tag = "server" Or ndeData.Tag = "scanserver") Then
                    strServRoot = ndeData.Tag
                    ' With blnCollect set, a node tagged exactly "#SHARE#" becomes a
                    ' SharedFolderInfo keyed by its lowercased text. A key already present is left
                    ' untouched, so names differing only in case keep the first entry.
                    If blnCollect Then
                        If Not String.IsNullOrEmpty(strServRoot) Then
                            If strServRoot = "#SHARE#" Then
                                objSharedFolderInfo = New SharedFolderInfo()
                                objSharedFolderInfo.SharedFolderName = ndeData.Text
                                blnIncludeSubfolder = objSharedFolderInfo.IncludeSubFolders
                                intSubFolderLevel = objSharedFolderInfo.SubFolderLevel
                                If Not _accountCollection.Contains(LCase(ndeData.Text)) Then
                                    _accountCollection.Add(objSharedFolderInfo, LCase(ndeData.Text))
                                End If
                                objSharedFolderInfo = Nothing
                            End If
                        End If
                    End If
                End If
                If ndeData.ImageKey = "checked1" And Not (ndeData.Tag = "server" Or ndeData.Tag = "scanserver") Then
                    strNodinfo = ndeData.Tag
                    ' Unless cancelled, a checked node whose Tag starts with the "*$^&@" marker is
                    ' added to SourceGrid together with the name of the server node above it.
                    If Not blnIsCanelled Then
                        If Not String.IsNullOrEmpty(strNodinfo) Then
                            If strNodinfo.StartsWith("*$^&@") Then
                                Dim strShareName As String = strNodinfo.Replace("*$^&@", "").Trim()
                                ' The server node sits two levels up, or three when the
                                ' grandparent is a "WKC" or "DC" node. Example: Srv01 > node
                                ' tagged "DC" > folder > share "Data" adds "Data" with server
                                ' "Srv01".
                                If (ndeData.Parent.Parent.Tag = "WKC" Or ndeData.Parent.Parent.Tag = "DC") Then
                                    AddSharedFolderToGrid(SourceGrid, ndeData.Text, ndeData.Parent.Parent.Parent.Text)
                                Else
                                    AddSharedFolderToGrid(SourceGrid, ndeData.Text, ndeData.Parent.Parent.Text)
                                End If
                            End If
                        End If
                    End If
                End If
                SearchSharesSubNodes(ndeData, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            ' Any exception, for instance from a node lacking the expected ancestors, stops the
            ' walk over the remaining nodes and is logged.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "CollectSelectedShares")
        End Try
    End Sub
    ''' <summary>
    ''' Handles one node and its direct children with the same checked test, then passes each child
    ''' on to SearchSharesSubNodes. Unlike the top-level walk, storing into _accountCollection keys
    ''' on the "*$^&amp;@" Tag prefix rather than on "#SHARE#".
    ''' </summary>
    Public Sub SearchSharesSubNodes34(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim blnIncludeSubfolder As Boolean
        Dim intSubFolderLevel As Integer
        Dim objSharedFolderInfo As SharedFolderInfo
        Dim strServRoot As String
        Dim strShareServRoot As String = [String].Empty
        strServRoot = [String].Empty
        blnIncludeSubfolder = False
        intSubFolderLevel = 0
        Try
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strServRoot = PresentNode.Tag
                If blnCollect Then
                    If Not String.IsNullOrEmpty(strServRoot) Then
                        If strServRoot.StartsWith("*$^&@") Then
                            objSharedFolderInfo = New SharedFolderInfo()
                            objSharedFolderInfo.SharedFolderName = PresentNode.Text
                            blnIncludeSubfolder = objSharedFolderInfo.IncludeSubFolders
                            intSubFolderLevel = objSharedFolderInfo.SubFolderLevel
                            If Not _accountCollection.Contains(LCase(PresentNode.Text)) Then
                                _accountCollection.Add(objSharedFolderInfo, LCase(PresentNode.Text))
                            End If
                            objSharedFolderInfo = Nothing
                        End If
                    End If
                End If
            End If
            ' strShareServRoot stays empty for an unchecked node, so the grid step below is
            ' skipped for it.
            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strShareServRoot = PresentNode.Tag
            End If
            If Not blnIsCancelled Then
                If Not String.IsNullOrEmpty(strShareServRoot) Then
                    If strShareServRoot.StartsWith("*$^&@") Then
                        If PresentNode.Parent.Parent.Tag = "WKC" Or PresentNode.Parent.Parent.Tag = "DC" Then
                            AddSharedFolderToGrid(SourceGrid, PresentNode.Text, PresentNode.Parent.Parent.Parent.Text)
                        Else
                            AddSharedFolderToGrid(SourceGrid, PresentNode.Text, PresentNode.Parent.Parent.Text)
                        End If
                    End If
                End If
            End If

            If (PresentNode.Nodes.Count > 0) Then
                For Each ndeChild As TreeNode In PresentNode.Nodes
                    If Not ndeChild Is Nothing Then
                        strServRoot = [String].Empty
                        strServRoot = ndeChild.Tag
                        ' For children the collection step tests only the Tag prefix, not the
                        ' checked state, while the grid step below still requires the child to be
                        ' checked.
                        If blnCollect Then
                            If Not String.IsNullOrEmpty(strServRoot) Then
                                If strServRoot.StartsWith("*$^&@") Then
                                    objSharedFolderInfo = New SharedFolderInfo()
                                    objSharedFolderInfo.SharedFolderName = ndeChild.Text
                                    blnIncludeSubfolder = objSharedFolderInfo.IncludeSubFolders
                                    intSubFolderLevel = objSharedFolderInfo.SubFolderLevel
                                    If Not _accountCollection.Contains(LCase(ndeChild.Text)) Then
                                        _accountCollection.Add(objSharedFolderInfo, LCase(ndeChild.Text))
                                    End If
                                    objSharedFolderInfo = Nothing
                                End If
                            End If
                        End If
                        strShareServRoot = [String].Empty
                        If ndeChild.ImageKey = "checked1" And Not (ndeChild.Tag = "server" Or ndeChild.Tag = "scanserver") Then
                            strShareServRoot = ndeChild.Tag
                            If Not blnIsCancelled Then
                                If Not String.IsNullOrEmpty(strShareServRoot) Then
                                    If strShareServRoot.StartsWith("*$^&@") Then
                                        If ndeChild.Parent.Parent.Tag = "WKC" Or ndeChild.Parent.Parent.Tag = "DC" Then
                                            AddSharedFolderToGrid(SourceGrid, ndeChild.Text, ndeChild.Parent.Parent.Parent.Text)
                                        Else
                                            AddSharedFolderToGrid(SourceGrid, ndeChild.Text, ndeChild.Parent.Parent.Text)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Each child is then handed to SearchSharesSubNodes with the unchanged flags.
                    SearchSharesSubNodes(ndeChild, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            ' An error ends processing for this node and its remaining children, and it is logged
            ' under the name SearchSharesSubNodes.
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SearchSharesSubNodes")
        End Try
    End Sub
End Class
End Namespace
