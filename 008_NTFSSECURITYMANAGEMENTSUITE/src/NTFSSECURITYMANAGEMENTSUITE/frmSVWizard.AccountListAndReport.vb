' Collects the user accounts and shared folders picked in tree views into the wizard's account and
' folder grids, and handles tooltips and list removal for those inputs. CollectSelectedShares
' walks the top-level nodes of the share picker tree. It registers "#SHARE#" nodes in
' SharedFolders and sends prefixed nodes to AddSharedFolderToListview, which records each folder
' in a Collection keyed by its lowercased path and appends a grid row. SearchSharesSubNodesUsers
' walks a node and all its descendants, sending prefixed nodes to AddCollectedUsersToListview and
' "UserList" nodes to AddAccountsFromProfile. Grid rows are written through Invoke when called off
' the UI thread, after a ReportHelpers.ListItemPresentBR check; RunPermissionsReport configures
' _searchInfo, shows the picker modally and collects its tree only on OK.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmSVWizard
    Inherits Form

#Region "Variables"
#End Region

    ''' <summary>
    ''' Walks PresentNode and then every descendant depth first, because each child is passed back
    ''' into this method after its own checks. A checked node whose Tag begins with "*$^&amp;@" adds
    ''' one account row, and a node tagged "UserList" loads a saved account list instead. When
    ''' blnIsCancelled is True nothing is added, but the recursion still visits the whole subtree.
    ''' An exception is logged and ends work on the current node only, so callers higher in the
    ''' recursion go on with their remaining children.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        ' previously selected node
        Dim objSelectedNode As TreeNode
        ' to store selected share root node
        Dim strTuple As String = String.Empty
        ' To store selected share path
        Dim strCurrentPath As String = String.Empty
        ' To verify selected node is child of selecetd share node
        Dim blnRootNode As Boolean = False
        Dim iLevel As Integer = 0
        Dim dctUserAccounts As New Dictionary(Of String, List(Of String))
        Dim strUserTuple As String
        Try
            ' Only nodes showing the "checked1" image count as selected, and nodes tagged "server"
            ' are skipped.
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" And Not PresentNode.Tag = "server" Then
                strCurrentPath = CType(PresentNode.Tag, String)
            End If

            ' initialize backup path to the current selected node
            If PresentNode.ImageKey = "checked1" And Not PresentNode.Tag = "server" Then
                strTuple = CType(PresentNode.Tag, String)
            End If

            ' Removes every occurrence of the prefix and trims, so a Tag of "*$^&@ abc" gives the
            ' criteria text "abc"; an empty strTuple gives an empty result.
            strUserTuple = strTuple.Replace("*$^&@", "").Trim()

            If Not blnIsCancelled Then
                If Not String.IsNullOrEmpty(strTuple) Then
                    ' In the prefixed case the node text becomes the account name and the stripped
                    ' Tag its selection criteria. The parent node's text is stored as the row Tag,
                    ' so this path needs a parent node.
                    If strTuple.StartsWith("*$^&@") Then
                        AddCollectedUsersToListview(FolderGridView, PresentNode.Text, strUserTuple, PresentNode.Parent.Text)
                    ElseIf PresentNode.Tag = "UserList" Then
                        ' The node text is passed to ReportHelpers.GetSavedUserAccounts, which
                        ' fills dctUserAccounts; each entry then becomes a row in AccountGridView.
                        ReportHelpers.GetSavedUserAccounts(PresentNode.Text, dctUserAccounts)
                        AddAccountsFromProfile(AccountGridView, dctUserAccounts)
                    End If
                End If
            End If

            If PresentNode.Nodes.Count > 0 Then
                For Each objSelectedNode In PresentNode.Nodes
                    If Not objSelectedNode Is Nothing Then
                        ' initialize to empty
                        strCurrentPath = String.Empty
                        ' node with folder path
                        strCurrentPath = CType(objSelectedNode.Tag, String)
                        ' initialize to empty
                        strTuple = String.Empty
                        ' Children also skip the "scanserver" tag, and the "UserList" case is not
                        ' tested at this level; it is reached only when the recursive call below
                        ' treats the child as PresentNode.
                        If objSelectedNode.ImageKey = "checked1" And Not (objSelectedNode.Tag = "server" Or objSelectedNode.Tag = "scanserver") Then
                            strTuple = CType(objSelectedNode.Tag, String)
                            ' extract the server name
                            strUserTuple = strTuple.Replace("*$^&@", "").Trim()

                            If Not blnIsCancelled Then
                                If Not String.IsNullOrEmpty(strTuple) Then
                                    If strTuple.StartsWith("*$^&@") Then
                                        ' A checked child with the prefix reaches
                                        ' AddCollectedUsersToListview both here and again in the
                                        ' recursive call on that child, so that method's presence
                                        ' check runs for it twice.
                                        AddCollectedUsersToListview(FolderGridView, objSelectedNode.Text, strUserTuple, objSelectedNode.Parent.Text)
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' following call will traverse
                    ' the subsequent folders
                    SearchSharesSubNodesUsers(objSelectedNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            ' Err.Number and Err.Description describe the caught exception, because Visual Basic
            ' fills the Err object when a Catch block is entered.
            Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "SearchSharesSubNodesUsers")
        End Try
    End Sub

    ''' <summary>
    ''' Adds one account row to AccountGridView only when ReportHelpers.ListItemPresentBR returns
    ''' False for strUserAccount there. strSelectionCriteria fills the second column and strTuple
    ''' becomes the row Tag.
    ''' </summary>
    Private Sub AddCollectedUsersToListview(ByRef objListView As DataGridView, ByRef strUserAccount As String, _
                                            ByRef strSelectionCriteria As String, ByVal strTuple As String)

        Try
            ' check already present in list
            If Not ReportHelpers.ListItemPresentBR(AccountGridView, strUserAccount) Then
                ' if item not present, add to listview
                AddUserRow(AccountGridView, strUserAccount, strSelectionCriteria, strTuple)
            End If
        Catch ex As Exception
            Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "AddCollectedUsersToListview")
        End Try
    End Sub

    'Adding User account to listview
    Private Sub AddUserRow(ByRef objListView As DataGridView, ByVal strUserAccount As String, _
                           ByVal strSelectionCriteria As String, ByVal strTuple As String)

        ' Captured by the lambda below, which assigns it on the UI thread before the cell writes
        ' that use it.
        Dim lngItemIndex As Integer
        Dim objGrid As DataGridView
        Try
            ' Controls must be updated on the thread that created them. Invoke runs the lambda
            ' there synchronously and returns only after the row is built.
            If objListView.InvokeRequired Then
                objGrid = objListView
                objListView.Invoke(New MethodInvoker(Sub()
                                                         ' Columns are 0 for the account, 1 for the selection
                                                         ' criteria and 2 for a "Remove" link styled blue and
                                                         ' underlined in Tahoma 9; the row Tag keeps
                                                         ' strTuple.
                                                         lngItemIndex = objGrid.Rows.Add()
                                                         objGrid.Rows(lngItemIndex).Cells(0).Value = strUserAccount
                                                         objGrid.Rows(lngItemIndex).Cells(1).Value = strSelectionCriteria
                                                         objGrid.Rows(lngItemIndex).Cells(2).Value = "Remove"
                                                         objGrid.Rows(lngItemIndex).Cells(2).Style.ForeColor = Color.Blue
                                                         objGrid.Rows(lngItemIndex).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                                         objGrid.Rows(lngItemIndex).Tag = strTuple
                                                     End Sub))
            Else
                lngItemIndex = objListView.Rows.Add()
                objListView.Rows(lngItemIndex).Cells(0).Value = strUserAccount
                objListView.Rows(lngItemIndex).Cells(1).Value = strSelectionCriteria
                objListView.Rows(lngItemIndex).Cells(2).Value = "Remove"
                objListView.Rows(lngItemIndex).Cells(2).Style.ForeColor = Color.Blue
                objListView.Rows(lngItemIndex).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                objListView.Rows(lngItemIndex).Tag = strTuple
            End If
        Catch ex As Exception
        End Try
        ' Runs after the Try whether or not the row was added, because the empty Catch swallows
        ' any error.
        objListView.ClearSelection()

    End Sub

    ''' <summary>
    ''' Adds one row per dictionary entry not already in objListView. Each value list needs at least
    ''' two strings: element 0 fills the criteria column and element 1 becomes the row Tag. For
    ''' example, key "BUILTIN\Administrators" with value {"Explicit", "X"} gives cells
    ''' "BUILTIN\Administrators", "Explicit", "Remove" and Tag "X". A shorter list raises an
    ''' exception that is logged and stops the loop, so later entries are not added.
    ''' </summary>
    Public Sub AddAccountsFromProfile(ByRef objListView As DataGridView, _
                     ByVal dctUserAccounts As Dictionary(Of String, List(Of String)))

        Dim lngItemIndex As Integer
        Dim objGrid As DataGridView
        Try

            ' An empty dictionary adds nothing and logs nothing.
            If dctUserAccounts.Keys.Count > 0 Then

                For Each strUserAccount As String In dctUserAccounts.Keys

                    Dim lstDescription As New List(Of String)
                    ' The list created just above is replaced by the one stored in the dictionary.
                    ' TryGetValue cannot miss here, because the key comes from the same Keys
                    ' collection.
                    dctUserAccounts.TryGetValue(strUserAccount, lstDescription)

                    If Not ReportHelpers.ListItemPresentBR(objListView, strUserAccount) Then
                        ' initialize list item index
                        ' check to see if UI update required
                        If objListView.InvokeRequired Then
                            ' we might be in an different thread, so update UI in original thread by using windows callback
                            objGrid = objListView
                            ' Invoke blocks until the UI thread has built this row, so the current
                            ' row exists before the loop moves to the next key and its presence
                            ' check.
                            objListView.Invoke(New MethodInvoker(Sub()
                                                                     lngItemIndex = objGrid.Rows.Add()
                                                                     objGrid.Rows(lngItemIndex).Cells(0).Value = strUserAccount
                                                                     objGrid.Rows(lngItemIndex).Cells(1).Value = lstDescription(0).ToString
                                                                     objGrid.Rows(lngItemIndex).Cells(2).Value = "Remove"
                                                                     objGrid.Rows(lngItemIndex).Cells(2).Style.ForeColor = Color.Blue
                                                                     objGrid.Rows(lngItemIndex).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                                                     objGrid.Rows(lngItemIndex).Tag = lstDescription(1).ToString
                                                                     objGrid.ClearSelection()
                                                                 End Sub))
                        Else
                            ' add item to collection for selected user name
                            lngItemIndex = objListView.Rows.Add()
                            objListView.Rows(lngItemIndex).Cells(0).Value = strUserAccount
                            objListView.Rows(lngItemIndex).Cells(1).Value = lstDescription(0).ToString
                            objListView.Rows(lngItemIndex).Cells(2).Value = "Remove"
                            objListView.Rows(lngItemIndex).Cells(2).Style.ForeColor = Color.Blue
                            objListView.Rows(lngItemIndex).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                            objListView.Rows(lngItemIndex).Tag = lstDescription(1).ToString
                            objListView.ClearSelection()
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            ' The logged method name differs from the Sub name, so a search of the log needs
            ' "AddAccountFromProfile".
            Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "AddAccountFromProfile")
        End Try
    End Sub

    ''' <summary>
    ''' Configures the form's shared MainToolTip and shows strMessage beside objControl for 10000
    ''' milliseconds, that is ten seconds. Because the ToolTip instance is shared, the title, icon
    ''' and colour set here stay on it for any later use.
    ''' </summary>
    Private Sub ShowToolTip(ByVal strMessage As String, ByRef objControl As IWin32Window, _
                           Optional ByVal strTitle As String = "", Optional ByRef iIcon As ToolTipIcon = ToolTipIcon.None)

        Dim tipHelp As ToolTip = MainToolTip
        tipHelp.ToolTipTitle = strTitle
        tipHelp.ToolTipIcon = iIcon
        tipHelp.ShowAlways = False
        tipHelp.IsBalloon = False
        tipHelp.BackColor = Color.AliceBlue
        tipHelp.Show(strMessage, objControl, 10000)
        ' Clears only the local reference; MainToolTip itself stays alive and keeps showing the
        ' tip.
        tipHelp = Nothing

    End Sub

    ''' <summary>
    ''' Handles SelectButton.Click and picks help text by the selected report key; for any key other
    ''' than the four listed, nothing is shown. The four texts differ mainly in the kind of
    ''' permission named in their second line, and each anchors the tip to SearchTextBox.
    ''' </summary>
    Private Sub ShowAccountsHelpTip(ByVal sender As Object, ByVal e As EventArgs) Handles SelectButton.Click

        If _selectedReport.ReportKey = "Report231" Then
            ShowToolTip("Enter user or group account names for which you" & vbNewLine & _
                           "would like to view explicit permissions on files/folders. " & vbNewLine & vbNewLine & _
                           "Example. " & vbNewLine & _
                           "For Built-in account, BUILTIN\Administrators" & vbNewLine & _
                           "For domain account, <Domain Name>\<Account Name>" & vbNewLine & _
                           "For WellKnown SID, <Account Name>" & vbNewLine & _
                           "For Local account, <Server Name>\<Account Name>", SearchTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)

        ElseIf _selectedReport.ReportKey = "Report235" Then
            ShowToolTip("Enter user or group account names for which you" & vbNewLine & _
                            "would like to view destructive access rights on files/folders. " & vbNewLine & vbNewLine & _
                            "Example. " & vbNewLine & _
                            "For Builtin account, BUILTIN\Administrators" & vbNewLine & _
                            "For domain account, <Domain Name>\<Account Name>" & vbNewLine & _
                            "For WellKnown SID, <Account Name>" & vbNewLine & _
                            "For Local account, <Server Name>\<Account Name>", SearchTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)

        ElseIf _selectedReport.ReportKey = "Report236" Then
            ShowToolTip("Enter user or group account names for which you" & vbNewLine & _
                            "would like to view deny permissions on files/folders. " & vbNewLine & vbNewLine & _
                            "Example. " & vbNewLine & _
                            "For Builtin account, BUILTIN\Administrators" & vbNewLine & _
                            "For domain account, <Domain Name>\<Account Name>" & vbNewLine & _
                            "For WellKnown SID, <Account Name>" & vbNewLine & _
                            "For Local account, <Server Name>\<Account Name>", SearchTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)

        ElseIf _selectedReport.ReportKey = "Report238" Then
            ShowToolTip("Enter user or group account names for which you" & vbNewLine & _
                            "would like to view effective permissions on files/folders. " & vbNewLine & vbNewLine & _
                            "Example. " & vbNewLine & _
                            "For Builtin account, BUILTIN\Administrators" & vbNewLine & _
                            "For domain account, <Domain Name>\<Account Name>" & vbNewLine & _
                            "For WellKnown SID, <Account Name>" & vbNewLine & _
                            "For Local account, <Server Name>\<Account Name>", SearchTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)

        End If

    End Sub

    ''' <summary>
    ''' Handles AddAccountButton.Click; DomainComboBox is passed as both arguments that follow the
    ''' tooltip in ReportHelpers.ShowTipForUserProfile.
    ''' </summary>
    Private Sub ShowUserProfileTip(ByVal sender As Object, ByVal e As EventArgs) Handles AddAccountButton.Click
        ReportHelpers.ShowTipForUserProfile(ReportToolTip, DomainComboBox, DomainComboBox)
    End Sub

    Private Sub RemoveItemAt(ByRef lvFolder As ListView, ByRef Index As Integer)
        lvFolder.Items.RemoveAt(Index)
    End Sub

    ''' <summary>
    ''' Removes every selected item, remembering the index of the last one removed, then selects a
    ''' neighbour so the list keeps a current item. For example, with items A, B, C, D and C (index
    ''' 2) selected, C is removed; 2 is not above the new count of 3, so B at index 1 becomes
    ''' selected. Removing index 0 selects the new first item. With nothing selected, iSelectedIndex
    ''' stays 0 and the first item is selected.
    ''' </summary>
    Public Sub RemoveListItem(ByRef lvFolder As ListView)
        ' To track selected index
        Dim iSelectedIndex As Integer = 0
        Dim li As ListViewItem
        Try
            If lvFolder.SelectedItems.Count > 0 Then
                For Each li In lvFolder.SelectedItems
                    ' store in the variable
                    iSelectedIndex = li.Index
                    'Remove selected item from listview
                    lvFolder.Items.Remove(li)
                Next li
            End If

            ' Now the item is removed
            If lvFolder.Items.Count > 0 Then
                ' Now set the selected index
                If Not iSelectedIndex = -1 Then
                    If iSelectedIndex > lvFolder.Items.Count Then
                        ' Now hightlight which item that we will removed of its previous position
                        lvFolder.Items.Item(iSelectedIndex).Selected = True
                    ElseIf iSelectedIndex > 0 Then
                        lvFolder.Items.Item(iSelectedIndex - 1).Selected = True
                    ElseIf iSelectedIndex = 0 Then
                        lvFolder.Items.Item(0).Selected = True
                    Else
                        lvFolder.Items.Item(lvFolder.Items.Count - 1).Selected = True
                    End If
                Else
                    lvFolder.Items.Item(lvFolder.Items.Count - 1).Selected = True
                End If
            End If
            ' Enabled from FolderGridView's row count, not from lvFolder.
            SelectAllButton.Enabled = FolderGridView.Rows.Count > 0
        Catch ex As Exception
            ' After logging, the last remaining item is selected so the list still has a
            ' selection.
            Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "RemoveListItem")
            If lvFolder.Items.Count > 0 Then
                lvFolder.Items.Item(lvFolder.Items.Count - 1).Selected = True
            End If
        End Try
    End Sub


#Region "Add Shared Folder to Listview"

    ''' <summary>
    ''' Appends one row for strFolderPath to the shared-folder grid and records a SharedFolderInfo
    ''' for it in colFolderInfo. Both are skipped when ReportHelpers.ListItemPresentBR finds the
    ''' path already listed. domainName is stored as the row Tag, and colFolderInfo is ByRef so that
    ''' a collection created here reaches the caller.
    ''' </summary>
    Public Sub AddSharedFolderToListview(ByRef objSharedFolderListview As DataGridView, ByRef strFolderPath As String, _
     ByRef colFolderInfo As Collection, ByVal domainName As String)

        Dim idx As Short
        Dim lngItemIndex As Integer
        Dim objSharedFolderInfo As SharedFolderInfo, sTemp() As String
        Dim blnIncludeSubFolders As Boolean
        Dim objGrid As DataGridView, strPrefix As String
        ' With On Error Resume Next, a failing statement is skipped and execution goes on with the
        ' next one. A failure partway through can therefore leave a collection entry without a
        ' grid row, or a row only partly filled. The Err.Clear calls below reset the error state
        ' before the main work starts.
        On Error Resume Next
        Dim strComputerName As String = String.Empty, tempDesc As String = String.Empty

        If Not objSharedFolderListview Is Nothing Then
            Call Err.Clear()
            If sTemp Is Nothing Then
                If Not ReportHelpers.ListItemPresentBR(objSharedFolderListview, strFolderPath) Then
                    ' At beginning itself there is a chance for
                    ' network error, Observed error code was &H800706BA
                    ' Added this statement not to trap for error for
                    ' the following code statements
                    Call Err.Clear()
                    objSharedFolderInfo = New SharedFolderInfo
                    objSharedFolderInfo.SharedFolderName = strFolderPath
                    ' The subfolder flag and level are read from a freshly constructed
                    ' SharedFolderInfo, so they hold that class's initial values.
                    blnIncludeSubFolders = objSharedFolderInfo.IncludeSubFolders
                    idx = objSharedFolderInfo.SubFolderLevel
                    ' extract the server name
                    If Not NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strFolderPath, strComputerName) Then
                        strComputerName = strFolderPath
                        tempDesc = " (All Shares)"
                    Else
                        tempDesc = ""
                    End If

                    If IsNothing(colFolderInfo) Then
                        colFolderInfo = New Collection
                    End If

                    ' The key is the lowercased path, so paths that differ only in case share one
                    ' entry. Collection.Add raises an error on a repeated key, which On Error
                    ' Resume Next passes over before going on to add the row.
                    colFolderInfo.Add(objSharedFolderInfo, LCase(strFolderPath))
                    objSharedFolderInfo = Nothing
                    ' From another thread, ReportHelpers.AddFolderOptionsRow builds the row on the
                    ' UI thread from the display text, the subfolder flag and domainName. The
                    ' direct branch writes the cells itself.
                    If objSharedFolderListview.InvokeRequired Then
                        objGrid = objSharedFolderListview
                        strPrefix = strFolderPath
                        objSharedFolderListview.Invoke(New Action(Of DataGridView, String, Boolean, String)(AddressOf NtfsSecurityReports.ReportHelpers.AddFolderOptionsRow), objGrid, strPrefix & tempDesc, blnIncludeSubFolders, domainName)
                    Else
                        ' add item to collection for selected user name
                        lngItemIndex = objSharedFolderListview.Rows.Add()
                        ' Columns are 0 for the display text, 1 for the subfolder flag, 2 for
                        ' "All", 3 for an "Edit..." link and 4 for a "Remove" link; both links are
                        ' blue and underlined in Tahoma 9.
                        objSharedFolderListview.Rows(lngItemIndex).Cells(0).Value = strFolderPath & tempDesc
                        objSharedFolderListview.Rows(lngItemIndex).Cells(1).Value = blnIncludeSubFolders
                        objSharedFolderListview.Rows(lngItemIndex).Cells(2).Value = "All"
                        objSharedFolderListview.Rows(lngItemIndex).Cells(3).Value = "Edit..."
                        objSharedFolderListview.Rows(lngItemIndex).Cells(4).Value = "Remove"
                        objSharedFolderListview.Rows(lngItemIndex).Cells(3).Style.ForeColor = Color.Blue
                        objSharedFolderListview.Rows(lngItemIndex).Cells(3).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                        objSharedFolderListview.Rows(lngItemIndex).Cells(4).Style.ForeColor = Color.Blue
                        objSharedFolderListview.Rows(lngItemIndex).Cells(4).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                        objSharedFolderListview.Rows(lngItemIndex).Tag = domainName
                    End If
                End If
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Handles AddServer.Click. Fills _searchInfo for a permissions report on the selected report
    ''' key, hands it to the default frmEnterpriseWithShares instance and shows that form modally.
    ''' The tree is collected only on OK, but ProcessSpecicUserShareInput and the SelectAllButton
    ''' update run whatever the result.
    ''' </summary>
    Private Sub RunPermissionsReport(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddServer.Click

        ' On Error Resume Next lets every later step run even when an earlier one fails, including
        ' the cleanup and follow-up calls at the end.
        On Error Resume Next
        Dim doRes As DialogResult

        ReportHelpers.IsInputAlreadyGiven = True
        _searchInfo.IsPermissionsReport = True
        _searchInfo.ReportID = _selectedReport.ReportKey
        _searchInfo.EnableApplyToOption = False
        _searchInfo.OperationMode = True
        _searchInfo.ReportName = _selectedReport.ReportKey
        _searchInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection

        My.Forms.frmEnterpriseWithShares.gobjReportInfo = _searchInfo
        My.Forms.frmEnterpriseWithShares.blnNotEnumerateShare = True
        doRes = New DialogResult
        doRes = My.Forms.frmEnterpriseWithShares.ShowDialog
        If doRes = Windows.Forms.DialogResult.OK Then
            ' Collect the user folder selection
            Call CollectSelectedShares(My.Forms.frmEnterpriseWithShares.tvwEnterprise, False, True)
        End If
        ' Assigning Nothing to a My.Forms default instance disposes it, so the next access creates
        ' a fresh form without the previous selection or settings.
        My.Forms.frmEnterpriseWithShares = Nothing
        ProcessSpecicUserShareInput()
        SelectAllButton.Enabled = FolderGridView.Rows.Count > 0

    End Sub


    ''' <summary>
    ''' Collects the selected shares to display and process.
    ''' </summary>
    ''' <param name="trvShareFolder"></param>
    ''' <param name="blnIsCanelled">Indicates whether the selection is cancelled</param>
    ''' <param name="blnCollect">Collect the value form treeview</param>
    ''' <remarks></remarks>
    Public Sub CollectSelectedShares(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim objHostNode As TreeNode
        ' To store selected share root node
        Dim strTuple As String = String.Empty
        ' To store selected share path
        Dim strCurrentPath As String = String.Empty
        ' To verify selected node is child of selecetd share node
        Dim blnRootNode As Boolean = False
        Dim iLevel As Integer = 0
        Dim objSharedFolder As SharedFolderInfo
        Dim strServerName As String
        Dim blnIncludeSubfolder As Boolean
        ' Only the top-level nodes of trvShareFolder are examined here; deeper nodes go to
        ' SearchSharesSubNodes, called once per top-level node. Each checked node not tagged
        ' "server" or "scanserver" faces two separate tests. A "#SHARE#" Tag registers it in
        ' SharedFolders when blnCollect is True, and a prefixed Tag adds a folder row when
        ' blnIsCanelled is False.
        Try
            ' Now iterate through the hosts
            For Each objHostNode In trvShareFolder.Nodes

                If Not objHostNode Is Nothing And objHostNode.ImageKey = "checked1" And Not (objHostNode.Tag = "server" Or objHostNode.Tag = "scanserver") Then
                    ' node with share path
                    strCurrentPath = objHostNode.Tag
                    If blnCollect Then
                        ' Collect the user selection
                        If Not String.IsNullOrEmpty(strCurrentPath) Then
                            If strCurrentPath = "#SHARE#" Then
                                objSharedFolder = New SharedFolderInfo
                                objSharedFolder.SharedFolderName = objHostNode.Text
                                blnIncludeSubfolder = objSharedFolder.IncludeSubFolders
                                iLevel = objSharedFolder.SubFolderLevel
                                ' Keys are the lowercased node text, the same form
                                ' AddSharedFolderToListview uses, and the Contains check avoids
                                ' the error Collection.Add raises on a repeated key.
                                If Not SharedFolders.Contains(LCase(objHostNode.Text)) Then
                                    SharedFolders.Add(objSharedFolder, LCase(objHostNode.Text))
                                End If
                                objSharedFolder = Nothing
                            End If
                        End If
                    End If
                End If

                If objHostNode.ImageKey = "checked1" And Not (objHostNode.Tag = "server" Or objHostNode.Tag = "scanserver") Then
                    ' node with folder path
                    strTuple = objHostNode.Tag
                    If Not blnIsCanelled Then
                        ' only for selected nodes
                        If Not String.IsNullOrEmpty(strTuple) Then
                            ' A "#SHARE#" Tag does not start with the prefix, so a node takes at
                            ' most one of the two paths.
                            If strTuple.StartsWith("*$^&@") Then
                                ' extract the server name
                                strServerName = strTuple.Replace("*$^&@", "").Trim()
                                ' the string will comprise of server
                                ' name with *$^&@ tuple combination
                                If (objHostNode.Parent.Parent.Tag = "WKC" Or objHostNode.Parent.Parent.Tag = "DC" Or objHostNode.Parent.Parent.Tag = "SERVER") Then
                                    AddSharedFolderToListview(FolderGridView, objHostNode.Text, SharedFolders, _
                                                       objHostNode.Parent.Parent.Parent.Text)
                                Else
                                    AddSharedFolderToListview(FolderGridView, objHostNode.Text, SharedFolders, objHostNode.Parent.Parent.Text)
                                End If
                            End If
                        End If
                    End If
                End If
                ' now collect the selected subfolders under the
                ' hosts
                SearchSharesSubNodes(objHostNode, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            ' Any exception, including one from a missing ancestor, is logged and ends the walk
            ' over the remaining top-level nodes.
            Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmSVWizard", "CollectSelectedShares")
        End Try
    End Sub

End Class
End Namespace
