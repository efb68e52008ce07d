' Fills a TreeView with the computers recorded for one domain, read from the servers table of the
' configured back end, either an Access list file or SQL Server. If that table has no rows for the
' domain, a COM discovery object first collects the domain's computers into the store, and the
' rows are then read back. Hosts are grouped under domain-controller, server and workstation child
' nodes of the domain node, or added flat at the tree root when no domain node is supplied. Any
' runtime error is logged, and all recordsets and connections are then closed at a single cleanup
' label.
Namespace NtfsSecurityReports
Partial Module ReportHelpers
    ''' <summary>
    ''' The result is set to True before any querying, so it stays False only when an error is
    ''' raised before that point.
    ''' </summary>
    Private Function GetComputersInDomainEx(ByRef tree As TreeView, ByRef domainNode As TreeNode, ByRef markSelected As Boolean, ByRef imageKey As String, Optional ByRef domainText As String = "", Optional ByRef useNode As Boolean = True) As Boolean
 On Error GoTo L1
 Dim arkInfo As Object
 Dim connection As Object = Nothing
 Dim hostNode As TreeNode
 Dim groupNode As TreeNode
 Dim recordset As Object = Nothing
 Dim sqlConnection As Object
 Dim sqlRecordset As Object
 Dim domainName As String

 ' The domain name comes from the node's text only when node mode is on and a node exists;
 ' otherwise the caller's domainText is used, which defaults to an empty string.
 If useNode = True And Not domainNode Is Nothing Then
 domainName = domainNode.Text
 Else
 domainName = domainText
 End If

 Dim baseQuery As String = String.Empty

 sqlConnection = Nothing
 sqlRecordset = Nothing

 ' When the back end is neither Access nor SQL Server, baseQuery stays empty and the count query
 ' below is only a bare WHERE clause.
 If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
 baseQuery = NTFS_MDB_COMPUTER_QUERY
 ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
 baseQuery = "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "MainDBtblServers]"
 End If

 GetComputersInDomainEx = True

 ' Single quotes are doubled before concatenation, so a domain named O'Neil becomes 'O''Neil' in
 ' the SQL text.
 Dim countQuery As String = baseQuery & " where [Domain Name]='" & Replace(domainName, "'", "''") & "'"

 Dim listFile As String
 listFile = "NTFSSAMain.lst"
 ' The existence check runs against the list file path for Access, or the SQL database name for
 ' SQL Server.
 If Not HasData(countQuery, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath(listFile, True), NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName())) Then
 ' Discovery runs only when the store has no rows for this domain, so a domain that was already
 ' scanned is read straight from the store.
 arkInfo = CreateObject("NTFSSecSuiteSupport.ARKInfo")
 arkInfo.ErrorLogFileName = NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
 If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
 arkInfo.IsMDB = True
 ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
 arkInfo.IsMDB = False
 ' The 1=2 filter opens the servers table with its columns but no rows, giving the discovery
 ' object a SQL recordset to write into; if it cannot be opened, the function returns without
 ' running discovery.
 If Not GetSQLRecordSet(sqlConnection, sqlRecordset, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName(), "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "MainDBtblServers] where 1=2") Then Exit Function
 arkInfo.rsSQLConnct = sqlRecordset
 End If
 arkInfo.GetComputersInDomain(domainName, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSSAMain.lst", True), 0)

 ' The recordset and connection used for discovery are set to Nothing here so that the cleanup
 ' does not close them a second time.
 If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
 ' The discovery recordset and connection are closed here; the L0 cleanup closes them only if
 ' they are still set.
 CloseRecordsetEx(sqlRecordset)
 CloseDBConnectionEx(sqlConnection)
 sqlRecordset = Nothing
 sqlConnection = Nothing
 End If
 arkInfo = Nothing
 End If

 ' The rows are read again after any discovery, so computers that discovery has just added are
 ' included.
 If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
 connection = CreateObject("ADODB.Connection")
 recordset = CreateObject("ADODB.Recordset")
 OpenConnection(connection, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSSAMain.lst", True))
 OpenRecordSet(recordset, "Select * from tblServers where [Domain Name]='" & Replace(domainName, "'", "''") & "'", connection, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
 ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
 If OpenDBConnectionEx(connection, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName()) Then
 NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(connection, recordset, "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "MainDBtblServers] where [Domain Name]='" & Replace(domainName, "'", "''") & "'")
 End If
 End If
 Dim serverType As String
 ' Node mode expects the domain node to already hold a placeholder first child, which is either
 ' relabelled as an error entry or removed.
 If useNode = True And Not domainNode Is Nothing Then
 ' For an empty result, the placeholder is kept and shown as an error, and the domain icon changes
 ' to the error image.
 If recordset.EOF Then
 domainNode.FirstNode.Text = "No Servers/Workstations found"
 domainNode.ImageKey = "domainerror"
 domainNode.FirstNode.ImageKey = "computererror"
 domainNode.FirstNode.SelectedImageKey = "computererror"
 Else
 domainNode.Nodes.Item(0).Remove()
 Do While Not recordset.EOF
 serverType = recordset("Server Type").value.ToString
 ' A row whose Server Type equals DC_KEY goes under the domain-controller group, "Server" goes
 ' under the server group, and any other value, including an empty one, goes under the
 ' workstations group.
 If serverType = DC_KEY Then
 If Not domainNode Is Nothing Then
 ' Each group node is created the first time a host of that kind appears, so groups with no hosts
 ' never appear.
 If Not domainNode.Nodes.ContainsKey(DC_KEY) Then
 groupNode = domainNode.Nodes.Add(DC_KEY, DC_TEXT)
 groupNode.Tag = DC_KEY
 End If
 ' Host keys are "D" plus the domain text, a backslash and the host name, so host FS01 in domain
 ' CORP gets the key DCORP\FS01; rows that repeat an existing key are skipped.
 If Not domainNode.Nodes.Item(DC_KEY).Nodes.ContainsKey("D" & domainNode.Text & "\" & recordset("Host Name").value) Then
 hostNode = domainNode.Nodes.Item(DC_KEY).Nodes.Add("D" & domainNode.Text & "\" & recordset("Host Name").value, recordset("Host Name").value, imageKey, imageKey)
 ' A host is checked only when the image key passed in is exactly "checked".
 hostNode.Checked = (imageKey = "checked")
 hostNode.Tag = "server"
 ' With markSelected, a selected host shows the green selected-computer image instead of its
 ' normal image.
 If markSelected Then
 hostNode.SelectedImageKey = "greencomputersel"
 End If
 End If
 Else
 tree.Nodes.Add("D" & domainName & "\" & recordset("Host Name").value, recordset("Host Name").value, imageKey, imageKey).Tag = "server"
 End If
 ElseIf serverType = "Server" Then
 If Not domainNode Is Nothing Then
 If Not domainNode.Nodes.ContainsKey(SC_KEY) Then
 groupNode = domainNode.Nodes.Add(SC_KEY, SC_TEXT)
 groupNode.Tag = SC_KEY
 End If
 If Not domainNode.Nodes.Item(SC_KEY).Nodes.ContainsKey("D" & domainNode.Text & "\" & recordset("Host Name").value) Then
 hostNode = domainNode.Nodes.Item(SC_KEY).Nodes.Add("D" & domainNode.Text & "\" & recordset("Host Name").value, recordset("Host Name").value, imageKey, imageKey)
 hostNode.Checked = (imageKey = "checked")
 hostNode.Tag = "server"
 If markSelected Then
 hostNode.SelectedImageKey = "greencomputersel"
 End If
 End If
 Else
 tree.Nodes.Add("D" & domainName & "\" & recordset("Host Name").value, recordset("Host Name").value, imageKey, imageKey).Tag = "server"
 End If
 Else
 If Not domainNode Is Nothing Then
 If Not domainNode.Nodes.ContainsKey(WK_KEY) Then
 groupNode = domainNode.Nodes.Add(WK_KEY, WK_TEXT)
 groupNode.Tag = WK_KEY
 End If
 If Not domainNode.Nodes.Item(WK_KEY).Nodes.ContainsKey("D" & domainNode.Text & "\" & recordset("Host Name").value) Then
 hostNode = domainNode.Nodes.Item(WK_KEY).Nodes.Add("D" & domainNode.Text & "\" & recordset("Host Name").value, recordset("Host Name").value, imageKey, imageKey)
 hostNode.Checked = (imageKey = "checked")
 hostNode.Tag = "server"
 If markSelected Then
 hostNode.SelectedImageKey = "greencomputersel"
 End If
 End If
 Else
 tree.Nodes.Add("D" & domainName & "\" & recordset("Host Name").value, recordset("Host Name").value, imageKey, imageKey).Tag = "server"
 End If
 End If
 recordset.MoveNext()
 Loop
 End If
 Else
 ' Outside node mode, the whole tree is cleared first, and an empty result leaves one error node
 ' with an empty key.
 tree.Nodes.Clear()
 If recordset.EOF Then
 tree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
 Else
 Do While Not recordset.EOF
 Dim rowServerType As String = recordset("Server Type").value.ToString
 If rowServerType = DC_KEY Then
 ' When a domain node is passed with useNode False, hosts are still grouped under it, even though
 ' the tree itself was cleared.
 If Not domainNode Is Nothing Then
 If Not domainNode.Nodes.ContainsKey(DC_KEY) Then
 groupNode = domainNode.Nodes.Add(DC_KEY, DC_TEXT)
 groupNode.Tag = DC_KEY
 End If
 If Not domainNode.Nodes.Item(DC_KEY).Nodes.ContainsKey("D" & domainNode.Text & "\" & recordset("Host Name").value) Then
 hostNode = domainNode.Nodes.Item(DC_KEY).Nodes.Add("D" & domainNode.Text & "\" & recordset("Host Name").value, recordset("Host Name").value, imageKey, imageKey)
 hostNode.Tag = "server"
 hostNode.Checked = (imageKey = "checked")
 If markSelected Then
 hostNode.SelectedImageKey = "greencomputersel"
 End If
 End If
 Else
 ' Without a domain node, hosts are added at the root, keyed with the resolved domain name, and
 ' duplicate keys are not checked.
 tree.Nodes.Add("D" & domainName & "\" & recordset("Host Name").value, recordset("Host Name").value, imageKey, imageKey).Tag = "server"
 End If
 ElseIf rowServerType = "Server" Then
 If Not domainNode Is Nothing Then
 If Not domainNode.Nodes.ContainsKey(SC_KEY) Then
 groupNode = domainNode.Nodes.Add(SC_KEY, SC_TEXT)
 groupNode.Tag = SC_KEY
 End If
 If Not domainNode.Nodes.Item(SC_KEY).Nodes.ContainsKey("D" & domainNode.Text & "\" & recordset("Host Name").value) Then
 hostNode = domainNode.Nodes.Item(SC_KEY).Nodes.Add("D" & domainNode.Text & "\" & recordset("Host Name").value, recordset("Host Name").value, imageKey, imageKey)
 hostNode.Checked = (imageKey = "checked")
 hostNode.Tag = "server"
 If markSelected Then
 hostNode.SelectedImageKey = "greencomputersel"
 End If
 End If
 Else
 tree.Nodes.Add("D" & domainName & "\" & recordset("Host Name").value, recordset("Host Name").value, imageKey, imageKey).Tag = "server"
 End If
 Else
 If Not domainNode Is Nothing Then
 If Not domainNode.Nodes.ContainsKey(WK_KEY) Then
 groupNode = domainNode.Nodes.Add(WK_KEY, WK_TEXT)
 groupNode.Tag = WK_KEY
 End If
 If Not domainNode.Nodes.Item(WK_KEY).Nodes.ContainsKey("D" & domainNode.Text & "\" & recordset("Host Name").value) Then
 hostNode = domainNode.Nodes.Item(WK_KEY).Nodes.Add("D" & domainNode.Text & "\" & recordset("Host Name").value, recordset("Host Name").value, imageKey, imageKey)
 hostNode.Tag = "server"
 hostNode.Checked = (imageKey = "checked")
 If markSelected Then
 hostNode.SelectedImageKey = "greencomputersel"
 End If
 End If
 Else
 tree.Nodes.Add("D" & domainName & "\" & recordset("Host Name").value, recordset("Host Name").value, imageKey, imageKey).Tag = "server"
 End If
 End If
 recordset.MoveNext()
 Loop
 End If
 End If
' Cleanup is reached on normal completion and, through Resume L0, after any logged error.
L0:
 If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
 CloseRecordset(recordset, True)
 CloseConnection(connection)
 Else
 CloseRecordsetEx(recordset)
 CloseDBConnectionEx(connection)
 ' The discovery objects are closed here only if they are still set, which happens when an error
 ' interrupts the path between opening and releasing them.
 If Not sqlRecordset Is Nothing Then CloseRecordsetEx(sqlRecordset)
 If Not sqlConnection Is Nothing Then CloseDBConnectionEx(sqlConnection)
 End If
 Exit Function
L1:
 ' The error number and description are written to the suite log, labelled with mGlob and the
 ' function name, before control moves on to the cleanup.
 NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomainex")
 Resume L0
 End Function
End Module
End Namespace
