Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports ComputerBrowser

Namespace NTFSSuiteDomainScanner
Partial Public Class frmAccLoadDlg
    Inherits Form

    Public Sub AddDCAllAccountsListToListView(ReferenceNode As TreeNode, ByRef strServerName As String, ByRef strDBName As String, ByVal IsProfile As Boolean)
        On Error GoTo ErrHandler
        Dim strQuery As String = String.Empty
        Dim objConnection, objRecordset As Object
        objConnection = Nothing
        objRecordset = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = " & _
            mGlob.Quotes("\\" & strServerName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & _
                "EnumerationtblDCAllAccounts] where [ServerName] = " & mGlob.Quotes("\\" & strServerName)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objConnection = CreateObject("ADODB.Connection")
            objRecordset = CreateObject("ADODB.Recordset")
            If OpenConnection(objConnection, strDBName) Then
                If OpenRecordSet(objRecordset, strQuery, objConnection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockBatchOptimistic, CursorLocationEnum.adUseClient) Then
                    Do While Not objRecordset.EOF
                        If _loadCancelled Then Exit Do
                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " + objRecordset("Account Name").value.ToString())
                        Invoke(New AddNodeToTree(AddressOf AddItem), New Object() {ReferenceNode, objRecordset("Account Name").value.ToString(), objRecordset("Account Type").value.ToString(), IsProfile})
                        objRecordset.MoveNext()
                    Loop
                End If
            End If
            CloseConnection(objConnection)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If OpenDBConnectionEx(objConnection, strDBName) Then
                If OpenRecordsetEx(objConnection, objRecordset, strQuery) Then
                    Do While Not objRecordset.EOF
                        If _loadCancelled Then Exit Do
                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " + objRecordset("Account Name").value.ToString())
                        Invoke(New AddNodeToTree(AddressOf AddItem), New Object() {ReferenceNode, objRecordset("Account Name").value.ToString(), objRecordset("Account Type").value.ToString(), IsProfile})
                        objRecordset.MoveNext()
                    Loop
                End If
                CloseDBConnectionEx(objConnection)
            End If
        End If

        Exit Sub
ErrHandler:
        WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddDCAllAccountsListToListView")
        CloseConnection(objConnection)
    End Sub
    Private Sub AddListViewItem(ByRef o As ListView, ByVal Cname As String, ByVal Comment As String, ByVal Nname As String)
        Dim objItem As ListViewItem = o.Items.Add(Cname, Cname, "")
        If objItem.SubItems.Count > 1 Then
            objItem.SubItems(0).Text = Comment
            objItem.SubItems(0).Tag = Nname

        Else
            Dim objSubItem As New ListViewItem.ListViewSubItem
            objSubItem.Text = Comment
            objSubItem.Tag = Nname
            objItem.SubItems.Insert(1, objSubItem)
        End If

    End Sub
    Public Sub AddAllWksAccountsListToListView(ReferenceNode As TreeNode, ByRef ServerName As String, ByRef strDBName As String, ByVal IsProfile As Boolean)
        On Error GoTo ErrHandler
        Dim strQuery As String = String.Empty
        Dim objConnection, objRecordset As Object
        objConnection = Nothing
        objRecordset = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]= " & _
            mGlob.Quotes("\\" & ServerName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & _
                "EnumerationtblAllAccounts] where [ServerName]= " & mGlob.Quotes("\\" & ServerName)
        End If


        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objConnection = CreateObject("ADODB.Connection")
            objRecordset = CreateObject("ADODB.Recordset")
            If OpenConnection(objConnection, strDBName) Then
                If OpenRecordSet(objRecordset, strQuery, objConnection, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockBatchOptimistic, CursorLocationEnum.adUseClient) Then
                    Do While Not objRecordset.EOF
                        If _loadCancelled Then Exit Do
                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " + objRecordset("Account Name").value.ToString())
                        Invoke(New AddNodeToTree(AddressOf AddItem), New Object() {ReferenceNode, objRecordset("Account Name").value.ToString(), objRecordset("Account Type").value.ToString(), IsProfile})
                        objRecordset.MoveNext()
                    Loop
                End If
            End If
            CloseConnection(objConnection)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If OpenDBConnectionEx(objConnection, strDBName) Then
                If OpenRecordsetEx(objConnection, objRecordset, strQuery) Then
                    Do While Not objRecordset.EOF
                        If _loadCancelled Then Exit Do
                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " + objRecordset("Account Name").value.ToString())
                        Invoke(New AddNodeToTree(AddressOf AddItem), New Object() {ReferenceNode, objRecordset("Account Name").value.ToString(), objRecordset("Account Type").value.ToString(), IsProfile})
                        objRecordset.MoveNext()
                    Loop
                End If
                CloseDBConnectionEx(objConnection)
            End If
        End If

        Exit Sub
ErrHandler:
        WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddAllWksAccountsListToListView")
        CloseConnection(objConnection)
    End Sub
    Public Sub LoadDCAllAccountsListToListView(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strDBName As String)
        On Error Resume Next
        Dim strQuery As String = String.Empty
        Dim Mcon As OleDbConnection
        Dim MDataAdapter As OleDbDataAdapter
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strQuery = "Select [Account Name],[Account Type],[ServerName] as [Server Name] from [tblDCAllAccounts] where [ServerName] in " & " (" & strServerName & ")"
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strQuery = "Select [Account Name],[Account Type],[ServerName] as [Server Name]  from [" & strDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & "EnumerationtblDCAllAccounts] where [ServerName] in " & " (" & strServerName & ")"
        End If
        Dim sqlCon As SqlConnection
        Dim dsResult As DataSet
        Dim sqlAdapter As SqlDataAdapter
        Mcon = Nothing
        MDataAdapter = Nothing
        sqlCon = Nothing
        Dim GridDataSource As New System.Data.DataTable
        If Not objgrdview.DataSource Is Nothing Then
            GridDataSource = objgrdview.DataSource
        Else
            objgrdview.DataSource = Nothing
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If AppHelpers.OpenOLEDBConnection(Mcon, strDBName) Then
                MDataAdapter = New OleDbDataAdapter(strQuery, Mcon)
                dsResult = New DataSet()
                MDataAdapter.Fill(dsResult, "ResultTable")
                If GridDataSource IsNot Nothing And GridDataSource.Rows.Count > 0 Then
                    dsResult.Tables("ResultTable").Merge(GridDataSource)
                End If
                objgrdview.DataSource = dsResult.Tables("ResultTable")
            End If
            AppHelpers.CloseOLEDBConnection(Mcon)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If mGlob.OpenSQLConnection(sqlCon, "") Then
                sqlAdapter = New SqlDataAdapter(strQuery, sqlCon)
                dsResult = New DataSet()
                sqlAdapter.Fill(dsResult, "ResultTable")
                If GridDataSource IsNot Nothing And GridDataSource.Rows.Count > 0 Then
                    dsResult.Tables("ResultTable").Merge(GridDataSource)
                End If

                objgrdview.DataSource = dsResult.Tables("ResultTable")
                sqlAdapter = Nothing
            End If
            mGlob.CloseSQLConnection(sqlCon, False)
        End If
    End Sub
    Private Sub HandleUnused(sender As Object, e As EventArgs)

    End Sub


    Private Sub OnBindingOptionsRequested(sender As Object, e As EventArgs)
        If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
            Dim strLDAPPath As String = ""
            Dim blnDeepSearch As Boolean = False
            ADConnectionManager.GetBindingOptions(strLDAPPath, blnDeepSearch, Nothing, True)
        End If
    End Sub
    Public Shared Sub AddItem(ByVal ReferenceNode As TreeNode, ByVal values As String, ByVal Type As String, isProfile As Boolean)
        Try
            If (Not ReferenceNode.Nodes.ContainsKey("*$^&@" & values)) Then
                ReferenceNode.Nodes.Add("*$^&@" & values, values, "unchecked1", "unchecked1")
                ReferenceNode.Nodes("*$^&@" & values).Tag = "*$^&@" & Type
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddItem")
        End Try
    End Sub

    Private Sub OnSearchTextChanged(sender As Object, e As EventArgs) Handles cmdFind.Click
        If Not String.IsNullOrEmpty(txtSearch.Text.Trim()) Then


            FindTreeViewItem(txtSearch.Text, tvwUserListServers, False)
        End If
    End Sub
    Public Function FindTreeViewItem(ByVal strItemText As String, ByRef tvwItem As TreeView, ByVal blnIgnore As Boolean) As Boolean
        Dim bFound As Boolean = False
        Dim objNode As TreeNode ' Dim variable To loop through items
        Try
            For Each objNode In tvwItem.Nodes
                If objNode.ImageKey = "checked1" Or objNode.ImageKey = "unchecked1" Or objNode.ImageKey = "users" Then
                    Dim strSearch As String = objNode.Text
                    If strSearch.Contains(strItemText) = True Or strSearch.StartsWith(strItemText) = True Or String.Equals(objNode.Text, strItemText, StringComparison.InvariantCultureIgnoreCase) Then

                        objNode.BackColor = Color.Yellow
                    Else
                        objNode.BackColor = Color.White
                    End If
                End If
                SearchSubNodes(objNode, strItemText, blnIgnore)
            Next objNode
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindTreeViewItem")
        End Try
        FindTreeViewItem = bFound
    End Function
    Public Sub SearchSubNodes(ByRef Node As TreeNode, ByVal strSearchText As String, ByVal blnIgnore As Boolean)
        Dim strSearch As String
        Dim objSubNode As TreeNode ' Dim variable To loop through child nodes
        Try
            If Node.ImageKey = "checked1" Or Node.ImageKey = "unchecked1" Or Node.ImageKey = "users" Then
                strSearch = Node.Text
                If strSearch.Contains(strSearchText) = True Or strSearch.StartsWith(strSearchText) = True Or String.Equals(Node.Text, strSearchText, StringComparison.InvariantCultureIgnoreCase) Then
                    Node.BackColor = Color.Yellow
                Else
                    Node.BackColor = Color.White

                End If

            End If
            If Node.Nodes.Count > 0 Then
                For Each objSubNode In Node.Nodes
                    SearchSubNodes(objSubNode, strSearchText, blnIgnore)
                Next objSubNode
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SearchSubNodes")
        End Try
    End Sub

    Private Sub OnClearSearchClicked(sender As Object, e As EventArgs) Handles cmdClear.Click
        txtSearch.Clear()
    End Sub

    Private Sub OnHostOptionChanged(sender As Object, e As EventArgs)
        Try
            tvwUserListServers.Nodes.Clear()
            If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then

                tsAdd.Visible = True
            Else
                tsAdd.Visible = False
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cboHostOption_SelectedIndexChanged")
        End Try
    End Sub

    Private Sub OnLoadComputersClicked(sender As Object, e As EventArgs) Handles tsAdd.Click
        If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
            Dim strLDAPPath As String = ""
            Dim blnDeepSearch As Boolean = False
            ADConnectionManager.GetBindingOptions(strLDAPPath, blnDeepSearch, Nothing, True)

            Me.FillTreeWithScanProfileComputersWithDomains(tvwUserListServers, False, False, "computers", True, True)

            Me.FillTreeWithDomainsEXWithSeperator(tvwUserListServers, False, False, "computers", False)

        End If
    End Sub

End Class
End Namespace
