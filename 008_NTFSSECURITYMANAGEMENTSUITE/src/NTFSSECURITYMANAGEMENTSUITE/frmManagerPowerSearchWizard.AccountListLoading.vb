' Fills the power search wizard's lists: shared folders go into a ListView, and user and group
' accounts go into the SummaryGrid DataGridView from stored enumeration tables, typed entry or a
' browse dialog. The two table loaders build a query for whichever backend
' ADConnectionManager.BackEndDatabase names and read the rows forward-only. They skip names that
' ListItemPresentBR reports as already in the grid and pass each new one to AddAccountRow, which
' moves the work onto the grid's thread when needed. Both loaders check _cancelRequested before
' each row, so setting it stops loading and keeps the rows already added. The remaining handlers
' keep the grid selection, the scope tree views and account profile editing in step with the
' controls.
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmManagerPowerSearchWizard
    Inherits System.Windows.Forms.Form

#Region "Private variables & Function declarations"

#End Region


#Region "Collect Shared Folders & user and group accounts for Power Search"

    '
    'Name : AddCollectedSharedFolderToListview
    'Added On : 14/09/2018
    'Purpose : Shared Folder data is added to Listview, the Key will have the Shared Folder Name in lower case
    'This method is used in Power Search
    '

    Private Sub AddCollectedSharedFolderToListview(ByRef lvwListview As ListView, ByRef strName As String, ByVal strFullPath As String)
        Try
            If Not lvwListview Is Nothing Then
                Err.Clear()
                Dim objListItem As ListViewItem
                Dim boolLvwIncludeSubFolders As Boolean = Nothing
                Dim lngLvwSubfolderLevel As Short = Nothing
                ' The keyed lookup returns Nothing when no item has this key. Because the key is
                ' lower-cased, "Data" and then "DATA" both resolve to key "data", so the second
                ' call adds nothing and leaves the first item as it was.
                objListItem = lvwListview.Items.Item(LCase(strName))
                If objListItem Is Nothing Then
                    ' In this Add overload the third argument is the image key, so strFullPath is
                    ' stored as the item's image key, not as a column.
                    objListItem = lvwListview.Items.Add(LCase(strName), strName, strFullPath)
                    Err.Clear()

                    ' A SharedFolderInfo is built only to read IncludeSubFolders and
                    ' SubFolderLevel after its name is set. The object is released right after
                    ' those two reads.
                    Dim objSharedFolderInfo As New NTFSSecurityManagementSuiteCommon.SharedFolderInfo()
                    objSharedFolderInfo.SharedFolderName = strName

                    boolLvwIncludeSubFolders = objSharedFolderInfo.IncludeSubFolders
                    lngLvwSubfolderLevel = objSharedFolderInfo.SubFolderLevel
                    objSharedFolderInfo = Nothing

                    ' SubItems always holds the item itself at index 0, so a newly added item has
                    ' Count 1 and the Insert branch runs, placing the include flag at column 1.
                    ' After that insert Count is 2, so the next check also takes its Insert branch
                    ' and fills column 2.
                    If objListItem.SubItems.Count > 1 Then
                        objListItem.SubItems(0).Text = boolLvwIncludeSubFolders
                    Else
                        objListItem.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, boolLvwIncludeSubFolders))
                    End If
                    ' A level of 0 is shown as "All". Any other level is shown as its number, so a
                    ' level of 3 is implicitly converted to the text "3".
                    If lngLvwSubfolderLevel = 0 Then
                        If objListItem.SubItems.Count > 2 Then
                            objListItem.SubItems(1).Text = "All"
                        Else
                            objListItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, "All"))
                        End If
                    Else
                        If objListItem.SubItems.Count > 2 Then
                            objListItem.SubItems(1).Text = lngLvwSubfolderLevel
                        Else
                            objListItem.SubItems.Insert(2, New ListViewItem.ListViewSubItem(Nothing, lngLvwSubfolderLevel))
                        End If
                    End If
                    ' Newly added folders start checked. An existing key returns before this
                    ' point, so its check state is left as it was.
                    objListItem.Checked = True
                End If
            End If
        Catch ex As Exception
            ' Errors are only logged under this procedure name. If Add succeeded before the
            ' failure, the item stays in the list without all of its columns.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "AddCollectedSharedFolderToListview")
        End Try
    End Sub

    Private Sub LoadDomainAccounts(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdLoadDomainAccounts.Click
        Try

        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "cmdLoadDomainAccounts_Click")
        End Try
    End Sub

    Private Sub LoadLocalAccounts(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdLoadLocalAccounts.Click
        Try

        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "cmdLoadLocalAccounts_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Loads the accounts recorded for one server into SummaryGrid, from tblAllAccounts when the
    ''' backend is MSAccess or from EnumerationtblAllAccounts in database strDBName when it is
    ''' SQLServer. The ServerName column is matched against "\\" plus the argument, so a caller
    ''' passing "FS01" matches stored rows with "\\FS01".
    ''' </summary>
    Public Sub AddAllWksAccountsListToListView(ByRef ServerName As String, ByRef strDBName As String)
        ' On Error Resume Next makes a failing statement fall through to the next one instead of
        ' raising, and nothing is logged here.
        On Error Resume Next
        Dim objConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim strSql As String = String.Empty
        objConnection = Nothing
        objRecordSet = Nothing
        ' If BackEndDatabase is neither MSAccess nor SQLServer, strSql stays empty and neither
        ' branch below runs, so the grid is left unchanged.
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strSql = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]= " & mGlob.Quotes("\\" & ServerName)
        ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' Closing brackets in the database name are doubled so the name stays one bracketed
            ' identifier; for example "a]b" becomes "[a]]b]". The server value goes through
            ' mGlob.Quotes instead.
            strSql = "Select [Account Name],[Account Type],[ServerName] from [" & Replace(strDBName, "]", "]]") & "].dbo.[EnumerationtblAllAccounts] where [ServerName]= " & mGlob.Quotes("\\" & ServerName)
        End If
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' On the MSAccess path the ADODB objects are late-bound and created here.
            ' ReportHelpers then opens them with a forward-only cursor, which is all a single pass
            ' over the rows needs.
            objConnection = CreateObject("ADODB.Connection")
            objRecordSet = CreateObject("ADODB.Recordset")
            If NtfsSecurityReports.ReportHelpers.OpenConnection(objConnection, strDBName) Then
                If NtfsSecurityReports.ReportHelpers.OpenRecordSet(objRecordSet, strSql, objConnection, NtfsSecurityReports.ReportHelpers.CursorTypes.adOpenForwardOnly, NtfsSecurityReports.ReportHelpers.LockTypes.adLockBatchOptimistic) Then
                    Do While Not objRecordSet.EOF

                        '
                        'Case B: Stop the operation when user presses cancel button
                        '
                        If _cancelRequested Then
                            Exit Do
                        End If
                        If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(SummaryGrid, objRecordSet("Account Name").value.ToString()) Then
                            AddAccountRow(SummaryGrid, objRecordSet("Account Name").value.ToString(), objRecordSet("Account Type").value.ToString(), objRecordSet("ServerName").value.ToString())
                            ' AddAccountRow calls ClearSelection after appending, so this selects
                            ' the row just added. After the loop only the last added row is
                            ' selected.
                            SummaryGrid.Rows(SummaryGrid.Rows.Count - 1).Selected = True
                        End If
                        objRecordSet.MoveNext()
                    Loop
                End If
            End If
            ' This close sits outside both Ifs, so it also runs when the connection or the
            ' recordset failed to open.
            NtfsSecurityReports.ReportHelpers.CloseConnection(objConnection)
        ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            ' On the SQLServer path objConnection and objRecordSet are still Nothing when they
            ' reach OpenDBConnectionEx and OpenRecordsetEx. Here the close runs only when the
            ' connection opened.
            If NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(objConnection, strDBName) Then
                If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(objConnection, objRecordSet, strSql) Then
                    Do While Not objRecordSet.EOF

                        '
                        'Case B: Stop the operation when user presses cancel button
                        '
                        If _cancelRequested Then
                            Exit Do
                        End If
                        If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(SummaryGrid, objRecordSet("Account Name").value.ToString()) Then
                            AddAccountRow(SummaryGrid, objRecordSet("Account Name").value.ToString(), objRecordSet("Account Type").value.ToString(), objRecordSet("ServerName").value.ToString())
                            SummaryGrid.Rows(SummaryGrid.Rows.Count - 1).Selected = True
                        End If
                        objRecordSet.MoveNext()
                    Loop
                End If
                NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(objConnection)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Loads accounts for one server the same way as AddAllWksAccountsListToListView, but from
    ''' tblDCAllAccounts or EnumerationtblDCAllAccounts. The "\\" prefix rule and the per-row
    ''' duplicate skip are the same.
    ''' </summary>
    Public Sub AddDCAllAccountsListToListView(ByRef strServerName As String, ByRef strDBName As String)
        On Error Resume Next
        Dim objConnection As Object = Nothing
        Dim objRecordSet As Object = Nothing
        Dim strSql As String = String.Empty
        objConnection = Nothing
        objRecordSet = Nothing
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strSql = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = " & mGlob.Quotes("\\" & strServerName)
        ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' The database name is bracket-escaped here the same way as in the SQLServer query
            ' above.
            strSql = "Select [Account Name],[Account Type],[ServerName] from [" & Replace(strDBName, "]", "]]") & "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] = " & mGlob.Quotes("\\" & strServerName)
        End If
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objConnection = CreateObject("ADODB.Connection")
            objRecordSet = CreateObject("ADODB.Recordset")
            If NtfsSecurityReports.ReportHelpers.OpenConnection(objConnection, strDBName) Then
                If NtfsSecurityReports.ReportHelpers.OpenRecordSet(objRecordSet, strSql, objConnection, NtfsSecurityReports.ReportHelpers.CursorTypes.adOpenForwardOnly, NtfsSecurityReports.ReportHelpers.LockTypes.adLockBatchOptimistic) Then
                    Do While Not objRecordSet.EOF

                        '
                        'Case B: Stop the operation when user presses cancel button
                        '
                        If _cancelRequested Then
                            Exit Do
                        End If
                        If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(SummaryGrid, objRecordSet("Account Name").value.ToString()) Then
                            AddAccountRow(SummaryGrid, objRecordSet("Account Name").value.ToString(), objRecordSet("Account Type").value.ToString(), objRecordSet("ServerName").value.ToString())
                            SummaryGrid.Rows(SummaryGrid.Rows.Count - 1).Selected = True
                        End If
                        objRecordSet.MoveNext()
                    Loop
                End If
            End If
            ' As in the method above, the MSAccess connection is closed whether or not the
            ' recordset opened.
            NtfsSecurityReports.ReportHelpers.CloseConnection(objConnection)
        ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            If NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(objConnection, strDBName) Then
                If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(objConnection, objRecordSet, strSql) Then
                    Do While Not objRecordSet.EOF

                        '
                        'Case B: Stop the operation when user presses cancel button
                        '
                        If _cancelRequested Then
                            Exit Do
                        End If
                        If Not NtfsSecurityReports.ReportHelpers.ListItemPresentBR(SummaryGrid, objRecordSet("Account Name").value.ToString()) Then
                            AddAccountRow(SummaryGrid, objRecordSet("Account Name").value.ToString(), objRecordSet("Account Type").value.ToString(), objRecordSet("ServerName").value.ToString())
                            SummaryGrid.Rows(SummaryGrid.Rows.Count - 1).Selected = True
                        End If
                        objRecordSet.MoveNext()
                    Loop
                End If
                NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(objConnection)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends one row with the account name, the account type, and a "Remove" cell drawn in blue
    ''' with an underline. The server name is kept in the row's Tag rather than in a cell.
    ''' Exceptions are swallowed without logging, so a failed add leaves no trace.
    ''' </summary>
    Private Sub AddAccountRow(ByRef dgView As DataGridView, ByVal strAccName As String, ByVal strAccType As String, ByVal strServerName As String)
        Dim intMarkIndex As Integer
        Dim dgvGrid As DataGridView

        Try
            If dgView.InvokeRequired Then
                dgvGrid = dgView
                ' The grid is copied to the local dgvGrid because VB does not allow a ByRef
                ' parameter inside a lambda. Invoke blocks until the lambda has run on the grid's
                ' thread.
                dgView.Invoke(New MethodInvoker(Sub()
                                                    intMarkIndex = dgvGrid.Rows.Add()
                                                    dgvGrid.Rows(intMarkIndex).Cells(0).Value = strAccName
                                                    dgvGrid.Rows(intMarkIndex).Cells(1).Value = strAccType
                                                    dgvGrid.Rows(intMarkIndex).Cells(2).Value = "Remove"
                                                    dgvGrid.Rows(intMarkIndex).Cells(2).Style.ForeColor = Color.Blue
                                                    dgvGrid.Rows(intMarkIndex).Cells(2).Style.Font = New Drawing.Font("Tahoma", 9, FontStyle.Underline)
                                                    dgvGrid.Rows(intMarkIndex).Tag = strServerName
                                                    ' Clearing the selection leaves no row selected
                                                    ' after the add. Callers that want the new row
                                                    ' highlighted select it afterwards, as the loaders
                                                    ' do.
                                                    dgvGrid.ClearSelection()
                                                End Sub))
            Else
                intMarkIndex = dgView.Rows.Add()
                dgView.Rows(intMarkIndex).Cells(0).Value = strAccName
                dgView.Rows(intMarkIndex).Cells(1).Value = strAccType
                dgView.Rows(intMarkIndex).Cells(2).Value = "Remove"
                dgView.Rows(intMarkIndex).Cells(2).Style.ForeColor = Color.Blue
                dgView.Rows(intMarkIndex).Cells(2).Style.Font = New Drawing.Font("Tahoma", 9, FontStyle.Underline)
                dgView.Rows(intMarkIndex).Tag = strServerName
                dgView.ClearSelection()
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Copies items from lvwFromAccounts into lvwToAccounts, skipping those whose text
    ''' ListItemPresent reports in the target. The copied text serves as both key and text, with an
    ''' empty image key.
    ''' </summary>
    Private Sub MergeListViewItems(ByRef lvwFromAccounts As ListView, ByRef lvwToAccounts As ListView)

        Dim lviSearchItem As New ListViewItem
        Dim strServerName As String = String.Empty
        Dim strAccType As String = String.Empty
        Try
            Dim itmFItem As ListViewItem
            Dim SubItmFItem As ListViewItem.ListViewSubItem
            For Each itmFItem In lvwFromAccounts.Items

                If NtfsSecurityReports.ReportHelpers.ListItemPresent(lvwToAccounts, itmFItem.Text) = False Then

                    lviSearchItem = lvwToAccounts.Items.Add(itmFItem.Text, itmFItem.Text, "")
                    ' A newly added item has one subitem, so the Else branch runs and inserts the
                    ' source's column 1 text and Tag at index 1. A source item with fewer than two
                    ' subitems throws at SubItems(1), which ends the whole merge at that item.
                    If lviSearchItem.SubItems.Count > 2 Then
                        strAccType = itmFItem.SubItems(1).Text
                        strServerName = itmFItem.SubItems(1).Tag
                        lviSearchItem.SubItems(0).Text = strAccType
                        lviSearchItem.SubItems(0).Tag = strServerName
                    Else
                        SubItmFItem = New ListViewItem.ListViewSubItem
                        strAccType = itmFItem.SubItems(1).Text
                        SubItmFItem.Text = strAccType
                        SubItmFItem.Tag = itmFItem.SubItems(1).Tag
                        lviSearchItem.SubItems.Insert(1, SubItmFItem)
                    End If
                End If

            Next itmFItem
        Catch ex As Exception
            ' Failures are logged under the name AllSelectedEnumAccounts, not under this method's
            ' name.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "AllSelectedEnumAccounts")
        End Try

    End Sub

    ''' <summary>
    ''' On a remove click, reselects each selected row's index if that index still exists, otherwise
    ''' the last row. With rows but no selection, the last row is selected; for example, 5 rows and
    ''' nothing selected selects index 4.
    ''' </summary>
    Private Sub ReselectRowsAfterRemove(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemoveAccounts.Click
        Dim rowId As Integer = 0
        Try
            If SummaryGrid.Rows.Count > 0 Then
                If SummaryGrid.SelectedRows.Count > 0 Then
                    For Each row As DataGridViewRow In SummaryGrid.SelectedRows
                        rowId = row.Index
                        If SummaryGrid.Rows.Count > 0 Then
                            ' An index past the end falls back to the last row, so index 7 with 5
                            ' rows selects index 4.
                            If SummaryGrid.Rows.Count > rowId Then
                                SummaryGrid.Rows(rowId).Selected = True
                            Else
                                SummaryGrid.Rows(SummaryGrid.Rows.Count - 1).Selected = True
                            End If
                        End If
                    Next
                ElseIf SummaryGrid.Rows.Count > 0 Then
                    SummaryGrid.Rows(SummaryGrid.Rows.Count - 1).Selected = True
                End If
            End If

        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "cmdRemoveAccounts.Click")
        End Try

    End Sub

    ''' <summary>
    ''' Validates the trimmed text box entry with IsValidAccountName. Empty text skips the check,
    ''' which leaves bolValidAccount False, so the format message is shown.
    ''' </summary>
    Private Sub AddTypedAccount(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles RemoveSelectedButton.Click
        Dim bolValidAccount As Boolean
        Dim strAccountName As String
        Dim strPSFAccountName As String = String.Empty
        strAccountName = Trim(AccountSearchTextBox.Text)
        If Not String.IsNullOrEmpty(strAccountName) Then
            bolValidAccount = NTFSSecurityManagementSuiteCommon.mGlob.IsValidAccountName(strAccountName)
        End If
        If bolValidAccount = True Then
            ' The duplicate check uses the name as typed, while the row stores it lower-cased.
            ' Only the first cell is filled, with no type, "Remove" link or Tag, unlike rows from
            ' AddAccountRow.
            If NtfsSecurityReports.ReportHelpers.ListItemPresentBR(SummaryGrid, strAccountName) = False Then
                'Add Account Name to the list
                SummaryGrid.Rows.Add(LCase(strAccountName))
                ' The text box is cleared only after a successful add, so a rejected entry stays
                ' there for correction.
                AccountSearchTextBox.Text = String.Empty
            Else
                MessageBox.Show(mGlob.Quotes(strAccountName) & " already exists in the list.", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        If SummaryGrid.Rows.Count > 0 Then
            ' Row 0 is deselected after every attempt, whether or not a row was added.
            SummaryGrid.Rows(0).Selected = False
        End If
        ' Focus returns to the text box only while it is enabled, ready for the next entry.
        If AccountSearchTextBox.Enabled Then

            AccountSearchTextBox.Focus()
        End If
    End Sub

    Private Sub CreateAccountProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' Passes the domain combo box itself to CreateAccountProfile. This method has no Handles
        ' clause here.
        NtfsSecurityReports.ReportHelpers.CreateAccountProfile(DomainComboBox)
    End Sub

    Private Sub EditUserProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim strProfileName As String = String.Empty
        Dim strSelProfileName As String = String.Empty

        Try
            If DomainComboBox.Items.Count > 0 Then
                If DomainComboBox.SelectedIndex >= 0 Then
                    ' Entries whose item data is -1 are skipped. Any other entry passes its
                    ' displayed string to EditAccountProfile as the profile name.
                    If Compatibility.VB6.Support.GetItemData(DomainComboBox, DomainComboBox.SelectedIndex) <> -1 Then
                        strProfileName = Compatibility.VB6.Support.GetItemString(DomainComboBox, DomainComboBox.SelectedIndex)
                        NtfsSecurityReports.ReportHelpers.EditAccountProfile(strProfileName)
                    End If
                End If
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "cmdEditUserProf_Click")
        End Try
    End Sub

    Private Sub ShowAccountsTip(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles AddAccountButton.Click
        ' Shows a balloon tip on AccountSearchTextBox with the expected BUILTIN, domain and local
        ' account name forms.
        ShowBalloonTip("Enter user or group account names for which you" & vbCrLf & "would like to view permissions on files/folders. " & vbCrLf & vbCrLf & "Example. " & vbCrLf & "For Builtin account, BUILTIN\Administrators" & vbCrLf & "For domain account, <Domain Name>\<account Name>" & vbCrLf & "For Local account, <Server Name>\<Account name>", AccountSearchTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)
    End Sub

    Private Sub BrowseAccountsClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBrowse.Click
        Dim objAccLoadDlg As New frmAccLoadDlg()
        Dim vntDialogResult As DialogResult = Nothing
        Try
            vntDialogResult = objAccLoadDlg.ShowDialog()

            If vntDialogResult = DialogResult.OK Then
                ' IIf picks tvwUserListServers when the dialog's first tab is selected and
                ' ScanProfilesTree otherwise. That tree is passed to CollectSelectedUsers with
                ' both flags False.
                CollectSelectedUsers(IIf(objAccLoadDlg.FileServerTabs.SelectedIndex = 0, objAccLoadDlg.tvwUserListServers, objAccLoadDlg.ScanProfilesTree), False, False)
            End If
            objAccLoadDlg.Dispose()
            ' Setting the dialog to Nothing after Dispose makes the Finally check skip a second
            ' dispose. If an exception occurs earlier, Finally disposes the dialog instead.
            objAccLoadDlg = Nothing
            ' EnableCancelIfRows runs whether or not the dialog returned OK.
            EnableCancelIfRows()
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "cmdBrowse_Click_Click")
        Finally
            If objAccLoadDlg IsNot Nothing Then objAccLoadDlg.Dispose()
        End Try
    End Sub


    Private Sub AdvPermissionCheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ScopeAllRadioButton.CheckedChanged, ScopeFolderRadioButton.CheckedChanged
        Try
            ' Both radio buttons share this handler. FolderTreeView is enabled only with folder
            ' scope and PermissionsTreeView only with all scope, so checking one button disables
            ' the other tree.
            FolderTreeView.Enabled = IIf(ScopeFolderRadioButton.Checked = True, True, False)
            PermissionsTreeView.Enabled = IIf(ScopeAllRadioButton.Checked = True, True, False)
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "optAdvPermission_CheckedChanged")
        End Try
    End Sub

    Private Sub TreeViewSelectionChanged(ByVal eventSender As System.Object, ByVal eventArgs As TreeViewEventArgs) Handles FolderTreeView.AfterCheck

    End Sub

#End Region

End Class
End Namespace
