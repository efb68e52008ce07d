' Fills a Windows Forms TreeView with the computers recorded for one domain, reading them from a
' servers table in either an Access database file or a SQL Server database, depending on the
' configured back end. When the table holds no rows for the domain, a COM helper is first asked to
' enumerate the domain's computers, and the table is then queried again filtered by domain. Rows
' become child nodes grouped under Domain Controllers, Servers or Workstations beneath an existing
' domain node. Without a domain node, they become flat entries at the root of the tree after it is
' cleared. Database objects opened along the way are released in one cleanup block, reached both
' on success and through the error handler, which logs the error and resumes there.
Imports NTFSSecurityManagementSuiteCommon

Namespace ComputerBrowser
    Partial Friend Class ComputerTreeForm
        Inherits Form

        ''' <summary>
        ''' The result is set to True before any loading, so it is False only if an error is raised
        ''' before that assignment; later failures are logged and still return True. imageKey is
        ''' both the normal and selected image of each host node, and when it equals "checked" it
        ''' also ticks the node's checkbox.
        ''' </summary>
        Private Function LoadDomainComputers(ByRef serverTree As TreeView, ByRef domainNode As TreeNode, ByRef markSelection As Boolean, ByRef imageKey As String, Optional ByRef domainText As String = "", Optional ByRef useDomainNode As Boolean = True) As Boolean
            On Error GoTo ErrHandler

            Dim arkInfo As Object
            Dim connection As Object = Nothing
            Dim hostNode As TreeNode, groupNode As TreeNode
            Dim recordset As Object = Nothing
            Dim sqlConnection, sqlRecordset
            Dim domainName As String
            ' A usable domain node supplies the domain name from its caption and gets grouped
            ' children; otherwise domainText is used and hosts are listed flat.
            If useDomainNode And Not domainNode Is Nothing Then
                domainName = domainNode.Text
            Else
                domainName = domainText
            End If
            Dim serverQuery As String = String.Empty
            sqlConnection = Nothing
            sqlRecordset = Nothing
            ' Only the two known back ends set a query; any other value leaves serverQuery empty.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                serverQuery = "Select * from [tblServers]"
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                serverQuery = "Select * from [" & ADConnectionManager.GetSQLTablesName & "MainDBtblServers" & "]"
            End If
            LoadDomainComputers = True
            ' Single quotes in the domain name are doubled so the SQL literal stays valid, for
            ' example O'Neil becomes O''Neil. Because IIf evaluates both branches, CurrentPath and
            ' GetSQLDBName are both called whichever back end is active.
            If mGlob.HasData(serverQuery & " where [Domain Name]='" & Replace(domainName, "'", "''") & "'", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), ADConnectionManager.GetSQLDBName)) = False Then
                arkInfo = CreateObject("NTFSSecSuiteSupport.ARKInfo")
                arkInfo.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    arkInfo.IsMDB = True
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    arkInfo.IsMDB = False
                    ' The condition 1=2 matches no row, so this opens an empty recordset that
                    ' carries only the table's columns, which is then handed to the helper through
                    ' rsSQLConnct. If opening fails, the function returns True without adding any
                    ' node.
                    If mGlob.GetSQLRecordSet(sqlConnection, sqlRecordset, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName & "MainDBtblServers] where 1=2") = False Then
                        Return True
                    End If
                    arkInfo.rsSQLConnct = sqlRecordset
                End If
                ' The .lst path is passed whichever back end is active; the table is queried again
                ' below once this call returns.
                arkInfo.GetComputersInDomain(domainName, CurrentPath("NTFSSAMain.lst", True), 0)
                ' Closing and clearing the SQL objects here keeps the CleanUp block from closing
                ' them a second time.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    mGlob.CloseRecordsetEx(sqlRecordset)
                    mGlob.CloseDBConnectionEx(sqlConnection)
                    sqlRecordset = Nothing
                    sqlConnection = Nothing
                End If
                arkInfo = Nothing
            End If
            Dim tempStr() As String
            ' The table is reopened for the domain, read-only and forward-only for Access. For SQL
            ' Server, a failed connection leaves recordset as Nothing.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                connection = CreateObject("ADODB.Connection")
                recordset = CreateObject("ADODB.Recordset")
                mGlob.OpenConnection(connection, CurrentPath("NTFSSAMain.lst", True))
                mGlob.OpenRecordSet(recordset, "Select * from tblServers where [Domain Name]='" & Replace(domainName, "'", "''") & "'", connection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If mGlob.OpenDBConnectionEx(connection, ADConnectionManager.GetSQLDBName) = True Then
                    tempStr = New String() {"Select * from [", ADConnectionManager.GetSQLTablesName, "MainDBtblServers] where [Domain Name]='", Replace(domainName, "'", "''"), "'"}
                    mGlob.OpenRecordsetEx(connection, recordset, String.Concat(tempStr))
                End If
            End If

            Dim serverType, listServerType As String
            ' The grouped layout expects the domain node's first child to be a placeholder, which
            ' is either relabelled as an error entry or removed.
            If useDomainNode And Not domainNode Is Nothing Then

                ' An empty result turns the placeholder into a visible error entry and switches
                ' both the domain and the placeholder to error images.
                If recordset.EOF Then
                    domainNode.FirstNode.Text = "No Servers/Workstations found"
                    domainNode.ImageKey = "domainerror"
                    domainNode.FirstNode.ImageKey = "computererror"
                    domainNode.FirstNode.SelectedImageKey = "computererror"
                Else
                    domainNode.Nodes(0).Remove()
                    Do While Not recordset.EOF
                        ' Only the exact values "DC" and "Server" get their own groups; any other
                        ' value, including an empty field, falls to Workstations.
                        serverType = recordset("Server Type").value.ToString()
                        If serverType = "DC" Then
                            If Not domainNode Is Nothing Then
                                ' Group nodes are created on first use, so a domain with only
                                ' workstations gets no Domain Controllers or Servers node.
                                If domainNode.Nodes.ContainsKey("DC") = False Then
                                    groupNode = domainNode.Nodes.Add("DC", "Domain Controllers")
                                    groupNode.Tag = "DC"
                                End If
                                ' Host keys join a D prefix, the domain caption, a backslash and
                                ' the host name, so domain CORP with host FS01 gives DCORP\FS01.
                                ' Checking the key first means loading the same domain again adds
                                ' no duplicate host.
                                If domainNode.Nodes("DC").Nodes.ContainsKey("D" & domainNode.Text & "\" & recordset("Host Name").value) = False Then
                                    hostNode = domainNode.Nodes("DC").Nodes.Add("D" & domainNode.Text & "\" & recordset("Host Name").value, recordset("Host Name").value, imageKey, imageKey)
                                    ' The checkbox is ticked exactly when imageKey is "checked".
                                    ' The tag "server" marks every host node, whatever its group.
                                    hostNode.Checked = imageKey = "checked"
                                    hostNode.Tag = "server"
                                    ' markSelection changes only the image shown while the node is
                                    ' selected; the normal image stays imageKey.
                                    If markSelection Then
                                        hostNode.SelectedImageKey = "greencomputersel"
                                    End If
                                End If
                            Else
                                serverTree.Nodes.Add("D" & domainName & "\" & recordset("Host Name").value, recordset("Host Name").value, imageKey, imageKey).Tag = "server"
                            End If
                        ElseIf serverType = "Server" Then
                            If Not domainNode Is Nothing Then
                                If domainNode.Nodes.ContainsKey("SERVER") = False Then
                                    groupNode = domainNode.Nodes.Add("SERVER", "Servers")
                                    groupNode.Tag = "SERVER"
                                End If
                                If domainNode.Nodes("SERVER").Nodes.ContainsKey("D" & domainNode.Text & "\" & recordset("Host Name").value) = False Then
                                    hostNode = domainNode.Nodes("SERVER").Nodes.Add("D" & domainNode.Text & "\" & recordset("Host Name").value, recordset("Host Name").value, imageKey, imageKey)
                                    hostNode.Checked = imageKey = "checked"
                                    hostNode.Tag = "server"
                                    If markSelection Then
                                        hostNode.SelectedImageKey = "greencomputersel"
                                    End If
                                End If
                            Else
                                serverTree.Nodes.Add("D" & domainName & "\" & recordset("Host Name").value, recordset("Host Name").value, imageKey, imageKey).Tag = "server"
                            End If
                        Else
                            If Not domainNode Is Nothing Then
                                If domainNode.Nodes.ContainsKey("WKC") = False Then
                                    groupNode = domainNode.Nodes.Add("WKC", "Workstations")
                                    groupNode.Tag = "WKC"
                                End If
                                If domainNode.Nodes("WKC").Nodes.ContainsKey("D" & domainNode.Text & "\" & recordset("Host Name").value) = False Then
                                    hostNode = domainNode.Nodes("WKC").Nodes.Add("D" & domainNode.Text & "\" & recordset("Host Name").value, recordset("Host Name").value, imageKey, imageKey)
                                    hostNode.Checked = imageKey = "checked"
                                    hostNode.Tag = "server"
                                    If markSelection Then
                                        hostNode.SelectedImageKey = "greencomputersel"
                                    End If
                                End If
                            Else
                                serverTree.Nodes.Add("D" & domainName & "\" & recordset("Host Name").value, recordset("Host Name").value, imageKey, imageKey).Tag = "server"
                            End If
                        End If
                        recordset.MoveNext()
                    Loop
                End If

            Else
                ' The whole tree is cleared first, so each flat load shows one domain's computers.
                serverTree.Nodes.Clear()
                If recordset.EOF Then
                    ' The error entry has an empty key and uses domainerror as its image.
                    serverTree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
                Else
                    Do While Not recordset.EOF
                        listServerType = recordset("Server Type").value.ToString()
                        ' This loop distinguishes only DC, so Server rows fall into the other
                        ' case. The inner test repeats the outer one, which was false here, so
                        ' each row is added at the tree root with the key D, domain name,
                        ' backslash and host name.
                        If listServerType = "DC" Then
                            If useDomainNode And Not domainNode Is Nothing Then
                                If domainNode.Nodes.ContainsKey("DC") = False Then
                                    groupNode = domainNode.Nodes.Add("DC", "Domain Controllers")
                                    groupNode.Tag = "DC"
                                End If
                                If domainNode.Nodes("DC").Nodes.ContainsKey("D" & domainNode.Text & "\" & recordset("Host Name").value) = False Then
                                    hostNode = domainNode.Nodes("DC").Nodes.Add("D" & domainNode.Text & "\" & recordset("Host Name").value, recordset("Host Name").value, imageKey, imageKey)
                                    hostNode.Tag = "server"
                                    hostNode.Checked = imageKey = "checked"
                                    If markSelection Then
                                        hostNode.SelectedImageKey = "greencomputersel"
                                    End If
                                End If
                            Else
                                serverTree.Nodes.Add("D" & domainName & "\" & recordset("Host Name").value, recordset("Host Name").value, imageKey, imageKey).Tag = "server"
                            End If
                        Else
                            If useDomainNode And Not domainNode Is Nothing Then
                                If domainNode.Nodes.ContainsKey("WKC") = False Then
                                    groupNode = domainNode.Nodes.Add("WKC", "Workstations")
                                    groupNode.Tag = "WKC"
                                End If
                                If domainNode.Nodes("WKC").Nodes.ContainsKey("D" & domainNode.Text & "\" & recordset("Host Name").value) = False Then
                                    hostNode = domainNode.Nodes("WKC").Nodes.Add("D" & domainNode.Text & "\" & recordset("Host Name").value, recordset("Host Name").value, imageKey, imageKey)
                                    hostNode.Tag = "server"
                                    hostNode.Checked = imageKey = "checked"
                                    If markSelection Then
                                        hostNode.SelectedImageKey = "greencomputersel"
                                    End If
                                End If
                            Else
                                serverTree.Nodes.Add("D" & domainName & "\" & recordset("Host Name").value, recordset("Host Name").value, imageKey, imageKey).Tag = "server"
                            End If
                        End If
                        recordset.MoveNext()
                    Loop
                End If
            End If

CleanUp:
            ' These objects are still set only when control arrives before they were closed and
            ' cleared, for example through the error handler during enumeration.
            If Not sqlRecordset Is Nothing Then mGlob.CloseRecordsetEx(sqlRecordset)
            If Not sqlConnection Is Nothing Then mGlob.CloseDBConnectionEx(sqlConnection)
            ' The main recordset and connection are closed with the helpers that match the back
            ' end that opened them.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Call CloseRecordset(recordset, True)
                Call CloseConnection(connection)
            Else
                Call CloseRecordsetEx(recordset)
                Call CloseDBConnectionEx(connection)
            End If
            Exit Function
ErrHandler:
            ' The error number and description are logged under the labels shown. Resuming at
            ' CleanUp releases open objects, and the result keeps whatever value it had when the
            ' error occurred.
            WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomainex")
            Resume CleanUp
        End Function

    End Class
End Namespace
