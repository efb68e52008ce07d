' Runs the wizard's long tasks and maintains its account and server selections. HandleProcessStart
' receives each status-updater start event and dispatches on the process name to loaders that fill
' grdSelectedAccounts, collect selected shares or users, or add shares from a profile. The two
' account loaders read enumeration tables from Access or SQL Server, depending on
' ADConnectionManager.BackEndDatabase. They route every row through AddRowToGrid, which moves grid
' work onto the grid's own thread. The tree helpers record checked server nodes in
' _domainControllers and _nameLookup, or only report whether any node is checked.
Option Strict Off
Option Explicit On

Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmBRWizardForPermission

    Inherits System.Windows.Forms.Form

#Region "Progress Bar"
    ''' <summary>
    ''' Cancelling is turned off and a marquee shown because these tasks report no measurable
    ''' progress. Any exception is logged under the name objStatusUpdater_ProcessStart, and the
    ''' handler returns normally either way.
    ''' </summary>
    Private Sub HandleProcessStart(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        objStatusUpdater.CanCancel = False
        objStatusUpdater.MarqueeStyle = True
        Dim CountRec As Integer = 0
        Try
            Select Case e.ProcessName
                ' No work is done for this process name; it falls through to Exit Sub.
                Case "AddItems"

                Case "AddAllDCAccounts"
                    Dim strDBName As String
                    For Each strDCServer As String In SelectedDC.Keys
                        ' The database name is chosen per server by backend, either the Access
                        ' file name or the single SQL database name for "Enumerator". The same
                        ' name is then passed to the loader as strDBName.
                        strDBName = IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator"))
                        AddDCAllAccountsListToListView(strDCServer, strDBName)
                    Next
                    For Each strWksServer As String In SelectedWk.Keys
                        strDBName = IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator"))
                        AddAllWksAccountsListToListView(strWksServer, strDBName)
                    Next

                Case "AddProfileShares"
                    AddSharesFromProfile(grdFolders, _shareDomains)

                Case "CollectSelectedShares"
                    ' The third argument is True only when no shares have been collected yet, for
                    ' example on the first run with an empty collection.
                    If IsNothing(_selectedShares) Then _selectedShares = New Collection
                    objStatusUpdater.OnProcessStatusUpdate("Loading shares....")
                    CollectSelectedShares(_selectionTree, False, IIf(_selectedShares.Count = 0, True, False))

                Case "CollectSelectedUsers"
                    ' The dictionary is emptied on every run, so the grid is fed only from the
                    ' current tree selection, keyed by account.
                    If IsNothing(_accountsByServer) Then
                        _accountsByServer = New Dictionary(Of String, List(Of String))
                    Else
                        _accountsByServer.Clear()
                    End If
                    Call CollectSelectedUsers1(_selectionTree, False, False)

                    If _accountsByServer.Count > 0 Then
                        Dim strDefSer As String = ""
                        Dim CntKey As Integer
                        CntKey = _accountsByServer.Count
                        ' Each value list must hold at least two entries, because items 0 and 1
                        ' are passed to AddUserIfAbsent. With 5 keys, the status reads "Adding
                        ' user or group accounts 1 of 5" through "5 of 5".
                        For Each de As KeyValuePair(Of String, List(Of String)) In _accountsByServer
                            CountRec = CountRec + 1
                            objStatusUpdater.OnProcessStatusUpdate("Adding user or group accounts " & CountRec & " of " & CntKey)
                            Dim vv As List(Of String) = de.Value
                            strDefSer = de.Key
                            AddUserIfAbsent(grdSelectedAccounts, de.Key, vv.Item(0).ToString(), vv.Item(1).ToString())
                        Next
                    End If

            End Select
            Exit Sub
        Catch ex As System.Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "objStatusUpdater_ProcessStart")
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Copies into ListView2 every item of ListView1 whose text ListView2 lacks, as checked by
    ''' ReportHelpers.ListItemPresent. Column 1's text and its Tag, which holds the account type, go
    ''' with the copy. Items already present are left untouched.
    ''' </summary>
    Private Sub MergeListViewItems(ByRef ListView1 As ListView, ByRef ListView2 As ListView)
        Dim objListViewItem As ListViewItem = New ListViewItem
        Dim strAccountType As String
        Dim str1 As String = String.Empty
        strAccountType = String.Empty
        Dim objSelectedListItem As ListViewItem
        Dim objSubListViewItem As ListViewItem.ListViewSubItem
        Try
            For Each objSelectedListItem In ListView1.Items
                If ReportHelpers.ListItemPresent(ListView2, objSelectedListItem.Text) = False Then
                    ' The item's text is used as both its key and its display text, with no image
                    ' key.
                    objListViewItem = ListView2.Items.Add(objSelectedListItem.Text, objSelectedListItem.Text, "")
                    If objListViewItem.SubItems.Count > 2 Then
                        str1 = objSelectedListItem.SubItems(1).Text
                        strAccountType = CStr(objSelectedListItem.SubItems(1).Tag)
                        objListViewItem.SubItems(0).Text = str1
                        objListViewItem.SubItems(0).Tag = strAccountType

                    Else
                        objSubListViewItem = New ListViewItem.ListViewSubItem
                        str1 = objSelectedListItem.SubItems(1).Text
                        objSubListViewItem.Text = str1
                        objSubListViewItem.Tag = objSelectedListItem.SubItems(1).Tag 'assign the Account Type
                        objListViewItem.SubItems.Insert(1, objSubListViewItem)
                    End If

                End If
            Next
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "AllSelectedEnumAccounts")
        End Try
    End Sub


    'Fill the DC or Domain Controller Accounts 
    Public Sub AddDCAllAccountsListToListView(ByRef strServerName As String, ByRef strDBName As String)
        ' With On Error Resume Next, a failure at any step skips to the next statement instead of
        ' aborting. A failed open just leaves the open check False.
        On Error Resume Next
        Dim strQuery As String = String.Empty
        Dim dbConn As Object, RS As Object
        dbConn = Nothing : RS = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' Stored server names carry a leading double backslash. For a server "SRV1", the
            ' filter becomes the quoted value of "\\SRV1".
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' On SQL Server, the table is qualified by the GetSQLTablesName prefix joined to
            ' strDBName as the database part.
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & ADConnectionManager.GetSQLTablesName() & strDBName & "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            dbConn = CreateObject("ADODB.Connection")
            RS = CreateObject("ADODB.Recordset")
            If ReportHelpers.OpenConnection(dbConn, strDBName) = True Then
                If ReportHelpers.OpenRecordSet(RS, strQuery, dbConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockBatchOptimistic) = True Then
                    While Not RS.EOF
                        ' _cancelRequested ends the read early. Rows already added stay in the
                        ' grid.
                        If _cancelRequested Then Exit While
                        ' Accounts already in the grid are skipped, so rerunning for another
                        ' server adds only new names.
                        If ReportHelpers.ListItemPresentBR(Me.grdSelectedAccounts, RS("Account Name").value.ToString) = False Then
                            AddRowToGrid(Me.grdSelectedAccounts, RS("Account Name").value.ToString, RS("Account Type").value.ToString, RS("ServerName").value.ToString)
                            ' AddRowToGrid appends at the end, so the last row is the one just
                            ' added, and it is marked selected.
                            Me.grdSelectedAccounts.Rows(grdSelectedAccounts.Rows.Count - 1).Selected = True
                        End If
                        RS.MoveNext()
                    End While
                End If
            End If
            ReportHelpers.CloseConnection(dbConn)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If (ReportHelpers.OpenDBConnectionEx(dbConn, strDBName)) Then
                If mGlob.OpenRecordsetEx(dbConn, RS, strQuery) = True Then
                    While Not RS.EOF
                        If _cancelRequested Then Exit While

                        If ReportHelpers.ListItemPresentBR(Me.grdSelectedAccounts, RS("Account Name").value.ToString) = False Then
                            AddRowToGrid(Me.grdSelectedAccounts, RS("Account Name").value.ToString, RS("Account Type").value.ToString, RS("ServerName").value.ToString)
                            Me.grdSelectedAccounts.Rows(grdSelectedAccounts.Rows.Count - 1).Selected = True
                        End If
                        RS.MoveNext()
                    End While
                End If
                ' The SQL connection is closed only inside the branch where it opened. The Access
                ' connection is closed whether or not it opened.
                ReportHelpers.CloseDBConnectionEx(dbConn)
            End If
        End If
    End Sub

    ''' <summary>
    ''' One account row (name, type, server) waiting to be added to a grid; AddAccountRow adds it on
    ''' the grid's own thread when AddRowToGrid runs on another.
    ''' </summary>
    Private Class AccountRow
        Public AccountName As String
        Public AccountDetail As String
        ''' <summary>
        ''' AddRowToGrid fills this with the server name, which finally lands in the new row's Tag.
        ''' </summary>
        Public AccountSid As String
        Public Grid As DataGridView
        ''' <summary>
        ''' Set only when the row is added directly on the grid's thread.
        ''' </summary>
        Public RowIndex As Integer

        Public Sub AddAccountRow()
            ' On the grid's own thread the form's AddRowToGrid adds the row itself.
            CType(Grid.FindForm(), frmBRWizardForPermission).AddRowToGrid(Grid, AccountName, AccountDetail, AccountSid)
        End Sub
    End Class

    'Load the DC or Domain Member Server Account to DC listview
    Private Sub AddRowToGrid(ByRef dgObject As DataGridView, ByVal strAccountName As String, ByVal strAccountType As String, ByVal strServerName As String)
        'This setting bypass the cross thread operation is not valid
        Dim _dataObject As New AccountRow
        _dataObject.AccountName = strAccountName
        _dataObject.AccountDetail = strAccountType
        _dataObject.AccountSid = strServerName

        Try
            ' From a worker thread, Invoke blocks until AddAccountRow runs on the grid's thread.
            ' That call re-enters this method, where InvokeRequired is False, so the row is built
            ' by the Else branch below.
            If dgObject.InvokeRequired Then
                _dataObject.Grid = dgObject
                dgObject.Invoke(New MethodInvoker(AddressOf _dataObject.AddAccountRow))
            Else
                ' Rows.Add with no arguments appends an empty row and returns its index, which the
                ' cell assignments then use.
                _dataObject.RowIndex = dgObject.Rows.Add
                dgObject.Rows(_dataObject.RowIndex).Cells(0).Value = _dataObject.AccountName
                dgObject.Rows(_dataObject.RowIndex).Cells(1).Value = _dataObject.AccountDetail
                dgObject.Rows(_dataObject.RowIndex).Cells(2).Value = "Remove"
                dgObject.Rows(_dataObject.RowIndex).Cells(2).Style.ForeColor = Color.Blue
                dgObject.Rows(_dataObject.RowIndex).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                dgObject.Rows(_dataObject.RowIndex).Tag = _dataObject.AccountSid
                Exit Sub
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "AddSelectedRsToListView")
        End Try
    End Sub

    'When click add all wks account button
    Public Sub AddAllWksAccountsListToListView(ByRef ServerName As String, ByRef strDBName As String)
        On Error Resume Next
        Dim strQuery As String = String.Empty
        Dim dbConn As Object, RS As Object

        dbConn = Nothing : RS = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]= " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & ServerName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & "EnumerationtblAllAccounts] where [ServerName]= " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & ServerName)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            dbConn = CreateObject("ADODB.Connection")
            RS = CreateObject("ADODB.Recordset")
            If ReportHelpers.OpenConnection(dbConn, strDBName) = True Then
                If ReportHelpers.OpenRecordSet(RS, strQuery, dbConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockBatchOptimistic) = True Then
                    While Not RS.EOF
                        ' _cancelRequested stops the read between rows. Rows already added remain.
                        If _cancelRequested Then Exit While
                        If ReportHelpers.ListItemPresentBR(Me.grdSelectedAccounts, RS("Account Name").value.ToString) = False Then
                            AddRowToGrid(Me.grdSelectedAccounts, RS("Account Name").value.ToString, RS("Account Type").value.ToString, RS("ServerName").value.ToString)
                            Me.grdSelectedAccounts.Rows(grdSelectedAccounts.Rows.Count - 1).Selected = True
                        End If
                        RS.MoveNext()
                    End While
                End If
            End If
            ' The Access connection object is closed whether or not it was opened.
            ReportHelpers.CloseConnection(dbConn)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If (ReportHelpers.OpenDBConnectionEx(dbConn, strDBName)) Then
                If mGlob.OpenRecordsetEx(dbConn, RS, strQuery) = True Then
                    While Not RS.EOF
                        If _cancelRequested Then Exit While

                        If ReportHelpers.ListItemPresentBR(Me.grdSelectedAccounts, RS("Account Name").value.ToString) = False Then
                            AddRowToGrid(Me.grdSelectedAccounts, RS("Account Name").value.ToString, RS("Account Type").value.ToString, RS("ServerName").value.ToString)
                            Me.grdSelectedAccounts.Rows(grdSelectedAccounts.Rows.Count - 1).Selected = True
                        End If
                        RS.MoveNext()
                    End While
                End If
                ReportHelpers.CloseDBConnectionEx(dbConn)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds both server dictionaries from scratch from the tree's checked nodes. Each root node
    ''' is checked itself and then walked by SearchSubNodes.
    ''' </summary>
    Public Sub GetSelectedServers(ByRef trvServers As TreeView)
        Dim strDomainName As String
        Dim strCategory() As String = Nothing

        Dim objNode As TreeNode

        strDomainName = String.Empty

        Try

            ' Clearing first means servers unchecked since the last call drop out.
            _domainControllers.Clear()
            _nameLookup.Clear()

            For Each objNode In trvServers.Nodes

                If objNode.Checked = True Then
                    AddSelecetedServerstoDictionary(objNode)
                End If

                ' SearchSubNodes checks the root again and each child twice. This is harmless
                ' because AddSelecetedServerstoDictionary ignores names already present.
                SearchSubNodes(objNode)

            Next

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "GetSelectedServers")
        End Try
    End Sub
    ''' <summary>
    ''' Only nodes tagged "server" count, and the tree is expected to run domain, then category,
    ''' then server. The parent's tag picks the dictionary: "DC" goes to _domainControllers and
    ''' "WKC" to _nameLookup. The grandparent's text becomes the value, keyed by server name.
    ''' </summary>
    Public Sub AddSelecetedServerstoDictionary(ByVal CurrentNode As TreeNode)
        Dim strNode As String
        Dim strServerName As String
        Dim strNodeType As String
        Dim strDomainName As String
        strServerName = String.Empty : strNodeType = String.Empty : strDomainName = String.Empty
        strNode = String.Empty
        Try
            strNode = CStr(CurrentNode.Tag)
            If String.Equals("server", strNode, StringComparison.InvariantCultureIgnoreCase) Then
                strServerName = CurrentNode.Text
                If CurrentNode.Parent IsNot Nothing Then
                    strNodeType = CStr(CurrentNode.Parent.Tag)
                    ' A server node with a parent but no grandparent throws here. The error is
                    ' caught and logged, and nothing is added.
                    strDomainName = CurrentNode.Parent.Parent.Text
                    If (String.Equals(strNodeType, "DC", StringComparison.InvariantCultureIgnoreCase)) Then
                        ' The first domain recorded for a server name wins, and later duplicates
                        ' are ignored.
                        If Not _domainControllers.ContainsKey(strServerName) Then
                            _domainControllers.Add(strServerName, strDomainName)
                        End If
                    ElseIf (String.Equals(strNodeType, "WKC", StringComparison.InvariantCultureIgnoreCase)) Then
                        If Not _nameLookup.ContainsKey(strServerName) Then
                            _nameLookup.Add(strServerName, strDomainName)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "AddSelecetedSeverstoDictionary")
        End Try
    End Sub
    ''' <summary>
    ''' Performs a depth-first walk of the whole subtree, registering every checked node. Unchecked
    ''' nodes are still descended into, so a checked server under an unchecked category is found.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef PresentNode As TreeNode)
        Dim objCurrentNode As TreeNode = Nothing
        Try
            If PresentNode.Checked = True Then
                Call AddSelecetedServerstoDictionary(PresentNode)
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each objCurrentNode In PresentNode.Nodes
                    If objCurrentNode.Checked = True Then
                        Call AddSelecetedServerstoDictionary(objCurrentNode)
                    End If
                    SearchSubNodes(objCurrentNode)
                Next
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "SearchSubNodes")
        End Try
    End Sub
    ''' <summary>
    ''' Returns True as soon as any node at any depth is checked, and False for an empty tree. The
    ''' search stops at the first hit.
    ''' </summary>
    Private Function HasCheckedNodes(ByRef trvTest As TreeView) As Boolean
        Dim ObjNode As TreeNode
        Dim bResult As Boolean = False
        Dim bReturn As Boolean
        For Each ObjNode In trvTest.Nodes
            If ObjNode.Checked Then
                bResult = True
                Exit For
            Else
                ' The flag is passed ByRef, so a hit found deep in this subtree ends the outer
                ' loop immediately.
                Call MarkCheckedDescendants(ObjNode, bResult)
                If bResult Then Exit For
            End If
        Next
        bReturn = bResult
        Return bReturn
    End Function
    ''' <summary>
    ''' Sets bResult to True if this node or any descendant is checked, and returns on the first
    ''' checked node found. bResult is never reset to False, so the caller must start it False.
    ''' </summary>
    Private Sub MarkCheckedDescendants(ByVal PresentNode As TreeNode, ByRef bResult As Boolean)
        If PresentNode.Checked = True Then
            bResult = True
            Exit Sub
        Else
            Dim objNode As TreeNode
            For Each objNode In PresentNode.Nodes
                Call MarkCheckedDescendants(objNode, bResult)
                If bResult = True Then Exit Sub
            Next
        End If
    End Sub
End Class
End Namespace
