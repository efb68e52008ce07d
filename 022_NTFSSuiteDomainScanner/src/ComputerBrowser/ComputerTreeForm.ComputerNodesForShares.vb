' Fills the computer browser tree with the computers stored for one domain in the suite's back-end
' database, which is either an Access file or a SQL Server table. When the database holds no rows
' for that domain, a COM component is first asked to gather the domain's computers into it, and
' then the rows are read back with a domain filter. In node mode, computers are grouped under
' Domain Controllers, Servers and Workstations children of the domain node, and each gets a share
' placeholder child; otherwise the tree is cleared and filled flat. The normal end and the error
' handler both pass through a shared exit label that closes the connections and recordsets.
Imports NTFSSecurityManagementSuiteCommon

Namespace ComputerBrowser
Partial Friend Class ComputerTreeForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The result flag is set True before any database work and is never changed after that, so
    ''' only an error raised earlier returns False. The domain is taken from domainNode.Text when
    ''' useNodeText is True and a node is given, and from domainName otherwise. New computer nodes
    ''' are ticked only when checkState equals "checked", and markSelected gives them a green
    ''' selected image.
    ''' </summary>
    Private Function LoadComputerNodes(ByRef computerTree As TreeView, ByRef domainNode As TreeNode, ByRef markSelected As Boolean, ByRef checkState As String, Optional ByRef domainName As String = "", Optional ByRef useNodeText As Boolean = True) As Boolean
        ' Any runtime error jumps to Err_Handler, which logs it and resumes at Exit_Label so the
        ' cleanup still runs.
        On Error GoTo Err_Handler

        Dim isFound As Boolean
        Dim result As Boolean
        Dim arkInfo As Object

        Dim connection As Object = Nothing
        Dim computerNode As TreeNode
        Dim groupNode As TreeNode
        Dim recordset As Object = Nothing
        Dim sqlConnection As Object
        Dim sqlRecordset As Object
        Dim hasServers As Boolean
        Dim domain As String
        Dim baseQuery As String
        Dim serverType, serverTypeName As String

        ' The same test is repeated below to choose grouped node mode or the flat tree.
        If (useNodeText = True And Not domainNode Is Nothing) Then domain = domainNode.Text Else domain = domainName

        baseQuery = String.Empty

        sqlConnection = Nothing
        sqlRecordset = Nothing
        isFound = False
        hasServers = False
        ' Only the table name depends on the backend: Access reads tblServers, while SQL Server
        ' puts the configured prefix before MainDBtblServers, so a prefix "X_" gives
        ' [X_MainDBtblServers]. If the backend is neither, baseQuery stays empty.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            baseQuery = "Select * from [tblServers]"
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            baseQuery = "Select * from [" + ADConnectionManager.GetSQLTablesName + "MainDBtblServers]"
        End If
        result = True
        Dim query, databasePath As String
        ' Single quotes in the domain are doubled so the name stays inside the SQL literal; a
        ' domain ab'c becomes 'ab''c'.
        query = baseQuery & " where [Domain Name]='" & Replace(domain, "'", "''") & "'"

        ' IIf evaluates both arguments, so both lookups run; HasData is given the Access list path
        ' or the SQL database name to search.
        databasePath = IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath("NTFSSAMain.lst", True), ADConnectionManager.GetSQLDBName)
        ' An empty result for this domain triggers a discovery pass through the COM component
        ' before the rows are read.
        If mGlob.HasData(query, databasePath) = False Then
            arkInfo = CreateObject("NTFSSecSuiteSupport.ARKInfo")
            arkInfo.ErrorLogFileName = mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                arkInfo.IsMDB = True
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                arkInfo.IsMDB = False
                ' For SQL Server, a recordset is opened with the always false filter 1=2, which
                ' gives the table's columns and no rows, and it is handed to the component through
                ' rsSQLConnct. If it can't be opened, the method returns True at once, loads no
                ' nodes and skips Exit_Label.
                If mGlob.GetSQLRecordSet(sqlConnection,
                                    sqlRecordset,
                                    ADConnectionManager.GetSQLDBName,
                                    "Select * from [" + ADConnectionManager.GetSQLTablesName + "MainDBtblServers] where 1=2") = False Then
                    Return result
                End If
                arkInfo.rsSQLConnct = sqlRecordset
            End If
            ' The domain and the Access list path are passed for either backend; with SQL Server,
            ' IsMDB False and the empty recordset set above go along with them.
            arkInfo.GetComputersInDomain(domain,
                                      mGlob.CurrentPath("NTFSSAMain.lst", True),
                                      0)
            ' The empty recordset and its connection are closed and set to Nothing so that
            ' Exit_Label, which checks for Nothing, doesn't close them again.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                mGlob.CloseRecordsetEx(sqlRecordset)
                mGlob.CloseDBConnectionEx(sqlConnection)
                sqlRecordset = Nothing
                sqlConnection = Nothing
            End If
            arkInfo = Nothing
        End If
        ' The rows are reread with the same domain filter, whether discovery just ran or the data
        ' already existed. Access opens a forward-only, read-only, client-side recordset. For SQL
        ' Server the recordset is opened only if the connection opens, so a failed connection
        ' leaves it Nothing, and the EOF test below then raises an error that goes to the handler.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            connection = CreateObject("ADODB.Connection")
            recordset = CreateObject("ADODB.Recordset")
            mGlob.OpenConnection(connection, mGlob.CurrentPath("NTFSSAMain.lst", True))
            mGlob.OpenRecordSet(recordset, "Select * from tblServers where [Domain Name]='" & Replace(domain, "'", "''") & "'", connection,
                mGlob.CursorTypeEnum.adOpenForwardOnly,
                mGlob.LockTypeEnum.adLockReadOnly,
                mGlob.CursorLocationEnum.adUseClient)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If mGlob.OpenDBConnectionEx(connection, ADConnectionManager.GetSQLDBName) = True Then
                mGlob.OpenRecordsetEx(connection, recordset, "Select * from [" + ADConnectionManager.GetSQLTablesName + "MainDBtblServers] where [Domain Name]='" & Replace(domain, "'", "''") & "'")
            End If
        End If
        ' In node mode the domain node is expected to hold a placeholder child already, which is
        ' either reused for the empty message or removed.
        If useNodeText = True And Not domainNode Is Nothing Then
            ' With no rows, the placeholder's text and icons become the error marker and the
            ' domain node gets the domainerror image.
            If recordset.EOF Then
                domainNode.FirstNode.Text = "No Servers/Workstations found"
                domainNode.ImageKey = "domainerror"
                domainNode.FirstNode.ImageKey = "computererror"
                domainNode.FirstNode.SelectedImageKey = "computererror"
            Else
                ' The first child is removed on the expectation that it is the placeholder, so the
                ' group nodes are added to an otherwise empty domain node.
                domainNode.Nodes(0).Remove()
                Do While Not recordset.EOF
                    ' The type column picks the group: "DC" goes to Domain Controllers, "Server"
                    ' to Servers and any other value to Workstations. Each group node is created,
                    ' keyed DC, SERVER or WKC, only when the first computer needs it, so empty
                    ' groups never appear.
                    serverType = recordset("Server Type").value.ToString
                    If serverType = "DC" Then
                        If Not domainNode Is Nothing Then
                            If Not domainNode.Nodes.ContainsKey("DC") Then
                                groupNode = domainNode.Nodes.Add("DC", "Domain Controllers")
                                groupNode.Tag = "DC"
                            End If
                            ' A computer key joins "D", the domain node text, a backslash and the
                            ' host name, so domain CORP and host FS01 give "DCORP\FS01". An
                            ' existing key is skipped, so a host listed twice gets only one node.
                            If domainNode.Nodes("DC").Nodes.ContainsKey("D" & domainNode.Text & "\" & recordset("Host Name").value) = False Then
                                computerNode = domainNode.Nodes("DC").Nodes.Add("D" & domainNode.Text & "\" & recordset("Host Name").value, recordset("Host Name").value, "unchecked1", "unchecked1")
                                computerNode.Checked = (checkState = "checked")
                                computerNode.Tag = "server"
                                ' A new computer node gets one "#SHARE#" child that reads
                                ' "Searching for shares", with its tag and image key set to that
                                ' same key.
                                If computerNode.Nodes.ContainsKey("#SHARE#") = False Then
                                    computerNode.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                    computerNode.Nodes("#SHARE#").ImageKey = "#SHARE#"
                                End If
                                ' Only the selected image changes; ImageKey stays unchecked1.
                                If markSelected = True Then
                                    computerNode.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            computerTree.Nodes.Add("D" & domain & "\" & recordset("Host Name").value, recordset("Host Name").value, "unchecked1", "unchecked1").Tag = "server"
                        End If
                    ElseIf serverType = "Server" Then
                        If Not domainNode Is Nothing Then
                            ' Same steps as the DC branch, but under the SERVER group.
                            If Not domainNode.Nodes.ContainsKey("SERVER") Then
                                groupNode = domainNode.Nodes.Add("SERVER", "Servers")
                                groupNode.Tag = "SERVER"
                            End If
                            If domainNode.Nodes("SERVER").Nodes.ContainsKey("D" & domainNode.Text & "\" & recordset("Host Name").value) = False Then
                                computerNode = domainNode.Nodes("SERVER").Nodes.Add("D" & domainNode.Text & "\" & recordset("Host Name").value, recordset("Host Name").value, "unchecked1", "unchecked1")
                                computerNode.Checked = (checkState = "checked")
                                computerNode.Tag = "server"
                                If computerNode.Nodes.ContainsKey("#SHARE#") = False Then
                                    computerNode.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                    computerNode.Nodes("#SHARE#").ImageKey = "#SHARE#"
                                End If
                                If markSelected = True Then
                                    computerNode.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            computerTree.Nodes.Add("D" & domain & "\" & recordset("Host Name").value, recordset("Host Name").value, "unchecked1", "unchecked1").Tag = "server"
                        End If
                    Else
                        If Not domainNode Is Nothing Then
                            ' Same steps again, under the WKC group, for every type other than DC
                            ' and Server.
                            If Not domainNode.Nodes.ContainsKey("WKC") Then
                                groupNode = domainNode.Nodes.Add("WKC", "Workstations")
                                groupNode.Tag = "WKC"
                            End If
                            If domainNode.Nodes("WKC").Nodes.ContainsKey("D" & domainNode.Text & "\" & recordset("Host Name").value) = False Then
                                computerNode = domainNode.Nodes("WKC").Nodes.Add("D" & domainNode.Text & "\" & recordset("Host Name").value, recordset("Host Name").value, "unchecked1", "unchecked1")
                                computerNode.Checked = (checkState = "checked")
                                computerNode.Tag = "server"
                                If computerNode.Nodes.ContainsKey("#SHARE#") = False Then
                                    computerNode.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                    computerNode.Nodes("#SHARE#").ImageKey = "#SHARE#"
                                End If
                                If markSelected = True Then
                                    computerNode.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            computerTree.Nodes.Add("D" & domain & "\" & recordset("Host Name").value, recordset("Host Name").value, "unchecked1", "unchecked1").Tag = "server"
                        End If
                    End If
                    recordset.MoveNext()
                Loop
            End If
        Else
            ' In flat mode the whole tree is cleared first, so nodes from any earlier load are
            ' discarded.
            computerTree.Nodes.Clear()
            If recordset.EOF Then
                ' The empty message is a top-level node with an empty key and the domainerror
                ' image.
                computerTree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
            Else
                Do While Not recordset.EOF
                    serverTypeName = recordset("Server Type").value.ToString
                    ' Outside node mode every computer is added flat to the tree, whatever its type.
                    If serverTypeName = "DC" Then
                        If useNodeText = True And Not domainNode Is Nothing Then
                            If Not domainNode.Nodes.ContainsKey("DC") Then
                                groupNode = domainNode.Nodes.Add("DC", "Domain Controllers")
                                groupNode.Tag = "DC"
                            End If
                            If domainNode.Nodes("DC").Nodes.ContainsKey("D" & domainNode.Text & "\" & recordset("Host Name").value) = False Then
                                computerNode = domainNode.Nodes("DC").Nodes.Add("D" & domainNode.Text & "\" & recordset("Host Name").value, recordset("Host Name").value, "unchecked1", "unchecked1")
                                computerNode.Tag = "server"
                                computerNode.Checked = (checkState = "checked")
                                If computerNode.Nodes.ContainsKey("#SHARE#") = False Then
                                    computerNode.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                    computerNode.Nodes("#SHARE#").ImageKey = "#SHARE#"
                                End If
                                If markSelected = True Then
                                    computerNode.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            ' Flat keys use the resolved domain string rather than a node's text,
                            ' so domainName CORP and host PC7 give "DCORP\PC7"; every flat node is
                            ' tagged "server" whatever its type.
                            computerTree.Nodes.Add("D" & domain & "\" & recordset("Host Name").value, recordset("Host Name").value, "unchecked1", "unchecked1").Tag = "server"
                        End If
                    Else
                        If useNodeText = True And Not domainNode Is Nothing Then
                            If Not domainNode.Nodes.ContainsKey("WKC") Then
                                groupNode = domainNode.Nodes.Add("WKC", "Workstations")
                                groupNode.Tag = "WKC"
                            End If
                            If domainNode.Nodes("WKC").Nodes.ContainsKey("D" & domainNode.Text & "\" & recordset("Host Name").value) = False Then
                                computerNode = domainNode.Nodes("WKC").Nodes.Add("D" & domainNode.Text & "\" & recordset("Host Name").value, recordset("Host Name").value, "unchecked1", "unchecked1")
                                computerNode.Tag = "server"
                                computerNode.Checked = (checkState = "checked")
                                If computerNode.Nodes.ContainsKey("#SHARE#") = False Then
                                    computerNode.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                    computerNode.Nodes("#SHARE#").ImageKey = "#SHARE#"
                                End If
                                If markSelected = True Then
                                    computerNode.SelectedImageKey = "greencomputersel"
                                End If
                            End If
                        Else
                            computerTree.Nodes.Add("D" & domain & "\" & recordset("Host Name").value, recordset("Host Name").value, "unchecked1", "unchecked1").Tag = "server"
                        End If
                    End If
                    recordset.MoveNext()
                Loop
            End If
        End If
' Reached after the loops, or through Resume after an error.
Exit_Label:
        ' Cleanup follows the backend: Access uses CloseRecordset and CloseConnection, and any
        ' other backend uses the Ex variants.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            mGlob.CloseRecordset(recordset, True)
            mGlob.CloseConnection(connection)
        Else
            mGlob.CloseRecordsetEx(recordset)
            mGlob.CloseDBConnectionEx(connection)
            ' These are still set only when an error stopped the discovery step before they were
            ' cleared.
            If Not sqlRecordset Is Nothing Then mGlob.CloseRecordsetEx(sqlRecordset)
            If Not sqlConnection Is Nothing Then mGlob.CloseDBConnectionEx(sqlConnection)
        End If
        Return result
Err_Handler:
        ' Logs the error number and description with fixed source labels before cleanup.
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomainexForShares")
        ' Resume clears the error and continues at Exit_Label, so the cleanup runs and the current
        ' result is returned.
        Resume Exit_Label
        Return result
    End Function
End Class
End Namespace
