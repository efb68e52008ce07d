' Reads the hosts stored for one domain from the back-end database and adds them as nodes to a
' Windows Forms tree. AddNodes picks the connection and query from
' ADConnectionManager.BackEndDatabase: an ADODB connection to the list file for MS Access, or the
' SQL helpers otherwise. It then walks the rows forward and files each host under a group node
' chosen by its "Server Type" value, creating that group on first use. With a domain node and
' ABWithRoot, the domain node's first child is replaced or turned into an error node; otherwise
' the whole tree is cleared first. The recordset and connection are closed the same
' backend-specific way whether the load succeeds or throws, and exceptions never reach the caller.
Namespace NtfsSecurityReports
Partial Friend Module ReportHelpers

    ''' <summary>
    ''' Node keys are "D" &amp; domain &amp; "\" &amp; host, so re-reading a domain or meeting a
    ''' host twice adds nothing new. AStr_SelPict is used as both image and selected image, and
    ''' ABWithSelectedPicture then swaps the selected image to "greencomputersel". AStr_DomainName
    ''' is only read when the root node is not used.
    ''' </summary>
    Public Sub AddNodes(ByRef ATree As System.Windows.Forms.TreeView, ByRef ANodeDomain As System.Windows.Forms.TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, _
    Optional ByRef AStr_DomainName As String = "", _
    Optional ByRef ABWithRoot As Boolean = True)

        Dim lConnection As Object = Nothing
        Dim lRecordset As Object = Nothing
        Dim lNode As TreeNode
        Dim lTempNode As TreeNode = Nothing
        Dim lho_rs As String
        Dim lstrHasRead As Boolean
        Dim lstrHasOpenDB As Boolean
        Dim ASs As String
        Dim li_NumberOfServers As Short
        Dim lDomainName As String = String.Empty
        ' These flags record how far the load got, so the Catch block closes the recordset only
        ' when a connection was actually opened.
        lstrHasOpenDB = False
        lstrHasRead = False

        Try
            ' Root mode needs both ABWithRoot and a domain node, and then the domain node's Text
            ' wins over AStr_DomainName.
            If ABWithRoot = True And ANodeDomain Is Nothing = False Then
                lDomainName = ANodeDomain.Text
            Else
                lDomainName = AStr_DomainName
            End If


            ' For Access, both ADODB objects are created late-bound here. For SQL, the recordset
            ' is left as Nothing and handed to OpenRecordsetEx further down.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                lConnection = CreateObject("ADODB.Connection")
                lRecordset = CreateObject("ADODB.Recordset")

                lstrHasOpenDB = OpenConnection(lConnection, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSSAMain.lst", True))
            Else
                lstrHasOpenDB = OpenDBConnectionEx(lConnection, NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName())
            End If

            If lstrHasOpenDB = True Then
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Single quotes in the domain are doubled, so O'Brien becomes 'O''Brien'. The
                    ' text from ADConnectionManager.Where() is appended straight after the closing
                    ' quote, so it must be empty or start with its own connector.
                    lstrHasRead = OpenRecordSet(lRecordset, "Select distinct * from tblADServers where [Domain Name]='" & Replace(lDomainName, "'", "''") & "'" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.Where(), lConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
                Else
                    ' The SQL table name is the prefix from GetSQLTablesName followed by
                    ' "MainDBtblADServers", wrapped in brackets.
                    lstrHasRead = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(lConnection, lRecordset, "Select distinct * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & "MainDBtblADServers] where [Domain Name]='" & Replace(lDomainName, "'", "''") & "'" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.Where())
                End If

                If lstrHasRead = True Then
                    li_NumberOfServers = 0


                    If ABWithRoot = True And ANodeDomain Is Nothing = False Then
                        ' EOF on the first read means the domain has no stored hosts. The domain
                        ' node must already hold a child here, because that first child is
                        ' relabelled as the error entry rather than a new node being added.
                        If lRecordset.EOF Then

                            ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                            ANodeDomain.ImageKey = "domainerror"

                            ANodeDomain.FirstNode.ImageKey = "computererror"
                            ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                        Else
                            ' The first child is removed before any group is added, so the error
                            ' relabel above and this removal both act on the same placeholder.
                            ANodeDomain.Nodes(0).Remove()
                            While Not lRecordset.EOF
                                ' The type text picks the group: a value equal to DC_KEY goes to
                                ' the DC group, "Server" goes to the SC group, and any other
                                ' value, empty included, goes to the WK group.
                                ASs = lRecordset("Server Type").value.ToString()

                                If ASs = DC_KEY Then
                                    If ANodeDomain Is Nothing = False Then
                                        If ANodeDomain.Nodes.ContainsKey(DC_KEY) = False Then
                                            ' The group node is keyed by its own constant, so the
                                            ' ContainsKey test finds it again on later rows and
                                            ' only one group of each kind is made per domain node.
                                            lTempNode = ANodeDomain.Nodes.Add(DC_KEY, DC_TEXT)
                                            lTempNode.Tag = DC_KEY
                                        End If
                                        ' For domain "CORP" and host "FS01" the key is
                                        ' "DCORP\FS01". A second row for FS01 fails this test and
                                        ' is skipped, and TreeNodeCollection compares keys without
                                        ' regard to case.
                                        If ANodeDomain Is Nothing = False And ANodeDomain.Nodes(DC_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & lRecordset("Host Name").value) = False Then
                                            lNode = ANodeDomain.Nodes(DC_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & lRecordset("Host Name").value, lRecordset("Host Name").value, AStr_SelPict, AStr_SelPict)
                                            ' In root mode, domain-controller hosts carry DC_KEY
                                            ' as their Tag. The non-root branch and the other
                                            ' groups tag hosts "server", so code reading Tag sees
                                            ' different values depending on mode.
                                            lNode.Tag = DC_KEY
                                            If ABWithSelectedPicture = True Then
                                                lNode.SelectedImageKey = "greencomputersel"
                                            End If
                                        End If
                                    Else
                                        ' Without a domain node, hosts go flat at the tree root,
                                        ' keyed with lDomainName and with no grouping.
                                        ATree.Nodes.Add("D" & lDomainName & "\" & lRecordset("Host Name").value, lRecordset("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
                                    End If
                                Else
                                    If ASs = "Server" Then
                                        If ANodeDomain Is Nothing = False Then
                                            If ANodeDomain.Nodes.ContainsKey(SC_KEY) = False Then
                                                lTempNode = ANodeDomain.Nodes.Add(SC_KEY, SC_TEXT)
                                                lTempNode.Tag = SC_KEY
                                            End If

                                            If ANodeDomain.Nodes(SC_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & lRecordset("Host Name").value) = False Then
                                                lNode = ANodeDomain.Nodes(SC_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & lRecordset("Host Name").value, lRecordset("Host Name").value, AStr_SelPict, AStr_SelPict)
                                                lNode.Tag = "server"
                                                If ABWithSelectedPicture = True Then
                                                    lNode.SelectedImageKey = "greencomputersel"
                                                End If
                                            End If
                                        Else
                                            ATree.Nodes.Add("D" & lDomainName & "\" & lRecordset("Host Name").value, lRecordset("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
                                        End If
                                    Else
                                        If ANodeDomain Is Nothing = False Then
                                            If ANodeDomain.Nodes.ContainsKey(WK_KEY) = False Then
                                                lTempNode = ANodeDomain.Nodes.Add(WK_KEY, WK_TEXT)
                                                lTempNode.Tag = WK_KEY
                                            End If

                                            If ANodeDomain.Nodes(WK_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & lRecordset("Host Name").value) = False Then
                                                lNode = ANodeDomain.Nodes(WK_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & lRecordset("Host Name").value, lRecordset("Host Name").value, AStr_SelPict, AStr_SelPict)
                                                lNode.Tag = "server"
                                                If ABWithSelectedPicture = True Then
                                                    lNode.SelectedImageKey = "greencomputersel"
                                                End If
                                            End If
                                        Else
                                            ATree.Nodes.Add("D" & lDomainName & "\" & lRecordset("Host Name").value, lRecordset("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
                                        End If
                                    End If
                                End If

                                ' The cursor is forward-only, so each row is read once and the
                                ' loop ends at EOF.
                                lRecordset.MoveNext()

                            End While
                        End If
                    Else
                        ' Non-root mode rebuilds from scratch, removing every existing node in the
                        ' tree, including a passed domain node that was part of it.
                        ATree.Nodes.Clear()
                        If lRecordset.EOF Then
                            ' An empty key is used, so this lone error node is reachable only by
                            ' position, with "domainerror" as its image.
                            ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
                        Else
                            While Not lRecordset.EOF
                                lho_rs = lRecordset("Server Type").value.ToString()

                                ' Same three-way grouping as the root branch. Hosts go under
                                ' ANodeDomain when one was passed, and otherwise sit flat at the
                                ' tree root.
                                If lho_rs = DC_KEY Then
                                    If ANodeDomain Is Nothing = False Then
                                        If ANodeDomain.Nodes.ContainsKey(DC_KEY) = False Then
                                            lTempNode = ANodeDomain.Nodes.Add(DC_KEY, DC_TEXT)
                                            lTempNode.Tag = DC_KEY
                                        End If

                                        ' Existing keys are skipped here too, so repeated rows for
                                        ' one host produce a single node.
                                        If ANodeDomain.Nodes(DC_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & lRecordset("Host Name").value) = False Then
                                            lNode = ANodeDomain.Nodes(DC_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & lRecordset("Host Name").value, lRecordset("Host Name").value, AStr_SelPict, AStr_SelPict)
                                            lNode.Tag = "server"
                                            If ABWithSelectedPicture = True Then
                                                lNode.SelectedImageKey = "greencomputersel"
                                            End If
                                        End If
                                    Else
                                        ' These flat root nodes use lDomainName in their key,
                                        ' which came from AStr_DomainName because root mode was
                                        ' not taken.
                                        ATree.Nodes.Add("D" & lDomainName & "\" & lRecordset("Host Name").value, lRecordset("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
                                    End If
                                Else
                                    If lho_rs = "Server" Then
                                        If ANodeDomain Is Nothing = False Then
                                            If ANodeDomain.Nodes.ContainsKey(SC_KEY) = False Then
                                                lTempNode = ANodeDomain.Nodes.Add(SC_KEY, SC_TEXT)
                                                lTempNode.Tag = SC_KEY
                                            End If

                                            If ANodeDomain.Nodes(SC_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & lRecordset("Host Name").value) = False Then
                                                lNode = ANodeDomain.Nodes(SC_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & lRecordset("Host Name").value, lRecordset("Host Name").value, AStr_SelPict, AStr_SelPict)
                                                lNode.Tag = "server"
                                                If ABWithSelectedPicture = True Then
                                                    lNode.SelectedImageKey = "greencomputersel"
                                                End If
                                            End If
                                        Else
                                            ATree.Nodes.Add("D" & lDomainName & "\" & lRecordset("Host Name").value, lRecordset("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
                                        End If
                                    Else
                                        If ANodeDomain Is Nothing = False Then
                                            If ANodeDomain.Nodes.ContainsKey(WK_KEY) = False Then
                                                lTempNode = ANodeDomain.Nodes.Add(WK_KEY, WK_TEXT)
                                                lTempNode.Tag = WK_KEY
                                            End If

                                            If ANodeDomain.Nodes(WK_KEY).Nodes.ContainsKey("D" & ANodeDomain.Text & "\" & lRecordset("Host Name").value) = False Then
                                                lNode = ANodeDomain.Nodes(WK_KEY).Nodes.Add("D" & ANodeDomain.Text & "\" & lRecordset("Host Name").value, lRecordset("Host Name").value, AStr_SelPict, AStr_SelPict)
                                                lNode.Tag = "server"
                                                If ABWithSelectedPicture = True Then
                                                    lNode.SelectedImageKey = "greencomputersel"
                                                End If
                                            End If
                                        Else
                                            ATree.Nodes.Add("D" & lDomainName & "\" & lRecordset("Host Name").value, lRecordset("Host Name").value, AStr_SelPict, AStr_SelPict).Tag = "server"
                                        End If
                                    End If
                                End If

                                ' Advancing here is required; without it the While loop would
                                ' never reach EOF.
                                lRecordset.MoveNext()
                            End While
                        End If
                    End If

                End If

                ' The recordset is closed only inside the opened-connection branch, by the helper
                ' matching the backend that opened it.
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(lRecordset, True)
                Else
                    CloseRecordsetEx(lRecordset)
                End If
            End If

            ' The connection close runs even when opening failed, so the close helpers are
            ' expected to cope with a connection that never opened.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(lConnection)
            Else
                CloseDBConnectionEx(lConnection)
            End If
        Catch ex As Exception
            ' Cleanup is wrapped in its own Try so a failing close cannot escape. The original
            ' exception is not rethrown either, so the caller gets no signal and the tree may be
            ' left half-filled.
            Try
                ' lstrHasOpenDB guards the recordset close because, on the SQL path, no recordset
                ' exists before the connection opens.
                If lstrHasOpenDB = True Then
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseRecordset(lRecordset, True)
                    Else
                        CloseRecordsetEx(lRecordset)
                    End If
                End If
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(lConnection)
                Else
                    CloseDBConnectionEx(lConnection)
                End If
            Catch
            End Try
            ' Both references are dropped after cleanup, so no late-bound COM object is held by
            ' this method afterwards.
            If lConnection Is Nothing = False Then
                lConnection = Nothing
            End If
            If lRecordset Is Nothing = False Then
                lRecordset = Nothing
            End If
        Finally

        End Try
    End Sub
End Module
End Namespace
