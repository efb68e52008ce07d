' Handles clicks, hovers and selection changes on the wizard's shared-folder, user and server
' grids, and double-clicks on its built-in report tree. Each grid has a prompt row, recognised by
' its text, that opens a selection dialog. That dialog's SelectedButtonIndex decides whether rows
' are added to the grid at once, or whether one of its trees is copied into _folderTree and a
' named collection routine is started through objStatusUpdater. Edit and Remove columns act on the
' other rows, and the hover handlers show a hand cursor only over those clickable cells.
' CollectSelectedUsers1 walks a tree's top-level nodes, records checked share nodes in
' _checkedSharePaths and passes every node on to SearchSharesSubNodesUsers1.
Imports Pelvera.Common.Crypto
Imports Pelvera.Common.Utility.VBExtension
Imports System.IO
Imports VB = Microsoft.VisualBasic
Imports System.ServiceProcess
Imports System.DirectoryServices
Imports System.Text.RegularExpressions
Imports Pelvera.DirectoryServices
Imports Pelvera.Windows.Application
Imports Pelvera.Windows.Application.UI
Imports System.ComponentModel
Imports Pelvera.Common.Logging
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmDACWizardForPermission
    Inherits System.Windows.Forms.Form

#Region "ENUMS"
#End Region

#Region "Global Variable"

#End Region

    ''' <summary>
    ''' Routes a click on the folder grid by column: column 3 edits a row, column 4 removes rows,
    ''' and column 0 on the prompt row opens the share selection dialog. Because of On Error Resume
    ''' Next, a failing statement does not stop the handler, so later steps, including the
    ''' button-state refresh at the end, still run.
    ''' </summary>
    Private Sub OnSharesGridCellClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.DataGridViewCellEventArgs) Handles FolderGrid.CellClick
        On Error Resume Next
        Dim objInfo As SharedFolderInfo
        Dim strFolderName As String = ""
        Dim strMsg As String = ""
        Dim objgrid As Object = Nothing
        ' A row index of -1 means the header was clicked, so nothing happens and the button states
        ' are not refreshed.
        If eventArgs.RowIndex <> -1 Then
            If eventArgs.ColumnIndex = 3 Then  'Edit button
                ' The first row is never edited or removed through the Edit or Remove columns.
                If eventArgs.RowIndex <> 0 Then
                    ' The options form receives a SharedFolderInfo built from the clicked row: the
                    ' path from column 0, the include-subfolders flag from column 1 and the depth
                    ' from column 2. It also receives the shared collection and the grid itself,
                    ' so it can update both in place.
                    objInfo = New SharedFolderInfo()
                    objInfo.SharedFolderName = CStr(FolderGrid.Rows(eventArgs.RowIndex).Cells(0).Value)
                    objInfo.IncludeSubFolders = CBool(FolderGrid.Rows(eventArgs.RowIndex).Cells(1).Value)
                    ' A depth cell holding "All" or "Not Applicable" is stored as level 0; any
                    ' other text is converted to a number, so a cell holding "3" becomes
                    ' SubFolderLevel 3.
                    If FolderGrid.Rows(eventArgs.RowIndex).Cells(2).Value = "All" Or FolderGrid.Rows(eventArgs.RowIndex).Cells(2).Value = "Not Applicable" Then
                        objInfo.SubFolderLevel = 0
                    Else
                        objInfo.SubFolderLevel = CShort(FolderGrid.Rows(eventArgs.RowIndex).Cells(2).Value)
                    End If

                    objInfo.SharedFoldersListCollection = _sharedFoldersCollection
                    objInfo.SourceSharedFoldersDataGridView = FolderGrid
                    My.Forms.frmFolderOptions.gSharedFolderInfo = objInfo
                    My.Forms.frmFolderOptions.ShowDialog()
                    ' Clearing the default instance disposes the options form, so the next edit
                    ' click creates a fresh one instead of reusing the earlier state.
                    My.Forms.frmFolderOptions = Nothing
                End If
            ElseIf eventArgs.ColumnIndex = 4 Then 'Remove Button

                If eventArgs.RowIndex <> 0 Then
                    Dim row As DataGridViewRow
                    If FolderGrid.Rows.Count > 0 Then
                        ' When rows are selected, every selected row is removed, and the clicked
                        ' row is not checked. Only when nothing is selected is the clicked row
                        ' itself removed.
                        If FolderGrid.SelectedRows.Count > 0 Then
                            For Each row In FolderGrid.SelectedRows()
                                FolderGrid.Rows.Remove(row)
                            Next
                        Else
                            FolderGrid.Rows.RemoveAt(eventArgs.RowIndex)
                            FolderGrid.ClearSelection()
                        End If
                    End If
                End If

            ElseIf eventArgs.ColumnIndex = 0 And (FolderGrid.Rows(eventArgs.RowIndex).Cells(0).Value = "Click here to add server or shared folder") Then
                ' Both flags are set before the dialog is shown, so the share selection form can
                ' read them when it opens.
                NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven = True
                Dim shareDialog As New frmShareSelection()
                frmShareSelection.blnNotEnumerateShare = True
                Dim shareDialogResult = DialogResult.None
                ' Reset grid selection
                FolderGrid.ClearSelection()
                shareDialogResult = shareDialog.ShowDialog()
                If shareDialogResult = DialogResult.OK Then
                    ' The shared collection is created lazily here, so AddSharedFolderRow always
                    ' receives a collection object.
                    If VB.IsNothing(_sharedFoldersCollection) = True Then
                        _sharedFoldersCollection = New Microsoft.VisualBasic.Collection()
                    End If
                    ' SelectedButtonIndex picks the dialog's source: 0 is a typed path or all
                    ' shares of a host, 1 is the dialog's own grid of shares, 2 is the permission
                    ' tree and 3 is the favorites tree.
                    If shareDialog.SelectedButtonIndex = 0 Then
                        If shareDialog.SpecificSharesRadio.Checked = True Then
                            strFolderName = VB.Trim(shareDialog.DomainComboBox.Text)
                            ' A duplicate path shows a warning and leaves the handler at once.
                            ' This skips adding the path and also skips the
                            ' UpdateShareButtonStates call below.
                            If NtfsSecurityReports.ReportHelpers.ListItemPresentBR(FolderGrid, strFolderName) = True Then
                                MsgBox("The specified share/folder UNC path already exists in the list.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                                Exit Sub
                            Else
                                'Add Folder
                                Call AddSharedFolderRow(FolderGrid, strFolderName, _sharedFoldersCollection, shareDialog.DomainName)
                            End If
                        ElseIf shareDialog.AllSharesRadio.Checked = True Then

                            ' With the all-shares option, the share list the dialog has already
                            ' gathered is added one entry at a time.
                            Dim sharedFolderInfoCollection As List(Of HostShareInfo) = shareDialog.mHostShareInfo
                            AddItemsToListView(sharedFolderInfoCollection)
                        End If
                    ElseIf shareDialog.SelectedButtonIndex = 1 Then
                        For Each row As DataGridViewRow In shareDialog.ShareGrid.Rows
                            ' Each row's Tag is passed as the domain name for that share.
                            AddSharedFolderRow(FolderGrid, row.Cells(0).Value, _sharedFoldersCollection, CType(row.Tag, String))
                        Next
                    ElseIf shareDialog.SelectedButtonIndex = 3 Then
                        ' _folderTree must be assigned before StartProcess, because the collection
                        ' routine started by name reads the tree from this field and not from the
                        ' dialog.
                        _folderTree = shareDialog.FavoritesTree
                        objStatusUpdater.StartProcess(Nothing, "CollectSelectedShares", Nothing)
                    ElseIf shareDialog.SelectedButtonIndex = 2 Then
                        _folderTree = shareDialog.PermissionTree
                        objStatusUpdater.StartProcess(Nothing, "CollectSelectedShares", Nothing)
                    End If
                End If
                shareDialog = Nothing
            End If
            ' Runs after every click on a data row, whichever column was clicked, so the share
            ' buttons match the grid's current contents.
            UpdateShareButtonStates()

        End If

    End Sub

    ''' <summary>
    ''' Keeps the prompt row from looking selected. If any selected row carries the prompt text, the
    ''' whole selection is cleared, including other rows selected with it.
    ''' </summary>
    Private Sub ClearSharesAddSelection(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles FolderGrid.SelectionChanged
        Dim blnAdd As Boolean
        Dim row As DataGridViewRow
        Try
            For Each row In FolderGrid.SelectedRows()
                If row.Cells(0).Value = "Click here to add server or shared folder" Then
                    blnAdd = True
                End If
            Next

            If blnAdd = True Then
                FolderGrid.ClearSelection()
            End If

        Catch objException As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Leaving a cell always restores the default cursor; the mouse-move handler sets the hand
    ''' cursor again over clickable cells.
    ''' </summary>
    Private Sub ResetSharesGridCursor(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.DataGridViewCellEventArgs) Handles FolderGrid.CellMouseLeave
        FolderGrid.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Shows the hand cursor only over the prompt cell in column 0, cells reading "Edit..." in
    ''' column 3 and cells reading "Remove" in column 4. All other cells get the default cursor.
    ''' </summary>
    Private Sub OnSharesGridCellMouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles FolderGrid.CellMouseMove
        Try
            If eventArgs.RowIndex <> -1 Then
                If eventArgs.ColumnIndex = 0 Then
                    If FolderGrid.Rows(eventArgs.RowIndex).Cells(0).Value = "Click here to add server or shared folder" Then
                        FolderGrid.Cursor = Cursors.Hand
                    Else
                        FolderGrid.Cursor = Cursors.Default
                    End If
                ElseIf eventArgs.ColumnIndex = 3 Then 'Edit button
                    'Change the cursor to hand if the mouse pointer is in edit column cell of Select Folders grid
                    If FolderGrid.Rows(eventArgs.RowIndex).Cells(3).Value = "Edit..." Then
                        FolderGrid.Cursor = Cursors.Hand
                    Else
                        FolderGrid.Cursor = Cursors.Default
                    End If
                ElseIf eventArgs.ColumnIndex = 4 Then 'Remove Button
                    'Change the cursor to hand if the mouse pointer is in remove column cell of Select Folders grid
                    If FolderGrid.Rows(eventArgs.RowIndex).Cells(4).Value = "Remove" Then
                        FolderGrid.Cursor = Cursors.Hand
                    Else
                        FolderGrid.Cursor = Cursors.Default
                    End If
                Else
                    FolderGrid.Cursor = Cursors.Default
                End If
            End If
        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "grdFolders_CellMouseMove")
        End Try
    End Sub

    ''' <summary>
    ''' Despite its name, this fills the folder grid, adding one row per share from its SharePath
    ''' and DomainName. An empty list adds nothing. An exception is logged and stops the loop, so
    ''' shares after the failing one are not added.
    ''' </summary>
    Private Sub AddItemsToListView(SharedFoldersInfoCollection As List(Of HostShareInfo))
        Dim windowsItemCollection As List(Of Integer) = New List(Of Integer)()
        Dim item As ListViewItem = Nothing
        Try
            For Each share As HostShareInfo In SharedFoldersInfoCollection
                AddSharedFolderRow(FolderGrid, share.SharePath, _sharedFoldersCollection, share.DomainName)
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "AddItemsToListView")
        End Try
    End Sub

    ''' <summary>
    ''' Column 2 removes a user row and column 0 on the prompt row opens the user selection dialog.
    ''' Any exception is logged under the original handler name.
    ''' </summary>
    Private Sub OnUsersGridCellContentClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.DataGridViewCellEventArgs) Handles UserGrid.CellClick
        Dim intRowIndex As Integer
        Dim result As DialogResult = New DialogResult()
        Try
            If eventArgs.RowIndex <> -1 Then
                If eventArgs.ColumnIndex = 2 Then
                    If eventArgs.RowIndex <> 0 Then
                        ' A row is removed only while the grid holds more than one row. With two
                        ' rows, removing one leaves a count of 1, and the Cancel button is then
                        ' disabled.
                        If UserGrid.Rows.Count > 1 Then
                            UserGrid.Rows.RemoveAt(eventArgs.RowIndex)
                        End If
                        If UserGrid.Rows.Count = 1 Then
                            cmdCancel.Enabled = False
                        End If
                    End If
                ElseIf eventArgs.ColumnIndex = 0 And (UserGrid.Rows(eventArgs.RowIndex).Cells(0).Value = "Click here to add user or group accounts") Then
                    Dim frmSelectUser As New frmUserSelection()

                    result = frmSelectUser.ShowDialog()

                    If result = DialogResult.OK Then
                        ' With option 0, accounts picked in the dialog's grid are added directly.
                        ' With options 1 and 2, a tree is handed to the background collection
                        ' routine.
                        If frmSelectUser.SelectedButtonIndex = 0 Then
                            For Each row As DataGridViewRow In frmSelectUser.SelectedAccountsGrid.Rows

                                Dim SelectedUserName As String = row.Cells(0).Value

                                ' Duplicates are checked against the grid before adding. Each
                                ' duplicate shows its own message and the loop goes on with the
                                ' next account.
                                If NtfsSecurityReports.ReportHelpers.ListItemPresentBR(UserGrid, SelectedUserName) = False Then

                                    intRowIndex = UserGrid.Rows.Add()
                                    ' Account names are stored in lower case, and the Remove cell
                                    ' is styled blue and underlined so it looks like a link.
                                    UserGrid.Rows(intRowIndex).Cells(0).Value = LCase(SelectedUserName)
                                    UserGrid.Rows(intRowIndex).Cells(2).Value = "Remove"

                                    UserGrid.Rows(intRowIndex).Cells(2).Style.ForeColor = Color.Blue
                                    UserGrid.Rows(intRowIndex).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                Else
                                    MessageBox.Show(mGlob.Quotes(SelectedUserName) & " already exists in the list.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                                End If
                            Next

                            ' Cleared after adding, so no new row is left selected.
                            UserGrid.ClearSelection()
                        ElseIf frmSelectUser.SelectedButtonIndex = 2 Then
                            ' As with shares, _folderTree is set before "CollectSelectedUsers"
                            ' starts, because the routine reads the tree from that field.
                            _folderTree = frmSelectUser.ScanProfilesTree
                            objStatusUpdater.StartProcess(Nothing, "CollectSelectedUsers", Nothing)
                        ElseIf frmSelectUser.SelectedButtonIndex = 1 Then
                            _folderTree = frmSelectUser.UserDomainTree
                            objStatusUpdater.StartProcess(Nothing, "CollectSelectedUsers", Nothing)
                        End If
                    End If
                    frmSelectUser = Nothing

                End If
            End If

        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "grdSelectedAccounts_CellContentClick")
        End Try
    End Sub

    Private Sub ResetUsersGridCursor(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.DataGridViewCellEventArgs) Handles UserGrid.CellMouseLeave
        UserGrid.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Shows the hand cursor over the prompt cell in column 0 and over "Remove" cells in column 2;
    ''' every other cell gets the default cursor.
    ''' </summary>
    Private Sub OnUsersGridCellMouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles UserGrid.CellMouseMove
        Try
            If eventArgs.RowIndex <> -1 Then
                If eventArgs.ColumnIndex = 0 Then
                    If UserGrid.Rows(eventArgs.RowIndex).Cells(0).Value = "Click here to add user or group accounts" Then
                        UserGrid.Cursor = Cursors.Hand
                    Else
                        UserGrid.Cursor = Cursors.Default
                    End If
                ElseIf eventArgs.ColumnIndex = 2 Then
                    If UserGrid.Rows(eventArgs.RowIndex).Cells(2).Value = "Remove" Then
                        UserGrid.Cursor = Cursors.Hand
                    Else
                        UserGrid.Cursor = Cursors.Default
                    End If
                Else
                    UserGrid.Cursor = Cursors.Default
                End If
            End If
        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "grdSelectedAccounts_CellMouseMove")
        End Try
    End Sub

    ''' <summary>
    ''' Clears the whole selection whenever the user-account prompt row is among the selected rows.
    ''' </summary>
    Private Sub ClearUsersAddSelection(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UserGrid.SelectionChanged
        Dim blnAdd As Boolean
        Dim row As DataGridViewRow
        Try
            For Each row In UserGrid.SelectedRows()
                If row.Cells(0).Value = "Click here to add user or group accounts" Then
                    blnAdd = True
                End If
            Next

            If blnAdd = True Then
                UserGrid.ClearSelection()
            End If

        Catch objException As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Column 0 on the prompt row opens the server configuration dialog, and column 1 removes a
    ''' server row. On Error Resume Next lets the handler go on past any failing statement.
    ''' </summary>
    Private Sub OnServersGridCellClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.DataGridViewCellEventArgs) Handles ServerGrid.CellClick
        On Error Resume Next

        If eventArgs.RowIndex <> -1 Then  'Header of the grid not allowed to select
            If eventArgs.ColumnIndex = 0 And (ServerGrid.Rows(eventArgs.RowIndex).Cells.Item(0).Value = "Click here to add servers") Then
                Dim mdlgShareSelection As New frmConfigureServers
                ' ServerInfo is given an empty list before the dialog opens, so the Count checks
                ' in options 1 and 2 read a list even when the dialog adds no hosts.
                mdlgShareSelection.ServerInfo = New List(Of HostShareInfo)()
                Dim Result As System.Windows.Forms.DialogResult
                Result = mdlgShareSelection.ShowDialog()

                Dim intRowIndex As Integer
                If Result = System.Windows.Forms.DialogResult.OK Then

                    If mdlgShareSelection.SelectedButtonIndex = 0 Then
                        ' Option 0 copies servers from the dialog's grid. Each row's Tag is
                        ' carried over to the new grid row, and duplicates are skipped without a
                        ' message.
                        For Each row As DataGridViewRow In mdlgShareSelection.GrdServers.Rows
                            If NtfsSecurityReports.ReportHelpers.ListItemPresentBR(ServerGrid, row.Cells(0).Value) = False Then
                                intRowIndex = ServerGrid.Rows().Add()
                                ServerGrid.Rows(intRowIndex).Cells(0).Value = row.Cells(0).Value
                                ServerGrid.Rows(intRowIndex).Cells(1).Value = "Remove"
                                ServerGrid.Rows(intRowIndex).Cells(1).Style.ForeColor = Color.Blue
                                ServerGrid.Rows(intRowIndex).Cells(1).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                ServerGrid.Rows(intRowIndex).Tag = row.Tag
                            End If
                        Next
                    ElseIf mdlgShareSelection.SelectedButtonIndex = 1 Then
                        If mdlgShareSelection.ServerInfo.Count > 0 Then
                            For Each host As HostShareInfo In mdlgShareSelection.ServerInfo
                                ' Option 1 adds each host by name and stores its domain name in
                                ' the row Tag.
                                If NtfsSecurityReports.ReportHelpers.ListItemPresentBR(ServerGrid, host.HostName) = False Then
                                    intRowIndex = ServerGrid.Rows().Add()
                                    ServerGrid.Rows(intRowIndex).Cells(0).Value = host.HostName
                                    ServerGrid.Rows(intRowIndex).Tag = host.DomainName
                                    ServerGrid.Rows(intRowIndex).Cells(1).Value = "Remove"
                                    ServerGrid.Rows(intRowIndex).Cells(1).Style.ForeColor = Color.Blue
                                    ServerGrid.Rows(intRowIndex).Cells(1).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                End If
                            Next
                        End If
                    ElseIf mdlgShareSelection.SelectedButtonIndex = 2 Then

                        If mdlgShareSelection.ServerInfo.Count > 0 Then
                            For Each server As HostShareInfo In mdlgShareSelection.ServerInfo
                                If NtfsSecurityReports.ReportHelpers.ListItemPresentBR(ServerGrid, server.HostName) = False Then
                                    intRowIndex = ServerGrid.Rows().Add()
                                    ' Option 2 shows the host as domain and host joined by a
                                    ' backslash, for example CORP\FS01. The duplicate check uses
                                    ' only the host name, and no Tag is set on these rows.
                                    ServerGrid.Rows(intRowIndex).Cells(0).Value = server.DomainName & "\" & server.HostName
                                    ServerGrid.Rows(intRowIndex).Cells(1).Value = "Remove"
                                    ServerGrid.Rows(intRowIndex).Cells(1).Style.ForeColor = Color.Blue
                                    ServerGrid.Rows(intRowIndex).Cells(1).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                                End If
                            Next
                        End If
                    End If

                End If
            ElseIf eventArgs.ColumnIndex = 1 Then
                ' The first row is never removed, and a row is removed only while more than one
                ' row exists.
                If eventArgs.RowIndex <> 0 Then
                    If ServerGrid.Rows.Count > 1 Then
                        ServerGrid.Rows.RemoveAt(eventArgs.RowIndex)
                    End If
                End If
            End If
        End If
    End Sub


    Private Sub ResetServersGridCursor(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.DataGridViewCellEventArgs) Handles ServerGrid.CellMouseLeave
        ServerGrid.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Shows the hand cursor over the prompt cell in column 0 and over "Remove" cells in column 1;
    ''' other cells keep the default cursor.
    ''' </summary>
    Private Sub OnServersGridCellMouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles ServerGrid.CellMouseMove
        Try
            If eventArgs.RowIndex <> -1 Then
                If eventArgs.ColumnIndex = 0 Then

                    'Change the cursor to hand if the mouse pointer is in server column cell of Select Servers grid
                    If ServerGrid.Rows(eventArgs.RowIndex).Cells(0).Value = "Click here to add servers" Then
                        ServerGrid.Cursor = Cursors.Hand
                    Else
                        ServerGrid.Cursor = Cursors.Default
                    End If
                ElseIf eventArgs.ColumnIndex = 1 Then
                    ' remove button
                    If ServerGrid.Rows(eventArgs.RowIndex).Cells(1).Value = "Remove" Then
                        ServerGrid.Cursor = Cursors.Hand
                    Else
                        ServerGrid.Cursor = Cursors.Default
                    End If
                Else
                    ServerGrid.Cursor = Cursors.Default
                End If
            End If
        Catch objException As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "grdServers_CellMouseMove")

        End Try

    End Sub

    ''' <summary>
    ''' Clears the whole selection whenever the server prompt row is among the selected rows.
    ''' </summary>
    Private Sub ClearServersAddSelection(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ServerGrid.SelectionChanged

        Dim blnAdd As Boolean
        Dim row As DataGridViewRow
        Try
            For Each row In ServerGrid.SelectedRows()
                If row.Cells(0).Value = "Click here to add servers" Then
                    blnAdd = True
                End If
            Next

            If blnAdd = True Then
                ServerGrid.ClearSelection()
            End If

        Catch objException As Exception
        End Try

    End Sub

    Private Sub OnReportTreeNodeDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwBuiltinReport.NodeMouseDoubleClick
        Try
            ' A double-click is ignored on root nodes, which have no parent, and on any node whose
            ' text is "DAC Reports". Any other node moves the wizard on to the next step.
            If e.Node.Text <> "DAC Reports" And Not VB.IsNothing(e.Node.Parent) Then
                ' The node is selected first so that GoToNextStep acts on the node that was
                ' double-clicked.
                tvwBuiltinReport.SelectedNode = e.Node
                GoToNextStep(sender, e)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "tvwBuiltinReport_NodeMouseDoubleClick")
        End Try
    End Sub

    ''' <summary>
    ''' Collects selected users and its members on the specified treeview container. 
    ''' </summary>
    ''' <param name="trvShareFolder">The treeview the collection of selected users</param>
    ''' <param name="blnIsCanelled">flag to denote cancellation</param>
    ''' <param name="blnCollect">flag to indicate collection</param>
    Public Sub CollectSelectedUsers1(ByRef trvShareFolder As TreeView, blnIsCanelled As Boolean, blnCollect As Boolean)

        ' Walks only the top-level nodes of the given tree and leaves deeper levels to
        ' SearchSharesSubNodesUsers1, which receives every node whether or not it is checked.
        ' Exceptions are logged and end the walk.
        Dim strShareFolderFullName As String = String.Empty
        Dim Checkedvalue As String = String.Empty
        Dim NTFSFoldername As String
        Dim serversharinginfo As List(Of String)
        Dim boolval As Boolean = False
        Dim count As Integer = 0
        Try
            For Each childNode As TreeNode In trvShareFolder.Nodes
                If childNode IsNot Nothing And childNode.ImageKey = "checked1" And Not (childNode.Tag = "server" Or childNode.Tag = "scanserver") Then
                    Checkedvalue = CStr(childNode.Tag)
                End If
                ' A node counts as a checked share when its ImageKey is "checked1" and its Tag is
                ' neither "server" nor "scanserver".
                If childNode.ImageKey = "checked1" And Not (childNode.Tag = "server" Or childNode.Tag = "scanserver") Then
                    strShareFolderFullName = CStr(childNode.Tag)
                    ' The folder name is the Tag with the marker prefix removed and then trimmed,
                    ' so a Tag of "*$^&@\\srv\data" gives "\\srv\data".
                    NTFSFoldername = strShareFolderFullName.Replace("*$^&@", "").Trim()
                    If Not blnIsCanelled Then
                        ' Entries are recorded only when the walk is not cancelled and the Tag
                        ' starts with the marker prefix.
                        If Not String.IsNullOrEmpty(strShareFolderFullName) AndAlso strShareFolderFullName.StartsWith("*$^&@") Then
                            ' Entries are keyed by node text, so the first node with a given text
                            ' wins and later ones are skipped. Each entry holds the folder name
                            ' and then the parent node's text.
                            If Not _checkedSharePaths.ContainsKey(childNode.Text) Then
                                serversharinginfo = New List(Of String)()
                                serversharinginfo.Add(NTFSFoldername)
                                serversharinginfo.Add(childNode.Parent.Text)
                                _checkedSharePaths.Add(childNode.Text, serversharinginfo)
                            End If
                        End If
                    End If
                End If
                SearchSharesSubNodesUsers1(childNode, blnIsCanelled, blnCollect)
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "CollectSelectedUsers1")
        End Try
    End Sub
End Class
End Namespace
