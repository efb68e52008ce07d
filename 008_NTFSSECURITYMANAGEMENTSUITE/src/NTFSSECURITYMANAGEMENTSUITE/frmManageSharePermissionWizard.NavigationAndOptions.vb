' Drives the share permission wizard's page navigation, its account and option choices, its share
' selection, and the saving of collected access entries to a database table. Next and Back move
' _currentStep2 up toward _currentStep and back down, then call ToggleFrames to show the matching
' page; Next will not leave step 1 until the share grid holds a share. The share picker dialog
' returns a tree, and CollectSelectedShares copies its checked share nodes into _collectedFolders
' and the share grid. Typed account names are validated, checked against the permissions grid by
' ListItemPresentBR, and added to two grids. Six option radios each set one of six shared flags
' True and the rest False, and show the panel that option needs.
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon.mVariables
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmManageSharePermissionWizard
    Inherits System.Windows.Forms.Form

    ' for PowerExport

    Private Sub SaveAllAccountsIntoDB(ByVal ServerName As String, ByVal SharePath As String)
        ' Late-bound ADO COM objects made with CreateObject, so they are typed Object and their
        ' members resolve at run time.
        Dim rst As Object
        Dim cnn As Object
        ' Holds the value returned by DbName, which serves as the database argument for both the
        ' row delete and the connection.
        Dim strTable As String
        Dim objQuery As NTFSSecurityManagementSuiteCommon.ACE_Information

        Try

            strTable = StartupModule.GObj_DataHandler.DbName("SharePermissionManager")
            ' Rows for this server and share path are deleted first, so saving the same share
            ' again replaces its rows instead of duplicating them.
            ReportHelpers.DeleteTableRows("tblAccountsList", strTable, "[Server Name] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(ServerName) & "AND [Share Path] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(SharePath))
            cnn = CreateObject("ADODB.Connection")

            ' On failure the Sub exits, but the Finally block below still runs.
            If ReportHelpers.OpenConnection(cnn, strTable) = False Then
                Exit Sub
            End If

            rst = CreateObject("ADODB.Recordset")
            ' The condition 1=2 matches no row, so the recordset opens empty but carries the
            ' table's columns, ready for AddNew; optimistic locking lets Update write each row.
            If ReportHelpers.OpenRecordSet(rst, "Select * from [tblAccountsList] where 1=2", cnn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic) = False Then
                ReportHelpers.CloseConnection(cnn)
                Exit Sub
            End If

            ' Writes one row per entry in _accessEntries; an empty collection leaves the table
            ' with only the delete done.
            For Each objQuery In _accessEntries

                rst.AddNew()
                ' Nothing becomes an empty string so the Server Name column never receives a null;
                ' the delete filter above was built before this replacement.
                If IsNothing(ServerName) Then ServerName = ""
                rst("Server Name").Value = ServerName
                rst("Domain Name").Value = objQuery.DomainName
                rst("Share Path").Value = SharePath
                rst("Share Name").Value = objQuery.ShareName
                rst("Account Name").Value = objQuery.UserName
                rst("Permissions").Value = objQuery.Permission
                ' AllowORDeny True is stored as "Allow", False as "Deny".
                rst("Access Type").Value = IIf(objQuery.AllowORDeny = True, "Allow", "Deny")
                rst("Share Local Path").Value = objQuery.ShareLocalPath
                rst("SID").Value = objQuery.SID

                ' Each row is committed here before the next AddNew, and no transaction is used,
                ' so rows written before an error stay in the table.
                rst.Update()

            Next objQuery

            ReportHelpers.CloseRecordset(rst)
            ReportHelpers.CloseConnection(cnn)

        Catch ex As Exception

            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "SaveAllAccountsIntoDB")

        Finally

            ' Runs on every exit path, including the early Exit Sub calls and errors, so on
            ' success the close helpers are called a second time.
            ReportHelpers.CloseRecordset(rst)
            ReportHelpers.CloseConnection(cnn)
        End Try

    End Sub

    Private Sub HandleNextClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNext.Click
        Try

            If (_currentStep2 = 1) Then
                ' The test is against 1, not 0, so a grid holding a single row counts as having no
                ' share.
                If (_shareFoldersGrid.Rows.Count = 1) Then
                    MessageBox.Show("Add atleast one share", gStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            ElseIf (_currentStep2 = 2) Then
            End If

            ' _currentStep is the last step: once reached, the counter stops rising, but
            ' ToggleFrames is still called.
            If (_currentStep2 <> _currentStep) Then
                _currentStep2 += 1
            End If

            ToggleFrames()
        Catch excp As Exception
            WriteToLog(Err.Number, excp.Message, MODULE_NAME, "cmdNext_Click")
        End Try
    End Sub

    Private Sub AddAccountFromText(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _addAccountButton.Click
        'Purpose    :   Function is used to add the selected Accounts into the list view
        'Inputs     :   None
        'Returns	:	None

        Dim lngIndex As Integer

        Dim strAccountName As String = String.Empty
        Dim blnNameResolved As Boolean

        ' Blank input leaves blnNameResolved False and falls through to the invalid-name message.
        strAccountName = Trim(_searchTextBox.Text)
        If strAccountName <> vbNullString Then
            ' "Everyone" in any letter case is accepted without lookup and stored as typed; any
            ' other name must pass IsValidAccountName.
            If String.Equals("Everyone", strAccountName, StringComparison.InvariantCultureIgnoreCase) = False Then
                blnNameResolved = IsValidAccountName(strAccountName)
            Else
                blnNameResolved = True
            End If
        End If

        If blnNameResolved = True Then

            If ListItemPresentBR(_permissionsGrid, strAccountName) = False Then
                ' A new account starts as Allow with Read, with cell 1 left blank.
                lngIndex = _permissionsGrid.Rows.Add()
                _permissionsGrid.Rows(lngIndex).Cells(0).Value = strAccountName
                _permissionsGrid.Rows(lngIndex).Cells(1).Value = ""
                _permissionsGrid.Rows(lngIndex).Cells(2).Value = "Allow"
                _permissionsGrid.Rows(lngIndex).Cells(3).Value = "Read"
                ' The second grid gets the lowercased name first, e.g. "DOMAIN\Alice" becomes the
                ' row "domain\alice", "DOMAIN\Alice", "".
                _accountsGrid2.Rows.Add(LCase(strAccountName), strAccountName, "")

                ' The box is cleared only after a successful add, so rejected text stays for
                ' correction.
                _searchTextBox.Text = String.Empty
            Else
                MessageBox.Show(NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strAccountName) & " already exists in the list.", gStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            MessageBox.Show("Enter a valid account name in Domain Name\Account Name format.", gStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        ' Row 0 is deselected after every attempt, whether the add succeeded or not.
        If (_permissionsGrid.Rows.Count > 0) Then _permissionsGrid.Rows(0).Selected = False
        If _searchTextBox.Enabled = True Then
            _searchTextBox.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Returns True when any cell in any row equals the account name, ignoring case; otherwise the
    ''' function's default False is returned.
    ''' </summary>
    Function ListItemPresentBR(ByRef objListView As System.Windows.Forms.DataGridView, ByRef strAccountName As String) As Boolean
        Dim index1 As Integer
        Dim index2 As Integer

        Dim strDataToMatch As String

        ' Errors are skipped line by line, so a failing cell read simply moves on to the next
        ' cell.
        On Error Resume Next
        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strAccountName) = False Then
            Err.Clear()
            For index1 = 0 To objListView.Rows.Count - 1
                For index2 = 0 To objListView.ColumnCount - 1
                    If Not (objListView.Rows(index1).Cells(index2).Value = Nothing) Then
                        strDataToMatch = objListView.Rows(index1).Cells(index2).Value.ToString
                        ' Cells tagged with " (All Shares)" are cut at the first "(" and trimmed,
                        ' so "DOMAIN\Bob (All Shares)" compares as "DOMAIN\Bob".
                        If objListView.Rows(index1).Cells(index2).Value.ToString.Contains(" (All Shares)") Then

                            Dim contents() As String
                            contents = strDataToMatch.Split("(")
                            strDataToMatch = contents(0).Trim
                        End If
                        If String.Equals(strDataToMatch, strAccountName, StringComparison.InvariantCultureIgnoreCase) Then
                            ' There is no early exit; once True, the result stays True while the
                            ' remaining cells are scanned.
                            ListItemPresentBR = True
                        End If
                    End If
                Next
            Next
        End If
    End Function

    Private Sub HandleNoOpEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _removeAccountButton.Click

    End Sub

    ''' <summary>
    ''' Shared by three radios, and it also fires when one of them is unchecked; if none of the
    ''' three is checked, the flags are left for the newly checked radio's handler to set.
    ''' </summary>
    Private Sub ApplyExistingAccountsOptionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _readOnlyRadio.CheckedChanged, _noAccessRadio.CheckedChanged, _traverseRadio.CheckedChanged
        '	Purpose    :   This function is used to make selection of accounts in the form
        '	Inputs     :   None
        '	Returns	:	None

        Try

            _folderTree.Visible = False
            _accountsGridPanel.Visible = False
            _accountTree.Visible = False
            ' With no panel shown, all six radios are stacked 20 pixels apart from y 9 to y 109.
            _readOnlyRadio.Location = New System.Drawing.Point(9, 9)
            _fullControlRadio.Location = New System.Drawing.Point(9, 29)
            _modifyRadio.Location = New System.Drawing.Point(9, 49)
            _traverseRadio.Location = New System.Drawing.Point(9, 69)
            _noAccessRadio.Location = New System.Drawing.Point(9, 89)
            _customRadio.Location = New System.Drawing.Point(9, 109)

            ' _readOnlyRadio sets blnApplyPermExistingAccounts, _traverseRadio sets
            ' blnRemoveAccountWithSamePerm, and _noAccessRadio sets blnRemoveAllAccounts.
            If _readOnlyRadio.Checked = True Then
                blnApplyPermExistingAccounts = True
                blnSelectAccountToApplyPerm = False
                blnAddAccounts = False
                blnRemoveAccountWithSamePerm = False
                blnRemoveAllAccounts = False
                blnRemoveSpecificAccounts = False
            ElseIf _traverseRadio.Checked = True Then
                blnApplyPermExistingAccounts = False
                blnSelectAccountToApplyPerm = False
                blnAddAccounts = False
                blnRemoveAccountWithSamePerm = True
                blnRemoveAllAccounts = False
                blnRemoveSpecificAccounts = False
            ElseIf _noAccessRadio.Checked = True Then
                blnApplyPermExistingAccounts = False
                blnSelectAccountToApplyPerm = False
                blnAddAccounts = False
                blnRemoveAccountWithSamePerm = False
                blnRemoveAllAccounts = True
                blnRemoveSpecificAccounts = False
            End If

        Catch excp As Exception
            WriteToLog(Err.Number, excp.Message, MODULE_NAME, "rdo_buttonCheckedchanged")
        End Try

    End Sub
    ''' <summary>
    ''' Shows the folder tree and sets blnSelectAccountToApplyPerm as the only True flag.
    ''' </summary>
    Private Sub SelectUserOptionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _fullControlRadio.CheckedChanged
        Try
            _folderTree.Visible = True
            _accountsGridPanel.Visible = False
            _accountTree.Visible = False
            ' The radios after _fullControlRadio are pushed down to y 189 through 249, leaving
            ' room for the folder tree; the first two radios are not moved here.
            _modifyRadio.Location = New System.Drawing.Point(9, 189)
            _traverseRadio.Location = New System.Drawing.Point(9, 209)
            _noAccessRadio.Location = New System.Drawing.Point(9, 229)
            _customRadio.Location = New System.Drawing.Point(9, 249)

            blnApplyPermExistingAccounts = False
            blnSelectAccountToApplyPerm = True
            blnAddAccounts = False
            blnRemoveAccountWithSamePerm = False
            blnRemoveAllAccounts = False
            blnRemoveSpecificAccounts = False
        Catch excp As Exception
            WriteToLog(Err.Number, excp.Message, MODULE_NAME, "rdobtnSelecteuser_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the accounts grid panel and sets blnAddAccounts as the only True flag.
    ''' </summary>
    Private Sub AddAccountsOptionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _modifyRadio.CheckedChanged
        Try
            _folderTree.Visible = False
            _accountsGridPanel.Visible = True
            _accountTree.Visible = False
            _modifyRadio.Location = New System.Drawing.Point(9, 49)
            ' The panel sits at y 59, just under _modifyRadio at y 49, and the radios after it
            ' start at y 239; _readOnlyRadio's position is not set here.
            _accountsGridPanel.Location = New System.Drawing.Point(12, 59)
            _fullControlRadio.Location = New System.Drawing.Point(9, 29)
            _traverseRadio.Location = New System.Drawing.Point(9, 239)
            _noAccessRadio.Location = New System.Drawing.Point(9, 259)
            _customRadio.Location = New System.Drawing.Point(9, 279)

            blnApplyPermExistingAccounts = False
            blnSelectAccountToApplyPerm = False
            blnAddAccounts = True
            blnRemoveAccountWithSamePerm = False
            blnRemoveAllAccounts = False
            blnRemoveSpecificAccounts = False
        Catch excp As Exception
            WriteToLog(Err.Number, excp.Message, MODULE_NAME, "rdobtnNewAccounts_CheckedChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Shows the account tree and sets blnRemoveSpecificAccounts as the only True flag.
    ''' </summary>
    Private Sub RemoveSpecificOptionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _customRadio.CheckedChanged
        Try

            _folderTree.Visible = False
            _accountsGridPanel.Visible = False
            _accountTree.Visible = True
            _readOnlyRadio.Location = New System.Drawing.Point(9, 9)
            _fullControlRadio.Location = New System.Drawing.Point(9, 29)
            _modifyRadio.Location = New System.Drawing.Point(9, 49)
            _traverseRadio.Location = New System.Drawing.Point(9, 69)
            _noAccessRadio.Location = New System.Drawing.Point(9, 89)
            _customRadio.Location = New System.Drawing.Point(9, 109)
            ' The tree is placed at y 129, below the last radio at y 109 in the compact stack.
            _accountTree.Location = New System.Drawing.Point(12, 129)

            blnApplyPermExistingAccounts = False
            blnSelectAccountToApplyPerm = False
            blnAddAccounts = False
            blnRemoveAccountWithSamePerm = False
            blnRemoveAllAccounts = False
            blnRemoveSpecificAccounts = True
        Catch excp As Exception

        End Try
    End Sub

    Private Sub BackButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdBack.Click
        ' No lower bound is checked here before the counter is decremented.
        _currentStep2 = _currentStep2 - 1

        If (_currentStep2 = 1) Then
            ' The ampersand makes N the button's access key.
            cmdNext.Text = "&Next"
        End If

        ToggleFrames()

    End Sub

    Private Sub ChooseSharesClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _selectAllButton.Click
        ' Every failing line in this handler is skipped without a log entry.
        On Error Resume Next

        Dim dResult As DialogResult = Nothing
        Dim blnCheckAllShares As Boolean

        ReportHelpers.IsInputAlreadyGiven = True
        _searchInfo.IsPermissionsReport = True
        _evaluationLimitShown = False
        _searchInfo.EnableApplyToOption = False
        _searchInfo.OperationMode = True
        _searchInfo.HostSelectionDescriptionType = NTFSSecurityManagementSuiteCommon.SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
        ' The search settings above are handed to the dialog's default instance before it is shown
        ' modally.
        My.Forms.frmEnterpriseWithShares.gobjReportInfo = _searchInfo
        dResult = My.Forms.frmEnterpriseWithShares.ShowDialog()
        If dResult = DialogResult.Cancel Then
            ' Assigning Nothing to a My.Forms entry disposes the default instance, so the next use
            ' builds a fresh dialog.
            My.Forms.frmEnterpriseWithShares = Nothing
            Exit Sub
        End If

        blnCheckAllShares = False
        ' Shares enter _collectedFolders only when the collection is empty; later picks still
        ' reach the grid through CollectSelectedShares but skip the collection.
        If _collectedFolders.Count = 0 Then
            blnCheckAllShares = True
        Else
            blnCheckAllShares = False
        End If

        CollectSelectedShares(My.Forms.frmEnterpriseWithShares.tvwEnterprise, False, blnCheckAllShares)

        My.Forms.frmEnterpriseWithShares = Nothing
        ' Next is enabled when lvwFolders has any item or the helper reports a selected shared
        ' folder in it.
        cmdNext.Enabled = If(lvwFolders.Items.Count > 0, True, False) Or ReportHelpers.IsAnySharedFolderSelectedInListview(lvwFolders)

        _browseButton2.Enabled = If(lvwFolders.Items.Count > 0, True, False)

    End Sub

    ''' <summary>
    ''' Walks the tree's root nodes. Checked share nodes are added to _collectedFolders when
    ''' blnCollect is True, checked nodes with a parent are added to the share grid, and each node's
    ''' subtree is handed to SearchSharesSubNodes with the same flags.
    ''' </summary>
    Public Sub CollectSelectedShares(ByRef trvShareFolder As System.Windows.Forms.TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)

        Dim strTag As String = String.Empty
        Dim strImageKey As String = String.Empty
        Dim objsubNodes As System.Windows.Forms.TreeNode
        Dim blnIncludeSubFolder As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Dim objshareFolder As NTFSSecurityManagementSuiteCommon.SharedFolderInfo


        Try
            For Each objsubNodes In trvShareFolder.Nodes
                ' Image key "checked1" marks a checked node; nodes tagged "server" or "scanserver"
                ' are never collected.
                If objsubNodes IsNot Nothing And objsubNodes.ImageKey = "checked1" And Not (objsubNodes.Tag = "server" Or objsubNodes.Tag = "scanserver") Then
                    strTag = objsubNodes.Tag
                    If blnCollect Then
                        If Not String.IsNullOrEmpty(strTag) AndAlso (strTag = "#SHARE#") Then
                            objshareFolder = New NTFSSecurityManagementSuiteCommon.SharedFolderInfo
                            objshareFolder.SharedFolderName = objsubNodes.Text
                            blnIncludeSubFolder = objshareFolder.IncludeSubFolders
                            intSubFolderLevel = objshareFolder.SubFolderLevel
                            ' Keyed by the lowercased node text, so two shares with the same name
                            ' in any letter case are collected only once.
                            If Not _collectedFolders.Contains(LCase(objsubNodes.Text)) Then
                                _collectedFolders.Add(objshareFolder, LCase(objsubNodes.Text))
                            End If
                            objshareFolder = Nothing
                        End If
                    End If
                End If
                If objsubNodes.Parent IsNot Nothing AndAlso (objsubNodes.ImageKey = "checked1" And Not (objsubNodes.Tag = "server" Or objsubNodes.Tag = "scanserver")) Then
                    strTag = objsubNodes.Tag
                    ' The server column uses the grandparent's text unless that grandparent is
                    ' tagged WKC, DC or SERVER, in which case it uses the great-grandparent's
                    ' text.
                    If Not (objsubNodes.Parent.Parent.Tag = "WKC" Or objsubNodes.Parent.Parent.Tag = "DC" Or objsubNodes.Parent.Parent.Tag = "SERVER") Then
                        AddCollectedSharedFolderToGrid(_shareFoldersGrid, objsubNodes.Text, objsubNodes.Parent.Parent.Text)
                    Else
                        AddCollectedSharedFolderToGrid(_shareFoldersGrid, objsubNodes.Text, objsubNodes.Parent.Parent.Parent.Text)
                    End If
                End If

                ' Runs for every root node, checked or not, so checked shares deeper in the tree
                ' are still reached.
                SearchSharesSubNodes(objsubNodes, blnIsCanelled, blnCollect)
            Next

            ' The first grid row is selected whenever the grid has any rows.
            If _shareFoldersGrid.Rows.Count > 0 Then
                _shareFoldersGrid.Rows(0).Selected = True
            End If
        Catch excp As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectSelectedShares")

        End Try

    End Sub

End Class
End Namespace
