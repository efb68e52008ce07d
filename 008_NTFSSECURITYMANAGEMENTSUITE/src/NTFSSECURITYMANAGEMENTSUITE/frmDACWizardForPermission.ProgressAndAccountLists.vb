' Fills the wizard's account grid from background status-bar processes and reads which servers are
' checked in the server tree. OnProcessStart picks the work by process name, loading accounts per
' server or shares and users from the folder tree. The two AddAll methods query an Access or SQL
' Server enumeration database for one server and pass each account not already in UserGrid to
' AddAccountRow, which moves onto the grid's UI thread when needed. GetSelectedServers,
' SearchSubNodes and AddSelecetedServerstoDictionary rebuild _accountNames and _groupNames from
' checked server nodes, and HasCheckedNode with ScanNodeForChecked stops at the first checked node
' found.
Imports Pelvera.Windows.Application.UI
Imports NtfsSecurityReports
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager

Namespace NTFSSECURITYMANAGEMENTSUITE

Partial Public Class frmDACWizardForPermission
    Inherits System.Windows.Forms.Form


#Region " Status bar "

    ''' <summary>
    ''' Runs when objStatusUpdater raises ProcessStart and picks the work from e.ProcessName; a name
    ''' that matches no Case does nothing. Any exception ends the current branch and is written to
    ''' the log, not rethrown.
    ''' </summary>
    Private Sub OnProcessStart(sender As Object, e As ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart

        Dim ObjectName As String
        Dim Increment As Integer = 0
        Dim TotalRecords As Integer
        Dim ThreadCount As Integer
        Dim ThreadPoolCount As Integer
        Dim CurrObject As String
        Dim GroupMember As String
        Dim PermissionSplit As List(Of String)
        Dim CurrAccount As String
        Dim PermissionString As String
        Dim SID As String
        Dim prevShare As String
        Dim CntrlHwnd As IntPtr

        ' Set before any branch runs, so every process shows an indeterminate marquee bar and the
        ' updater offers no cancel.
        objStatusUpdater.CanCancel = False
        objStatusUpdater.MarqueeStyle = True

        Try

            Select Case e.ProcessName

                Case "AddItems"

                    AddAllItems()

                Case "AddAllDCAccounts"

                    ' For each key, the database name is chosen by back end: DbName("Enumerator")
                    ' for Access, SingleSQLDbName("Enumerator") for SQL Server. IIf evaluates both
                    ' arguments, so both calls are made on every pass whatever the back end.
                    For Each object1 As String In Me.SelectedDC.Keys

                        Me.AddDCAllAccountsListToListView(object1, IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")))
                    Next

                    For Each Wksobject1 As String In Me.SelectedWk.Keys

                        Me.AddAllWksAccountsListToListView(Wksobject1, IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")))
                    Next

                Case "AddProfileShares"

                    AddSharesFromProfile(FolderGrid, _profileShares)

                Case "CollectSelectedShares"

                    ' The collection is created on first use. The third argument to
                    ' CollectSelectedShares is True only while the collection holds no items.
                    If IsNothing(_sharedFoldersCollection) Then
                        _sharedFoldersCollection = New Collection
                    End If

                    objStatusUpdater.OnProcessStatusUpdate("Loading shares....")
                    'To avoid unwanted reloading of shares
                    CollectSelectedShares(_folderTree, False, IIf(_sharedFoldersCollection.Count = 0, True, False))

                Case "CollectSelectedUsers"

                    ' The dictionary is emptied on every run so share keys from an earlier run are
                    ' not added to the grid again; CollectSelectedUsers1 then fills it from the
                    ' folder tree.
                    If IsNothing(_checkedSharePaths) Then
                        _checkedSharePaths = New Dictionary(Of String, List(Of String))
                    Else
                        _checkedSharePaths.Clear()
                    End If

                    CollectSelectedUsers1(_folderTree, False, False)

                    If _checkedSharePaths.Count > 0 Then

                        prevShare = ""

                        TotalRecords = _checkedSharePaths.Count()

                        ' Each entry maps a share path to a list whose first two items go to
                        ' AddUserToGrid. A list with fewer than two items throws, which ends the
                        ' loop and is logged. With 3 keys the status reads "Adding user or group
                        ' accounts 1 of 3" through "3 of 3".
                        For Each CurKey As KeyValuePair(Of String, List(Of String)) In _checkedSharePaths

                            Increment = Increment + 1
                            objStatusUpdater.OnProcessStatusUpdate("Adding user or group accounts " & Increment & " of " & TotalRecords)
                            PermissionSplit = CurKey.Value
                            prevShare = CurKey.Key '  the key of _checkedSharePaths
                            AddUserToGrid(UserGrid, CurKey.Key, PermissionSplit(0).ToString, PermissionSplit(1).ToString)

                        Next

                    End If

            End Select

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "objStatusUpdater_ProcessStart")
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Copies to DestListView each source item whose text it lacks, keeping the source's second
    ''' column text and tag. Every source item needs at least two subitems; otherwise SubItems(1)
    ''' throws, the error is logged and the rest are not copied.
    ''' </summary>
    Private Sub CopyListViewItems(ByRef SourcelistView As System.Windows.Forms.ListView, ByRef DestListView As System.Windows.Forms.ListView)

        Dim ItemPresent As Boolean

        Dim ObjectAccName As String
        Dim ObjectAccTag As String
        Dim objlstItem As New System.Windows.Forms.ListViewItem
        Dim ObjectAccType As String = String.Empty
        ObjectAccTag = String.Empty

        Try

            For Each objItem As ListViewItem In SourcelistView.Items

                ' Duplicates are found by item text alone, so two accounts with the same name but
                ' different types are copied once.
                ItemPresent = ReportHelpers.ListItemPresent(DestListView, objItem.Text)

                If ItemPresent = False Then

                    ' An item added with a key, text and empty image key starts with one subitem,
                    ' its own text. A newly added item therefore takes the Else branch, which
                    ' inserts the type column at position 1.
                    objlstItem = DestListView.Items.Add(objItem.Text, objItem.Text, "") 'this coding is used to avoide the display of selected icon in the listview 

                    If objlstItem.SubItems.Count > 2 Then

                        ObjectAccType = objItem.SubItems(1).Text
                        ObjectAccTag = CType(objItem.SubItems(1).Tag, String)

                        objlstItem.SubItems(0).Text = ObjectAccType
                        objlstItem.SubItems(0).Tag = ObjectAccTag

                    Else

                        Dim lstsubItem As New System.Windows.Forms.ListViewItem.ListViewSubItem

                        ObjectAccType = objItem.SubItems(1).Text
                        lstsubItem.Text = ObjectAccType
                        lstsubItem.Tag = objItem.SubItems(1).Tag
                        objlstItem.SubItems.Insert(1, lstsubItem)

                    End If

                End If

            Next

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "AllSelectedEnumAccounts")
        End Try

    End Sub

    ''' <summary>
    ''' Add all the accounts from the domain controllers associated with the servers for the user to apply permission
    ''' </summary>
    ''' <param name="strServerName">specifies the server name</param>
    Public Sub AddDCAllAccountsListToListView(ByRef strServerName As String, ByRef strDBName As String)

        ' With On Error Resume Next a failing statement is skipped and the next one runs, so a
        ' failed open or row read does not end the method.
        On Error Resume Next
        Dim strQuery As String = String.Empty
        Dim CnEnum1, rsEnum1 As Object
        CnEnum1 = Nothing
        rsEnum1 = Nothing
        ' ServerName is matched against the server name with "\\" put in front and quoted by
        ' mGlob.Quotes, so "FS01" is looked up as "\\FS01". On SQL Server the database name is
        ' GetSQLTablesName followed by strDBName. If the back end is neither type, strQuery stays
        ' empty and neither branch below runs.
        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName) ' This line modified for Win2k8 support.
        ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' This line modified for Win2k8 support.         
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & ADConnectionManager.GetSQLTablesName & strDBName & "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName)
        End If

        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            ' Late-bound ADODB objects are created only for Access. The SQL Server path passes
            ' both variables in still set to Nothing.
            CnEnum1 = CreateObject("ADODB.Connection")
            rsEnum1 = CreateObject("ADODB.Recordset")
            'This line modified for performance enhancement.
            If ReportHelpers.OpenConnection(CnEnum1, strDBName) Then
                ' A forward-only cursor reads each row once, in order, which is all this single
                ' pass needs.
                If ReportHelpers.OpenRecordSet(rsEnum1, strQuery, CnEnum1, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockBatchOptimistic) Then
                    ' _cancelRequested is checked before each row, so a cancel keeps the rows
                    ' already added and stops the rest.
                    While Not rsEnum1.EOF
                        ''This line added for terminating the Add All operation.
                        If _cancelRequested = True Then Exit While
                        'This line modified for performance enhancement.
                        If ReportHelpers.ListItemPresentBR(UserGrid, rsEnum1("Account Name").value.ToString) = False Then

                            ' Invoke is synchronous, so when AddAccountRow returns the new row is
                            ' already the last row even when it had to switch threads. The next
                            ' line selects that row.
                            Me.AddAccountRow(UserGrid, rsEnum1("Account Name").value.ToString, rsEnum1("Account Type").value.ToString, rsEnum1("ServerName").value.ToString)
                            UserGrid.Rows(UserGrid.Rows.Count - 1).Selected = True

                        End If
                        rsEnum1.MoveNext
                    End While
                End If
            End If
            ' Called whether or not the connection opened. The SQL Server close below runs only
            ' after a successful open.
            ReportHelpers.CloseConnection(CnEnum1)

        ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            If ReportHelpers.OpenDBConnectionEx(CnEnum1, strDBName) Then
                If mGlob.OpenRecordsetEx(CnEnum1, rsEnum1, strQuery) Then
                    'This line modified for performance enhancement.
                    While Not rsEnum1.EOF
                        ''This line added for terminating the Add All operation.
                        If _cancelRequested = True Then Exit While
                        'This line modified for performance enhancement.
                        If ReportHelpers.ListItemPresentBR(UserGrid, rsEnum1("Account Name").value.ToString) = False Then

                            Me.AddAccountRow(UserGrid, rsEnum1("Account Name").value.ToString, rsEnum1("Account Type").value.ToString, rsEnum1("ServerName").value.ToString)
                            UserGrid.Rows(UserGrid.Rows.Count - 1).Selected = True

                        End If
                        rsEnum1.MoveNext
                    End While
                End If
                ReportHelpers.CloseDBConnectionEx(CnEnum1)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Adds one row: account name in column 0, type in column 1, and a blue underlined Tahoma 9
    ''' "Remove" text in column 2. The server name is kept in the row's Tag. Exceptions are
    ''' swallowed with no log.
    ''' </summary>
    Private Sub AddAccountRow(ByRef lview As DataGridView, ByVal ObjName As String, ObjAccType As String, ObjServer As String)
        Dim newRowIndex As Integer
        Try


            If lview.InvokeRequired Then
                ' A ByRef parameter can't be used inside a lambda, so the grid is copied to a
                ' local first. The method then runs itself again on the grid's thread through
                ' Invoke.
                Dim grid As DataGridView = lview
                lview.Invoke(New MethodInvoker(Sub() AddAccountRow(grid, ObjName, ObjAccType, ObjServer)))
            Else
                newRowIndex = lview.Rows.Add()
                With lview
                    .Rows(newRowIndex).Cells(0).Value = ObjName  'Need to edit this line for File name need cell property
                    .Rows(newRowIndex).Cells(1).Value = ObjAccType
                    .Rows(newRowIndex).Cells(2).Value = "Remove"
                    .Rows(newRowIndex).Cells(2).Style.ForeColor = Color.Blue
                    .Rows(newRowIndex).Cells(2).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                    .Rows(newRowIndex).Tag = ObjServer

                End With
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Add all the accounts from the workstations associated with the servers for the user to apply permission
    ''' </summary>
    ''' <param name="ServerName">specifies the server name</param>
    Public Sub AddAllWksAccountsListToListView(ByRef ServerName As String, ByRef strDBName As String)

        ' Same flow as AddDCAllAccountsListToListView, but reads the all-accounts table instead of
        ' the domain-controller table.
        On Error Resume Next
        Dim strQuery As String = String.Empty
        Dim CnEnum1, rsEnum1 As Object
        CnEnum1 = Nothing
        rsEnum1 = Nothing

        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' On SQL Server the database is strDBName itself and the GetSQLTablesName prefix goes
            ' on the table name. A prefix "X" gives [db].dbo.[XEnumerationtblAllAccounts]; the DC
            ' method puts the prefix on the database name instead.
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]= " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & ServerName) ' Code modified for win2k8 support.
        ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            'Code modified for win2k8 support.
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & "EnumerationtblAllAccounts] where [ServerName]= " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & ServerName)
        End If

        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            CnEnum1 = CreateObject("ADODB.Connection")
            rsEnum1 = CreateObject("ADODB.Recordset")
            'This line modified for performance enhancement.
            If ReportHelpers.OpenConnection(CnEnum1, strDBName) Then
                If ReportHelpers.OpenRecordSet(rsEnum1, strQuery, CnEnum1, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockBatchOptimistic) Then
                    While Not rsEnum1.EOF
                        ''This line added for terminating the Add All operation.
                        If _cancelRequested = True Then Exit While
                        'This line modified for performance enhancement.
                        If ReportHelpers.ListItemPresentBR(UserGrid, rsEnum1("Account Name").value.ToString) = False Then

                            Me.AddAccountRow(UserGrid, rsEnum1("Account Name").value.ToString, rsEnum1("Account Type").value.ToString, rsEnum1("ServerName").value.ToString)
                            UserGrid.Rows(UserGrid.Rows.Count - 1).Selected = True

                        End If
                        rsEnum1.MoveNext
                    End While
                End If
            End If
            ReportHelpers.CloseConnection(CnEnum1)

        ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            If ReportHelpers.OpenDBConnectionEx(CnEnum1, strDBName) Then
                If mGlob.OpenRecordsetEx(CnEnum1, rsEnum1, strQuery) Then
                    'This line modified for performance enhancement.
                    While Not rsEnum1.EOF
                        ''This line added for terminating the Add All operation.
                        If _cancelRequested = True Then Exit While
                        'This line modified for performance enhancement.
                        If ReportHelpers.ListItemPresentBR(UserGrid, rsEnum1("Account Name").value.ToString) = False Then

                            Me.AddAccountRow(UserGrid, rsEnum1("Account Name").value.ToString, rsEnum1("Account Type").value.ToString, rsEnum1("ServerName").value.ToString)
                            UserGrid.Rows(UserGrid.Rows.Count - 1).Selected = True

                        End If
                        rsEnum1.MoveNext
                    End While
                End If
                ReportHelpers.CloseDBConnectionEx(CnEnum1)
            End If

        End If

    End Sub

    ''' <summary>
    ''' This method returns if any server is selected in the tree view
    ''' </summary>
    ''' <param name="trvServers">specifies the treeview control which contains the discovered servers</param>
    Public Sub GetSelectedServers(ByRef trvServers As TreeView)

        ' Both dictionaries are cleared and rebuilt on every call. A checked node can be passed to
        ' AddSelecetedServerstoDictionary more than once, here and again inside SearchSubNodes.
        ' The ContainsKey checks there make the repeat harmless.
        Dim strtag As String
        Dim strAry As String() = Nothing
        strtag = String.Empty

        Try

            _accountNames.Clear()
            _groupNames.Clear()

            For Each trvNode As TreeNode In trvServers.Nodes

                If trvNode.Checked = True Then

                    AddSelecetedServerstoDictionary(trvNode)

                End If
                SearchSubNodes(trvNode)

            Next

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "GetSelectedServers")
        End Try

    End Sub

    Public Sub AddSelecetedServerstoDictionary(ByVal CurrentNode As TreeNode)

        Dim ObjectiveKey As String = String.Empty
        Dim strTag As String = String.Empty
        Dim strAccType As String = String.Empty
        Dim strDoamin As String = String.Empty

        Try

            ' Only nodes whose Tag is "server", in any case, are kept. The parent's Tag picks the
            ' dictionary and the grandparent's text becomes the value.
            strTag = CurrentNode.Tag

            If String.Equals("server", strTag, StringComparison.InvariantCultureIgnoreCase) Then

                ObjectiveKey = CurrentNode.Text

                ' Needs a grandparent: if the parent has no parent, Parent.Parent.Text throws and
                ' the server is not added, only logged. For CORP > (Tag "DC") > FS01 checked,
                ' _accountNames gets "FS01" → "CORP"; a parent tagged "WKC" puts it in _groupNames
                ' instead, and any other parent tag adds nothing.
                If CurrentNode.Parent IsNot Nothing Then
                    strAccType = CurrentNode.Parent.Tag
                    strDoamin = CurrentNode.Parent.Parent.Text
                    If String.Equals(strAccType, "DC", StringComparison.InvariantCultureIgnoreCase) Then
                        ' The first domain seen for a server name is kept, so the same name under
                        ' another domain is ignored.
                        If Not _accountNames.ContainsKey(ObjectiveKey) Then
                            _accountNames.Add(ObjectiveKey, strDoamin)
                        End If
                    ElseIf String.Equals(strAccType, "WKC", StringComparison.InvariantCultureIgnoreCase) Then
                        If Not _groupNames.ContainsKey(ObjectiveKey) Then
                            _groupNames.Add(ObjectiveKey, strDoamin)
                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "AddSelecetedSeverstoDictionary")
        End Try

    End Sub

    ''' <summary>
    ''' Walks the subtree depth-first from PresentNode, sending each checked node to
    ''' AddSelecetedServerstoDictionary.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef PresentNode As TreeNode)

        Dim ChildNode As TreeNode
        Dim strKey As String
        Dim strAccType As String
        Dim strDomain As String
        Dim strTag As String
        Dim strDN As String
        Dim arySplit As String()

        Try

            If PresentNode.Checked = True Then

                AddSelecetedServerstoDictionary(PresentNode)

            End If

            If PresentNode.Nodes.Count > 0 Then

                For Each ChildNode In PresentNode.Nodes

                    If ChildNode.Checked = True Then

                        AddSelecetedServerstoDictionary(ChildNode)

                    End If

                    SearchSubNodes(ChildNode)

                Next

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "SearchSubNodes")
        End Try

    End Sub

#Region " Thread Methods "

    ''' <summary>
    ''' Returns True as soon as any node at any depth is checked, and False for an empty tree or one
    ''' with nothing checked.
    ''' </summary>
    Private Function HasCheckedNode(ByRef _trvNode As TreeView) As Boolean

        Dim presentnode As TreeNode

        Dim ischecked As Boolean = False

        For Each presentnode In _trvNode.Nodes

            If presentnode.Checked = True Then

                ischecked = True

                Exit For

            End If

            ' A root that is not checked is tested again inside ScanNodeForChecked before its
            ' children, which does not change the result.
            ScanNodeForChecked(presentnode, ischecked)

            If ischecked = True Then

                Exit For

            End If

        Next

        Return ischecked

    End Function

    ''' <summary>
    ''' Only ever sets ischecked to True, so the caller must start it at False. Checking it after
    ''' each child ends the search at the first checked node found.
    ''' </summary>
    Private Sub ScanNodeForChecked(ByVal treenode As TreeNode, ByRef ischecked As Boolean)

        If treenode.Checked = True Then
            ischecked = True
            Exit Sub
        End If

        Dim ChildNode As TreeNode

        For Each ChildNode In treenode.Nodes

            ScanNodeForChecked(ChildNode, ischecked)

            If ischecked = True Then Exit Sub

        Next

    End Sub

#End Region

End Class


End Namespace
