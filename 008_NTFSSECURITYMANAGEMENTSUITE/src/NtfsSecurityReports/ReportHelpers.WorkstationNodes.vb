' Lists a domain's computers whose server type is 'Member' in a WinForms TreeView, reading them
' from an MS Access file or a SQL Server database depending on
' ADConnectionManager.BackEndDatabase, and copies a DataGridView into a DataTable for the report
' viewer. FillTreeWithComputers_OnlyWORKSTATIONS is the entry point and chooses a route from
' ADConnectionManager.EnumerationMode. Mode 0 goes through GetComputersInDomain_OnlyWORKSTATIONS,
' which reads tblServers and first runs a COM enumeration when that table has no rows for the
' domain. Every other mode reads tblADServers through AddNodes_OnlyWORKSTATIONS. Both readers
' build nodes by the same rule: either under a domain node, whose first child is replaced, or at
' the root of a cleared tree.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
Partial Module ReportHelpers

    ''' <summary>
    ''' Returns True once the domain name is resolved, and no path sets it False, so failures are
    ''' only written to the log. It closes every connection and recordset it opened through the
    ''' CleanUp label, on success and after the error handler alike.
    ''' </summary>
    Public Function GetComputersInDomain_OnlyWORKSTATIONS(ByRef ATree As TreeView, ByRef ANodeDomain As TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True) As Boolean
        On Error GoTo ErrorHandler
        Dim objArkInfo As Object
        Dim objConnection As Object = Nothing
        Dim objNode As TreeNode
        Dim objRecordset As Object = Nothing
        Dim objSQLConnection As Object
        Dim objSQLRecordset As Object
        Dim strDomainName As String
        Dim strQuery As String = String.Empty

        objSQLConnection = Nothing
        objSQLRecordset = Nothing

        ' The domain node's text is used only when ABWithRoot is set and a node is given. For
        ' example, ABWithRoot True with ANodeDomain Nothing falls back to AStr_DomainName.
        If ABWithRoot And Not (ANodeDomain Is Nothing) Then
            strDomainName = ANodeDomain.Text
        Else
            strDomainName = AStr_DomainName
        End If

        GetComputersInDomain_OnlyWORKSTATIONS = True

        ' If the backend is neither Access nor SQL Server, strQuery stays empty and HasData
        ' receives only the where clause.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strQuery = NTFS_MDB_COMPUTER_QUERY
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strQuery = "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers]"
        End If

        ' Single quotes are doubled for the SQL literal, so O'Brien becomes 'O''Brien'. The second
        ' argument is the Access file path for Access and the database name otherwise. Enumeration
        ' runs only when no row exists for the domain.
        If Not HasData(strQuery & " where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'", CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath("NTFSSAMain.lst", True), ADConnectionManager.GetSQLDBName()))) Then
            objArkInfo = CreateObject("NTFSSecSuiteSupport.ARKInfo")
            objArkInfo.ErrorLogFileName = mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objArkInfo.IsMDB = True
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                objArkInfo.IsMDB = False
                ' The 1=2 filter opens a recordset on the servers table that holds no rows, which
                ' is then handed to the COM object. If opening fails, the function exits without
                ' reaching CleanUp and still returns True.
                If Not GetSQLRecordSet(objSQLConnection, objSQLRecordset, ADConnectionManager.GetSQLDBName(), "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers] where 1=2") Then
                    Exit Function
                End If
                objArkInfo.rsSQLConnct = objSQLRecordset
            End If
            ' The Access file path is passed for both backends; which store is used follows from
            ' IsMDB and rsSQLConnct set above.
            objArkInfo.GetComputersInDomain(strDomainName, mGlob.CurrentPath("NTFSSAMain.lst", True), 0)
            ' The SQL helper objects are closed here and then set to Nothing, so the checks in
            ' CleanUp do not close them a second time.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                CloseRecordsetEx(objSQLRecordset)
                CloseDBConnectionEx(objSQLConnection)
                objSQLRecordset = Nothing
                objSQLConnection = Nothing
            End If
            objArkInfo = Nothing
        End If

        ' In the SQL branch, a failed connection leaves objRecordset as Nothing, so the EOF test
        ' below raises an error that the handler logs before it runs CleanUp.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objConnection = CreateObject("ADODB.Connection")
            objRecordset = CreateObject("ADODB.Recordset")
            OpenConnection(objConnection, mGlob.CurrentPath("NTFSSAMain.lst", True))
            OpenRecordSet(objRecordset, "Select * from tblServers where [Domain Name]='" & Replace(strDomainName, "'", "''") & "' and [Server Type]='Member'", objConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If OpenDBConnectionEx(objConnection, ADConnectionManager.GetSQLDBName()) Then
                mGlob.OpenRecordsetEx(objConnection, objRecordset, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "' and [Server Type]='Member'")
            End If
        End If

        ' This branch requires the domain node to have at least one child, because FirstNode and
        ' Nodes(0) are used without a check. When there are no rows, that child becomes an error
        ' entry. Otherwise the child is removed and one node is added per host, keyed "D" plus the
        ' domain plus "\" plus the host; domain CORP and host PC01 give "DCORP\PC01".
        If ABWithRoot And Not (ANodeDomain Is Nothing) Then
            If objRecordset.EOF Then
                ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                ANodeDomain.ImageKey = "domainerror"
                ANodeDomain.FirstNode.ImageKey = "computererror"
                ANodeDomain.FirstNode.SelectedImageKey = "computererror"
            Else
                ANodeDomain.Nodes(0).Remove()
                Do While Not objRecordset.EOF
                    objNode = ANodeDomain.Nodes.Add("D" & ANodeDomain.Text & "\" & objRecordset("Host Name").value, objRecordset("Host Name").value, AStr_SelPict, AStr_SelPict)
                    If ABWithSelectedPicture Then
                        objNode.SelectedImageKey = "greencomputersel"
                    End If
                    objRecordset.MoveNext()
                Loop
            End If
        Else
            ' Without a root node the whole tree is cleared first. An empty result then adds a
            ' single root entry with an empty key and the domainerror image.
            ATree.Nodes.Clear()
            If objRecordset.EOF Then
                ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
            Else
                Do While Not objRecordset.EOF
                    objNode = ATree.Nodes.Add("D" & strDomainName & "\" & objRecordset("Host Name").Value, objRecordset("Host Name").Value, AStr_SelPict, AStr_SelPict)
                    If ABWithSelectedPicture Then
                        objNode.SelectedImageKey = "greencomputersel"
                    End If
                    objRecordset.MoveNext()
                Loop
            End If
        End If

' This label is reached both by falling through and by Resume from the handler, so the objects are
' closed by the helpers that match the backend type.
CleanUp:
        If Not objSQLRecordset Is Nothing Then CloseRecordsetEx(objSQLRecordset)
        If Not objSQLConnection Is Nothing Then CloseDBConnectionEx(objSQLConnection)
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            CloseRecordset(objRecordset, True)
            CloseConnection(objConnection)
        Else
            CloseRecordsetEx(objRecordset)
            CloseDBConnectionEx(objConnection)
        End If
        Exit Function

ErrorHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "GetComputersInDomain_OnlyWorkStations")
        Resume CleanUp
    End Function

    ''' <summary>
    ''' Shows a wait cursor and blocks redraw with LockWindowUpdate until the tree is built. The
    ''' final steps at the bottom undo these in reverse order and also clear the Processing flag
    ''' that is set here.
    ''' </summary>
    Public Sub FillTreeWithComputers_OnlyWORKSTATIONS(ByRef ATTreeView As TreeView, ByRef ANodeDomain As TreeNode, Optional ByRef ABWithSelectedPicture As Boolean = True, Optional ByRef AStr_SelPict As String = "greencomputer", Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Cursor.Current = Cursors.WaitCursor
        ATTreeView.ImageList = My.Forms.MainForm.img16by16
        ATTreeView.Refresh()
        LockWindowUpdate(ATTreeView.FindForm().Handle.ToInt32())
        Processing = True
        Dim strDomainName As String
        Dim strTablePrefix As String
        Dim bIsLocalBinding As Boolean

        ' Mode 0 uses the database/COM route. Mode 1 resolves AD binding first. Any other value
        ' only reads tblADServers.
        If ADConnectionManager.EnumerationMode = 0 Then
            GetComputersInDomain_OnlyWORKSTATIONS(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
        ElseIf ADConnectionManager.EnumerationMode = 1 Then
            strDomainName = String.Empty
            If ABWithRoot And Not (ANodeDomain Is Nothing) Then
                strDomainName = ANodeDomain.Text
            Else
                strDomainName = AStr_DomainName
            End If
            strTablePrefix = String.Empty
            ' The "MainDB" prefix is used only for the SQL table name given to ZapSQLTable, which
            ' yields the tables prefix followed by MainDBtblADServers.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                strTablePrefix = "MainDB"
            End If
            ' When binding options exist, the stored enumeration credentials are cleared.
            ' GetBindingCredentials then refills them through its ByRef arguments, and they are
            ' passed to ShowStatusEnumeration before the tree is read.
            If ADConnectionManager.GetBindingOptions(strDomainName, False, Nothing, True) Then
                ADConnectionManager.ServerEnumUserName = String.Empty
                ADConnectionManager.ServerEnumPassword = String.Empty
                bIsLocalBinding = False
                ADConnectionManager.GetBindingCredentials(strDomainName, ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, bIsLocalBinding)
                ADConnectionManager.IsLocalBinding = bIsLocalBinding
                ADConnectionManager.ShowStatusEnumeration("enumerate", ADConnectionManager.ServerEnumUserName, ADConnectionManager.ServerEnumPassword, ADConnectionManager.IsLocalBinding, ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                AddNodes_OnlyWORKSTATIONS(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            Else
                ' Without binding options, the domain's rows are deleted from tblADServers, so the
                ' AddNodes call below finds none and shows the not-found entry.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    DeleteTableRows("tblADServers", mGlob.CurrentPath("NTFSSAMain.lst", True), "[Domain Name]=" & Quotes(strDomainName))
                Else
                    ZapSQLTable("[" & ADConnectionManager.GetSQLTablesName() & strTablePrefix & "tblADServers]", ADConnectionManager.GetSQLDBName(), "[Domain Name]=" & Quotes(strDomainName))
                End If
                AddNodes_OnlyWORKSTATIONS(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                ' AddNodes sets the domainerror image key on an empty result, so this block
                ' applies the same not-found appearance again. ANodeDomain is checked first
                ' because it may be Nothing.
                If Not (ANodeDomain Is Nothing) AndAlso ANodeDomain.ImageKey = "domainerror" Then
                    ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                    ANodeDomain.ImageKey = "domainerror"
                    ANodeDomain.FirstNode.ImageKey = "computererror"
                    ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                End If
            End If
        Else
            AddNodes_OnlyWORKSTATIONS(ATTreeView, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
            If Not (ANodeDomain Is Nothing) AndAlso ANodeDomain.ImageKey = "domainerror" Then
                ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                ANodeDomain.ImageKey = "domainerror"
                ANodeDomain.FirstNode.ImageKey = "computererror"
                ANodeDomain.FirstNode.SelectedImageKey = "computererror"
            End If
        End If

        ' The form is enabled here even though this method did not disable it.
        ATTreeView.FindForm().Enabled = True
        Processing = False
        LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Reads 'Member' rows for the domain from tblADServers and builds nodes by the same rules as
    ''' GetComputersInDomain_OnlyWORKSTATIONS. bConnected and bOpened ensure that the recordset is
    ''' read only after the connection and query both succeed.
    ''' </summary>
    Public Sub AddNodes_OnlyWORKSTATIONS(ByRef ATree As TreeView, ByRef ANodeDomain As TreeNode, ByRef ABWithSelectedPicture As Boolean, ByRef AStr_SelPict As String, Optional ByRef AStr_DomainName As String = "", Optional ByRef ABWithRoot As Boolean = True)
        Dim bConnected As Boolean
        Dim objConnection As Object = Nothing
        Dim objNode As TreeNode
        Dim objRecordset As Object = Nothing
        Dim bOpened As Boolean
        Dim strDomainName As String = String.Empty

        bConnected = False
        bOpened = False

        Try
            ' The domain name is chosen by the same rule as in the other methods: node text with a
            ' root node, otherwise the passed name.
            If ABWithRoot And Not (ANodeDomain Is Nothing) Then
                strDomainName = ANodeDomain.Text
            Else
                strDomainName = AStr_DomainName
            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConnection = CreateObject("ADODB.Connection")
                objRecordset = CreateObject("ADODB.Recordset")
                bConnected = OpenConnection(objConnection, mGlob.CurrentPath("NTFSSAMain.lst", True))
            Else
                bConnected = OpenDBConnectionEx(objConnection, ADConnectionManager.GetSQLDBName())
            End If

            ' The recordset is closed only when a connection was made. The connection close below
            ' runs either way.
            If bConnected Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    bOpened = OpenRecordSet(objRecordset, "Select * from tblADServers where [Domain Name]='" & Replace(strDomainName, "'", "''") & "' and [Server Type]='Member'", objConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
                Else
                    bOpened = mGlob.OpenRecordsetEx(objConnection, objRecordset, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "MainDBtblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "' and [Server Type]='member'")
                End If

                ' When the query fails, the tree is left unchanged, which means neither the
                ' placeholder nor the root nodes are touched.
                If bOpened Then
                    ' This branch has the same precondition as
                    ' GetComputersInDomain_OnlyWORKSTATIONS: the domain node must have at least
                    ' one child.
                    If ABWithRoot And Not (ANodeDomain Is Nothing) Then
                        If objRecordset.EOF Then
                            ANodeDomain.FirstNode.Text = "No Servers/Workstations found"
                            ANodeDomain.ImageKey = "domainerror"
                            ANodeDomain.FirstNode.ImageKey = "computererror"
                            ANodeDomain.FirstNode.SelectedImageKey = "computererror"
                        Else
                            ANodeDomain.Nodes(0).Remove()
                            Do While Not objRecordset.EOF
                                objNode = ANodeDomain.Nodes.Add("D" & ANodeDomain.Text & "\" & objRecordset("Host Name").value, objRecordset("Host Name").value, AStr_SelPict, AStr_SelPict)
                                If ABWithSelectedPicture Then
                                    objNode.SelectedImageKey = "greencomputersel"
                                End If
                                objRecordset.MoveNext()
                            Loop
                        End If
                    Else
                        ATree.Nodes.Clear()
                        If objRecordset.EOF Then
                            ATree.Nodes.Add("", "No Servers/Workstations found", "domainerror")
                        Else
                            Do While Not objRecordset.EOF
                                objNode = ATree.Nodes.Add("D" & strDomainName & "\" & objRecordset("Host Name").Value, objRecordset("Host Name").Value, AStr_SelPict, AStr_SelPict)
                                If ABWithSelectedPicture Then
                                    objNode.SelectedImageKey = "greencomputersel"
                                End If
                                objRecordset.MoveNext()
                            Loop
                        End If
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(objRecordset, True)
                Else
                    CloseRecordsetEx(objRecordset)
                End If
            End If

            ' Runs even when the connection attempt failed, so the close helpers receive a
            ' connection that was never opened.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objConnection)
            Else
                CloseDBConnectionEx(objConnection)
            End If

        Catch ex As Exception
            ' On an exception the recordset and connection are closed, then the references are released.
            mGlob.WriteToLog(Err.Number, Err.Description, "mGlob", "AddNodes_OnlyWORKSTATIONS")
            If Not objRecordset Is Nothing Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(objRecordset, True)
                Else
                    CloseRecordsetEx(objRecordset)
                End If
            End If
            If Not objConnection Is Nothing Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseConnection(objConnection)
                Else
                    CloseDBConnectionEx(objConnection)
                End If
            End If
            If Not objConnection Is Nothing Then
                objConnection = Nothing
            End If
            If Not objRecordset Is Nothing Then
                objRecordset = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Shows the message only when GB_FullVersion is False, prefixing the fixed record-limit text
    ''' with GStr_EvalExpMesg. Any error is logged, not raised.
    ''' </summary>
    Public Sub ShowEvalMessageForPrint()
        Dim str As String
        str = String.Empty

        Try
            If mGlob.GB_FullVersion = False Then
                str = mGlob.GStr_EvalExpMesg & vbNewLine & "This evaluation version previews / prints only the first 10 records."
                MessageBox.Show(str, "Print", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "ShowEvalMessageForPrint")
        End Try

    End Sub

    ''' <summary>
    ''' Adds one DataTable column per comma-separated name from
    ''' PrepareCommaSeparatedColumnsListFromGrid, then copies the grid cells by position. Cell
    ''' intCol goes to column intCol, so the name list must follow grid order and have at least
    ''' ColumnCount entries. For example, a list of "User,Rights" for a three-column grid fails at
    ''' index 2, and a column name that contains a comma becomes two columns. A name already in
    ''' ResultTable throws, which the Catch turns into False.
    ''' </summary>
    Public Function SavePermissionDataInTableForReportViwer(ByVal objGrid As DataGridView, ByRef ResultTable As DataTable) As Boolean
        Dim bResult As Boolean
        Dim intRow As Integer = 0
        Dim intCol As Integer
        Dim arrColumns As Object
        Dim strColumns As String

        intCol = 0
        bResult = False

        Try
            strColumns = PrepareCommaSeparatedColumnsListFromGrid(objGrid, True)
            Dim strColumn As String
            Dim drNew As DataRow
            arrColumns = strColumns.Split(","c)
            For Each strColumn In arrColumns
                ResultTable.Columns.Add(strColumn)
            Next

            For intRow = 0 To objGrid.RowCount - 1
                ' Err is cleared for each row so that the check after Rows.Add reflects only that
                ' row's assignments.
                Err.Clear()
                drNew = ResultTable.NewRow()
                For intCol = 0 To objGrid.ColumnCount - 1
                    drNew(intCol) = objGrid.Rows(intRow).Cells(intCol).Value
                Next
                ResultTable.Rows.Add(drNew)
                If Err.Number <> 0 Then
                    bResult = False
                    mGlob.WriteToLog(Err.Number, Err.Description, "frmBuiltinReport", "SaveInsightDataInTableForReportViwer")
                    Exit For
                End If
            Next
            bResult = True

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "mglob", "SavePermissionDataInTableForReportViewer")
            bResult = False
        Finally
            ' The result is assigned in Finally, so both the normal path and the Catch path return
            ' bResult.
            SavePermissionDataInTableForReportViwer = bResult
        End Try
    End Function

    '-- Constants

    ''-- APIs


End Module
End Namespace
