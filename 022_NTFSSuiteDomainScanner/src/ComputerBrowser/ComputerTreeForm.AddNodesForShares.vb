' Fills a Windows Forms TreeView with the computers recorded for one domain in the AD servers
' table. It reads them from an MS Access file or a SQL database, depending on the configured back
' end. The single shared method opens a connection, runs a filtered query, then walks the
' recordset once, building nodes either grouped under a given domain node or flat at the tree's
' top level. The recordset and connection are closed on both the normal path and the exception
' path, and the back-end choice is re-read from ADConnectionManager at every open and close.
Namespace ComputerBrowser
Partial Friend Class ComputerTreeForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The mode is chosen by ABWithRoot together with ANodeDomain. When both are set, hosts go into
    ''' "DC", "SERVER" or "WKC" group nodes beneath ANodeDomain, and the domain name comes from that
    ''' node's text. Otherwise the whole tree is cleared, hosts are added flat, and AStr_DomainName
    ''' is used. AStr_SelPict is not read here. Errors are swallowed, so a caller only sees what the
    ''' tree holds afterwards.
    ''' </summary>
    Public Shared Sub AddNodesForShares(ByRef ATree As TreeView, ByRef ANodeDomain As TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)

        ' The recordset is only queried and closed when this becomes True.
        Dim blnopenconnection As Boolean
        Dim StrServerType As String
        Dim oServers As Object = New Object
        Dim ConnLocal As Object = Nothing
        Dim rslocal As Object = Nothing
        Dim NodAdd As TreeNode
        Dim NodRoot As TreeNode
        Dim TotalShares As Short
        Dim StrDomainName As String = String.Empty

        blnopenconnection = False

        Dim blnValid As Boolean = False

        Try


            ' Grouped mode needs both conditions; for example, ABWithRoot True with ANodeDomain
            ' Nothing falls back to the passed-in name.
            If ABWithRoot = True And ANodeDomain Is Nothing = False Then
                StrDomainName = ANodeDomain.Text
            Else
                StrDomainName = AStr_DomainName
            End If

            ' For Access, late-bound ADODB connection and recordset objects are created here, and
            ' the connection opens the NTFSSAMain.lst file resolved by CurrentPath.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess Then

                ConnLocal = CreateObject("ADODB.Connection")
                rslocal = CreateObject("ADODB.Recordset")
                blnopenconnection = NTFSSecurityManagementSuiteCommon.mGlob.OpenConnection(ConnLocal, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSSAMain.lst", True))
            Else
                ' The SQL path opens the database named by GetSQLDBName and creates no recordset
                ' object here.
                blnopenconnection = NTFSSecurityManagementSuiteCommon.mGlob.OpenDBConnectionEx(ConnLocal, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName())
            End If
            If blnopenconnection Then

                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess Then
                    ' Single quotes in the domain name are doubled so the name stays one SQL
                    ' literal: O'Brien becomes 'O''Brien'. Whatever ADConnectionManager.Where()
                    ' returns is appended right after that literal, so it has to be empty or
                    ' continue the WHERE clause.
                    blnValid = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordSet(rslocal, "Select distinct * from tblADServers" & " where [Domain Name]='" & Replace(StrDomainName, "'", "''") & "'" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.Where(), ConnLocal, NTFSSecurityManagementSuiteCommon.mGlob.CursorTypeEnum.adOpenForwardOnly, NTFSSecurityManagementSuiteCommon.mGlob.LockTypeEnum.adLockReadOnly, NTFSSecurityManagementSuiteCommon.mGlob.CursorLocationEnum.adUseClient)
                Else
                    ' The SQL Server table name is GetSQLTablesName() followed by
                    ' MainDBtblADServers, bracketed, with the same quoting and appended filter as
                    ' the Access query.
                    blnValid = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(ConnLocal, rslocal, "Select distinct * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "MainDBtblADServers] where [Domain Name]='" & Replace(StrDomainName, "'", "''") & "'" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.Where())
                End If


                ' A failed query leaves the tree untouched; control goes straight on to closing
                ' the recordset and connection.
                If blnValid Then
                    TotalShares = 0


                    ' This is the same test that chose the domain name, so here StrDomainName
                    ' equals ANodeDomain.Text.
                    If ABWithRoot = True And ANodeDomain Is Nothing = False Then

                        ' An empty result reuses the domain node's existing first child as the
                        ' message node, so this branch expects ANodeDomain to already hold at
                        ' least one child.
                        If rslocal.EOF Then
                            ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                            ANodeDomain.ImageKey = "domainerror"
                            ANodeDomain.FirstNode.ImageKey = "computererror"
                            ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                        Else
                            ' With rows present, the first child is removed before any group is
                            ' added, so a placeholder child there does not remain beside the new
                            ' groups.
                            ANodeDomain.Nodes(0).Remove()

                            While Not rslocal.EOF


                                ' Server Type picks the group: "DC" goes to Domain Controllers,
                                ' "Server" to Servers, and any other value, an empty one included,
                                ' to Workstations.
                                StrServerType = rslocal("Server Type").value.ToString

                                If StrServerType = "DC" Then

                                    If ANodeDomain Is Nothing = False Then

                                        ' A group node is created the first time a host of its
                                        ' type appears, keyed and tagged with the same string, so
                                        ' a type with no hosts never gets a group.
                                        If ANodeDomain.Nodes.ContainsKey("DC") = False Then
                                            NodRoot = ANodeDomain.Nodes.Add("DC", "Domain Controllers")
                                            NodRoot.Tag = "DC"
                                        End If


                                        ' Host keys are "D", the domain node text, a backslash and
                                        ' the host name; domain CORP and host FS01 give
                                        ' "DCORP\FS01". A key already in the group skips the row,
                                        ' so duplicate rows and repeated calls add no second node.
                                        If ANodeDomain Is Nothing = False And ANodeDomain.Nodes("DC").Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & rslocal("Host Name").value) = False Then
                                            NodAdd = ANodeDomain.Nodes("DC").Nodes.Add("D" & ANodeDomain.Text & "\" & rslocal("Host Name").value, rslocal("Host Name").value, "unchecked1", "unchecked1")
                                            NodAdd.Tag = "server"

                                            ' Each new host gets one child keyed "#SHARE#" with
                                            ' the text "Searching for shares", so the node can be
                                            ' expanded before any shares are known.
                                            If Not NodAdd.Nodes.ContainsKey("#SHARE#") Then
                                                NodAdd.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                                NodAdd.Nodes("#SHARE#").ImageKey = "#SHARE#"
                                            End If

                                            ' Without the flag, the selected image stays
                                            ' "unchecked1", as set by the Add call.
                                            If ABWithSelectedPicture = True Then
                                                NodAdd.SelectedImageKey = "greencomputersel"
                                            End If
                                        End If

                                    Else

                                        NodAdd = ATree.Nodes.Add("D" & StrDomainName & "\" & rslocal("Host Name").value, rslocal("Host Name").value, "unchecked1", "unchecked1")
                                        NodAdd.Tag = "server"

                                    End If

                                ElseIf StrServerType = "Server" Then

                                    If ANodeDomain Is Nothing = False Then

                                        ' Same steps as the DC branch, with the "SERVER" group
                                        ' shown as "Servers".
                                        If ANodeDomain.Nodes.ContainsKey("SERVER") = False Then
                                            NodRoot = ANodeDomain.Nodes.Add("SERVER", "Servers")
                                            NodRoot.Tag = "SERVER"
                                        End If

                                        If ANodeDomain.Nodes("SERVER").Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & rslocal("Host Name").value) = False Then
                                            NodAdd = ANodeDomain.Nodes("SERVER").Nodes.Add("D" & ANodeDomain.Text & "\" & rslocal("Host Name").value, rslocal("Host Name").value, "unchecked1", "unchecked1")
                                            NodAdd.Tag = "server"

                                            If Not NodAdd.Nodes.ContainsKey("#SHARE#") Then
                                                NodAdd.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                                NodAdd.Nodes("#SHARE#").ImageKey = "#SHARE#"
                                            End If

                                            If ABWithSelectedPicture = True Then
                                                NodAdd.SelectedImageKey = "greencomputersel"
                                            End If
                                        End If

                                    Else

                                        NodAdd = ATree.Nodes.Add("D" & StrDomainName & "\" & rslocal("Host Name").value, rslocal("Host Name").value, "unchecked1", "unchecked1")
                                        NodAdd.Tag = "server"

                                    End If

                                Else

                                    ' Every remaining type lands in the "WKC" group, shown as
                                    ' "Workstations".
                                    If ANodeDomain Is Nothing = False Then

                                        If ANodeDomain.Nodes.ContainsKey("WKC") = False Then
                                            NodRoot = ANodeDomain.Nodes.Add("WKC", "Workstations")
                                            NodRoot.Tag = "WKC"
                                        End If


                                        If ANodeDomain.Nodes("WKC").Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & rslocal("Host Name").value) = False Then
                                            NodAdd = ANodeDomain.Nodes("WKC").Nodes.Add("D" & ANodeDomain.Text & "\" & rslocal("Host Name").value, rslocal("Host Name").value, "unchecked1", "unchecked1")
                                            NodAdd.Tag = "server"

                                            If Not NodAdd.Nodes.ContainsKey("#SHARE#") Then
                                                NodAdd.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                                NodAdd.Nodes("#SHARE#").ImageKey = "#SHARE#"
                                            End If

                                            If ABWithSelectedPicture = True Then
                                                NodAdd.SelectedImageKey = "greencomputersel"
                                            End If
                                        End If

                                    Else

                                        NodAdd = ATree.Nodes.Add("D" & StrDomainName & "\" & rslocal("Host Name").value, rslocal("Host Name").value, "unchecked1", "unchecked1")
                                        NodAdd.Tag = "server"

                                    End If

                                End If

                                rslocal.MoveNext()
                            End While
                        End If

                    Else
                        ' Flat mode starts from an empty tree: all existing top-level nodes go,
                        ' even when the query then returns no rows.
                        ATree.Nodes.Clear()

                        If rslocal.EOF Then
                            ' No rows leaves a single top-level node with an empty key, the
                            ' message text and the "domainerror" image.
                            ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
                        Else

                            While Not rslocal.EOF

                                StrServerType = rslocal("Server Type").value.ToString
                                ' Without a root every host is added flat to the tree, whatever
                                ' its type.
                                If StrServerType = "DC" Then

                                    If ABWithRoot = True And ANodeDomain Is Nothing = False Then

                                        If ANodeDomain.Nodes.ContainsKey("DC") = False Then
                                            NodRoot = ANodeDomain.Nodes.Add("DC", "Domain Controllers")
                                            NodRoot.Tag = "DC"
                                        End If

                                        If ANodeDomain.Nodes("DC").Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & rslocal("Host Name").value) = False Then
                                            NodAdd = ANodeDomain.Nodes("DC").Nodes.Add("D" & ANodeDomain.Text & "\" & rslocal("Host Name").value, rslocal("Host Name").value, "unchecked1", "unchecked1")
                                            NodAdd.Tag = "server"

                                            If Not NodAdd.Nodes.ContainsKey("#SHARE#") Then
                                                NodAdd.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                                NodAdd.Nodes("#SHARE#").ImageKey = "#SHARE#"
                                            End If

                                            If ABWithSelectedPicture = True Then
                                                NodAdd.SelectedImageKey = "greencomputersel"
                                            End If
                                        End If

                                    Else

                                        ' Flat nodes use StrDomainName in the key, for example
                                        ' "DCORP\FS01", and get neither the "#SHARE#" child nor
                                        ' the selected-picture change. The key is not checked
                                        ' first, so every row adds a node.
                                        NodAdd = ATree.Nodes.Add("D" & StrDomainName & "\" & rslocal("Host Name").value, rslocal("Host Name").value, "unchecked1", "unchecked1")
                                        NodAdd.Tag = "server"

                                    End If

                                Else

                                    ' In this loop every non-DC type, "Server" included, takes
                                    ' this branch, since there is no separate Server case.
                                    If ABWithRoot = True And ANodeDomain Is Nothing = False Then

                                        If ANodeDomain.Nodes.ContainsKey("WKC") = False Then
                                            NodRoot = ANodeDomain.Nodes.Add("WKC", "Workstations")
                                            NodRoot.Tag = "WKC"
                                        End If

                                        If ANodeDomain.Nodes("WKC").Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & rslocal("Host Name").value) = False Then
                                            NodAdd = ANodeDomain.Nodes("WKC").Nodes.Add("D" & ANodeDomain.Text & "\" & rslocal("Host Name").value, rslocal("Host Name").value, "unchecked1", "unchecked1")
                                            NodAdd.Tag = "server"

                                            If Not NodAdd.Nodes.ContainsKey("#SHARE#") Then
                                                NodAdd.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                                NodAdd.Nodes("#SHARE#").ImageKey = "#SHARE#"
                                            End If

                                            If ABWithSelectedPicture = True Then
                                                NodAdd.SelectedImageKey = "greencomputersel"
                                            End If
                                        End If

                                    Else

                                        NodAdd = ATree.Nodes.Add("D" & StrDomainName & "\" & rslocal("Host Name").value, rslocal("Host Name").value, "unchecked1", "unchecked1")
                                        NodAdd.Tag = "server"

                                    End If

                                End If

                                rslocal.MoveNext()
                            End While
                        End If

                    End If
                End If


                ' The recordset is closed with the helper matching the back end, whether or not
                ' the query succeeded, but only when the connection opened.
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess Then
                    NTFSSecurityManagementSuiteCommon.mGlob.CloseRecordset(rslocal, True)
                Else
                    NTFSSecurityManagementSuiteCommon.mGlob.CloseRecordsetEx(rslocal)
                End If
            End If

            ' The connection is closed even when opening reported failure, again through the
            ' helper for the current back end.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess Then
                NTFSSecurityManagementSuiteCommon.mGlob.CloseConnection(ConnLocal)
            Else
                NTFSSecurityManagementSuiteCommon.mGlob.CloseDBConnectionEx(ConnLocal)
            End If

        Catch ex As System.Exception

            ' The recordset and connection are closed and the references dropped here. No error
            ' is reported to the caller.
            If rslocal Is Nothing = False Then
                ' Each close sits in its own empty Try, so a failure closing the recordset still
                ' lets the connection be closed.
                Try
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess Then
                        NTFSSecurityManagementSuiteCommon.mGlob.CloseRecordset(rslocal, True)
                    Else
                        NTFSSecurityManagementSuiteCommon.mGlob.CloseRecordsetEx(rslocal)
                    End If
                Catch
                End Try
                rslocal = Nothing
            End If

            If ConnLocal Is Nothing = False Then
                Try
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess Then
                        NTFSSecurityManagementSuiteCommon.mGlob.CloseConnection(ConnLocal)
                    Else
                        NTFSSecurityManagementSuiteCommon.mGlob.CloseDBConnectionEx(ConnLocal)
                    End If
                Catch
                End Try
                ' Clearing the reference after the attempted close holds even when that close
                ' itself threw.
                ConnLocal = Nothing
            End If

        Finally

        End Try

    End Sub

End Class
End Namespace
