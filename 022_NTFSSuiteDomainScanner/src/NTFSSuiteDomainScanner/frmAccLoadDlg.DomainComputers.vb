' Fills a TreeView with the computers of one domain, read from a servers table held either in a
' local Access file or in SQL Server, depending on the configured backend. If that table has no
' rows for the domain yet, a COM component is first asked to enumerate the domain's computers and
' store them, and the rows are then read back. Under a parent domain node, computers are grouped
' under type nodes (domain controller, server, workstation), and each gets a placeholder child for
' its shares. Without a parent node, the tree is cleared and the computers are added flat. Errors
' are logged and then jump to a shared cleanup that closes the recordsets and connections.
Option Strict Off
Option Explicit On

Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSuiteDomainScanner
Partial Public Class frmAccLoadDlg
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The result is set to True before any database work, so it stays True after later errors and
    ''' after the early exit in the SQL populate step. It is False only if an error is raised before
    ''' that point.
    ''' </summary>
    Private Function LoadDomainComputers(ByRef tvwTarget As TreeView, ByRef parentNode As TreeNode, ByRef highlightNode As Boolean, ByRef checkState As String, Optional ByRef strDomain As String = "", Optional ByRef useParentNode As Boolean = True) As Boolean
        ' Any runtime error jumps to ErrorHandler1, which logs it and resumes at the ErrorHandler
        ' label, so cleanup runs on both the normal and the failing path.
        On Error GoTo ErrorHandler1
        Dim new_child As TreeNode
        Dim typenode As TreeNode
        ' These have no declared type, so they are late-bound Objects; with Option Strict Off,
        ' members such as EOF, MoveNext and field access are resolved at run time.
        Dim pConnection = Nothing
        Dim pRecordset = Nothing
        Dim pRecordConnection As Object
        Dim domainName As String
        ' The parent node's text is used as the domain name only when useParentNode is set and a
        ' parent node exists; otherwise strDomain is used.
        If (useParentNode And parentNode IsNot Nothing) Then
            domainName = parentNode.Text
        Else
            domainName = strDomain
        End If
        Dim strQuery As String = String.Empty
        ' The populate-step connection and recordset start as Nothing so that the final cleanup
        ' can be handed them even when that step never opened them.
        pRecordConnection = Nothing
        Dim pRecord As Object
        pRecord = Nothing
        Dim blnFound As Boolean = False
        Dim UsemdbLocal As Boolean = False
        ' Under SQL Server the table name carries a prefix from GetSQLTablesName, so the same
        ' logical table can be addressed in a shared database.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strQuery = "Select * from [tblServers]"
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then 'SQL Server
            strQuery = "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers]"
        End If
        LoadDomainComputers = True

        ' Single quotes are doubled for the SQL literal, so a domain named O'Hare becomes
        ' 'O''Hare'.
        Dim SQLqueryGET As String = strQuery & " where [Domain Name]='" & Replace(domainName, "'", "''") & "'"

        Dim objARKInfo As Object
        ' HasData is passed the Access file path or the SQL database name, matching the backend.
        ' Enumeration runs only when the domain has no stored rows, so later calls for the same
        ' domain reuse the stored list.
        If Not (mGlob.HasData(SQLqueryGET, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath("NTFSSAMain.lst"), ADConnectionManager.GetSQLDBName()))) Then
            objARKInfo = CreateObject("NTFSSecSuiteSupport.ARKInfo")
            objARKInfo.ErrorLogFileName = mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objARKInfo.IsMDB = True
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then 'SQL Server
                objARKInfo.IsMDB = False
                ' The condition 1=2 matches no rows; the empty recordset only gives the component
                ' a handle on the servers table to write into. If opening it fails, the function
                ' returns at once.
                If Not (mGlob.GetSQLRecordSet(pRecordConnection, pRecord, ADConnectionManager.GetSQLDBName(), "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers] where 1=2")) Then Exit Function
                objARKInfo.rsSQLConnct = pRecord
            End If
            ' The Access file path is passed on both backends; which store is written to is
            ' decided by IsMDB and rsSQLConnct set above.
            Call objARKInfo.GetComputersInDomain(domainName, mGlob.CurrentPath("NTFSSAMain.lst"), 0)
            ' Only the SQL branch opened pRecord and pRecordConnection, so only it closes them.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' Only the SQL branch opened pRecord and pRecordConnection, so only it closes them
                ' here.
                mGlob.CloseRecordsetEx(pRecord)
                mGlob.CloseDBConnectionEx(pRecordConnection)
            End If
            objARKInfo = Nothing
        End If
        ' The rows are read again after any population step, so newly enumerated computers are
        ' included. The Access read uses a forward-only, read-only, client-side cursor.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            pConnection = CreateObject("ADODB.Connection")
            pRecordset = CreateObject("ADODB.Recordset")
            Call mGlob.OpenConnection(pConnection, mGlob.CurrentPath("NTFSSAMain.lst"))
            Call mGlob.OpenRecordSet(pRecordset, "Select * from tblServers where [Domain Name]='" & Replace(domainName, "'", "''") & "'", pConnection, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then 'SQL Server
            ' The recordset is opened only if the connection succeeds; otherwise pRecordset stays
            ' Nothing, and the first EOF check raises an error that goes to the handler.
            If mGlob.OpenDBConnectionEx(pConnection, ADConnectionManager.GetSQLDBName()) Then
                mGlob.OpenRecordsetEx(pConnection, pRecordset, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers] where [Domain Name]='" & Replace(domainName, "'", "''") & "'")
            End If
        End If
        Dim servertype As String

        If (useParentNode And parentNode IsNot Nothing) Then
            ' An empty result reuses the parent's existing first child as a message node and
            ' switches the parent and that child to error images. This expects the parent to
            ' already hold at least one child.
            If pRecordset.EOF Then
                parentNode.FirstNode.Text = "No Servers/Workstations found"
                parentNode.ImageKey = "domainerror"
                parentNode.FirstNode.ImageKey = "computererror"
                parentNode.FirstNode.SelectedImageKey = "computererror"
            Else
                ' The existing first child is removed before real entries are added, so it is not
                ' left beside them.
                parentNode.Nodes(0).Remove()
                While Not pRecordset.EOF
                    ' Any type text other than DC_KEY or "Server", including an empty value, falls
                    ' through to the workstation group.
                    servertype = pRecordset("Server Type").value.ToString

                    If servertype = DC_KEY Then
                        If parentNode IsNot Nothing Then
                            ' The group node is created on the first computer of its type and
                            ' keyed by DC_KEY, so later rows find and reuse it.
                            If Not parentNode.Nodes.ContainsKey(DC_KEY) Then
                                typenode = parentNode.Nodes.Add(DC_KEY, DC_TEXT)
                                typenode.Tag = DC_KEY
                            End If
                            ' The key is "D" + domain + "\" + host; for domain CORP and host SRV1
                            ' it is "DCORP\SRV1". A host already present under this group is
                            ' skipped, so reloading a domain adds no duplicates.
                            If (Not (parentNode.Nodes(DC_KEY).Nodes.ContainsKey("D" + parentNode.Text + "\" & pRecordset("Host Name").value))) Then
                                new_child = parentNode.Nodes(DC_KEY).Nodes.Add("D" + parentNode.Text + "\" & pRecordset("Host Name").value, pRecordset("Host Name").value, "unchecked1", "unchecked1")
                                ' Only the exact string "checked" checks the node; any other value
                                ' leaves it unchecked.
                                new_child.Checked = (checkState = "checked")
                                new_child.Tag = "server"
                                ' A freshly added node has no children, so this always adds the
                                ' "Searching for shares" placeholder, which gives the node an
                                ' expand marker before its shares are known.
                                If Not (new_child.Nodes.ContainsKey(SHARE_TAG)) Then
                                    new_child.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
                                    new_child.Nodes(SHARE_TAG).ImageKey = SHARE_TAG
                                End If
                                ' highlightNode changes only the selected-state image, not the
                                ' normal one.
                                If highlightNode Then new_child.SelectedImageKey = "greencomputersel"
                            End If
                        Else
                            tvwTarget.Nodes.Add("D" + domainName + "\" & pRecordset("Host Name").value, pRecordset("Host Name").value, "unchecked1", "unchecked1").Tag = "server" 'add new node here
                        End If
                    ElseIf servertype = "Server" Then
                        If parentNode IsNot Nothing Then
                            If Not parentNode.Nodes.ContainsKey(SC_KEY) Then
                                typenode = parentNode.Nodes.Add(SC_KEY, SC_TEXT)
                                typenode.Tag = SC_KEY
                            End If
                            If (Not (parentNode.Nodes(SC_KEY).Nodes.ContainsKey("D" + parentNode.Text + "\" & pRecordset("Host Name").value))) Then
                                new_child = parentNode.Nodes(SC_KEY).Nodes.Add("D" + parentNode.Text + "\" & pRecordset("Host Name").value, pRecordset("Host Name").value, "unchecked1", "unchecked1")
                                new_child.Checked = (checkState = "checked")
                                new_child.Tag = "server"
                                If Not (new_child.Nodes.ContainsKey(SHARE_TAG)) Then
                                    new_child.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
                                    new_child.Nodes(SHARE_TAG).ImageKey = SHARE_TAG
                                End If
                                If highlightNode Then new_child.SelectedImageKey = "greencomputersel"
                            End If
                        Else
                            tvwTarget.Nodes.Add("D" + domainName + "\" & pRecordset("Host Name").value, pRecordset("Host Name").value, "unchecked1", "unchecked1").Tag = "server" 'add new node here
                        End If
                    Else
                        If parentNode IsNot Nothing Then
                            If Not parentNode.Nodes.ContainsKey(WK_KEY) Then
                                typenode = parentNode.Nodes.Add(WK_KEY, WK_TEXT)
                                typenode.Tag = WK_KEY
                            End If
                            If (Not (parentNode.Nodes(WK_KEY).Nodes.ContainsKey("D" + parentNode.Text + "\" & pRecordset("Host Name").value))) Then
                                new_child = parentNode.Nodes(WK_KEY).Nodes.Add("D" + parentNode.Text + "\" & pRecordset("Host Name").value, pRecordset("Host Name").value, "unchecked1", "unchecked1")
                                new_child.Checked = (checkState = "checked")
                                new_child.Tag = "server"
                                If Not (new_child.Nodes.ContainsKey(SHARE_TAG)) Then
                                    new_child.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
                                    new_child.Nodes(SHARE_TAG).ImageKey = SHARE_TAG
                                End If
                                If highlightNode Then new_child.SelectedImageKey = "greencomputersel"
                            End If
                        Else
                            tvwTarget.Nodes.Add("D" + domainName + "\" & pRecordset("Host Name").value, pRecordset("Host Name").value, "unchecked1", "unchecked1").Tag = "server" 'add new node here
                        End If
                    End If

                    ' Advancing the forward-only recordset is what ends the loop at EOF.
                    pRecordset.MoveNext()
                End While
            End If
        Else
            ' Without a parent node (or without useParentNode) the tree is cleared and every
            ' computer is added flat to it, whatever its type.
            tvwTarget.Nodes.Clear()
            ' The message node has an empty key and uses the domain error image.
            If pRecordset.EOF Then
                tvwTarget.Nodes.Add("", "No Servers/Workstations found", "domainerror")
            Else
                Dim ServerType_t As String
                While Not pRecordset.EOF
                    ServerType_t = pRecordset("Server Type").value.ToString
                    ' This branch separates domain controllers from everything else and has no
                    ' "Server" group, so servers fall into the second case.
                    If ServerType_t = DC_KEY Then
                        If useParentNode And parentNode IsNot Nothing Then
                            If Not parentNode.Nodes.ContainsKey(DC_KEY) Then
                                typenode = parentNode.Nodes.Add(DC_KEY, DC_TEXT)
                                typenode.Tag = DC_KEY
                            End If
                            If (Not (parentNode.Nodes(DC_KEY).Nodes.ContainsKey("D" + parentNode.Text + "\" & pRecordset("Host Name").value))) Then
                                new_child = parentNode.Nodes(DC_KEY).Nodes.Add("D" + parentNode.Text + "\" & pRecordset("Host Name").value, pRecordset("Host Name").value, "unchecked1", "unchecked1")
                                new_child.Tag = "server"
                                new_child.Checked = (checkState = "checked")
                                If Not (new_child.Nodes.ContainsKey(SHARE_TAG)) Then
                                    new_child.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
                                    new_child.Nodes(SHARE_TAG).ImageKey = SHARE_TAG
                                End If
                                If highlightNode Then new_child.SelectedImageKey = "greencomputersel"
                            End If
                        Else
                            ' Here the key is built from domainName, and only the Tag is set;
                            ' there is no check state, share placeholder or duplicate check, and a
                            ' repeated host adds a second node.
                            tvwTarget.Nodes.Add("D" + domainName + "\" & pRecordset("Host Name").value, pRecordset("Host Name").value, "unchecked1", "unchecked1").Tag = "server" 'add new node here
                        End If
                    Else
                        If useParentNode And parentNode IsNot Nothing Then
                            If Not parentNode.Nodes.ContainsKey(WK_KEY) Then
                                typenode = parentNode.Nodes.Add(WK_KEY, WK_TEXT)
                                typenode.Tag = WK_KEY
                            End If
                            If (Not (parentNode.Nodes(WK_KEY).Nodes.ContainsKey("D" + parentNode.Text + "\" & pRecordset("Host Name").value))) Then
                                new_child = parentNode.Nodes(WK_KEY).Nodes.Add("D" + parentNode.Text + "\" & pRecordset("Host Name").value, pRecordset("Host Name").value, "unchecked1", "unchecked1")
                                new_child.Tag = "server"
                                new_child.Checked = (checkState = "checked")
                                If Not (new_child.Nodes.ContainsKey(SHARE_TAG)) Then
                                    new_child.Nodes.Add(SHARE_TAG, "Searching for shares").Tag = SHARE_TAG
                                    new_child.Nodes(SHARE_TAG).ImageKey = SHARE_TAG
                                End If
                                If highlightNode Then new_child.SelectedImageKey = "greencomputersel"
                            End If
                        Else
                            ' Every non-DC computer is added at the top level with the same key
                            ' pattern as above.
                            tvwTarget.Nodes.Add("D" + domainName + "\" & pRecordset("Host Name").value, pRecordset("Host Name").value, "unchecked1", "unchecked1").Tag = "server" 'add new node here
                        End If
                    End If

                    ' Advancing the recordset is what ends the loop at EOF.
                    pRecordset.MoveNext()
                End While
            End If
        End If
' Reached by falling through after loading or through Resume from the error handler.
ErrorHandler:
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            mGlob.CloseRecordset(pRecordset, True)
            mGlob.CloseConnection(pConnection)
        Else
            ' Under SQL Server the populate-step objects are closed again here as well, which
            ' covers an error raised after they were opened but before they were closed above.
            mGlob.CloseRecordsetEx(pRecordset)
            mGlob.CloseDBConnectionEx(pConnection)
            mGlob.CloseRecordsetEx(pRecord)
            mGlob.CloseDBConnectionEx(pRecordConnection)
        End If

        ' Stops execution from running on into the error handler after cleanup.
        Exit Function
ErrorHandler1:
        ' The error is logged with fixed source and routine labels, not with this function's name.
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomainexForShares")
        ' Resume clears the pending error and continues at the cleanup label.
        Resume ErrorHandler
    End Function

End Class
End Namespace
