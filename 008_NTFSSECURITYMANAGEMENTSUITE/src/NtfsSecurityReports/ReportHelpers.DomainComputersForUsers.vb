' Fills a tree view with the computers of one domain, read from a local list file or a SQL Server
' table depending on the configured back end. When the store has no rows for the domain, a
' late-bound support object is asked to gather the domain's computers first, and the rows are then
' read again. In node mode each host goes under a domain controller, server or workstation group
' beneath the given domain node, with a "Searching for shares" placeholder child. Otherwise the
' tree view is cleared and hosts are added flat or grouped. Errors are logged, and every exit
' passes through one cleanup block that closes the recordsets and connections.
Imports System.Collections.Concurrent
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Returns True once the back-end query is chosen, and stays True after any later error or
    ''' early exit. Only an error raised before that point leaves it False. The domain name comes
    ''' from the node text or from domainText. imageKey sets both images of each host node, and
    ''' markSelected swaps only the selected image.
    ''' </summary>
    Private Function GetComputersInDomainExForUsers(ByRef etvwItem As TreeView, ByRef enodTreeNode As TreeNode, ByRef markSelected As Boolean, ByRef imageKey As String, Optional ByRef domainText As String = "", Optional ByRef useNode As Boolean = True) As Boolean

        ' Any run-time error jumps to ErrHnd, which logs it and resumes at Exit_Sub, so the open
        ' ADO objects are still closed.
        On Error GoTo ErrHnd
        Dim adoConn As Object = Nothing
        Dim adoRs As Object = Nothing
        Dim snodKey As TreeNode
        Dim SupportDll As Object


        Dim strDomainName As String

        ' VB's And evaluates both operands. Both useNode and a non-null node are needed before the
        ' node text is used as the domain name.
        If useNode And enodTreeNode IsNot Nothing Then
            strDomainName = enodTreeNode.Text
        Else
            strDomainName = domainText
        End If

        Dim ssSQLSource As String = String.Empty

        Dim DbConnection As Object = Nothing
        Dim adoRecordset1 As Object = Nothing
        Dim IsConnectionOpen As Boolean = False
        Dim IslstFileOpen As Boolean = False

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            ssSQLSource = NTFS_MDB_COMPUTER_QUERY

        Else

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                ssSQLSource = "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers]"

            End If

        End If

        GetComputersInDomainExForUsers = True
        Dim lvwItems1, lvwItems2, mssSearchString As String

        ' Single quotes are doubled for the SQL literal, so a domain text ab'c yields where
        ' [Domain Name]='ab''c'.
        mssSearchString = ssSQLSource & " where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'"

        ' For Access the database argument is the list file path. Otherwise it is the SQL database
        ' name.
        If Not HasData(mssSearchString, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath("NTFSSAMain.lst", True), ADConnectionManager.GetSQLDBName())) Then

            ' Created by ProgID at run time, so its members are bound late and resolved only when
            ' called.
            SupportDll = CreateObject("NTFSSecSuiteSupport.ARKInfo")

            SupportDll.ErrorLogFileName = mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                SupportDll.IsMDB = True
            Else
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    SupportDll.IsMDB = False
                    ' The condition 1=2 returns no rows but gives an open recordset over the
                    ' servers table, which is handed to the support object. If opening fails, the
                    ' function exits with its result already True.
                    If Not GetSQLRecordSet(DbConnection, adoRecordset1, ADConnectionManager.GetSQLDBName(), "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers] where 1=2") Then
                        Exit Function
                    End If

                    SupportDll.rsSQLConnct = adoRecordset1
                End If
            End If

            ' The list file path is passed for both back ends.
            SupportDll.GetComputersInDomain(strDomainName, mGlob.CurrentPath("NTFSSAMain.lst", True), 0)
            ' Closing the helper objects and setting them to Nothing keeps the cleanup block from
            ' closing them a second time.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                CloseRecordsetEx(adoRecordset1)
                CloseDBConnectionEx(DbConnection)
                adoRecordset1 = Nothing
                DbConnection = Nothing
            End If


            SupportDll = Nothing
        End If

        ' Reads the domain's rows again, now that the store may have been filled. Access uses a
        ' forward-only, read-only recordset on tblServers in the list file. For SQL Server the
        ' recordset is opened only if the connection opens.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            adoConn = CreateObject("ADODB.Connection")
            adoRs = CreateObject("ADODB.Recordset")
            OpenConnection(adoConn, mGlob.CurrentPath("NTFSSAMain.lst", True))
            OpenRecordSet(adoRs, "Select * from tblServers where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'", adoConn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)

        Else
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If OpenDBConnectionEx(adoConn, ADConnectionManager.GetSQLDBName()) Then
                    mGlob.OpenRecordsetEx(adoConn, adoRs, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'")
                End If


            End If
        End If


        If useNode And enodTreeNode IsNot Nothing Then

            ' With no rows, the node's existing first child is relabelled as the empty message and
            ' given error images. This needs the domain node to already have at least one child.
            If adoRs.EOF Then
                enodTreeNode.FirstNode.Text = "No Servers/Workstations found"
                enodTreeNode.ImageKey = "domainerror"
                enodTreeNode.FirstNode.ImageKey = "computererror"
                enodTreeNode.FirstNode.SelectedImageKey = "computererror"
                GoTo Exit_Sub
            End If
            ' Removes the child at index 0 before any group or host nodes are added, so later
            ' nodes start at index 0.
            enodTreeNode.Nodes(0).Remove()

            While Not adoRs.EOF
                ' The row's Server Type picks the group: DC_KEY for domain controllers, the
                ' literal "Server" for servers, and any other value for workstations.
                lvwItems1 = adoRs("Server Type").value.ToString()
                If lvwItems1 = DC_KEY Then

                    If Not enodTreeNode Is Nothing Then

                        ' Each group node is created on the first row of its type and found again
                        ' by key on later rows.
                        If enodTreeNode.Nodes.ContainsKey(DC_KEY) = False Then
                            snodKey = enodTreeNode.Nodes.Add(DC_KEY, DC_TEXT)
                            snodKey.Tag = DC_KEY
                        End If

                        ' Host keys are "D", the domain node text, a backslash and the host name,
                        ' so domain CORP and host FS1 give "DCORP\FS1". A repeated host in the
                        ' same group is skipped.
                        If Not enodTreeNode.Nodes(DC_KEY).Nodes.ContainsKey("D" & enodTreeNode.Text & "\" & adoRs("Host Name").value) Then
                            ' imageKey is used as both the image key and the selected
                            ' image key. The node is checked only when it equals "checked".
                            snodKey = enodTreeNode.Nodes(DC_KEY).Nodes.Add("D" & enodTreeNode.Text & "\" & adoRs("Host Name").value, adoRs("Host Name").value, imageKey, imageKey)
                            snodKey.Checked = imageKey = "checked"
                            snodKey.Tag = "server"


                            ' Each new host gets one child keyed USER_TAG, with the text
                            ' "Searching for shares" and the USER_TAG image.
                            snodKey.Nodes.Add(USER_TAG, "Searching for shares").Tag = USER_TAG
                            snodKey.Nodes.Item(USER_TAG).ImageKey = USER_TAG


                            ' markSelected changes only the selected image.
                            If markSelected Then
                                snodKey.SelectedImageKey = "greencomputersel"
                            End If
                        End If

                    Else
                        etvwItem.Nodes.Add("D" & strDomainName & "\" & adoRs("Host Name").value, adoRs("Host Name").value, imageKey, imageKey).Tag = "server"
                    End If

                Else

                    If lvwItems1 = "Server" Then
                        If Not enodTreeNode Is Nothing Then

                            If enodTreeNode.Nodes.ContainsKey(SC_KEY) = False Then
                                snodKey = enodTreeNode.Nodes.Add(SC_KEY, SC_TEXT)
                                snodKey.Tag = SC_KEY
                            End If

                            If enodTreeNode.Nodes(SC_KEY).Nodes.ContainsKey("D" & enodTreeNode.Text & "\" & adoRs("Host Name").value) = False Then
                                snodKey = enodTreeNode.Nodes(SC_KEY).Nodes.Add("D" & enodTreeNode.Text & "\" & adoRs("Host Name").value, adoRs("Host Name").value, imageKey, imageKey)

                                snodKey.Checked = imageKey = "checked"
                                snodKey.Tag = "server"

                                snodKey.Nodes.Add(USER_TAG, "Searching for shares").Tag = USER_TAG
                                snodKey.Nodes.Item(USER_TAG).ImageKey = USER_TAG

                                If markSelected Then
                                    snodKey.SelectedImageKey = "greencomputersel"
                                End If
                            End If

                        Else
                            etvwItem.Nodes.Add("D" & strDomainName & "\" & adoRs("Host Name").value, adoRs("Host Name").value, imageKey, imageKey).Tag = "server"

                        End If

                    Else
                        ' Empty or unrecognised Server Type values also land in the workstation
                        ' group.
                        If Not enodTreeNode Is Nothing Then


                            If enodTreeNode.Nodes.ContainsKey(WK_KEY) = False Then
                                snodKey = enodTreeNode.Nodes.Add(WK_KEY, WK_TEXT)
                                snodKey.Tag = WK_KEY
                            End If

                            If enodTreeNode.Nodes(WK_KEY).Nodes.ContainsKey("D" & enodTreeNode.Text & "\" & adoRs("Host Name").value) = False Then
                                snodKey = enodTreeNode.Nodes(WK_KEY).Nodes.Add("D" & enodTreeNode.Text & "\" & adoRs("Host Name").value, adoRs("Host Name").value, imageKey, imageKey)
                                snodKey.Checked = imageKey = "checked"
                                snodKey.Tag = "server"


                                snodKey.Nodes.Add(USER_TAG, "Searching for shares").Tag = USER_TAG
                                snodKey.Nodes.Item(USER_TAG).ImageKey = USER_TAG

                                If markSelected Then
                                    snodKey.SelectedImageKey = "greencomputersel"
                                End If
                            End If

                        Else
                            etvwItem.Nodes.Add("D" & strDomainName & "\" & adoRs("Host Name").value, adoRs("Host Name").value, imageKey, imageKey).Tag = "server"

                        End If
                    End If
                End If


                ' Advances the forward-only cursor. EOF ends the loop.
                adoRs.MoveNext()
            End While


        Else

            ' Reached when useNode is False or no node was given. The whole tree view is cleared
            ' first, whichever way the rows are then placed.
            etvwItem.Nodes.Clear()
            If adoRs.EOF Then
                ' The empty-result marker is a top-level node with an empty key and the
                ' domainerror image.
                etvwItem.Nodes.Add("", "No Servers/Workstations found", "domainerror")
                GoTo Exit_Sub
            End If


            While Not (adoRs.EOF)
                lvwItems2 = adoRs("Server Type").value.ToString()
                ' Only domain controllers are told apart here. Rows of type "Server" go to the
                ' workstation group, unlike in node mode.
                If lvwItems2 = DC_KEY Then

                    ' With useNode False but a node given, hosts still go under that node's
                    ' groups. Their keys use the node's text, not domainText.
                    If Not enodTreeNode Is Nothing Then

                        If enodTreeNode.Nodes.ContainsKey(DC_KEY) = False Then
                            snodKey = enodTreeNode.Nodes.Add(DC_KEY, DC_TEXT)
                            snodKey.Tag = DC_KEY
                        End If


                        If Not enodTreeNode.Nodes(DC_KEY).Nodes.ContainsKey("D" & enodTreeNode.Text & "\" & adoRs("Host Name").value) Then
                            snodKey = enodTreeNode.Nodes(DC_KEY).Nodes.Add("D" & enodTreeNode.Text & "\" & adoRs("Host Name").value, adoRs("Host Name").value, imageKey, imageKey)
                            snodKey.Tag = "server"
                            snodKey.Checked = imageKey = "checked"


                            snodKey.Nodes.Add(USER_TAG, "Searching for shares").Tag = USER_TAG
                            snodKey.Nodes.Item(USER_TAG).ImageKey = USER_TAG

                            If markSelected Then
                                snodKey.SelectedImageKey = "greencomputersel"
                            End If
                        End If

                    Else
                        ' Flat hosts keyed from strDomainName get only the "server" tag. They are
                        ' not checked and get no placeholder child.
                        etvwItem.Nodes.Add("D" & strDomainName & "\" & adoRs("Host Name").value, adoRs("Host Name").value, imageKey, imageKey).Tag = "server"
                    End If
                Else

                    If Not enodTreeNode Is Nothing Then


                        If enodTreeNode.Nodes.ContainsKey(WK_KEY) = False Then
                            snodKey = enodTreeNode.Nodes.Add(WK_KEY, WK_TEXT)
                            snodKey.Tag = WK_KEY
                        End If

                        If enodTreeNode.Nodes(WK_KEY).Nodes.ContainsKey("D" & enodTreeNode.Text & "\" & adoRs("Host Name").value) = False Then
                            snodKey = enodTreeNode.Nodes(WK_KEY).Nodes.Add("D" & enodTreeNode.Text & "\" & adoRs("Host Name").value, adoRs("Host Name").value, imageKey, imageKey)

                            snodKey.Tag = "server"
                            snodKey.Checked = imageKey = "checked"

                            snodKey.Nodes.Add(USER_TAG, "Searching for shares").Tag = USER_TAG
                            snodKey.Nodes.Item(USER_TAG).ImageKey = USER_TAG

                            If markSelected Then
                                snodKey.SelectedImageKey = "greencomputersel"
                            End If

                        End If

                    Else
                        etvwItem.Nodes.Add("D" & strDomainName & "\" & adoRs("Host Name").value, adoRs("Host Name").value, imageKey, imageKey).Tag = "server"
                    End If

                End If

                adoRs.MoveNext()
            End While

        End If

' Reached after the loops, after an empty result, and after any error. Access and SQL Server
' objects are closed through their own helper pairs.
Exit_Sub:
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(adoRs, True)
            CloseConnection(adoConn)
        Else
            CloseRecordsetEx(adoRs)
            CloseDBConnectionEx(adoConn)
            ' The helper recordset and connection are still set only if an error occurred between
            ' opening them and releasing them after the support call.
            If adoRecordset1 IsNot Nothing Then CloseRecordsetEx(adoRecordset1)
            If DbConnection IsNot Nothing Then CloseDBConnectionEx(DbConnection)
        End If
        Exit Function

ErrHnd:
        ' Logs the error number and description with the module text "mGlob" and the routine name.
        ' Resume Exit_Sub then clears the error and runs the cleanup.
        Call mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomainexForUsers")
        Resume Exit_Sub

    End Function

End Module
End Namespace
