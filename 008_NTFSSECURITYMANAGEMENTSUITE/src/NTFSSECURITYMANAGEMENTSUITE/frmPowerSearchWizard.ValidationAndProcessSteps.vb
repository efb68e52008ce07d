' These routines run the data steps of the search wizard form. They read saved task settings and
' report counts from either a Microsoft Access or a SQL Server back end, choosing the helper calls
' from ADConnectionManager.BackEndDatabase each time, and they fill grids and the form's shared
' collections. Each database routine follows the same pattern: open a connection, build a query
' from the task or server name, read or bind the rows, then close the recordset and connection,
' with the Catch block closing whatever is still open. HandleProcessStart is raised by the status
' updater and picks a step by process name, creating or resetting _selectedShares and
' _accountsByServer before the collection routines fill them. Failures are written to the log
' rather than rethrown.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPowerSearchWizard
    Inherits Form

#Region "Global Variables"
#End Region

    ''' <summary>
    ''' Loads the selected profile for Object Enumeration tab
    ''' </summary>
    Private Sub LoadSelectedProfileForObjectEnum(ByRef intHostOption As Integer, ByVal strTaskName As String, ByVal strObjEnumType As String, ByRef strProfilename As String)
        ' bln records whether the connection opened, and every query and close step below runs
        ' only when it is True.
        Dim bln As Boolean = False
        Dim blnIfLoaded As Boolean = False
        Dim blnObjectEnumIsFound As Boolean = False
        Dim objADOConn As Object = Nothing
        Dim objADORS As Object = Nothing
        Dim strQuery As String = Nothing
        Dim strTableName As String = String.Empty
        Try
            Cursor.Current = Cursors.WaitCursor
            ' On Access a late-bound ADO connection is created here, while on SQL Server
            ' OpenDBConnectionEx supplies the connection object and GetTableResName adds a table
            ' prefix that is used in the query.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then ''Access
                objADOConn = CreateObject("ADODB.Connection")
                bln = ReportHelpers.OpenConnection(objADOConn, GObj_DataHandler.DbName("Power Search"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then ''SQL Server
                bln = ReportHelpers.OpenDBConnectionEx(objADOConn, GObj_DataHandler.SingleSQLDbName("Power Search"))
                strTableName = GObj_DataHandler.GetTableResName("Power Search")
            End If

            ' The table name is the SQL tables prefix, then strTableName (empty on Access), then
            ' tblHostsListForObjectEnum; rows are filtered on both the task name and the
            ' enumeration object type, each wrapped by mGlob.Quotes.
            strQuery = "Select distinct * from [" & ADConnectionManager.GetSQLTablesName() & strTableName & "tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName) & " And [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strObjEnumType)
            If bln Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then ''Access
                    objADORS = CreateObject("ADODB.Recordset")
                    blnIfLoaded = ReportHelpers.OpenRecordSet(objADORS, strQuery, objADOConn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then ''SQL Server
                    blnIfLoaded = OpenRecordsetEx(objADOConn, objADORS, strQuery)
                End If
                If blnIfLoaded Then
                    blnObjectEnumIsFound = objADORS.EOF
                    ' Each row overwrites both ByRef outputs, so with several matching rows the
                    ' caller receives the last row's values; with no rows, intHostOption and
                    ' strProfilename keep whatever the caller passed in.
                    While Not objADORS.EOF
                        If Not IsDBNull(objADORS("HostOption").Value) Then
                            ' A NULL HostOption is treated as 0, which then selects the Host Name
                            ' column below.
                            intHostOption = objADORS("HostOption").Value
                        Else
                            intHostOption = 0
                        End If
                        ' The option value picks the source column: HostOption 2 with ProfileName
                        ' "P1" returns "P1", while HostOption 0 with Host Name "SRV" returns
                        ' "SRV", so strProfilename carries either kind of name. A NULL in the
                        ' chosen column gives an empty string.
                        If intHostOption > 0 Then
                            If Not IsDBNull(objADORS("ProfileName").Value) Then
                                strProfilename = objADORS("ProfileName").Value
                            Else
                                strProfilename = ""
                            End If
                        Else
                            If Not IsDBNull(objADORS("Host Name").Value) Then
                                strProfilename = objADORS("Host Name").Value
                            Else
                                strProfilename = ""
                            End If
                        End If
                        ' Without MoveNext the forward-only cursor would never reach EOF and the
                        ' loop would not end.
                        objADORS.MoveNext()
                    End While
                    ''Close the Recordset
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then ''Access
                        ' Each back end is closed with the helper that matches how its recordset
                        ' was opened.
                        ReportHelpers.CloseRecordset(objADORS, True)
                    Else ''SQL Server
                        ReportHelpers.CloseRecordsetEx(objADORS)
                    End If
                End If
                ''Close the connection
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then ''Access
                    ReportHelpers.CloseConnection(objADOConn)
                Else ''SQL Server
                    ReportHelpers.CloseDBConnectionEx(objADOConn)
                End If
            End If
            ''Unlock the status bar display, it was locked somewhere in the code
            ReportHelpers.LockWindowUpdate(0)
            Cursor.Current = Cursors.Default
        Catch objException As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "LoadSelectedProfileForObjectEnum")
            ' ADO State 0 means closed, so only objects that actually opened are closed here,
            ' avoiding a second error from closing a never-opened object.
            If objADORS IsNot Nothing AndAlso objADORS.State <> 0 Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then ReportHelpers.CloseRecordset(objADORS, True) Else ReportHelpers.CloseRecordsetEx(objADORS)
            End If
            If objADOConn IsNot Nothing AndAlso objADOConn.State <> 0 Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then ReportHelpers.CloseConnection(objADOConn) Else ReportHelpers.CloseDBConnectionEx(objADOConn)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the share entry in objListOfShares by the lower-cased strServerName and sets its
    ''' IncludeSubFolders flag. A missing key raises an error that the empty Catch swallows, so the
    ''' call then has no effect.
    ''' </summary>
    Private Sub SetIncludeSubFolders(ByRef objGrdView As DataGridViewRow, ByRef strServerName As String, ByRef blnisSubFolder As Boolean, ByRef ShareLvlCount As Short, ByRef objListOfShares As Collection)
        Dim objShare As NTFSSecurityManagementSuiteCommon.SharedFolderInfo
        Try
            If Not objGrdView Is Nothing Then
                objShare = objListOfShares(LCase(strServerName))
                objShare.IncludeSubFolders = blnisSubFolder
            End If
        Catch excep As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Shows the report name in ExcludeTextBox, made read-only so it cannot be edited, and the
    ''' description in SearchTextBox.
    ''' </summary>
    Public Sub IntializeReportInfo(ByVal ReportName As String, ByVal ReportDescription As String)
        Try
            ''Set the Report Details
            ExcludeTextBox.Text = ReportName
            ExcludeTextBox.ReadOnly = True
            SearchTextBox.Text = ReportDescription
        Catch excep As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "IntializeReportInfo")
        End Try
    End Sub

    ''' <summary>
    ''' Determines If Save Report is specified
    ''' </summary>
    ''' <returns>Boolean</returns>
    Private Function IsValidSearchReport(ByVal strTaskName As String) As Boolean
        ' The function returns True only when tblSearchReports holds no row for strTaskName. For
        ' example, a count of 0 gives True and a count of 3 gives False. A connection that fails
        ' to open or any exception leaves the initial False.
        Dim mBooleanValue As Boolean = False
        Dim objADOConn As Object = Nothing
        Dim objADORs As Object = Nothing
        Dim bln As Boolean = False
        Dim blnResult As Boolean = False
        Dim strTableName As String = String.Empty
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then ''Access
                objADOConn = CreateObject("ADODB.Connection")
                bln = ReportHelpers.OpenConnection(objADOConn, GObj_DataHandler.DbName("Power Search"))
            Else 'SQL Server
                bln = ReportHelpers.OpenDBConnectionEx(objADOConn, GObj_DataHandler.SingleSQLDbName("Power Search"))
                strTableName = GObj_DataHandler.GetTableResName("Power Search")
            End If
            If bln Then
                objADORs = CreateObject("ADODB.Recordset")

                ' Execute returns its own open recordset holding a single FldCount row, and it
                ' replaces the object created above.
                objADORs = objADOConn.Execute(("Select count(*) as FldCount from [" & ADConnectionManager.GetSQLTablesName() & strTableName & "tblSearchReports] where [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName)))
                ' A non-zero state means the recordset is open, so the count can be read.
                If objADORs.state Then
                    If objADORs("FldCount").value = 0 Then
                        blnResult = True
                    ElseIf objADORs("FldCount").value > 0 Then
                        blnResult = False
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then ''Access
                    ReportHelpers.CloseRecordset(objADORs, True)
                Else ''SQL
                    ReportHelpers.CloseRecordsetEx(objADORs)
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then ''Access
                    ReportHelpers.CloseConnection(objADOConn)
                Else ''SQL
                    ReportHelpers.CloseDBConnectionEx(objADOConn)
                End If
            End If

        Catch excep As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "IsValidSearchReport")
            If objADORs IsNot Nothing AndAlso objADORs.State <> 0 Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then ReportHelpers.CloseRecordset(objADORs, True) Else ReportHelpers.CloseRecordsetEx(objADORs)
            End If
            If objADOConn IsNot Nothing AndAlso objADOConn.State <> 0 Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then ReportHelpers.CloseConnection(objADOConn) Else ReportHelpers.CloseDBConnectionEx(objADOConn)
            End If
        End Try
        Return blnResult
    End Function

    ''' <summary>
    ''' Collect all the User and group accounts for the selected domain
    ''' </summary>
    Private Sub CollectAllUserAndGroupAccounts(ByVal strTaskName As String, ByVal strDomainName As String)
        ' Prepares the shared data handler, makes sure the enumerator's database or tables exist,
        ' gets stored credentials for the domain, and then has the enumerator collect users and
        ' groups for the task.
        Dim objCollectUsrGrp As NTFSChangeAuditorAnalyser.Enumerator
        Dim strPassword As String
        Dim strUsername As String
        Try
            ' These values are set on the shared GObj_DataHandler, which is handed to the
            ' enumerator below, so they must be in place before CollectUsersAndGroups runs.
            GObj_DataHandler.GStr_Resource = "Reports"
            GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"

            objCollectUsrGrp = New NTFSChangeAuditorAnalyser.Enumerator
            objCollectUsrGrp.GObj_DataHandler = GObj_DataHandler
            objCollectUsrGrp.ConnectionMGRObject = gobjConnectionMGR
            ' The form's window handle is passed as a 32-bit integer.
            objCollectUsrGrp.PermissionsReportFolderNameWindowHandle = Handle.ToInt32

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            strUsername = String.Empty
            strPassword = String.Empty
            ' The credentials are filled ByRef; they start empty, so if no stored account is found
            ' the collection runs with empty strings.
            ADConnectionManager.GetUserNamePasswordForDomain(strDomainName, strUsername, strPassword)
            objCollectUsrGrp.CollectUsersAndGroups(strTaskName, strDomainName, strUsername, strPassword, False)
            objCollectUsrGrp = Nothing
        Catch objException As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "CollectAllUserAndGroupAccounts")
        End Try
    End Sub

    ''' <summary>
    ''' Load the details of a domain controller from the database to DC list view. 
    ''' </summary>
    Public Sub LoadDCAllAccountsListToListView(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strDBName As String)
        ' With On Error Resume Next, any failing step is skipped and execution continues, so a
        ' failed open or Fill can leave the grid unbound instead of raising an error.
        On Error Resume Next
        Dim strSqlStmt As String = String.Empty
        Dim OleDbConn As OleDbConnection = Nothing
        Dim ADODAdapter As OleDbDataAdapter = Nothing
        Dim SQLConn As SqlConnection = Nothing
        Dim objADODataSet As DataSet
        Dim SQLAdapter As SqlDataAdapter = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' Access queries the plain table, while SQL Server qualifies it with strDBName, the
            ' dbo schema and the table prefix; in both cases the server is matched with a leading
            ' "\\", so "SRV01" is searched as "\\SRV01".
            strSqlStmt = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strSqlStmt = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & "EnumerationtblDCAllAccounts] where [ServerName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName)
        End If

        OleDbConn = Nothing
        ADODAdapter = Nothing
        SQLConn = Nothing

        ' The grid is unbound first so rows from an earlier server do not remain if this load
        ' fails.
        objgrdview.DataSource = Nothing

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' On Access, strDBName names the database to open; on SQL Server the connection opens
            ' with an empty name and the database comes from the three-part name in the query.
            If ReportHelpers.OpenOLEDBConnection(OleDbConn, strDBName) = True Then
                'Filling The DataSets To The ADODAdapter...
                ADODAdapter = New OleDbDataAdapter(strSqlStmt, OleDbConn)

                objADODataSet = New DataSet
                ADODAdapter.Fill(objADODataSet, "ResultTable")
                objgrdview.DataSource = objADODataSet.Tables("ResultTable")

            End If

            ' The close call runs whether or not the open succeeded.
            ReportHelpers.CloseOLEDBConnection(OleDbConn)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.OpenSQLConnection(SQLConn, "") = True Then

                SQLAdapter = New SqlDataAdapter(strSqlStmt, SQLConn)
                objADODataSet = New DataSet
                SQLAdapter.Fill(objADODataSet, "ResultTable")
                objgrdview.DataSource = objADODataSet.Tables("ResultTable")
                SQLAdapter = Nothing
            End If
            ReportHelpers.CloseSQLConnection(SQLConn, False)
        End If
    End Sub

    ''' <summary>
    ''' Only raises _isCancelled2; long-running steps elsewhere are expected to check this flag.
    ''' </summary>
    Private Sub HandleProcessCancel(sender As Object, e As Pelvera.Windows.Application.UI.ProcessCancelEventArgs) Handles objStatusUpdater.ProcessCancel
        _isCancelled2 = True
    End Sub

    Private Sub HandleProcessStart(sender As Object, e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        ' Cancelling is disabled and a marquee bar is shown, because the steps below do not report
        ' a known total up front.
        objStatusUpdater.CanCancel = False
        objStatusUpdater.MarqueeStyle = True
        Dim intCount As Integer = 0
        Dim intTotal As Integer = 0
        Dim strServerName As String
        Dim strShareName As String
        Dim objlstUserRights As List(Of String)
        Dim strTempName As String
        Dim objKeyPair As KeyValuePair(Of String, List(Of String))
        Dim objLstRights As List(Of String)
        Dim strKey As String
        Dim objUsrGrpKeyPairs As KeyValuePair(Of String, List(Of String))

        Try
            ''Calls a method to perform the action specified in e.ProcessName
            ''Written like this, we create the effect of background processing.
            Select Case e.ProcessName
                Case "AddItems"
                    AddAllItems()
                Case "AddAllDCAccounts"
                    ' For every selected DC key and workstation key, the Enumerator database is
                    ' passed by name: a file name from DbName on Access, or a database name from
                    ' SingleSQLDbName on SQL Server. IIf evaluates both lookups each time.
                    For Each strServerName In SelectedDC.Keys
                        AddDCAllAccountsListToListView(strServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")))
                    Next
                    For Each strShareName In SelectedWk.Keys
                        AddAllWksAccountsListToListView(strShareName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")))
                    Next
                Case "AddProfileShares"
                    AddSharesFromProfile(GridFolderList, _profileShares)
                Case "CollectSelectedShares"
                    ' The collection is created on first use; blnCollect is True only while it is
                    ' empty, so the first run gathers shares and later runs with entries present
                    ' pass False.
                    If IsNothing(_selectedShares) Then
                        _selectedShares = New Collection
                    End If
                    objStatusUpdater.OnProcessStatusUpdate("Loading shares....")
                    CollectSelectedShares(_collectedTreeView, False, IIf(_selectedShares.Count = 0, True, False))
                Case "CollectSelectedUsers"
                    ' The dictionary is reset on every run so the progress count covers only
                    ' accounts gathered in this run.
                    If IsNothing(_accountsByServer) Then
                        _accountsByServer = New Dictionary(Of String, List(Of String))
                    Else
                        _accountsByServer.Clear()
                    End If
                    CollectSelectedUsers1(_collectedTreeView, False, False, False)
                    ' Each dictionary value must hold at least two entries, because items 0 and 1
                    ' are passed to the grid; a shorter list raises an error that the outer Catch
                    ' logs, skipping the remaining entries. With 5 keys the status reads "1 of 5"
                    ' through "5 of 5".
                    If _accountsByServer.Count > 0 Then
                        strTempName = ""
                        intTotal = _accountsByServer.Count
                        For Each objKeyPair In _accountsByServer
                            intCount += 1
                            objStatusUpdater.OnProcessStatusUpdate("Adding user or group accounts " & intCount & " of " & intTotal)
                            objlstUserRights = objKeyPair.Value
                            strTempName = objKeyPair.Key
                            AddCollectedUsersToListview(GridSearchResults, objKeyPair.Key, objlstUserRights(0).ToString, objlstUserRights(1).ToString)
                        Next
                    End If
                ' This case repeats the one above, but passes True as the last flag and writes the
                ' results to GridAccountList instead of GridSearchResults.
                Case "CollectSelectedUsersForACL"
                    If IsNothing(_accountsByServer) Then
                        _accountsByServer = New Dictionary(Of String, List(Of String))
                    Else
                        _accountsByServer.Clear()
                    End If
                    CollectSelectedUsers1(_collectedTreeView, False, False, True)
                    If _accountsByServer.Count > 0 Then
                        strKey = ""
                        intTotal = _accountsByServer.Count
                        For Each objUsrGrpKeyPairs In _accountsByServer
                            intCount += 1
                            objStatusUpdater.OnProcessStatusUpdate("Adding user or group accounts " & intCount & " of " & intTotal)
                            objLstRights = objUsrGrpKeyPairs.Value
                            strKey = objUsrGrpKeyPairs.Key
                            AddCollectedUsersToListview(GridAccountList, objUsrGrpKeyPairs.Key, objLstRights(0).ToString, objLstRights(1).ToString)
                        Next
                    End If
            End Select
        Catch excep As Exception
            ' Errors from any step are logged under the label objStatusUpdater_ProcessStart.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "objStatusUpdater_ProcessStart")
        End Try
    End Sub

    Public Sub AddAllItems()
        Try
        Catch excep As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "AddAllItems")
        End Try
    End Sub

    ''' <summary>
    ''' Walks the top-level nodes of the tree and treats those whose Tag starts with the fixed
    ''' marker prefix as shares. When blnCollect is set, each marked node is registered once in
    ''' _selectedShares, keyed by its lower-cased text, so that collection must already exist.
    ''' Checked marked nodes are added to GridFolderList unless the run is cancelled, and
    ''' SearchSharesSubNodes then repeats the same work below each node.
    ''' </summary>
    Public Sub CollectSelectedShares1(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)
        Dim strShareName As String = String.Empty
        Dim strServerName As String = String.Empty
        Dim blnIsSubFolder As Boolean = False
        Dim objSharedFolderInfo As NTFSSecurityManagementSuiteCommon.SharedFolderInfo
        Dim intShareLvlCount As Integer = 0
        Try
            ''Collect the all the checked shares(Visible and Invisible) from the Share treeview
            For Each trv As TreeNode In trvShareFolder.Nodes
                If Not trv Is Nothing Then
                    strServerName = trv.Tag
                    If blnCollect AndAlso Not String.IsNullOrEmpty(strServerName) AndAlso strServerName.StartsWith("*$^&@") Then
                        ' Each new entry holds only the node's text as SharedFolderName; the other
                        ' settings keep their defaults.
                        objSharedFolderInfo = New NTFSSecurityManagementSuiteCommon.SharedFolderInfo
                        objSharedFolderInfo.SharedFolderName = trv.Text
                        blnIsSubFolder = objSharedFolderInfo.IncludeSubFolders
                        intShareLvlCount = objSharedFolderInfo.SubFolderLevel
                        ' Collection.Add raises an error on a duplicate key, so a share already
                        ' registered is skipped.
                        If Not _selectedShares.Contains(LCase(trv.Text)) Then
                            _selectedShares.Add(objSharedFolderInfo, LCase(trv.Text))
                        End If
                        objSharedFolderInfo = Nothing
                    End If
                End If
                If trv.Checked Then
                    strShareName = trv.Tag
                    If Not blnIsCanelled AndAlso Not String.IsNullOrEmpty(strShareName) AndAlso strShareName.StartsWith("*$^&@") Then
                        ' The node's grandparent text is passed together with the share text when
                        ' the grid row is added.
                        AddSharedFolderToGrid(GridFolderList, trv.Text, trv.Parent.Parent.Text)
                    End If
                End If
                ' Child nodes are searched with the same cancel and collect flags, so nested
                ' shares are handled the same way as top-level ones.
                SearchSharesSubNodes(trv, blnIsCanelled, blnCollect)
            Next
        Catch excep As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "CollectSelectedShares")
        End Try
    End Sub

End Class
End Namespace
