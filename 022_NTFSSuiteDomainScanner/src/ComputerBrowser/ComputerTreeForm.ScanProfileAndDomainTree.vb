' Builds tree nodes for a computer browser from two sources: saved scan profiles and a stored
' domain list. It also rewrites a report's stored host-input setting.
' FillTreeWithScanProfileComputers walks each profile, then its domains, then their computers, and
' nests them under a SCANROOT node. FillTreeWithDomains first makes sure the domain table has
' rows, refilling it through a COM object when it is empty or was zapped by a forced refresh. It
' then reads that table into top-level or nested domain nodes. Both fill routines freeze window
' redraw and set Processing while they run, and add only the nodes whose keys are missing.
Imports NTFSAuditorManager
Imports NTFSSecurityManagementSuiteCommon

Namespace ComputerBrowser

    Partial Friend Class ComputerTreeForm
        Inherits Form

        ''' <summary>
        ''' Adds nodes in the shape SCANROOT &gt; profile name &gt; computer name, one computer node
        ''' per computer key per profile; ABOnlyDomains is accepted but not read.
        ''' </summary>
        Public Sub FillTreeWithScanProfileComputers(ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, Optional ByRef ABWithRoot As Boolean = True, Optional ByRef AStr_SelPict As String = "computers", Optional ByRef AB_Forced As Boolean = False)
            Dim naScanProfNode As TreeNode = New TreeNode()
            Dim naProfNode As TreeNode
            Dim intN As Short
            Dim intI, intC As Integer
            Dim str_ScanProfileName As String
            Dim var_Profs, var_Doms, var_Comps, tmp_DB, tmp_CompDB As Object

            naProfNode = New TreeNode

            Cursor.Current = Cursors.WaitCursor
            ATTreeView.Refresh()
            ' Redraw of the owning form is frozen here and released by the LockWindowUpdate(0)
            ' call near the end, so the many node additions paint once.
            mGlob.LockWindowUpdate(ATTreeView.FindForm.Handle.ToInt32)
            var_Profs = Nothing

            ' Processing stays True for the whole fill and is reset to False just before redraw is
            ' released.
            Processing = True

            ' Without AB_Forced the existing nodes are kept, and the ContainsKey checks below stop
            ' repeat calls from adding duplicates.
            If AB_Forced = True Then
                ATTreeView.Nodes.Clear()
            End If

            Dim tmpStr As String = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")
            ' GetSavedProfiles fills var_Profs by reference; when it returns False nothing is
            ' added and the method goes straight to cleanup.
            If AppHelpers.GetSavedProfiles(var_Profs, tmpStr, CurrentPathNew()) Then
                For intN = 0 To UBound(var_Profs)
                    ' These ByRef outputs are reset for each profile so a failed lookup cannot
                    ' reuse the domains or computers of the previous profile.
                    var_Comps = Nothing : var_Doms = Nothing : tmp_DB = Nothing : tmp_CompDB = Nothing
                    str_ScanProfileName = String.Empty
                    str_ScanProfileName = var_Profs(intN)
                    If GetDomainListForScanProfile(str_ScanProfileName, var_Doms, tmp_DB) Then

                        If Not IsNothing(var_Doms) Then
                            For intI = 0 To UBound(var_Doms)
                                If Me.GetComputerListForScanProfile(str_ScanProfileName, var_Doms(intI), var_Comps, tmp_CompDB) Then

                                    If Not IsNothing(var_Comps) Then
                                        For intC = 0 To UBound(var_Comps)
                                            ' Nodes are added only when ABWithRoot is False; with
                                            ' ABWithRoot True the loops run but change nothing in
                                            ' the tree.
                                            If Not ABWithRoot Then
                                                If Not ATTreeView.Nodes.ContainsKey("SCANROOT") Then
                                                    ATTreeView.Nodes.Add("SCANROOT", "Scan Profile (Computers)")
                                                End If
                                                ' Profile nodes are keyed by profile name, so a
                                                ' second domain of the same profile reuses the node
                                                ' created for the first.
                                                If Not ATTreeView.Nodes.Item("SCANROOT").Nodes.ContainsKey(var_Profs(intN)) Then
                                                    naProfNode = ATTreeView.Nodes.Item("SCANROOT").Nodes.Add(var_Profs(intN), var_Profs(intN), AStr_SelPict, AStr_SelPict)
                                                End If
                                                If Not ATTreeView.Nodes.Item("SCANROOT").Nodes.Item(var_Profs(intN)).Nodes.ContainsKey(var_Comps(intC)) Then
                                                    Dim naComputerNode As New TreeNode()
                                                    ' Computers are keyed by name within their profile,
                                                    ' so if profile P1 lists SRV1 under both domain A
                                                    ' and domain B, only one SRV1 node is created.
                                                    naComputerNode = ATTreeView.Nodes.Item("SCANROOT").Nodes.Item(var_Profs(intN)).Nodes.Add(var_Comps(intC), var_Comps(intC))
                                                    naComputerNode.Tag = "scanserver"
                                                    ' The placeholder child gives the computer node an
                                                    ' expand glyph before any shares have been looked
                                                    ' up.
                                                    naComputerNode.Nodes.Add("#SHARE#", "Searching for shares.....")
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next
            End If

            ' naScanProfNode is created at the start and never set to Nothing, so whenever
            ' ABWithRoot is True it is expanded and selected.
            If ABWithRoot Then
                If naScanProfNode IsNot Nothing Then
                    naScanProfNode.Expand()
                    ATTreeView.SelectedNode = naScanProfNode
                End If
            End If

            Processing = False

            mGlob.LockWindowUpdate(0)
            Cursor.Current = Cursors.Default
        End Sub

        ''' <summary>
        ''' Fills the tree with domain nodes read from the domain table of the current back end, and
        ''' when ABOnlyDomains is False gives each one a placeholder child for later computer
        ''' lookup.
        ''' </summary>
        Private Function FillTreeWithDomains(ByRef ATTreeView As TreeView, ByRef ABOnlyDomains As Boolean, ByRef ABExceptionProfile As Boolean, ByRef AStr_SelPict As String, ByRef AB_Forced As Boolean) As Boolean
            ' Any runtime error jumps to Err_Sub, which logs it and resumes at Exit_Sub so the
            ' recordset and connection are still closed.
            On Error GoTo Err_Sub

            Dim b_TR_DB As Boolean
            Dim b_TR_RS As Boolean
            Dim rs_DOMAIN, DBConn, con_PRIMARY_CONN, rs_PRIMARY_SET As Object
            Dim ND_PARENT As TreeNode
            ND_PARENT = New TreeNode

            Dim strSQL As String = String.Empty

            con_PRIMARY_CONN = Nothing
            rs_PRIMARY_SET = Nothing

            b_TR_DB = False
            b_TR_RS = False

            FillTreeWithDomains = True

            ' A forced refresh empties the domain and server tables, so the HasData check below
            ' finds no rows and the domain list is fetched again.
            If AB_Forced Then

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    'We need to zap a few tables..
                    Zap("tblDomains", CurrentPath("NTFSSAMain.lst"))
                    Zap("tblServers", CurrentPath("NTFSSAMain.lst"))
                    strSQL = "Select * from [tblDomains]"
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    ' SQL Server table names are the configured prefix from GetSQLTablesName
                    ' joined to the fixed MainDB table name.
                    ZapSQLTable("[" + ADConnectionManager.GetSQLTablesName() + "MainDBtblDomains]", ADConnectionManager.GetSQLDBName)
                    ZapSQLTable("[" + ADConnectionManager.GetSQLTablesName() + "MainDBtblServers]", ADConnectionManager.GetSQLDBName)

                    strSQL = "Select * from [" + ADConnectionManager.GetSQLTablesName() + "MainDBtblDomains]"

                End If
            Else
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    strSQL = "Select * from [tblDomains]"
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

                    strSQL = "Select * from [" + ADConnectionManager.GetSQLTablesName() + "MainDBtblDomains]"

                End If
            End If

            ' HasData runs the query against the SQL database name or against the Access list
            ' file, depending on the back end; an empty result triggers the refresh block.
            If Not HasData(strSQL, IIf((ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer), ADConnectionManager.GetSQLDBName(), CurrentPath("NTFSSAMain.lst"))) Then

                ' The last-refreshed time is stamped only when the caller uses the greencomputer
                ' picture.
                If AStr_SelPict = "greencomputer" Then
                    TreeLastRefreshed = Now
                End If

                Dim ARKObject As Object = CreateObject("NTFSSecSuiteSupport.ARKInfo")

                'Have to refresh the domain list..
                With ARKObject
                    .ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        .IsMDB = True
                    Else
                        .IsMDB = False

                        ' The "where 1=2" filter returns an empty recordset that still carries the
                        ' table's columns, and that recordset is handed to the COM object. If it
                        ' cannot be opened, the function returns before any nodes are built.
                        If Not GetSQLRecordSet(con_PRIMARY_CONN, rs_PRIMARY_SET, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName & "MainDBtblDomains] where 1=2") Then
                            Exit Function
                        End If

                        .rsSQLConnct = rs_PRIMARY_SET

                    End If
                    ' GetDomainList receives the main list path whichever back end is in use.
                    .GetDomainList(CurrentPath("NTFSSAMain.lst"))
                End With

                ' The schema recordset and its connection were opened only on the SQL Server
                ' branch, so they are closed only for that back end.
                If ADConnectionManager.BackEndDatabase <> mGlob.backendDatabase.MSAccess Then
                    CloseRecordsetEx(rs_PRIMARY_SET)
                    CloseDBConnectionEx(con_PRIMARY_CONN)
                End If

                ARKObject = Nothing

            End If
            ' These objects are created for every back end so the cleanup at Exit_Sub has objects
            ' to close; the Access branch creates them again.
            DBConn = CreateObject("ADODB.Connection")
            rs_DOMAIN = CreateObject("ADODB.Recordset")

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                DBConn = CreateObject("ADODB.Connection")
                rs_DOMAIN = CreateObject("ADODB.Recordset")

                ' Access reads through a forward-only, read-only, client-side cursor, because the
                ' loop only moves forward and never edits.
                b_TR_DB = OpenConnection(DBConn, _dataHandler.DbName("DomainList"))
                If b_TR_DB Then
                    b_TR_RS = OpenRecordSet(rs_DOMAIN, "Select * from [tblDomains]", DBConn, mGlob.CursorTypeEnum.adOpenForwardOnly, mGlob.LockTypeEnum.adLockReadOnly, mGlob.CursorLocationEnum.adUseClient)
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                b_TR_DB = OpenDBConnectionEx(DBConn, _dataHandler.SingleSQLDbName("DomainList"))
                If b_TR_DB Then
                    b_TR_RS = OpenRecordsetEx(DBConn, rs_DOMAIN, "Select * from [" + ADConnectionManager.GetSQLTablesName() + "MainDBtblDomains]")
                End If
            End If

            If b_TR_DB Then
                If b_TR_RS Then
                    Do While Not rs_DOMAIN.EOF
                        ' In exception-profile mode domains are added under the first root node,
                        ' so the tree must already contain at least one top-level node.
                        If ABExceptionProfile Then

                            If ABExceptionProfile Then
                                If Not ATTreeView.Nodes(0).Nodes.ContainsKey(rs_DOMAIN("Domain Name").Value) Then
                                    ND_PARENT = ATTreeView.Nodes(0).Nodes.Add(rs_DOMAIN("Domain Name").Value, rs_DOMAIN("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                                End If
                            Else
                                If Not ATTreeView.Nodes.ContainsKey(rs_DOMAIN("Domain Name").Value) Then
                                    ND_PARENT = ATTreeView.Nodes.Add("", rs_DOMAIN("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                                End If
                            End If
                        Else
                            ' On a form named frmChooseComputers, and when ABOnlyDomains is False,
                            ' the key checked is "D" plus the domain name. This matches the rename
                            ' below: domain CORP is added as CORP, renamed to DCORP, and found as
                            ' DCORP on the next call.
                            If Not ATTreeView.Nodes.ContainsKey(IIf(Not ABOnlyDomains AndAlso ATTreeView.FindForm().Name = "frmChooseComputers", "D", "") & rs_DOMAIN("Domain Name").Value) Then
                                ND_PARENT = ATTreeView.Nodes.Add(rs_DOMAIN("Domain Name").Value, rs_DOMAIN("Domain Name").Value, AStr_SelPict, AStr_SelPict)
                            End If
                        End If

                        If Not ABOnlyDomains Then

                            ' The torch-icon placeholder is added only once, so a repeated fill
                            ' does not stack several placeholders under the same domain.
                            If Not ND_PARENT.Nodes.ContainsKey("Searching computers...") Then
                                ND_PARENT.Nodes.Add("Searching computers...", "Searching computers...", "torch", "torch")
                            End If

                            If ATTreeView.FindForm().Name = "frmChooseComputers" Then
                                ND_PARENT.Name = "D" & ND_PARENT.Text
                            End If

                        Else

                            ' When only domains are shown, the node name is reset to its text,
                            ' which undoes any "D" prefix from an earlier fill on the same tree.
                            ND_PARENT.Name = ND_PARENT.Text

                        End If
                        ' Skipping MoveNext would leave EOF False and loop forever on the first
                        ' record.
                        rs_DOMAIN.MoveNext()
                    Loop
                End If
            End If
Exit_Sub:

            ' Cleanup uses the close helpers that match the back end, mirroring the open helpers
            ' used above.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseRecordset(rs_DOMAIN, True)
                CloseConnection(DBConn)
            Else
                CloseRecordsetEx(rs_DOMAIN)
                CloseDBConnectionEx(DBConn)
            End If

            Exit Function
Err_Sub:
            ' Errors are logged under the labels mGlob and GetDomainEx instead of this method's
            ' own name.
            WriteToLog(Err.Number, Err.Description, "mGlob", "GetDomainEx")
            Resume Exit_Sub
        End Function

        ''' <summary>
        ''' Deletes the stored host-input setting for the report (and task), then writes a new one
        ''' only for HostInputOptionFromScanProfile.
        ''' </summary>
        Public Sub SaveReportHostInputOption(ByRef strReportName As String, ByRef strTaskName As String, ByRef blnFromSchedule As Boolean, ByRef ReportHostInputOption As mVariables.ReportHostInputOptionEnum, ByRef strProfileName As String, ByRef ScanProfileType As mVariables.ScanProfileTypeEnum)
            Dim strTableName As String
            Dim strSQLConnectionName As String
            Dim strCriteria As String
            Dim strResourceTableName As String = String.Empty

            ' Schedule-run settings live in the TempScheduleInfo store and others in the Schedule
            ' store; only SQL Server also needs a resource table name in the table prefix.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                If blnFromSchedule Then
                    strSQLConnectionName = _dataHandler.DbName("TempScheduleInfo")
                Else
                    strSQLConnectionName = _dataHandler.DbName("Schedule")
                End If
            Else
                If blnFromSchedule Then
                    strResourceTableName = _dataHandler.GetTableResName("TempScheduleInfo")
                    strSQLConnectionName = _dataHandler.SingleSQLDbName("TempScheduleInfo")
                Else
                    strResourceTableName = _dataHandler.GetTableResName("Schedule")
                    strSQLConnectionName = _dataHandler.SingleSQLDbName("Schedule")
                End If
            End If


            ' The table name is the SQL prefix, then the resource table name, then
            ' tblReportHostInputSettings; on Access the resource part stays as initialised above.
            strTableName = "[" + ADConnectionManager.GetSQLTablesName() + strResourceTableName + "tblReportHostInputSettings]"
            strCriteria = "[Report Name] = " & mGlob.Quotes(strReportName)

            ' For schedule runs the task filter is added only when a task name is given, so an
            ' empty task name removes the report's rows for every task. Outside a schedule only
            ' rows with a NULL TaskName are removed.
            If blnFromSchedule Then
                If Not mGlob.ISEmpty(strTaskName) Then
                    strCriteria = strCriteria & " And [TaskName] = " & mGlob.Quotes(strTaskName)
                End If
            Else
                strCriteria = strCriteria & " AND [TaskName] IS NULL"

            End If
            ' Deleting first keeps at most one fresh setting per report and task; any option other
            ' than HostInputOptionFromScanProfile leaves no row afterwards.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                Zap(strTableName, strSQLConnectionName, strCriteria)
            Else
                ZapSQLTable(strTableName, strSQLConnectionName, strCriteria)

            End If
            If ReportHostInputOption = mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                SetReportHostInputOption(strReportName, strTaskName, blnFromSchedule, ReportHostInputOption, strProfileName, ScanProfileType)
            End If
        End Sub
    End Class

End Namespace
