' Fills a WinForms TreeView with a domain's servers and workstations for the users view, reading
' them from the tblADServers table, either in the Access file or in the SQL Server tables.
' FillTreeWithComputersEXForUSERS picks a path from ADConnectionManager.EnumerationMode. Domain
' enumeration hands off to GetComputersInDomainExForUsers. AD mode checks the binding options and
' runs ShowStatusEnumeration before the table is read. Any other mode reads the stored rows as
' they are. AddNodesForUSERS builds the nodes, and the outer routine holds the redraw lock, wait
' cursor and Processing flag around all of it.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    Public Sub FillTreeWithComputersEXForUSERS(ByRef ATTreeView As TreeView, ByRef ANodeDomain As TreeNode, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Cursor.Current = Cursors.WaitCursor
        ATTreeView.Refresh()


        LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)


        Processing = True
        If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
            GetComputersInDomainExForUsers(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)

        ElseIf ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
            Dim ls_DomainName As String = String.Empty


            ' Under a root node, the node's text is the domain name; without one, the caller's
            ' AStr_DomainName is used. AddNodesForUSERS makes the same choice, so both look up the
            ' same rows.
            If ABWithRoot And Not (ANodeDomain Is Nothing) Then
                ls_DomainName = ANodeDomain.Text
            Else
                ls_DomainName = AStr_DomainName
            End If

            Dim lbw_IsLocalBinding As Boolean = False

            ' Only when binding options exist for the domain is a fresh enumeration run; otherwise
            ' the stored rows for that domain are dropped.
            If ADConnectionManager.GetBindingOptions(ls_DomainName, lbw_IsLocalBinding, Nothing, True) = True Then
                ' Clears the enumeration credentials first, so values left from an earlier domain
                ' are not reused if none are found for this one.
                ADConnectionManager.ServerEnumUserName = String.Empty
                ADConnectionManager.ServerEnumPassword = String.Empty
                Dim lbln_is As Boolean = False
                ' Fills the enumeration user name, password and local-binding flag for this
                ' domain; the flag is copied to IsLocalBinding on the next line.
                ADConnectionManager.GetBindingCredentials(ls_DomainName, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, lbln_is)
                ADConnectionManager.IsLocalBinding = lbln_is
                ' Runs the "enumerateex" status enumeration with the credentials and tree
                ' arguments before the table is read into the tree on the next line.
                ADConnectionManager.ShowStatusEnumeration("enumerateex", ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, ADConnectionManager.IsLocalBinding, ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                AddNodesForUSERS(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            Else
                ' Deletes this domain's rows from tblADServers in the Access file. The following
                ' AddNodesForUSERS call then finds no Access rows, so under a root it shows the
                ' "No Servers/Workstations found" state.
                DeleteTableRows("tblADServers", CurrentPath("NTFSSAMain.lst", True), "[Domain Name]=" & Quotes(ls_DomainName))
                AddNodesForUSERS(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)

                ' Reapplies the error text and icons to the domain node and its first child
                ' whenever AddNodesForUSERS left the domain marked "domainerror".
                If Not ANodeDomain Is Nothing AndAlso ANodeDomain.ImageKey = "domainerror" Then
                    ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                    ANodeDomain.ImageKey = "domainerror"
                    ANodeDomain.FirstNode.ImageKey = "computererror"
                    ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                End If

            End If



        Else

            ' Neither enumeration mode: the tree is built only from rows already stored, with the
            ' same error marking afterwards.
            AddNodesForUSERS(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            If Not ANodeDomain Is Nothing AndAlso ANodeDomain.ImageKey = "domainerror" Then
                ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                ANodeDomain.ImageKey = "domainerror"
                ANodeDomain.FirstNode.ImageKey = "computererror"
                ANodeDomain.FirstNode.SelectedImageKey = "computererror"
            End If
        End If


        ' Re-enables the form at the end of the load.
        ATTreeView.FindForm.Enabled = True
        Processing = False
        LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Reads every distinct tblADServers row whose Domain Name matches and turns it into tree
    ''' nodes. Under a domain root, hosts are grouped beneath a DC_KEY or WK_KEY node, created the
    ''' first time a host of that kind appears. Host keys look like "DCORP\SRV1" for domain "CORP"
    ''' and host "SRV1", and a key already present is skipped. Hosts under a root get a placeholder
    ''' child keyed USER_TAG; top-level hosts get none.
    ''' </summary>
    Public Sub AddNodesForUSERS(ByRef ATree As TreeView, ByRef ANodeDomain As TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Dim clsCnt         As Object = Nothing
        Dim clsRS          As Object = Nothing
        Dim lnRet          As Short

        Dim LS_NODE1_TEXT  As String
        Dim LS_NODE2_KEY   As String
        Dim lnn_Node       As TreeNode
        Dim bln_AddToTable As Boolean = False
        Dim str_DomainName As String = String.Empty

        Dim lbln_ret       As Boolean = False

        Try
            If ABWithRoot And Not (ANodeDomain Is Nothing) Then
                str_DomainName = ANodeDomain.Text
            Else
                str_DomainName = AStr_DomainName
            End If

            ' Access uses late-bound ADODB COM objects on the NTFSSAMain.lst file; any other back
            ' end opens its connection through OpenDBConnectionEx.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                clsCnt = CreateObject("ADODB.Connection")
                clsRS = CreateObject("ADODB.Recordset")
                lbln_ret = OpenConnection(clsCnt, CurrentPath("NTFSSAMain.lst", True))
            Else
                lbln_ret = OpenDBConnectionEx(clsCnt, ADConnectionManager.GetSQLDBName)
            End If

            If lbln_ret Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Single quotes are doubled for the SQL literal, so a domain such as O'Brien
                    ' becomes 'O''Brien'. The recordset is forward-only and read-only, which fits
                    ' the single pass below.
                    bln_AddToTable = OpenRecordSet(clsRS, "Select distinct * from tblADServers where [Domain Name]='" & Replace(str_DomainName, "'", "''") & "'", clsCnt, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
                Else
                    ' SQL Server table names are the configured prefix followed by
                    ' "MainDBtblADServers".
                    bln_AddToTable = OpenRecordsetEx(clsCnt, clsRS, "Select distinct * from [" & ADConnectionManager.GetSQLTablesName & "MainDBtblADServers] where [Domain Name]='" & Replace(str_DomainName, "'", "''") & "'")
                End If

                If bln_AddToTable Then
                    lnRet = 0
                    ' Root mode fills the existing domain node in place; the other branch rebuilds
                    ' the whole tree.
                    If ABWithRoot And Not (ANodeDomain Is Nothing) Then

                        ' No rows means the domain's first child is kept and turned into an error
                        ' entry rather than removed.
                        If clsRS.EOF Then
                            ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                            ANodeDomain.ImageKey = "domainerror"
                            ANodeDomain.FirstNode.ImageKey = "computererror"
                            ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                        Else

                            ' Removes the domain's first child before any hosts are added, so the
                            ' host groups become its only children.
                            ANodeDomain.Nodes.Item(0).Remove()
                            While Not clsRS.EOF

                                ' A Server Type equal to DC_KEY puts the host in the domain
                                ' controller group; any other value puts it in the workstation
                                ' group.
                                LS_NODE2_KEY = clsRS("Server Type").value.ToString
                                If LS_NODE2_KEY = DC_KEY Then
                                    If Not ANodeDomain Is Nothing Then

                                        If Not ANodeDomain.Nodes.ContainsKey(DC_KEY) Then
                                            lnn_Node = ANodeDomain.Nodes.Add(DC_KEY, DC_TEXT)
                                            lnn_Node.Tag = DC_KEY
                                        End If
                                        ' The key check stops a host from being added twice when
                                        ' the domain node is filled again.
                                        If Not ANodeDomain Is Nothing And Not ANodeDomain.Nodes.Item(DC_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & clsRS("Host Name").value) Then

                                            lnn_Node = ANodeDomain.Nodes.Item(DC_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & clsRS("Host Name").value, clsRS("Host Name").value, AStr_SelPict, AStr_SelPict)
                                            lnn_Node.Tag = "server"
                                            ' Domain controller hosts get a "Searching for users"
                                            ' placeholder; workstation hosts get a "Searching for
                                            ' shares" placeholder.
                                            lnn_Node.Nodes.Add(USER_TAG, "Searching for users").Tag = USER_TAG
                                            lnn_Node.Nodes.Item(USER_TAG).ImageKey = USER_TAG

                                            If ABWithSelectedPicture = True Then
                                                lnn_Node.SelectedImageKey = "greencomputersel"
                                            End If

                                        End If
                                    Else
                                        ATree.Nodes.Add("D" & str_DomainName & "\" & clsRS("Host Name").value, clsRS("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
                                    End If
                                Else

                                    If Not ANodeDomain Is Nothing Then

                                        ' The workstation group is created once, on the first host
                                        ' that is not of type DC_KEY.
                                        If Not ANodeDomain.Nodes.ContainsKey(WK_KEY) Then
                                            lnn_Node = ANodeDomain.Nodes.Add(WK_KEY, WK_TEXT)
                                            lnn_Node.Tag = WK_KEY
                                        End If

                                        If Not ANodeDomain.Nodes.Item(WK_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & clsRS("Host Name").value) Then

                                            lnn_Node = ANodeDomain.Nodes.Item(WK_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & clsRS("Host Name").value, clsRS("Host Name").value, AStr_SelPict, AStr_SelPict)
                                            lnn_Node.Tag = "server"
                                            lnn_Node.Nodes.Add(USER_TAG, "Searching for shares").Tag = USER_TAG
                                            lnn_Node.Nodes.Item(USER_TAG).ImageKey = USER_TAG
                                            If ABWithSelectedPicture = True Then
                                                lnn_Node.SelectedImageKey = "greencomputersel"
                                            End If
                                        End If
                                    Else
                                        ATree.Nodes.Add("D" & str_DomainName & "\" & clsRS("Host Name").value, clsRS("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
                                    End If
                                End If
                                clsRS.MoveNext()
                            End While
                        End If
                    Else
                        ' Without a root, the whole tree is emptied before it is refilled,
                        ' including any nodes added earlier.
                        ATree.Nodes.Clear()
                        If clsRS.EOF Then
                            ' With no rows, a single top-level node with an empty key and the
                            ' "domainerror" image shows the empty result.
                            ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
                        Else
                            While Not clsRS.EOF
                                ' Same grouping as the root branch, applied to ANodeDomain when
                                ' one was passed without ABWithRoot.
                                LS_NODE1_TEXT = clsRS("Server Type").value.ToString
                                If LS_NODE1_TEXT = DC_KEY Then
                                    If Not ANodeDomain Is Nothing Then

                                        If Not ANodeDomain.Nodes.ContainsKey(DC_KEY) Then
                                            lnn_Node = ANodeDomain.Nodes.Add(DC_KEY, DC_TEXT)
                                            lnn_Node.Tag = DC_KEY
                                        End If
                                        If Not ANodeDomain.Nodes.Item(DC_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & clsRS("Host Name").value) Then

                                            lnn_Node = ANodeDomain.Nodes.Item(DC_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & clsRS("Host Name").value, clsRS("Host Name").value, AStr_SelPict, AStr_SelPict)
                                            lnn_Node.Tag = "server"
                                            lnn_Node.Nodes.Add(USER_TAG, "Searching for shares").Tag = USER_TAG
                                            If ABWithSelectedPicture = True Then
                                                lnn_Node.SelectedImageKey = "greencomputersel"
                                            End If
                                        End If
                                    Else
                                        ' With no domain node, every host is added at the top
                                        ' level, keyed by str_DomainName, with no group and no
                                        ' placeholder child.
                                        ATree.Nodes.Add("D" & str_DomainName & "\" & clsRS("Host Name").value, clsRS("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
                                    End If
                                Else
                                    If Not ANodeDomain Is Nothing Then
                                        If Not ANodeDomain.Nodes.ContainsKey(WK_KEY) Then
                                            lnn_Node = ANodeDomain.Nodes.Add(WK_KEY, WK_TEXT)
                                            lnn_Node.Tag = WK_KEY
                                        End If

                                        If Not ANodeDomain.Nodes.Item(WK_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & clsRS("Host Name").value) Then

                                            lnn_Node = ANodeDomain.Nodes.Item(WK_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & clsRS("Host Name").value, clsRS("Host Name").value, AStr_SelPict, AStr_SelPict)
                                            lnn_Node.Tag = "server"
                                            lnn_Node.Nodes.Add(USER_TAG, "Searching for shares").Tag = USER_TAG
                                            lnn_Node.Nodes.Item(USER_TAG).ImageKey = USER_TAG
                                            If ABWithSelectedPicture = True Then
                                                lnn_Node.SelectedImageKey = "greencomputersel"
                                            End If

                                        End If
                                    Else
                                        ATree.Nodes.Add("D" & str_DomainName & "\" & clsRS("Host Name").value, clsRS("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
                                    End If
                                End If
                                clsRS.MoveNext()
                            End While
                        End If

                    End If
                End If
                ' The recordset is closed only when the connection opened, and always before the
                ' connection is closed.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(clsRS, True)
                Else
                    CloseRecordsetEx(clsRS)
                End If
            End If

            ' The connection is closed whether or not it opened or the query succeeded.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(clsCnt)
            Else
                CloseDBConnectionEx(clsCnt)
            End If

        Catch ex As Exception
            ' Any error stops loading and leaves the nodes added so far in the tree; the objects
            ' are closed and released here.
            Try
                If Not clsRS Is Nothing Then
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(clsRS, True)
                    Else
                        CloseRecordsetEx(clsRS)
                    End If
                End If
            Catch
            End Try
            Try
                If Not clsCnt Is Nothing Then
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseConnection(clsCnt)
                    Else
                        CloseDBConnectionEx(clsCnt)
                    End If
                End If
            Catch
            End Try
            ' Drops the references so the COM objects can be released even after a failed close.
            If Not clsCnt Is Nothing Then clsCnt = Nothing
            If Not clsRS Is Nothing Then clsRS = Nothing
        Finally
        End Try
    End Sub
End Module
End Namespace
