' Handles tree, key and list events for the replace-permissions wizard and loads accounts and
' shares into its grids. Checked permission nodes are walked recursively into the basic and
' advanced permission lists. Navigation keys set _isSearching, and the next node click only clears
' that flag instead of acting. Typing or clicking add in the folder box checks a UNC path,
' resolves its computer and domain, and adds it to PermissionsGrid and _pathCollection.
' OnProcessStart runs named steps through objStatusUpdater; its account loaders read rows per
' server from the enumerator database and stop once the cancel event has set _cancelRequested.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mVariables
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NtfsSecurityReports
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmReplacePermissionsWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Walks the subtree depth first and sorts node texts by their first letter, ignoring case. A
    ''' text starting with "b" goes to BasicPermissions and one starting with "a" goes to
    ''' AdvancedPermissions; any other text is skipped. Contains keeps each list free of repeats, so
    ''' a node reached both on its own and through its checked parent is stored once. chkparent is
    ''' only ever set to True, so the caller must pass it in as False.
    ''' </summary>
    Private Sub CollectCheckedPermissions(ByVal ParentNode As TreeNode, ByRef chkparent As Boolean)
        Dim node As TreeNode
        If ParentNode.Checked Then
            ' Tells the caller that at least one node in the walked tree was checked.
            chkparent = True
            Dim permission As String

            permission = ParentNode.Text


            ' For example, a node text of "basic: read" goes to BasicPermissions, while "Advanced:
            ' delete" goes to AdvancedPermissions.
            If permission.StartsWith("b", StringComparison.InvariantCultureIgnoreCase) Then
                If Not BasicPermissions.Contains(permission) Then
                    BasicPermissions.Add(permission)
                End If
            ElseIf permission.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) Then
                If Not AdvancedPermissions.Contains(permission) Then
                    AdvancedPermissions.Add(permission)
                End If
            End If
        End If
        ' chkparent is ByRef and tells the caller that some node was checked. The children of
        ' a checked node are added with it; those of an unchecked node only when ticked.
        For Each node In ParentNode.Nodes
            ' The child's own subtree is collected before the child itself is added for a checked
            ' parent, so deeper nodes reach the lists first.
            CollectCheckedPermissions(node, chkparent)
            If ParentNode.Checked Then
                Dim permission As String

                permission = node.Text


                If permission.StartsWith("b", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not BasicPermissions.Contains(permission) Then
                        BasicPermissions.Add(permission)
                    End If
                ElseIf permission.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not AdvancedPermissions.Contains(permission) Then
                        AdvancedPermissions.Add(permission)
                    End If
                End If

            End If
        Next
    End Sub



    ''' <summary>
    ''' Runs only when the node's first child carries the "torch" image. The status text is shown,
    ''' DoEvents lets the main form repaint it, and then it is cleared at once, so the message only
    ''' flashes.
    ''' </summary>
    Private Sub OnDomainTreeAfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)

        Dim n As TreeNode = e.Node

        'find the torch node
        If n.FirstNode.ImageKey = "torch" Then
            My.Forms.MainForm.msg.Text = "Searching servers in '" & n.Text & "' domain..."
            Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""
        End If

    End Sub

    Private Sub OnNavigationKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' The key code is narrowed to Short so it can be matched against the Keys values below.
        Dim KeyCode As Short = e.KeyCode
        ' Modifier flags sit above the key code in KeyData, so integer division by &H10000 moves
        ' them down; Shift+Left gives 1 and Ctrl+Left gives 2.
        Dim Shift As Short = e.KeyData \ &H10000

        ' Arrow, Home and End keys can move the selection onto a node without the mouse being over
        ' it. Flagging them makes the next click handler return early, and every other key clears
        ' the flag.
        Select Case KeyCode
            Case System.Windows.Forms.Keys.End, System.Windows.Forms.Keys.Home, System.Windows.Forms.Keys.Left, System.Windows.Forms.Keys.Up, System.Windows.Forms.Keys.Right, System.Windows.Forms.Keys.Down
                _isSearching = True
            Case Else
                _isSearching = False
        End Select
    End Sub

    Private Sub OnTreeKeyPressSuppressEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        ' Codes 13 (Enter) and 32 (Space) are swapped for character 0 and marked handled, so the
        ' tree never acts on them. They also clear the navigation flag.
        Dim KeyAscii As Short = Asc(e.KeyChar)
        If KeyAscii = 13 Or KeyAscii = 32 Then
            KeyAscii = 0
            _isSearching = False
        End If
        e.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Toggles the image of nodes that show a check state. Nodes with any other image key are left
    ''' alone.
    ''' </summary>
    Private Sub OnNodeMouseClickToggle(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs)

        Dim Node As TreeNode = e.Node


        'this is to prevent the click event from firing
        'when the node is not underneath the mouse
        'when using the keyboard to just expand/collapse 
        'the node.
        On Error Resume Next
        ' A click that follows keyboard navigation only consumes the flag and changes nothing.
        If _isSearching Then
            _isSearching = False
            Exit Sub
        End If


        'if this is not a top level computer(no checkbox) then exit
        If (Node.ImageKey <> "unchecked") And (Node.ImageKey <> "checked") Then Exit Sub

        ' The image swaps between "unchecked" and "checked". The selected image is copied next so
        ' the node looks the same while it is highlighted.
        Node.ImageKey = IIf(Node.ImageKey = "unchecked", "checked", "unchecked")

        Node.SelectedImageKey = Node.ImageKey
        If Node.ImageKey = "unchecked" Then
            Exit Sub
        End If

        If Node.ImageKey = "checked" Then
        End If

    End Sub

    Private Sub OnDomainNodeSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)


        Dim n As TreeNode = e.Node


        'find the torch node
        If n.FirstNode.ImageKey = "torch" Then
            My.Forms.MainForm.msg.Text = "Searching servers in '" & n.Text & "' domain..."
            Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""

        End If


    End Sub
    ''' <summary>
    ''' Any key down in this control clears the navigation flag, so the next mouse click is acted
    ''' on.
    ''' </summary>
    Private Sub OnKeyDownResetNavigation(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        Dim KeyCode As Short = e.KeyCode
        Dim Shift As Short = e.KeyData \ &H10000

        _isSearching = False
    End Sub

    ''' <summary>
    ''' Same filtering as OnTreeKeyPressSuppressEnter: Enter and Space become character 0, are
    ''' marked handled and clear the navigation flag.
    ''' </summary>
    Private Sub OnTreeKeyPressFilter(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        Dim KeyAscii As Short = Asc(e.KeyChar)
        If KeyAscii = 13 Or KeyAscii = 32 Then
            KeyAscii = 0
            _isSearching = False
        End If
        e.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then e.Handled = True
    End Sub

    ''' <summary>
    ''' Ignores a click that came from keyboard navigation, then returns for any node whose image is
    ''' not "greencomputer".
    ''' </summary>
    Private Sub OnServerNodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs)

        Dim Node As TreeNode = e.Node

        'this is to prevent the click event from firing
        'when the node is not underneath the mouse
        'when using the keyboard to just expand/collapse 
        'the node.
        On Error Resume Next
        If _isSearching Then
            _isSearching = False
            Exit Sub
        End If


        Err.Clear()
        Err.Clear()
        'if this is not a top level computer(no checkbox) then exit
        If Node.ImageKey <> "greencomputer" Then Exit Sub

    End Sub

    Private Sub OnEnterKeyDownNoop(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        If e.KeyValue <> System.Windows.Forms.Keys.Enter Then Exit Sub

    End Sub


    Private Sub OnFolderPathKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFolderPath.KeyDown
        ' Enter would also raise KeyPress with character 13, which calls the same add routine, so
        ' that key press is suppressed.
        If e.KeyValue = 13 Then
            AddFolderFromPath(cmdAddFolder, New System.EventArgs())
            e.SuppressKeyPress = True
        End If
    End Sub


    Private Sub OnFolderPathTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFolderPath.TextChanged
        ' The add button is enabled only when the path has characters other than spaces; "   "
        ' disables it.
        cmdAddFolder.Enabled = Not Len(Trim(txtFolderPath.Text)) = 0
    End Sub

    Private Sub OnFolderPathKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFolderPath.KeyPress
        Dim KeyAscii As Short = Asc(e.KeyChar)

        ' Character 13 is Enter, which runs the same add routine as the add button.
        If KeyAscii = 13 Then
            AddFolderFromPath(cmdAddFolder, New System.EventArgs())
        End If
        ' The character is read back through its code point, so it passes through unchanged.
        e.KeyChar = ChrW(AscW(e.KeyChar))
        If KeyAscii = 0 Then e.Handled = True
    End Sub

    Private Sub OnWizardLoad(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Flips the list's Sorting property on each header click and installs a comparer for the
    ''' clicked column. When Sorting is Ascending it becomes Descending and the comparer gets
    ''' Ascending; when it is Descending it becomes Ascending and the comparer gets None. When
    ''' Sorting is None, neither branch runs and the click changes nothing.
    ''' </summary>
    Private Sub OnColumnClickSort(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles AccountListView.ColumnClick

        Dim clickedCol As ColumnHeader = AccountListView.Columns(eventArgs.Column)

        If AccountListView.Sorting = System.Windows.Forms.SortOrder.Ascending Then
            AccountListView.Sorting = System.Windows.Forms.SortOrder.Descending

            AccountListView.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column, System.Windows.Forms.SortOrder.Ascending)

        ElseIf AccountListView.Sorting = System.Windows.Forms.SortOrder.Descending Then
            AccountListView.Sorting = System.Windows.Forms.SortOrder.Ascending

            AccountListView.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column, System.Windows.Forms.SortOrder.None)
        End If
    End Sub

    Private Sub OnStatusUpdaterCancel(sender As Object, e As Pelvera.Windows.Application.UI.ProcessCancelEventArgs) Handles objStatusUpdater.ProcessCancel

        ' The account loaders check this flag on each row and leave their read loops when it is
        ' set.
        _cancelRequested = True

    End Sub

    ''' <summary>
    ''' Reads the accounts recorded for one server and adds new ones to the account view. The server
    ''' column holds names with a leading "\\", so "FS01" is matched as "\\FS01". With On Error
    ''' Resume Next, a failing step moves on to the next statement instead of raising an error.
    ''' </summary>
    Sub AddDCAllAccountsListToListView(ByRef strServerName As String, ByRef strDBName As String)
        On Error Resume Next
        Dim strSQL As String
        strSQL = String.Empty
        Dim Conn As Object
        Dim RS As Object
        Conn = Nothing
        RS = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strSQL = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where " & "[ServerName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            ' In the SQLServer back end, the table is qualified by the database name passed in, as
            ' in [dbName].dbo.[EnumerationtblDCAllAccounts].
            strSQL = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblDCAllAccounts]" & " where " & "[ServerName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            Conn = CreateObject("ADODB.Connection")
            RS = CreateObject("ADODB.Recordset")
            If ReportHelpers.OpenConnection(Conn, strDBName) = True Then
                If ReportHelpers.OpenRecordSet(RS, strSQL, Conn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockBatchOptimistic) Then
                    ' Rows are read forward only. Accounts already listed are skipped by name, and
                    ' the loop stops early once cancel is requested.
                    Do While Not RS.eof
                        If _cancelRequested Then Exit Do
                        If ReportHelpers.ListItemPresent(AccountListView, RS("Account Name").Value.ToString) = False Then
                            AccountListView.Items(AccountListView.Items.Count - 1).Selected = True
                        End If
                        RS.MoveNext()
                    Loop
                End If
            End If
            ReportHelpers.CloseConnection(Conn)

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' The SQLServer branch adds rows to AccountsGrid, not the list view, and selects each
            ' newly added row.
            If ReportHelpers.OpenDBConnectionEx(Conn, strDBName) = True Then
                If mGlob.OpenRecordsetEx(Conn, RS, strSQL) Then
                    Do While Not RS.eof
                        If _cancelRequested Then Exit Do

                        If ReportHelpers.ListItemPresentBR(AccountsGrid, RS("Account Name").Value.ToString) = False Then
                            AddEntryRowToGrid(AccountsGrid, RS("Account Name").Value.ToString, RS("Account Type").Value.ToString, RS("ServerName").Value.ToString)
                            AccountsGrid.Rows(AccountsGrid.Rows.Count - 1).Selected = True
                        End If
                        RS.MoveNext()
                    Loop
                End If
                ReportHelpers.CloseDBConnectionEx(Conn)

            End If
        End If

    End Sub


    ''' <summary>
    ''' Copies an item into another ListView, keeping its name and text with no image. A new item
    ''' holds only its own text as subitem 0, so the Else branch normally runs. It inserts a second
    ''' column holding litm's subitem 0, which is litm's text, so "Admins" becomes an item showing
    ''' "Admins" in both columns.
    ''' </summary>
    Private Sub DoubleClickEx(ByRef itm As ListView, ByRef litm As ListViewItem)

        Dim itmxx As ListViewItem
        itmxx = itm.Items.Add(litm.Name, litm.Text, "")
        If itmxx.SubItems.Count > 1 Then
            itmxx.SubItems(0).Text = litm.SubItems(0).Text
        Else
            itmxx.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, litm.SubItems(0).Text))
        End If

    End Sub
    ''' <summary>
    ''' Same flow as AddDCAllAccountsListToListView, but it reads the general accounts table for one
    ''' server. In both back ends it checks rows against AccountListView.
    ''' </summary>
    Sub AddAllWksAccountsListToListView(ByRef ServerName As String, ByRef strDBName As String)
        On Error Resume Next
        Dim strSQL As String
        strSQL = String.Empty
        Dim Conn As Object
        Dim RS As Object
        Conn = Nothing
        RS = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strSQL = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] " & "where [ServerName]= " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & ServerName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' As above, the server filter adds "\\" and the table is qualified by the database
            ' name.
            strSQL = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts]" & " where " & "[ServerName]= " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & ServerName)
        End If


        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then


            Conn = CreateObject("ADODB.Connection")
            RS = CreateObject("ADODB.Recordset")
            If ReportHelpers.OpenConnection(Conn, strDBName) = True Then
                If ReportHelpers.OpenRecordSet(RS, strSQL, Conn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockBatchOptimistic) Then
                    Do While Not RS.eof
                        If _cancelRequested Then Exit Do
                        If ReportHelpers.ListItemPresent(AccountListView, RS("Account Name").Value.ToString) = False Then
                            AccountListView.Items(AccountListView.Items.Count - 1).Selected = True
                        End If
                        RS.MoveNext()
                    Loop
                End If
            End If
            ReportHelpers.CloseConnection(Conn)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.OpenDBConnectionEx(Conn, strDBName) = True Then
                If mGlob.OpenRecordsetEx(Conn, RS, strSQL) Then
                    Do While Not RS.eof
                        If _cancelRequested Then Exit Do
                        If ReportHelpers.ListItemPresent(AccountListView, RS("Account Name").Value.ToString) = False Then
                            AccountListView.Items(AccountListView.Items.Count - 1).Selected = True
                        End If
                        RS.MoveNext()
                    Loop
                End If
                ReportHelpers.CloseDBConnectionEx(Conn)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs the step named by objStatusUpdater. The status display is set to marquee with cancel
    ''' turned off before the step starts. Any exception is written to the log instead of being
    ''' raised.
    ''' </summary>
    Private Sub OnProcessStart(sender As Object, e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        Dim ProcessCount As Integer
        Dim dictKeyCount As Integer
        Dim currValue As List(Of String)
        objStatusUpdater.CanCancel = False
        objStatusUpdater.MarqueeStyle = True
        ProcessCount = 0
        Try
            Select Case e.ProcessName
                Case "AddItems"

                    AddAllItems()


                Case "AddAllDCAccounts"

                    ' Each selected domain controller and workstation is loaded in turn. The
                    ' Enumerator database name is looked up one way for the MSAccess back end and
                    ' another way for SQLServer.
                    For Each key As String In SelectedDC.Keys
                        AddDCAllAccountsListToListView(key, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")))
                    Next

                    For Each key As String In SelectedWk.Keys
                        AddAllWksAccountsListToListView(key, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")))
                    Next

                Case "AddProfileShares"

                    AddSharesFromProfile(PermissionsGrid, _shareDomains)


                Case "CollectSelectedShares"
                    ' The collection is created on first use. The last argument is True only while
                    ' it is still empty.
                    If IsNothing(_pathCollection) Then
                        _pathCollection = New Collection
                    End If
                    objStatusUpdater.OnProcessStatusUpdate("Loading shares....")
                    CollectSelectedShares(_domainTree, False, IIf(_pathCollection.Count = 0, True, False))

                Case "CollectSelectedUsers"
                    ' The dictionary is emptied on each run, so only accounts from the current
                    ' tree selection are added.
                    If IsNothing(_collectedAccounts) Then
                        _collectedAccounts = New Dictionary(Of String, List(Of String))
                    Else
                        _collectedAccounts.Clear()

                    End If
                    CollectSelectedUsers1(_domainTree, False, False)

                    If _collectedAccounts.Count > 0 Then
                        'users exists
                        Dim strKey As String
                        strKey = ""
                        dictKeyCount = _collectedAccounts.Count
                        ' Progress is shown as "Adding user or group accounts 3 of 10". Each value
                        ' list must hold at least two entries, because items 0 and 1 are passed to
                        ' AddCollectedUserToGrid.
                        For Each key As KeyValuePair(Of String, List(Of String)) In _collectedAccounts
                            ProcessCount = ProcessCount + 1
                            objStatusUpdater.OnProcessStatusUpdate("Adding user or group accounts " & ProcessCount.ToString & " of " & dictKeyCount.ToString)

                            currValue = key.Value
                            strKey = key.Key
                            AddCollectedUserToGrid(AccountsGrid, key.Key, currValue(0).ToString(), currValue(1).ToString())
                        Next

                    End If


            End Select

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "objStatusUpdater_ProcessStart")
        End Try
    End Sub


    Sub AddAllItems()
        Try

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "AddAllItems")
        End Try
    End Sub
    ''' <summary>
    ''' Adds the typed UNC path to PermissionsGrid after checking it. One trailing backslash is
    ''' dropped first, so "\\srv\share\" becomes "\\srv\share". The path must pass the UNC check and
    ''' must not already be in the grid.
    ''' </summary>
    Private Sub AddFolderFromPath(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddFolder.Click
        On Error GoTo ErrHandler

        Dim retValue As Boolean
        Dim pServerName As String = ""
        Dim strDomainNetbiosName As String = ""
        Dim strComputerName As String = ""
        Dim strFolderNamePath As String
        Dim objListItem As Object = Nothing
        Dim strErrorMessage As String = ""

        strFolderNamePath = Trim(txtFolderPath.Text)
        _evaluationLimitShown = False
        If Strings.Right(strFolderNamePath, 1) = "\" Then strFolderNamePath = Mid(strFolderNamePath, 1, Len(strFolderNamePath) - 1)

        If Not ReportHelpers.IsValidUNCPath(strFolderNamePath) Then
            MsgBox("The shared folder/file UNC path is incorrect.", MsgBoxStyle.Exclamation, GStr_MsgCap)
            Exit Sub
        End If

        If ReportHelpers.ListItemPresentBR(PermissionsGrid, strFolderNamePath) = True Then
            MsgBox("The specified shared folder/file UNC path already exists in the list.", MsgBoxStyle.Exclamation, GStr_MsgCap)
            Exit Sub
        End If

        ' When GB_FullVersion is False, the path's computer must resolve to a domain before the
        ' path is accepted. If the lookup fails, the error text comes from item 1 of objListItem
        ' when that object was filled.
        If GB_FullVersion = False Then
            If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strFolderNamePath, pServerName) Then
                If NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(pServerName, Nothing, Nothing, True, Me.Handle.ToInt32, strDomainNetbiosName, strComputerName, objListItem) Then
                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomainNetbiosName) = True Then
                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                        Exit Sub
                    End If
                Else
                    strErrorMessage = "An unknown error occurred."
                    If Not IsNothing(objListItem) Then
                        strErrorMessage = objListItem(1)
                        objListItem = Nothing
                    End If

                    MsgBox("Unable to determine domain name to which the computer belongs." & vbCrLf & vbCrLf & "The following error occurred while connecting to " & Trim(pServerName) & ":" & vbCrLf & strErrorMessage, MsgBoxStyle.Exclamation, GStr_MsgCap)
                    Exit Sub

                End If
            End If
        End If

        ' The computer and domain are looked up again for every version. The results only decide
        ' which account name is stored with the path.
        NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strFolderNamePath, pServerName)
        NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(pServerName, Nothing, Nothing, True, Me.Handle.ToInt32, strDomainNetbiosName, strComputerName, objListItem)

        If Not (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strDomainNetbiosName)) And Not (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strComputerName)) Then
            Dim strServerAccountName As String
            strServerAccountName = String.Empty
            ' The stored account name is "D", then the domain NetBIOS name, a backslash and the
            ' computer name, so domain CORP and computer FS01 give "DCORP\FS01". If either name is
            ' empty, the path is added with an empty account name.
            strServerAccountName = "D" & strDomainNetbiosName & "\" & strComputerName


            ' The path must exist as either a folder or a file. Otherwise a message is shown and
            ' the grid is left unchanged.
            If Not System.IO.Directory.Exists(strFolderNamePath) And Not System.IO.File.Exists(strFolderNamePath) Then
                MsgBox("Unable to access " & """" & strFolderNamePath & """", MsgBoxStyle.Exclamation, GStr_MsgCap)
                GoTo CleanupAndExit
            End If
            AddSharedFolderToGridAndCollection(PermissionsGrid, strFolderNamePath, _pathCollection, strServerAccountName, retValue)

        Else

            If Not System.IO.Directory.Exists(strFolderNamePath) And Not System.IO.File.Exists(strFolderNamePath) Then
                MsgBox("Unable to access " & """" & strFolderNamePath & """", MsgBoxStyle.Exclamation, GStr_MsgCap)
                GoTo CleanupAndExit
            End If
            AddSharedFolderToGridAndCollection(PermissionsGrid, strFolderNamePath, _pathCollection, "", retValue)

        End If

        UpdateButtonStates()
        ' Clearing the box raises TextChanged, which disables the add button again.
        txtFolderPath.Text = vbNullString


' Both the early exit for a missing path and the normal path end here, releasing the lookup result
' object.
CleanupAndExit:

        If Not IsNothing(objListItem) Then
            objListItem = Nothing
        End If
        Exit Sub
' Any runtime error in this routine is only logged. The path is not added and the box keeps its
' text.
ErrHandler:
        WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "cmdAddFolder_Click")
    End Sub



End Class
End Namespace
