' Supports the power search wizard in two areas: walking a share tree to record share nodes and
' list checked ones in GridFolderList, and filling the GridSearchResults account grid. Accounts
' come from an Access or SQL Server back end, from the account text box, or leave the grid by
' removing selected rows. Both account loaders work the same way. Each builds a parameterized
' SELECT for its back end and runs it through OpenServerNameRecordset with the server name in UNC
' form. Each account name not yet in the grid goes to AddAccountRow, which switches to the UI
' thread when needed. The loaders stop early once _isCancelled2 is True, and most routines log
' caught errors through WriteToLog under the form and routine name.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Visits a node and then each of its direct children. When blnCollect is True, each node whose
    ''' tag has the share prefix goes into _selectedShares, keyed by its lower-cased text. When the
    ''' node is also checked and blnIsCancelled is False, it is added to GridFolderList with its
    ''' grandparent's text as the third argument. Each child is then handed to SearchSharesSubNodes
    ''' with the same two flags.
    ''' </summary>
    Public Sub SearchSharesSubNodes1(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim NodeTagValue As String = String.Empty
        Dim SubNodeTagValue As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFoldersLevel As Int32 = 0
        Try
            If PresentNode IsNot Nothing Then
                SubNodeTagValue = PresentNode.Tag
                If (blnCollect = True) Then
                    If Not String.IsNullOrEmpty(SubNodeTagValue) Then
                        ' Only tags that start with this prefix are treated as shared folders.
                        ' Other nodes are passed over, but their children are still visited below.
                        If SubNodeTagValue.StartsWith("*$^&@") = True Then
                            Dim objSharedFolderInfo As New SharedFolderInfo
                            With objSharedFolderInfo
                                .SharedFolderName = PresentNode.Text
                                blnIncludeSubFolders = .IncludeSubFolders
                                intSubFoldersLevel = .SubFolderLevel
                                ' The key is the lower-cased text, so "Data" and "DATA" count as
                                ' one share and the second one is not added.
                                If _selectedShares.Contains(LCase(PresentNode.Text)) = False Then
                                    _selectedShares.Add(objSharedFolderInfo, LCase(PresentNode.Text))
                                End If
                            End With
                            objSharedFolderInfo = Nothing
                        End If
                    End If
                End If
            End If
            ' NodeTagValue stays empty for an unchecked node, which keeps that node out of the
            ' grid even when its tag matches.
            If PresentNode.Checked Then
                NodeTagValue = PresentNode.Tag
            End If
            If (blnIsCancelled = False) Then
                If Not String.IsNullOrEmpty(NodeTagValue) Then
                    If (NodeTagValue.StartsWith("*$^&@") = True) Then
                        ' Parent.Parent must exist, so the node must sit at least two levels below
                        ' a root. Otherwise the exception is logged and the remaining children are
                        ' not visited.
                        AddSharedFolderToGrid(GridFolderList, PresentNode.Text, PresentNode.Parent.Parent.Text)
                    End If
                End If
            End If
            If (PresentNode.Nodes.Count > 0) Then
                Dim ChildNode As TreeNode
                For Each ChildNode In PresentNode.Nodes
                    If (ChildNode IsNot Nothing) Then
                        SubNodeTagValue = String.Empty
                        SubNodeTagValue = ChildNode.Tag
                        If (blnCollect = True) Then
                            If Not String.IsNullOrEmpty(SubNodeTagValue) Then
                                If (SubNodeTagValue.StartsWith("*$^&@") = True) Then
                                    Dim objSharedFolderInfo As New SharedFolderInfo
                                    With objSharedFolderInfo
                                        .SharedFolderName = ChildNode.Text
                                        blnIncludeSubFolders = .IncludeSubFolders
                                        intSubFoldersLevel = .SubFolderLevel
                                        If _selectedShares.Contains(LCase(ChildNode.Text)) = False Then
                                            _selectedShares.Add(objSharedFolderInfo, LCase(ChildNode.Text))
                                        End If
                                    End With
                                    objSharedFolderInfo = Nothing
                                End If
                            End If
                        End If
                        ' Cleared for each child so that an unchecked child cannot reuse a checked
                        ' sibling's tag and land in the grid.
                        NodeTagValue = String.Empty
                        If (ChildNode.Checked) Then
                            NodeTagValue = ChildNode.Tag
                            If (blnIsCancelled = False) Then
                                If Not String.IsNullOrEmpty(NodeTagValue) Then
                                    If NodeTagValue.StartsWith("*$^&@") = True Then
                                        AddSharedFolderToGrid(GridFolderList, ChildNode.Text, ChildNode.Parent.Parent.Text)
                                    End If
                                End If
                            End If
                        End If
                    End If
                    'call recursively till last child node of each child
                    SearchSharesSubNodes(ChildNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Adds a shared folder to the ListView only once, keyed by its lower-cased path, so a path
    ''' that differs only in case leaves the existing item untouched. It then writes the
    ''' include-subfolders flag and the level into subitems, shows "All" for level 0, and checks the
    ''' item.
    ''' </summary>
    Private Sub AddCollectedSharedFolderToListView(ByRef lstviewSharedFolderList As ListView, ByRef strSharedFolderPath As String, ByVal strImageKey As String)
        Try
            If (lstviewSharedFolderList IsNot Nothing) Then
                Err.Clear()
                Dim objListItem As ListViewItem
                ' The string indexer returns Nothing when no item has this key, which is how a
                ' path that is not yet listed is detected.
                objListItem = lstviewSharedFolderList.Items(LCase(strSharedFolderPath))
                If objListItem Is Nothing Then
                    objListItem = lstviewSharedFolderList.Items.Add(LCase(strSharedFolderPath), strSharedFolderPath, strImageKey)
                    Err.Clear()
                    Dim objSharedFolderInfo As New SharedFolderInfo
                    Dim blnIncludeSubFolders As Boolean = False
                    Dim intSubFoldersLevel As Int32 = 0

                    ' Only the flag and the level are kept from a fresh SharedFolderInfo named
                    ' after the path. The object itself is released right after.
                    With objSharedFolderInfo
                        .SharedFolderName = strSharedFolderPath
                        blnIncludeSubFolders = .IncludeSubFolders
                        intSubFoldersLevel = .SubFolderLevel
                    End With
                    objSharedFolderInfo = Nothing

                    If (objListItem.SubItems.Count > 1) Then
                        objListItem.SubItems.Item(0).Text = blnIncludeSubFolders
                    Else
                        ' A newly added item has only its text subitem, so this branch is the one
                        ' normally taken, putting the flag in column 1.
                        objListItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, blnIncludeSubFolders))
                    End If

                    ' A level of 0 is displayed as "All", while a level of 3 is displayed as "3".
                    If intSubFoldersLevel = 0 Then
                        If (objListItem.SubItems.Count > 2) Then
                            objListItem.SubItems.Item(1).Text = "All"
                        Else
                            objListItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If
                    Else
                        If (objListItem.SubItems.Count > 2) Then
                            objListItem.SubItems.Item(1).Text = intSubFoldersLevel
                        Else
                            objListItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, intSubFoldersLevel))
                        End If
                    End If

                    objListItem.Checked = True
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "AddCollectedSharedFolderToListview")
        End Try
    End Sub

    Private Sub LoadDomainAccountsClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "cmdLoadDomainAccounts_Click")
        End Try
    End Sub

    Private Sub LoadLocalAccountsClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BackButton.Click
        Try
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "cmdLoadLocalAccounts_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the account table for one server and appends each account not already in
    ''' GridSearchResults, selecting the newest row each time. With On Error Resume Next, a failing
    ''' statement is skipped and execution carries on with the next one, so a failed open or read
    ''' does not raise.
    ''' </summary>
    Public Sub AddAllWksAccountsListToListView(ByRef ServerName As String, ByRef strDBName As String)
        On Error Resume Next
        Dim strGetSQL As String = String.Empty
        Dim conConnection As Object = Nothing
        Dim rstRecordset As Object = Nothing

        ' If the back end is neither Access nor SQL Server, the query stays empty and neither
        ' branch below runs.
        If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            strGetSQL = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]= ?"
        ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
            ' The database name and the prefixed table name are both bracketed. For example,
            ' database "db" with prefix "P" gives [db].dbo.[PEnumerationtblAllAccounts].
            strGetSQL = "Select [Account Name],[Account Type],[ServerName] from " & BracketName(strDBName) & ".dbo." & BracketName(ADConnectionManager.GetSQLTablesName() & "EnumerationtblAllAccounts") & " where [ServerName]= ?"
        End If

        If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            conConnection = CreateObject("ADODB.Connection")
            If (ReportHelpers.OpenConnection(conConnection, strDBName) = True) Then
                ' The server is matched in UNC form: "SRV01" is sent as "\\SRV01".
                rstRecordset = OpenServerNameRecordset(conConnection, strGetSQL, "\\" & ServerName)
                If (rstRecordset IsNot Nothing) Then
                    Do While rstRecordset.EOF = False
                        ' Checked before each record, so setting the flag stops the read after the
                        ' current row.
                        If (_isCancelled2 = True) Then
                            Exit Do
                        End If
                        ' Presence is checked by account name alone, so the same name arriving
                        ' from another server row is not added a second time.
                        If (ListItemPresentBR(GridSearchResults, rstRecordset("Account Name").value.ToString) = False) Then
                            Call AddAccountRow(GridSearchResults, rstRecordset("Account Name").value.ToString, rstRecordset("Account Type").value.ToString, rstRecordset("ServerName").value.ToString)

                            ' AddAccountRow clears the selection, so the new last row is selected
                            ' here afterwards. Invoke waits for the UI thread, so the row already
                            ' exists even when it was added there.
                            GridSearchResults.Rows(GridSearchResults.Rows.Count - 1).Selected = True
                        End If
                        rstRecordset.MoveNext()
                    Loop
                End If
            End If
            ' The Access connection is closed whether or not it opened.
            Call ReportHelpers.CloseConnection(conConnection)
        ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
            If (ReportHelpers.OpenDBConnectionEx(conConnection, strDBName) = True) Then
                rstRecordset = OpenServerNameRecordset(conConnection, strGetSQL, "\\" & ServerName)
                If (rstRecordset IsNot Nothing) Then
                    Do While rstRecordset.EOF = False
                        If (_isCancelled2 = True) Then
                            Exit Do
                        End If
                        If (ListItemPresentBR(GridSearchResults, rstRecordset("Account Name").value.ToString) = False) Then
                            Call AddAccountRow(GridSearchResults, rstRecordset("Account Name").value.ToString, rstRecordset("Account Type").value.ToString, rstRecordset("ServerName").value.ToString)
                            GridSearchResults.Rows(GridSearchResults.Rows.Count - 1).Selected = True
                        End If
                        rstRecordset.MoveNext()
                    Loop
                End If
                ' On this path the close runs only when the open succeeded.
                Call ReportHelpers.CloseDBConnectionEx(conConnection)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same flow as AddAllWksAccountsListToListView, but it reads tblDCAllAccounts, or the prefixed
    ''' EnumerationtblDCAllAccounts table on SQL Server.
    ''' </summary>
    Public Sub AddDCAllAccountsListToListView(ByRef strServerName As String, ByRef strDBName As String)
        On Error Resume Next
        Dim strGetSQL As String = String.Empty
        Dim conConnection As Object = Nothing
        Dim rstRecordset As Object = Nothing

        If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            strGetSQL = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = ?"
        ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
            strGetSQL = "Select [Account Name],[Account Type],[ServerName] from " & BracketName(strDBName) & ".dbo." & BracketName(ADConnectionManager.GetSQLTablesName() & "EnumerationtblDCAllAccounts") & " where [ServerName] = ?"
        End If

        If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            conConnection = CreateObject("ADODB.Connection")
            If (ReportHelpers.OpenConnection(conConnection, strDBName) = True) Then
                rstRecordset = OpenServerNameRecordset(conConnection, strGetSQL, "\\" & strServerName)
                If (rstRecordset IsNot Nothing) Then
                    Do While rstRecordset.EOF = False
                        If (_isCancelled2 = True) Then
                            Exit Do
                        End If
                        If (ListItemPresentBR(GridSearchResults, rstRecordset("Account Name").value.ToString) = False) Then
                            Call AddAccountRow(GridSearchResults, rstRecordset("Account Name").value.ToString, rstRecordset("Account Type").value.ToString, rstRecordset("ServerName").value.ToString)
                            GridSearchResults.Rows(GridSearchResults.Rows.Count - 1).Selected = True
                        End If
                        rstRecordset.MoveNext()
                    Loop
                End If
            End If
            Call ReportHelpers.CloseConnection(conConnection)
        ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
            If (ReportHelpers.OpenDBConnectionEx(conConnection, strDBName) = True) Then
                rstRecordset = OpenServerNameRecordset(conConnection, strGetSQL, "\\" & strServerName)
                If (rstRecordset IsNot Nothing) Then
                    Do While rstRecordset.EOF = False
                        If (_isCancelled2 = True) Then
                            Exit Do
                        End If
                        If (ListItemPresentBR(GridSearchResults, rstRecordset("Account Name").value.ToString) = False) Then
                            Call AddAccountRow(GridSearchResults, rstRecordset("Account Name").value.ToString, rstRecordset("Account Type").value.ToString, rstRecordset("ServerName").value.ToString)
                            GridSearchResults.Rows(GridSearchResults.Rows.Count - 1).Selected = True
                        End If
                        rstRecordset.MoveNext()
                    Loop
                End If
                Call ReportHelpers.CloseDBConnectionEx(conConnection)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Quotes a name as a bracketed SQL Server identifier, doubling each "]" so it cannot end the
    ''' identifier early; for example, "a]b" becomes "[a]]b]".
    ''' </summary>
    Private Shared Function BracketName(ByVal strName As String) As String
        Return "[" & Replace(strName, "]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Runs strSQL as an ADO text command with strServerName bound to its single ? placeholder. It
    ''' returns the resulting recordset, or Nothing if any step throws, and callers test for Nothing
    ''' before reading.
    ''' </summary>
    Private Shared Function OpenServerNameRecordset(ByVal conConnection As Object, ByVal strSQL As String, ByVal strServerName As String) As Object
        Try
            Dim cmdCommand As Object = CreateObject("ADODB.Command")
            cmdCommand.ActiveConnection = conConnection
            cmdCommand.CommandText = strSQL
            cmdCommand.CommandType = 1 'adCmdText
            '202 = adVarWChar, 1 = adParamInput
            cmdCommand.Parameters.Append(cmdCommand.CreateParameter("ServerName", 202, 1, Math.Max(Len(strServerName), 1), strServerName))
            ' The parameter size is the value's length but never below 1, so "\\SRV01" is bound as
            ' a 7-character wide string and an empty value still gets size 1.
            Return cmdCommand.Execute()
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Appends one account row: the name goes in column 0, the type in column 1, and a blue
    ''' underlined "Remove" in column 2. The server name goes in the row Tag, and the selection is
    ''' then cleared. Exceptions are swallowed here, so a failed add leaves nothing in the log.
    ''' </summary>
    Private Sub AddAccountRow(ByRef dgvsearchresults As DataGridView,
                               ByVal strAccountNameWithDomain As String, ByVal strAccountType As String, ByVal strConnectionName As String)
        Dim intRow As Integer

        'Check to see if a Invoke required
        Try
            If dgvsearchresults.InvokeRequired Then
                ' A ByRef parameter cannot be used inside a lambda, so the grid reference is first
                ' copied to a local. Invoke then re-enters this method on the UI thread and waits
                ' for it to finish.
                Dim dgvTarget As DataGridView = dgvsearchresults
                dgvsearchresults.Invoke(New MethodInvoker(Sub() AddAccountRow(dgvTarget, strAccountNameWithDomain, strAccountType, strConnectionName)))
            Else
                intRow = dgvsearchresults.Rows.Add()
                dgvsearchresults.Rows(intRow).Cells(0).Value = strAccountNameWithDomain
                dgvsearchresults.Rows(intRow).Cells(1).Value = strAccountType
                dgvsearchresults.Rows(intRow).Cells(2).Value = "Remove"
                dgvsearchresults.Rows(intRow).Cells(2).Style.ForeColor = Color.Blue
                dgvsearchresults.Rows(intRow).Cells(2).Style.Font = New System.Drawing.Font("Tahoma", 9, FontStyle.Underline)
                dgvsearchresults.Rows(intRow).Tag = strConnectionName
                dgvsearchresults.ClearSelection()
            End If
        Catch exptn As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Copies each item of lstviewAccountList that lstviewSelectedAccount lacks by text, keyed by
    ''' that text, and gives the copy a column 1 that repeats the source's column 1 text and Tag.
    ''' Every source item needs at least two subitems; a shorter one throws, which is logged and
    ''' ends the copy for the rest.
    ''' </summary>
    Private Sub AddSelectedEnumAccounts(ByRef lstviewAccountList As ListView, ByRef lstviewSelectedAccount As ListView)
        Dim objListItem As ListViewItem = New ListViewItem
        Dim objListViewItem As ListViewItem
        Dim strDomainNameWithAccount As String = String.Empty
        Dim strAccountType As String = String.Empty

        Try
            For Each objListViewItem In lstviewAccountList.Items
                If (ListItemPresent(lstviewSelectedAccount, objListViewItem.Text) = False) Then
                    objListItem = lstviewSelectedAccount.Items.Add(objListViewItem.Text, objListViewItem.Text, "")
                    If (objListItem.SubItems.Count > 2) Then
                        strDomainNameWithAccount = objListViewItem.SubItems(1).Text
                        strAccountType = objListViewItem.SubItems(1).Tag
                        objListItem.SubItems(0).Text = strDomainNameWithAccount
                        objListItem.SubItems(0).Tag = strAccountType
                    Else
                        ' A freshly added item has only its text subitem, so this branch is the
                        ' one normally taken.
                        Dim objListSubItem1 As New ListViewItem.ListViewSubItem()
                        strDomainNameWithAccount = objListViewItem.SubItems(1).Text
                        objListSubItem1.Text = strDomainNameWithAccount
                        objListSubItem1.Tag = objListViewItem.SubItems(1).Tag
                        objListItem.SubItems.Insert(1, objListSubItem1)

                    End If
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "AllSelectedEnumAccounts")
        End Try
    End Sub

    ''' <summary>
    ''' Wired to FinishButton's Click, it removes every selected row except the grid's new-row
    ''' placeholder. It then selects the last remaining row, if any.
    ''' </summary>
    Private Sub RemoveAccountsClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles FinishButton.Click
        Dim dgwSelectedAccounts As DataGridViewRow
        Try
            If (GridSearchResults.Rows.Count > 0) Then
                If (GridSearchResults.SelectedRows.Count > 0) Then
                    For Each dgwSelectedAccounts In GridSearchResults.SelectedRows
                        If Not dgwSelectedAccounts.IsNewRow Then
                            GridSearchResults.Rows.Remove(dgwSelectedAccounts)
                        End If
                    Next
                End If
                If (GridSearchResults.Rows.Count > 0) Then
                    GridSearchResults.Rows(GridSearchResults.Rows.Count - 1).Selected = True
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "cmdRemoveAccounts.Click")
        End Try
    End Sub

    ''' <summary>
    ''' Wired to NextButton's Click, it adds the trimmed text from AccountTextBox as a lower-cased
    ''' row. This happens only when IsValidAccountNameForPermissionReport accepts the name and
    ''' ListItemPresentBR finds no match; otherwise a message explains why.
    ''' </summary>
    Private Sub AddAccountClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles NextButton.Click
        Dim blnValidAccountName As Boolean
        Dim strTextBoxAccountName As String = String.Empty

        strTextBoxAccountName = Trim(AccountTextBox.Text)

        If (String.IsNullOrEmpty(strTextBoxAccountName) = False) Then
            ' An empty entry skips validation and leaves the flag False, so it gets the
            ' invalid-name message.
            blnValidAccountName = IsValidAccountNameForPermissionReport(strTextBoxAccountName)
        End If
        If (blnValidAccountName = True) Then
            If (ListItemPresentBR(GridSearchResults, strTextBoxAccountName) = False) Then
                ' Only column 0 is set, so a typed account has no type, no Remove text and no Tag,
                ' unlike rows built by AddAccountRow.
                GridSearchResults.Rows.Add(LCase(strTextBoxAccountName))
                AccountTextBox.Text = String.Empty
            Else
                MessageBox.Show(Quotes(strTextBoxAccountName) & " already exists in the list.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            End If
        Else
            MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End If
        If (GridSearchResults.Rows.Count > 0) Then
            ' The first row is deselected so that adding a row does not leave it highlighted.
            GridSearchResults.Rows(0).Selected = False
        End If
        ' Focus goes back to the box only when it is enabled, ready for the next entry.
        If (AccountTextBox.Enabled = True) Then
            AccountTextBox.Focus()
        End If
    End Sub

    Private Sub CreateProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Call CreateAccountProfile(AccountComboBox)
    End Sub

    ''' <summary>
    ''' Opens the profile selected in AccountComboBox for editing, passing the item's text as the
    ''' profile name. Nothing happens when no item is selected or when the selected item's ItemData
    ''' is -1.
    ''' </summary>
    Private Sub EditUserProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim strProfileName As String
        Dim strMsg As String = String.Empty
        strProfileName = String.Empty
        strMsg = String.Empty
        Try
            If (AccountComboBox.Items.Count > 0) Then
                If (AccountComboBox.SelectedIndex >= 0) Then
                    If (Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemData(AccountComboBox, AccountComboBox.SelectedIndex) <> -1) Then
                        strProfileName = Microsoft.VisualBasic.Compatibility.VB6.Support.GetItemString(AccountComboBox, AccountComboBox.SelectedIndex)
                        Call EditAccountProfile(strProfileName)
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "cmdEditUserProf_Click")
        End Try
    End Sub

End Class
End Namespace
