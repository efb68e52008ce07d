' Keeps per-domain lists of Active Directory computers in a backend database, either Access
' through late-bound ADODB objects or SQL Server, and hands them to the UI and to domain scans.
' StoredADComputersForDomain enumerates a category (domain controllers, servers, workstations)
' live only when tblADServers holds no rows of that type for the domain, saves the fresh results,
' then reads stored rows to fill the caller's dictionary. processupdater_ProcessStart dispatches
' background jobs by process name. Its "Binding to Domain" case fills the shared
' _dctADComputerList, whose keys SaveComputerListForADEntireDomainScan writes as host rows into
' the domain summary hosts tables. Nearly every database step branches on BackEndDatabase.
Imports DocumentFormat.OpenXml
Imports Pelvera.Windows.Application.UI

Partial Public Class ADConnectionManager

#Region "Private Variables"
    ''' <summary>
    ''' Passed by the "AllDomains" process case to EnumerateADComputersForDomain; nothing in this
    ''' file assigns it.
    ''' </summary>
    Private Shared htNetEnum As System.Collections.Generic.Dictionary(Of String, String)
    ''' <summary>
    ''' Shared map of host name to domain name. It is filled by the "Binding to Domain" case, filled
    ''' by StoredADComputersForDomain, or reset to empty when binding fails. Being shared, it holds
    ''' whichever domain last filled it.
    ''' </summary>
    Private Shared _dctADComputerList As Dictionary(Of String, String)

#End Region

#Region "public Common Functions"
    ''' <summary>
    ''' Copies the DCName column of the ConnectionTable row keyed by strDomainName into strDCName.
    ''' Rows.Find searches on the table's primary key, so the domain name must be that key. An empty
    ''' domain name, an empty table or no matching row leaves strDCName as the caller passed it.
    ''' </summary>
    Public Shared Sub FindDCNameFromConnectionTable(ByVal strDomainName As String, ByRef strDCName As String)
        Try
            If strDomainName <> "" Then
                If ConnectionTable.Rows.Count > 0 Then
                    Dim DelData As DataRow = ConnectionTable.Rows.Find(strDomainName)
                    Dim v As Integer
                    ' When Find matched nothing, DelData is Nothing and IndexOf gives -1, which
                    ' the next test filters out.
                    v = ConnectionTable.Rows.IndexOf(DelData)
                    If v > -1 Then
                        strDCName = ConnectionTable.Rows(v)("DCName")
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors are only logged, so the caller gets strDCName unchanged rather than an
            ' exception.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try
    End Sub


    ''' <summary>
    ''' Rebuilds the grid with one row per ConnectionTable row picked by the Select filter. Every
    ''' change to the grid goes through Invoke so that it runs on the grid's own thread. A progress
    ''' message is posted for each domain added.
    ''' </summary>
    Public Shared Sub LoadPresentConnections(ByRef dgStore As DataGridView)
        Dim drConnections() As DataRow
        Try
            processupdater.OnProcessStatusUpdate("Collecting existing connections...")
            If ConnectionTable.Rows.Count > 0 Then
                ' The grid is cleared only inside the Count check, so an empty ConnectionTable
                ' leaves whatever rows the grid already showed.
                dgStore.Invoke(New MethodInvoker(AddressOf dgStore.Rows.Clear))
                ' Select returns a snapshot array of matching rows, so the loop does not walk the
                ' live Rows collection.
                drConnections = ConnectionTable.Select("[Domain Name]<>" & Quotes(""))
                For Each row As DataRow In drConnections
                    If dgStore IsNot Nothing Then
                        Dim strPasswd As String = String.Empty
                        ' strPasswd starts empty and is handed to SetPassWordChar with the user
                        ' and domain names; whatever it holds afterwards becomes the third grid
                        ' column.
                        SetPassWordChar(row("User Name").ToString, strPasswd, row("Domain Name").ToString)
                        ' Value order (domain, user, password, status) has to match the grid's
                        ' column order, because AddRow receives the array as a whole.
                        Dim myRow() As Object = New Object() {row("Domain Name").ToString, row("User Name").ToString, strPasswd, row("Connection Status").ToString}
                        dgStore.Invoke(New AddGridViewRowCallBack(AddressOf AddRow), dgStore, myRow)
                        processupdater.OnProcessStatusUpdate(row("Domain Name").ToString)
                    End If
                Next

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, System.Reflection.MethodInfo.GetCurrentMethod.Name)
        Finally
            drConnections = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Fills dctServerItems with host name to domain name pairs for one domain. If binding to the
    ''' domain fails, stored rows for the domain go to Zap or ZapSQLTable and no read takes place.
    ''' </summary>
    Public Shared Sub StoredADComputersForDomain(ByVal strDomainName As String, ByRef dctServerItems As Dictionary(Of String, String))
        Dim objHostListRs As Object
        Dim objCon As Object
        Dim strSql As String = String.Empty
        Dim bIsLocal As Boolean
        Dim DBOpen As Boolean
        Dim FNDStatus As Boolean
        Dim dctFinalServerItems As Dictionary(Of String, String) = New Dictionary(Of String, String)
        Dim dctEnumerated As Dictionary(Of String, String)
        Dim bReadStored As Boolean = False
        objHostListRs = Nothing
        objCon = Nothing
        bIsLocal = False
        DBOpen = False
        FNDStatus = False
        Dim strADDomainsTable As String = String.Empty
        ' Doubles single quotes so the name can sit inside the SQL string literals below; a domain
        ' named ab'c becomes ab''c.
        Dim strSqlDomainName As String = Replace(strDomainName, "'", "''")

        Try

            processupdater.OnProcessStatusUpdate("Enumerating servers...")


            processupdater.OnProcessStatusUpdate("Enumerating servers for:" & Space(1) & strDomainName)
            ' Every path below depends on this binding check. Its Else branch hands the domain's
            ' stored rows to Zap or ZapSQLTable instead of reading them.
            If (GetBindingOptions(strDomainName, bIsLocal, processupdater.UpdaterUI, True)) Then
                If BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    ' Under SQL Server, table names carry the GetSQLTablesName prefix plus
                    ' "MainDB". Under Access this stays empty, so the queries name plain
                    ' [tblADServers].
                    strADDomainsTable = GetSQLTablesName() & "MainDB"
                End If

                If (IsADDomainControllers) Then
                    strSql = "Select * from [" & strADDomainsTable & "tblADServers] where [Domain Name]='" & strSqlDomainName & "'" & " AND [Server Type] = 'DC'"
                    ' HasData being False means no rows of this server type are stored, so the
                    ' type is enumerated live. The database argument is the main Access file or
                    ' the SQL database name, depending on the backend.
                    If HasData(strSql, IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst"), GetSQLDBName())) = False Then
                        dctEnumerated = EnumerateDCComputersTreeNode(strDomainName, ServerEnumUserName, ServerEnumPassword, LocalBinding)
                        ' A cancelled enumeration is not saved, but whatever it returned is still
                        ' added to the result below.
                        If Not isCancelled Then
                            SaveADComputerListToDB(strDomainName, dctEnumerated)
                        End If
                        AddServerItems(dctFinalServerItems, dctEnumerated)
                    Else
                        ' Rows of this type already exist, so they are picked up by the stored
                        ' read further down instead of being enumerated again.
                        bReadStored = True
                    End If
                End If

                ' Same pattern as the domain controller block, for rows whose Server Type is
                ' 'Server'.
                If (IsADServers) Then
                    strSql = "Select * from [" & strADDomainsTable & "tblADServers] where [Domain Name]='" & strSqlDomainName & "'" & " AND [Server Type] = 'Server'"
                    If HasData(strSql, IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst"), GetSQLDBName())) = False Then
                        dctEnumerated = EnumerateServerComputersTreeNode(strDomainName, ServerEnumUserName, ServerEnumPassword, LocalBinding)
                        If Not isCancelled Then
                            SaveADComputerListToDB(strDomainName, dctEnumerated)
                        End If
                        AddServerItems(dctFinalServerItems, dctEnumerated)
                    Else
                        bReadStored = True
                    End If
                End If

                ' Same pattern again, for 'Workstation' rows.
                If (IsADWorkstations) Then
                    strSql = "Select * from [" & strADDomainsTable & "tblADServers] where [Domain Name]='" & strSqlDomainName & "'" & " AND [Server Type] = 'Workstation'"
                    If HasData(strSql, IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst"), GetSQLDBName())) = False Then
                        dctEnumerated = EnumerateWorkstationComputersTreeNode(strDomainName, ServerEnumUserName, ServerEnumPassword, LocalBinding)
                        If Not isCancelled Then
                            SaveADComputerListToDB(strDomainName, dctEnumerated)
                        End If
                        AddServerItems(dctFinalServerItems, dctEnumerated)
                    Else
                        bReadStored = True
                    End If
                End If

                ' The stored list is read when the enumerations above left nothing or a category
                ' was already stored. Each enumeration is added to dctFinalServerItems.
                If dctFinalServerItems.Count = 0 OrElse bReadStored Then
                    ' Example: if domain controllers are stored and servers are not, the server
                    ' list is enumerated, saved and added. The DC branch sets bReadStored, so the
                    ' read below adds each stored host name not already in the list.
                    If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        objCon = CreateObject("ADODB.Connection") ' Creates a Connection object
                        objHostListRs = CreateObject("ADODB.Recordset") ' Creates a Recordset object
                        DBOpen = OpenConnection(objCon, CurrentPath("NTFSSAMain.lst"))
                    ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        DBOpen = OpenDBConnectionEx(objCon, GetSQLDBName())
                    End If

                    If DBOpen Then
                        If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                            ' Where() supplies the rest of the WHERE clause, appended directly
                            ' after the domain condition. This query covers every stored row for
                            ' the domain, not only the types checked above.
                            FNDStatus = OpenRecordSet(objHostListRs, "Select * from tblADServers where [Domain Name]='" & strSqlDomainName & "'" & Where(), objCon, CursorTypeEnum.adOpenForwardOnly, LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient) ' Opens the Recordset
                        ElseIf (BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                            FNDStatus = OpenRecordsetEx(objCon, objHostListRs, "Select * from [" & GetSQLTablesName() & "MainDBtblADServers] where [Domain Name]='" & strSqlDomainName & "'" & Where())
                        End If

                        If FNDStatus Then
                            Do While Not objHostListRs.EOF
                                processupdater.OnProcessStatusUpdate("Enumerating servers for:" & Space(1) & strDomainName)
                                ' A host name already in the list, such as one enumerated above,
                                ' is skipped.
                                If Not dctFinalServerItems.ContainsKey(objHostListRs("Host Name").value) Then
                                    ' The value is always strDomainName, not a column from the
                                    ' recordset.
                                    dctFinalServerItems.Add(objHostListRs("Host Name").value, strDomainName)
                                End If

                                objHostListRs.MoveNext() ' Moves the pointer on one record
                            Loop
                        End If
                        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            CloseRecordset(objHostListRs, True)
                        Else
                            CloseRecordsetEx(objHostListRs)
                        End If
                    End If

                    If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseConnection(objCon)
                    Else
                        CloseDBConnectionEx(objCon)
                    End If

                End If
            Else
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Zap("tblADServers", CurrentPath("NTFSSAMain.lst"), "[Domain Name]=" & Quotes(strDomainName))
                ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    ZapSQLTable("[" & GetSQLTablesName() & "MainDBtblADServers]", GetSQLDBName(), "[Domain Name]=" & Quotes(strDomainName))
                End If
            End If
            ' Replaces the caller's dictionary rather than merging into it. If an exception occurs
            ' first, this line is skipped and the caller keeps its previous dictionary.
            dctServerItems = dctFinalServerItems
            ' Leaves the Try block; the Finally cleanup still runs.
            Exit Try
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, System.Reflection.MethodInfo.GetCurrentMethod.Name)
        Finally
            ' The recordset and connection are closed here as well, so an error path releases
            ' them too.
            If objHostListRs IsNot Nothing Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then CloseRecordset(objHostListRs, True) Else CloseRecordsetEx(objHostListRs)
            End If
            If objCon IsNot Nothing Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then CloseConnection(objCon) Else CloseDBConnectionEx(objCon)
                objCon = Nothing
            End If
            If objHostListRs IsNot Nothing Then
                objHostListRs = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Copies entries that are not already present, so for a duplicate host name the first value
    ''' added wins.
    ''' </summary>
    Private Shared Sub AddServerItems(ByVal dctTarget As Dictionary(Of String, String), ByVal dctSource As Dictionary(Of String, String))
        For Each kvp As KeyValuePair(Of String, String) In dctSource
            If Not dctTarget.ContainsKey(kvp.Key) Then dctTarget.Add(kvp.Key, kvp.Value)
        Next
    End Sub

#End Region

#Region "Process Updater Events"

    ''' <summary>
    ''' Relays the UI's cancel request to the process updater.
    ''' </summary>
    Private Shared Sub processupdater_ProcessCancel(ByVal sender As Object, ByVal e As ProcessCancelEventArgs) Handles processupdater.ProcessCancel
        processupdater.CancelProcess()
    End Sub

    ''' <summary>
    ''' Runs the job named by e.ProcessName after switching the updater to a cancellable marquee
    ''' display. A name matching no case does nothing.
    ''' </summary>
    Private Shared Sub processupdater_ProcessStart(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles processupdater.ProcessStart
        processupdater.MarqueeStyle = True
        processupdater.CanCancel = True
        Try
            Select Case e.ProcessName
                Case "LoadExistingConnections"
                    LoadPresentConnections(CommonGrid)
                Case "enumerate"
                    ' The "enumerate" cases read their inputs from shared fields (tree, node,
                    ' picture and domain settings) that have to be set before the process is
                    ' started.
                    GetADComputersInDomain(UserName, Password, LocalBinding, ATree, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                Case "enumerateCombo"
                    GetADComputersInDomainForCombo(StrEnumerationTarget, UserName, Password, LocalBinding, ANodeDomainName, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                Case "enumerateex"
                    GetADComputersInDomainsEx(UserName, Password, LocalBinding, ATree, ANodeDomain, ABWithSelectedPicture, AStr_SelPict, AStr_DomainName, ABWithRoot)
                Case "AllDomains"
                    EnumerateADComputersForDomain(BuiltDomainName, htNetEnum)
                Case "LDAPCONNECTION"
                    EstablishLDAPConnection(CommonGrid)
                Case "BIND"
                    MakeBinding(BuiltDomainName, UserName, Password, False, processupdater.UpdaterUI, Nothing, False)
                Case "LDAPFORESTCONNECTION"
                    EstablishLDAPForestConnection(CommonGrid)
                Case "FORESTBIND"
                    MakeBinding(BuiltDomainName, UserName, Password, False, processupdater.UpdaterUI, Nothing, False)
                Case "IVMODE"
                    MakeBackGroundConnections()
                Case "DOMENUM"
                    MakeDomainEnumeration()
                Case "Binding to Domain"
                    ' Reads DomainName, ServerEnumUserName, ServerEnumPassword and blnIsLocal, and
                    ' leaves its result in _dctADComputerList for
                    ' SaveComputerListForADEntireDomainScan.
                    _dctADComputerList = EnumerateComputersTreeNode(DomainName, ServerEnumUserName, ServerEnumPassword, blnIsLocal)
            End Select
        Catch ex As Exception
            ' Logs under a fixed method name and swallows the error, so the process updater sees
            ' no failure.
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "processupdater_ProcessStart")
        End Try
    End Sub

#End Region


#Region "Entire Domain Scan For NTFS"

    ''' <summary>
    ''' Rebuilds the domain summary host lists for one domain from _dctADComputerList. On Error GoTo
    ''' L1 sends any error to the log, then resumes at L0, where the recordset and both connections
    ''' are closed.
    ''' </summary>
    Public Shared Sub SaveComputerListForADEntireDomainScan(ByVal strDomainName As String, ByVal strDatabaseName As String, ByVal strResName As String)

        On Error GoTo L1

        Dim objDomOpenTemp As Object = Nothing
        Dim objDomTempo As Object = Nothing
        Dim objDomTemp As Object = Nothing
        Dim strTempTblName As String
        Dim strNameSpaces As String = String.Empty
        Dim strTempName As String = String.Empty
        Dim strComputerName As String = String.Empty

        strNameSpaces = String.Empty
        Dim bMainDBOpen As Boolean = False
        Dim bADServerDBOpen As Boolean = False
        Dim bADTempDomainDBOpen As Boolean = False

        Dim bADServersFound As Boolean
        Dim strADDomainsTable As String = String.Empty

        Dim strADComputer As String = String.Empty
        Dim strExecutionDBName As String = String.Empty


        If BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strADDomainsTable = GetSQLTablesName() & "MainDB"
        End If
        ' The shared DomainName is what the "Binding to Domain" case enumerates, so it has to be
        ' set before that process starts.
        DomainName = strDomainName
        ' When binding fails, stored computers for the domain are deleted, and _dctADComputerList
        ' is emptied before it is written out below.
        If (GetBindingOptions(strDomainName, blnIsLocal, Nothing, True)) Then
            Dim strADDomainQuery As String = "Select * from [" & strADDomainsTable & "tblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'"
            Dim strDBNameADDomainValue As String
            strDBNameADDomainValue = IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst"), GetSQLDBName())
            If (HasData(strADDomainQuery, strDBNameADDomainValue) = False) Then
                ' No stored rows exist for the domain, so the computer list comes from a live
                ' enumeration run through the process updater.
                processupdater.StartProcess(Nothing, "Binding to Domain", Nothing)
            Else
                ' Stored rows exist. StoredADComputersForDomain still enumerates any enabled type
                ' that has no stored rows, then reads the rest.
                StoredADComputersForDomain(strDomainName, _dctADComputerList)
            End If
        Else
            If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                ' This path passes the caller's strDatabaseName to Zap, where the binding check
                ' above used the main database.
                Zap("tblADServers", strDatabaseName, "[Domain Name]=" & Quotes(strDomainName))
            ElseIf (BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                ZapSQLTable("[" & strADDomainsTable & "tblADServers]", strDatabaseName, "[Domain Name]=" & Quotes(strDomainName))
            End If
            _dctADComputerList = New Dictionary(Of String, String)
        End If

        If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            strTempTblName = "tblDomainSummaryHostsList"
            strExecutionDBName = CurrentPath("NTFSSAMain.lst")
            ' The domain name is quoted before LCase, so the whole literal is lowercased and
            ' compared with the lowercased column: "Corp.Local" matches stored "CORP.LOCAL".
            strNameSpaces = "lcase([Domain Name]) = " & LCase(Quotes(strDomainName))
            Zap(strTempTblName, CurrentPath("NTFSSAMain.lst"), strNameSpaces)
            Zap(strTempTblName, strDatabaseName, strNameSpaces)
            ' In the info store, only rows with a null TaskName are included in the filter, so
            ' rows tied to a task are left out of it.
            strNameSpaces = strNameSpaces & " And TaskName is null"
            Zap(strTempTblName, CurrentPath("NTFSSAInfo.src"), strNameSpaces)
        ElseIf (BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
            ' Under SQL Server, strResName picks which prefixed hosts table is named. The
            ' recordset further down uses the Info table instead.
            strTempTblName = "[" & GetSQLTablesName() & strResName & "tblDomainSummaryHostsList]"
            strExecutionDBName = GetSQLDBName()
            strNameSpaces = "LOWER([Domain Name]) = " & LCase(Quotes(strDomainName))
            ZapSQLTable("[" & GetSQLTablesName() & "StandardDomtblDomainSummaryHostsList]", GetSQLDBName(), strNameSpaces)
            ZapSQLTable(strTempTblName, GetSQLDBName(), strNameSpaces)
            strNameSpaces = strNameSpaces & " And TaskName is null"
            ZapSQLTable("[" & GetSQLTablesName() & "InfotblDomainSummaryHostsList]", GetSQLDBName(), strNameSpaces)
        End If

        ' Open the Access Database Info
        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objDomTemp = CreateObject("ADODB.Connection") ' Creates a Connection object
            ' objDomTemp is the connection that receives the new host rows through the recordset.
            ' Under SQL Server both connections point at the same database.
            bADTempDomainDBOpen = OpenConnection(objDomTemp, CurrentPath("NTFSSAInfo.src")) ' Opens a connection to the database
        ElseIf (BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
            bADTempDomainDBOpen = OpenDBConnectionEx(objDomTemp, strExecutionDBName)
        End If
        ' If the database was opened successfully 
        If bADTempDomainDBOpen Then
            Dim dctEnum As Dictionary(Of String, String).KeyCollection.Enumerator
            ' Open the Access Database Domain"
            If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                objDomOpenTemp = CreateObject("ADODB.Connection") ' Creates a Connection object
                ' The second connection is used only for the direct INSERT into the domain hosts
                ' table inside the loop.
                bADServerDBOpen = OpenConnection(objDomOpenTemp, CurrentPath("NTFSSADom.ark")) ' Opens a connection to the database
            ElseIf (BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                bADServerDBOpen = OpenDBConnectionEx(objDomOpenTemp, strExecutionDBName)
            End If
            If bADServerDBOpen Then
                If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    objDomTempo = CreateObject("ADODB.Recordset") ' Creates a Recordset object
                    ' WHERE 1=2 opens an empty, updatable recordset that carries only the table's
                    ' columns, so it serves purely for AddNew.
                    bADServersFound = OpenRecordSet(objDomTempo, "SELECT * FROM " & strTempTblName & " WHERE 1=2", objDomTemp, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockPessimistic, CursorLocationEnum.adUseClient)
                ElseIf (BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                    bADServersFound = OpenRecordsetEx(objDomTemp, objDomTempo, "SELECT * FROM [" & GetSQLTablesName() & "InfotblDomainSummaryHostsList] WHERE 1=2")
                End If
                ' If the recordset was opened successfully 
                If bADServersFound Then
                    ' Only the keys (host names) are used; each row's domain comes from
                    ' strDomainName, not from the dictionary values.
                    dctEnum = _dctADComputerList.Keys.GetEnumerator

                    Do While dctEnum.MoveNext
                        strADComputer = dctEnum.Current

                        ' Each host is written twice: as a new recordset row in the info table,
                        ' and by the INSERT below into the domain hosts table.
                        objDomTempo.AddNew()  ' Creates a new record
                        objDomTempo("Domain Name").Value = strDomainName
                        strComputerName = strADComputer
                        objDomTempo("Host Name").Value = strComputerName


                        objDomTempo.Update() ' Updates the Recordset
                        Dim strExecutionTable As String
                        strExecutionTable = String.Empty
                        If BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                            ' Under Access this stays empty, so the INSERT targets
                            ' [tblDomainSummaryHostsList] in the file opened on objDomOpenTemp.
                            strExecutionTable = GetSQLTablesName() & "StandardDom"

                        End If
                        ' ADO's State is nonzero when the connection is open, and the late-bound
                        ' value is treated as a Boolean here.
                        If objDomOpenTemp.state Then
                            ' adExecuteNoRecords tells ADO that the statement returns no rows.
                            objDomOpenTemp.Execute("Insert into [" & strExecutionTable & "tblDomainSummaryHostsList] ([Domain Name],[Host Name]) " & "values (" & Quotes(strDomainName) & "," & Quotes(strComputerName) & ")", , adExecuteNoRecords)
                        End If

                    Loop
                    dctEnum.Dispose()
                    If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                        CloseRecordset(objDomTempo, True) ' Closes the Recordset
                    Else
                        CloseRecordsetEx(objDomTempo)
                    End If
                End If

                If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    CloseConnection(objDomOpenTemp) ' Closes the Database connection
                Else
                    CloseDBConnectionEx(objDomOpenTemp)
                End If
            End If

            If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                CloseConnection(objDomTemp) ' Closes the Database connection
            Else
                CloseDBConnectionEx(objDomTemp)
            End If
        End If

' Reached both after the normal path and through Resume after an error. The Close helpers
' therefore run again on objects already closed above, or on Nothing when an object was never
' created.
L0:

        If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            CloseRecordset(objDomTempo, True) ' Closes the Recordset
        Else
            CloseRecordsetEx(objDomTempo)
        End If
        If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            CloseConnection(objDomOpenTemp) ' Closes the Database connection
        Else
            CloseDBConnectionEx(objDomOpenTemp)
        End If
        If (BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            CloseConnection(objDomTemp) ' Closes the Database connection
        Else
            CloseDBConnectionEx(objDomTemp)
        End If
        objDomOpenTemp = Nothing
        objDomTempo = Nothing
        objDomTemp = Nothing

        Exit Sub

L1:
        WriteToLog(Err.Number, Err.Description, MODULE_NAME, System.Reflection.MethodInfo.GetCurrentMethod.Name)
        ' Resume clears the error and continues at the cleanup label.
        Resume L0

    End Sub

#End Region

#Region "Callbacks"
    ''' <summary>
    ''' Creates a late-bound COM reports object, points its error log and report database at files
    ''' under CurrentPath, and asks it for the domain controller. GetDCName returns the name through
    ''' its third argument, so the result stays empty if that call sets nothing.
    ''' </summary>
    Public Shared Function GetDomainController(ByRef strDomainName As String) As String
        Dim objARKReports As Object = Nothing
        Dim strDomainController As String = String.Empty
        objARKReports = CreateObject("NTFSSecAuditorRPT.ARKStandardReports")
        With objARKReports
            .WndHandle = 0

            .ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log")
            .DBFileName = CurrentPath("Reports")

            .IsMDB = True

            .GetDCName(strDomainName, Nothing, strDomainController)
        End With
        ' Releases the COM reference; the object is not used after GetDCName.
        objARKReports = Nothing
        Return strDomainController
    End Function
#End Region

End Class
