' Loads account lists from the enumeration database into the wizard's grids and gathers share
' selections from a tree view. The Access and SQL Server paths are chosen from
' ADConnectionManager.BackEndDatabase. HandleProcessStart is the dispatcher: the status updater
' raises a named process, this code runs the matching loader, and HandleProcessCancel sets
' _cancelRequested, which the workstation loader checks on each row. Share traversal walks tree
' nodes whose Tag starts with a marker prefix. It records those nodes in _accountCollection and,
' when they are checked, sends them to SourceGrid. Account rows reach TargetGrid through
' AddAccountRow.
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.Windows.Application.UI

Namespace NtfsSecurityReports
Partial Friend Class RevokePermissionWizard
    Inherits System.Windows.Forms.Form

#Region "Variable Declaration"

#End Region

    ''' <summary>
    ''' Binds the accounts stored for one server to objgrdview by filling a DataSet table named
    ''' "ResultTable" and setting it as the grid's DataSource; nothing is added row by row.
    ''' </summary>
    Public Sub LoadDCAllAccountsListToListView(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strDBName As String)
        ' A failing statement does not end the method; execution moves to the next line, so the
        ' close calls further down are still reached after an error in the middle.
        On Error Resume Next

        Dim strQuery As String = String.Empty

        ' The Access query uses the positional "?" placeholder that OLE DB needs, while the SQL
        ' Server query uses the named @ServerName parameter.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = ?"
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' The database name goes inside brackets with any "]" doubled, so a name such as "a]b"
            ' becomes [a]]b] and cannot close the identifier early. The table is named in full
            ' because the SQL connection below is opened without a database name.
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & Replace(strDBName, "]", "]]") & "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] = @ServerName"
        End If

        Dim objConn As OleDb.OleDbConnection

        Dim objAdp As OleDb.OleDbDataAdapter
        Dim SQLConn As SqlClient.SqlConnection
        Dim sqlAdp As SqlClient.SqlDataAdapter

        Dim objDs As DataSet

        objConn = Nothing
        objAdp = Nothing
        SQLConn = Nothing

        ' The grid is cleared before any database work, so it stays empty when the connection
        ' cannot be opened.
        objgrdview.DataSource = Nothing

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If ReportHelpers.OpenOLEDBConnection(objConn, strDBName) Then
                objAdp = New OleDb.OleDbDataAdapter(strQuery, objConn)
                ' OLE DB binds parameters by position, so the "@ServerName" label is not matched
                ' against the "?". The value gets a "\\" prefix, so "SRV01" is searched as
                ' "\\SRV01".
                objAdp.SelectCommand.Parameters.AddWithValue("@ServerName", "\\" & strServerName)
                objDs = New DataSet
                objAdp.Fill(objDs, "ResultTable")

                objgrdview.DataSource = objDs.Tables("ResultTable")
            End If
            ' The close call sits outside the If, so it runs whether or not the open succeeded.
            ReportHelpers.CloseOLEDBConnection(objConn)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            ' An empty database argument is passed, which is why the query relies on the fully
            ' qualified table name built above.
            If ReportHelpers.OpenSQLConnection(SQLConn, "") Then
                sqlAdp = New SqlClient.SqlDataAdapter(strQuery, SQLConn)
                sqlAdp.SelectCommand.Parameters.AddWithValue("@ServerName", "\\" & strServerName)
                objDs = New DataSet
                sqlAdp.Fill(objDs, "ResultTable")

                objgrdview.DataSource = objDs.Tables("ResultTable")
                sqlAdp = Nothing
            End If
            ReportHelpers.CloseSQLConnection(SQLConn, False)
        End If
    End Sub

#Region "Status Update Events"

    ''' <summary>
    ''' Only raises the flag; the row loops in AddAllWksAccountsListToListView read it and stop
    ''' early.
    ''' </summary>
    Private Sub HandleProcessCancel(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessCancelEventArgs) Handles objStatusUpdater.ProcessCancel
        _cancelRequested = True
    End Sub

    Private Sub HandleProcessStart(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        ' Cancelling is switched off for the whole process, and the marquee bar is used because no
        ' total is known up front.
        objStatusUpdater.CanCancel = False
        objStatusUpdater.MarqueeStyle = True
        Dim intCount As Integer = 0

        Try
            Select Case e.ProcessName

                Case "AddItems"
                    AddAllItems()
                Case "AddAllDCAccounts"
                    ' Domain controller keys are loaded first, then workstation keys. IIf
                    ' evaluates both DbName and SingleSQLDbName on every pass, and the backend
                    ' test picks the Access value or the SQL Server database name.
                    For Each skey In SelectedDC.Keys()
                        AddDCAllAccountsListToListView(skey, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")))
                    Next
                    For Each skey In SelectedWk.Keys()
                        AddAllWksAccountsListToListView(skey, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")))
                    Next
                Case "AddProfileShares"
                    AddSharesFromProfile(SourceGrid, _shareDomains)
                Case "CollectSelectedShares"
                    ' The collection is created lazily. blnCollect is True only while it is still
                    ' empty, so share details are gathered on the first load and not rebuilt
                    ' later.
                    If IsNothing(_accountCollection) Then
                        _accountCollection = New Collection
                    End If
                    objStatusUpdater.OnProcessStatusUpdate("Loading shares....")
                    CollectSelectedShares(_shareTreeView, False, IIf(_accountCollection.Count = 0, True, False))

                Case "CollectSelectedUsers"

                    ' The map is emptied before each run so entries from an earlier pass are not
                    ' added to the grid again.
                    If IsNothing(_folderServerMap) Then
                        _folderServerMap = New Dictionary(Of String, List(Of String))
                    Else
                        _folderServerMap.Clear()
                    End If

                    ' CollectSelectedUsers1 fills _folderServerMap; the loop below then turns each
                    ' entry into a grid row.
                    CollectSelectedUsers1(_shareTreeView, False, False)
                    If _folderServerMap.Count > 0 Then

                        Dim lang As String = ""
                        Dim icount As Integer = _folderServerMap.Count
                        Dim objitem As List(Of String)
                        For Each objkey In _folderServerMap
                            intCount = intCount + 1
                            ' Reports progress as "n of total", for example "Adding user or group
                            ' accounts 2 of 5".
                            objStatusUpdater.OnProcessStatusUpdate("Adding user or group accounts " & intCount & " of " & icount)
                            objitem = objkey.Value
                            lang = objkey.Key
                            ' The key becomes the account name, the first list entry the account
                            ' type and the second the server. Each list therefore needs at least
                            ' two entries.
                            AddAccountRow(TargetGrid, objkey.Key, objitem(0).ToString(), objitem(1).ToString())
                        Next

                    End If

            End Select

        Catch ex As Exception
            ' VB sets the Err object when the exception is caught, so its number and description
            ' describe the failure being logged.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "objStatusUpdater_ProcessStart")
        End Try


    End Sub
#End Region

    Public Sub AddAllItems()
        Try

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "AddAllItems")
        End Try
    End Sub

#Region "Search shares sub nodes"

    ''' <summary>
    ''' Walks the top-level nodes of the share tree and descends into each node's subtree through
    ''' SearchSharesSubNodes. With blnCollect it records every marked share node; with blnIsCanelled
    ''' False it also sends checked marked nodes to SourceGrid.
    ''' </summary>
    Public Sub CollectSelectedShares1(ByRef trvShareFolder As System.Windows.Forms.TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)


        Dim objSharesNodeCollection As System.Windows.Forms.TreeNodeCollection
        Dim objPresentNode As System.Windows.Forms.TreeNode
        Dim blnPresentNodeChecked As Boolean
        Dim strChildFolderName As String = String.Empty
        Dim strPresentNodePath As String
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Dim objSharedFolderInfo As SharedFolderInfo


        Try

            objSharesNodeCollection = trvShareFolder.Nodes
            strPresentNodePath = String.Empty
            strChildFolderName = String.Empty
            blnIncludeSubFolders = False
            intSubFolderLevel = 0

            For Each objPresentNode In objSharesNodeCollection

                If (objPresentNode IsNot Nothing) Then

                    strChildFolderName = CStr(objPresentNode.Tag)

                    If (blnCollect) Then
                        ' Only nodes whose Tag begins with the "*$^&@" prefix count as shares;
                        ' nodes with an empty or different Tag are skipped here.
                        If (Not String.IsNullOrEmpty(strChildFolderName) AndAlso strChildFolderName.StartsWith("*$^&@")) Then
                            objSharedFolderInfo = New SharedFolderInfo
                            objSharedFolderInfo.SharedFolderName = objPresentNode.Text
                            blnIncludeSubFolders = objSharedFolderInfo.IncludeSubFolders
                            intSubFolderLevel = objSharedFolderInfo.SubFolderLevel

                            ' Keys are the lowercased node text and duplicates are not re-added,
                            ' so the first node with a given name is the one kept.
                            If Not _accountCollection.Contains(LCase(objPresentNode.Text)) Then
                                _accountCollection.Add(objSharedFolderInfo, LCase(objPresentNode.Text))
                            End If
                            objSharedFolderInfo = Nothing
                        End If
                    End If


                End If

                blnPresentNodeChecked = objPresentNode.Checked
                If (blnPresentNodeChecked) Then
                    strPresentNodePath = CStr(objPresentNode.Tag)
                    If (Not blnIsCanelled) Then
                        If (Not String.IsNullOrEmpty(strPresentNodePath) AndAlso strPresentNodePath.StartsWith("*$^&@")) Then
                            ' The node's grandparent text is passed as the third argument to
                            ' AddSharedFolderToGrid.
                            AddSharedFolderToGrid(SourceGrid, objPresentNode.Text, objPresentNode.Parent.Parent.Text)
                        End If

                    End If
                End If

                SearchSharesSubNodes(objPresentNode, blnIsCanelled, blnCollect)

            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "CollectSelectedShares")
        End Try
    End Sub

    ''' <summary>
    ''' Handles one node and then each of its direct children inline. It applies the same marker
    ''' test for collecting and the same checked test for adding to SourceGrid, then hands every
    ''' child to SearchSharesSubNodes so deeper levels are covered.
    ''' </summary>
    Public Sub SearchSharesSubNodes1(ByRef PresentNode As System.Windows.Forms.TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)

        Dim objPresentNode As System.Windows.Forms.TreeNode
        Dim blnPresentNodeChecked As Boolean
        Dim strChildFolderName As String = String.Empty
        Dim strPresentNodePath As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Dim objSharedFolderInfo As SharedFolderInfo

        Try

            If (PresentNode IsNot Nothing) Then

                strChildFolderName = CStr(PresentNode.Tag)

                If (blnCollect) Then

                    If (Not String.IsNullOrEmpty(strChildFolderName) AndAlso strChildFolderName.StartsWith("*$^&@")) Then
                        objSharedFolderInfo = New SharedFolderInfo
                        objSharedFolderInfo.SharedFolderName = PresentNode.Text
                        blnIncludeSubFolders = objSharedFolderInfo.IncludeSubFolders
                        intSubFolderLevel = objSharedFolderInfo.SubFolderLevel

                        If Not _accountCollection.Contains(LCase(PresentNode.Text)) Then
                            _accountCollection.Add(objSharedFolderInfo, LCase(PresentNode.Text))
                        End If

                        objSharedFolderInfo = Nothing
                    End If
                End If

            End If


            ' strPresentNodePath is set only when the node is checked. The grid step below
            ' therefore fires only for checked nodes that carry the marker.
            blnPresentNodeChecked = PresentNode.Checked
            If (blnPresentNodeChecked) Then

                strPresentNodePath = CStr(PresentNode.Tag)

            End If

            If (Not blnIsCancelled) Then
                If (Not String.IsNullOrEmpty(strPresentNodePath) AndAlso strPresentNodePath.StartsWith("*$^&@")) Then
                    AddSharedFolderToGrid(SourceGrid, PresentNode.Text, PresentNode.Parent.Parent.Text)
                End If
            End If

            If (PresentNode.Nodes.Count > 0) Then

                ' Each child is collected and, if checked, added here before being passed on as
                ' the starting node of its own recursive call.
                For Each objPresentNode In PresentNode.Nodes
                    If objPresentNode IsNot Nothing Then
                        strChildFolderName = String.Empty
                        strChildFolderName = CStr(objPresentNode.Tag)

                        If (blnCollect) Then

                            If (Not String.IsNullOrEmpty(strChildFolderName) AndAlso strChildFolderName.StartsWith("*$^&@")) Then
                                objSharedFolderInfo = New SharedFolderInfo
                                objSharedFolderInfo.SharedFolderName = objPresentNode.Text
                                blnIncludeSubFolders = objSharedFolderInfo.IncludeSubFolders
                                intSubFolderLevel = objSharedFolderInfo.SubFolderLevel

                                If Not _accountCollection.Contains(LCase(objPresentNode.Text)) Then
                                    _accountCollection.Add(objSharedFolderInfo, LCase(objPresentNode.Text))
                                End If

                                objSharedFolderInfo = Nothing

                            End If
                        End If

                        ' Cleared for each child so an earlier child's Tag cannot make an
                        ' unchecked child pass the marker test.
                        strPresentNodePath = String.Empty

                        blnPresentNodeChecked = objPresentNode.Checked
                        If (blnPresentNodeChecked) Then

                            strPresentNodePath = CStr(objPresentNode.Tag)

                            If (Not blnIsCancelled) Then
                                If (Not String.IsNullOrEmpty(strPresentNodePath) AndAlso strPresentNodePath.StartsWith("*$^&@")) Then
                                    AddSharedFolderToGrid(SourceGrid, objPresentNode.Text, objPresentNode.Parent.Parent.Text)
                                End If
                            End If
                        End If
                    End If

                    SearchSharesSubNodes(objPresentNode, blnIsCancelled, blnCollect)
                Next
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "SearchSharesSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Adds a share to a ListView once, keyed by its lowercased name. New items get two columns:
    ''' the include-subfolders flag and the subfolder depth.
    ''' </summary>
    Private Sub AddSharedFolderItem(ByRef objLstView As System.Windows.Forms.ListView, ByRef strPresentNode As String, ByVal sServerName As String)

        Dim lvItem As System.Windows.Forms.ListViewItem
        Dim ASub As System.Windows.Forms.ListViewItem.ListViewSubItem
        Dim blnIncludeSubFolders As Boolean
        Dim intSubFolderLevel As Short

        Try
            If objLstView Is Nothing = False Then

                Err.Clear()
                ' Looking up a missing key returns Nothing, so an existing item with the same
                ' lowercased name is left unchanged.
                lvItem = objLstView.Items.Item(LCase(strPresentNode))
                If lvItem Is Nothing Then
                    ' The third argument of Items.Add(key, text, imageKey) is the image key, so
                    ' the server name selects the item's image while the original-case name is
                    ' shown as its text.
                    lvItem = objLstView.Items.Add(LCase(strPresentNode), strPresentNode, sServerName)
                    Err.Clear()

                    Dim objSharedFolderInfo As New SharedFolderInfo
                    objSharedFolderInfo.SharedFolderName = strPresentNode
                    blnIncludeSubFolders = objSharedFolderInfo.IncludeSubFolders
                    intSubFolderLevel = objSharedFolderInfo.SubFolderLevel
                    objSharedFolderInfo = Nothing

                    ' A fresh item holds only its own text as subitem 0. The Insert branch
                    ' therefore runs and places the flag at index 1.
                    If (lvItem.SubItems.Count > 1) Then
                        lvItem.SubItems(0).Text = blnIncludeSubFolders
                    Else
                        ASub = New ListViewItem.ListViewSubItem(Nothing, blnIncludeSubFolders)
                        lvItem.SubItems.Insert(1, ASub)
                    End If

                    ' A level of 0 is shown as "All"; any other level, such as 3, is shown as its
                    ' number.
                    If (intSubFolderLevel = 0) Then

                        If (lvItem.SubItems.Count > 2) Then
                            lvItem.SubItems(1).Text = "All"
                        Else
                            ASub = New ListViewItem.ListViewSubItem(Nothing, "All")
                            lvItem.SubItems.Insert(2, ASub)
                        End If
                    Else
                        If (lvItem.SubItems.Count > 2) Then
                            lvItem.SubItems(1).Text = intSubFolderLevel
                        Else
                            ASub = New ListViewItem.ListViewSubItem(Nothing, intSubFolderLevel)
                            lvItem.SubItems.Insert(2, ASub)
                        End If
                    End If
                    lvItem.Checked = True
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "AddCollectedSharedFolderToListview")
        End Try
    End Sub

#End Region

    Private Sub LoadDomainAccountsClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveAccountButton.Click
        Try

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "cmdLoadDomainAccounts_Click")
        End Try
    End Sub

    Private Sub LoadLocalAccountsClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChooseFolderButton.Click
        Try

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "cmdLoadLocalAccounts_Click")
        End Try
    End Sub

#Region "Load Enum Dialog"

    ''' <summary>
    ''' Appends every account stored for one server to TargetGrid, reading it through an ADODB
    ''' recordset. Accounts already in the grid are skipped and each new row is selected.
    ''' </summary>
    Public Sub AddAllWksAccountsListToListView(ByRef ServerName As String, ByRef strDBName As String)
        On Error Resume Next

        Dim objConn, objrs As Object
        Dim strQuery As String = String.Empty

        objConn = Nothing
        objrs = Nothing

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' The server name, with its "\\" prefix, is placed into the query text through
            ' mGlob.Quotes instead of being bound as a parameter.
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]= " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & ServerName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & Replace(strDBName, "]", "]]") & "].dbo.[EnumerationtblAllAccounts] where [ServerName]= " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & ServerName)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' Late-bound ADODB objects are created, so the recordset fields and methods below are
            ' resolved at run time.
            objConn = CreateObject("ADODB.Connection")
            objrs = CreateObject("ADODB.Recordset")

            If ReportHelpers.OpenConnection(objConn, strDBName) = True Then

                ' The recordset is read forward only, one row at a time from start to end.
                If (ReportHelpers.OpenRecordSet(objrs, strQuery, objConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockBatchOptimistic)) Then
                    While (Not objrs.EOF)
                        ' The cancel flag is read on each row and is not cleared here. Once it is
                        ' set, later calls stop before adding any row until something else resets
                        ' it.
                        If _cancelRequested Then
                            Exit While
                        End If


                        ' A row is added only when ListItemPresentBR returns False for the account
                        ' name. Loading several servers therefore does not repeat an account
                        ' already listed.
                        If ReportHelpers.ListItemPresentBR(TargetGrid, objrs("Account Name").value.ToString()) = False Then
                            AddAccountRow(TargetGrid, objrs("Account Name").value.ToString(), objrs("Account Type").value.ToString(), objrs("ServerName").value.ToString())
                            ' After AddAccountRow appends a row, the last row in TargetGrid is
                            ' selected.
                            TargetGrid.Rows(TargetGrid.Rows.Count - 1).Selected = True

                        End If
                        objrs.MoveNext()
                    End While
                End If
            End If
            ReportHelpers.CloseConnection(objConn)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then


            ' In the SQL Server branch the close call sits inside the success branch, so it runs
            ' only after the connection opened.
            If ReportHelpers.OpenDBConnectionEx(objConn, strDBName) = True Then
                If (mGlob.OpenRecordsetEx(objConn, objrs, strQuery)) Then
                    While (Not objrs.EOF)
                        If _cancelRequested Then
                            Exit While
                        End If
                        If ReportHelpers.ListItemPresentBR(TargetGrid, objrs("Account Name").value.ToString()) = False Then
                            AddAccountRow(TargetGrid, objrs("Account Name").value.ToString(), objrs("Account Type").value.ToString(), objrs("ServerName").value.ToString())
                            TargetGrid.Rows(TargetGrid.Rows.Count - 1).Selected = True

                        End If
                        objrs.MoveNext()
                    End While

                End If
                ReportHelpers.CloseDBConnectionEx(objConn)
            End If

        End If

    End Sub
#End Region

End Class
End Namespace
