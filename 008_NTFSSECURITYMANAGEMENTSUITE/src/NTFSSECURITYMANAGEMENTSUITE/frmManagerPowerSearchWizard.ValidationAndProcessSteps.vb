' Loads and checks power search wizard data from a back end that is either an Access database
' reached through ADO COM objects or a SQL Server database, choosing the open, recordset and close
' helpers by ADConnectionManager.BackEndDatabase at every step. Under SQL Server, table names get
' the resource prefix from the data handler. Status-updater process events dispatch by process
' name to routines that fill the results and summary grids, collect accounts and walk the share
' tree. The tree walkers register tagged share nodes in the form-level shared folder collection,
' keyed by lower-cased node text, and add checked ones to the results grid, so that collection
' must exist before collecting. Errors are logged through mGlob.WriteToLog and not rethrown.
Imports VB = Microsoft.VisualBasic
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports
Imports NTFSManagerAnalyser

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmManagerPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the host rows for a task and enumeration object type and returns, through the ByRef
    ''' arguments, the host option and a name. The name is the profile name when the option is above
    ''' zero and the host name when it is zero or null. Each row overwrites both outputs, so the
    ''' last row read wins. With no rows, or when the connection or query fails, both arguments keep
    ''' the caller's values.
    ''' </summary>
    Private Sub LoadSelectedProfileForObjectEnum(ByRef intHostOption As Integer, ByVal strTaskName As String, ByVal strEnumObject As String, ByRef strProfileName As String)

        Dim cnnManagerDB As Object = Nothing
        Dim rstHostsList As Object = Nothing
        Dim dbOpen As Boolean = False
        Dim blnFlg As Boolean = False
        Dim blnRetrive As Boolean = False
        Dim strQuery As String = Nothing
        ' Stays empty for Access, so the bare table name is used there; under SQL Server it holds
        ' the prefix returned by GetTableResName.
        Dim strTableprefixname As String = String.Empty
        Try

            Cursor.Current = Cursors.WaitCursor
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                cnnManagerDB = CreateObject("ADODB.Connection")
                dbOpen = ReportHelpers.OpenConnection(cnnManagerDB, StartupModule.Gobj_Manager_DataHandler.DbName("Manager Power Search"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                dbOpen = ReportHelpers.OpenDBConnectionEx(cnnManagerDB, StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"))
                strTableprefixname = StartupModule.Gobj_Manager_DataHandler.GetTableResName("Manager Power Search")
            End If

            ' Both values pass through mGlob.Quotes before being joined into the SQL text.
            ' DISTINCT * removes only rows that are identical in every column.
            strQuery = "Select distinct * from [" & strTableprefixname & "tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName) & " And [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strEnumObject)
            If dbOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rstHostsList = CreateObject("ADODB.Recordset")
                    ' A forward-only, read-only cursor is enough because the rows are read once,
                    ' in order, and never changed.
                    blnFlg = ReportHelpers.OpenRecordSet(rstHostsList, strQuery, cnnManagerDB, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    blnFlg = mGlob.OpenRecordsetEx(cnnManagerDB, rstHostsList, strQuery)
                End If


                If blnFlg Then

                    blnRetrive = rstHostsList.EOF
                    While Not rstHostsList.EOF
                        ' A null HostOption is treated as 0, which sends the row down the
                        ' host-name branch below.
                        If Not IsDBNull(rstHostsList("HostOption").Value) Then
                            intHostOption = rstHostsList("HostOption").Value
                        Else
                            intHostOption = 0
                        End If

                        ' Example: HostOption 2 with ProfileName "P1" gives "P1"; HostOption 0
                        ' with Host Name "SRV01" gives "SRV01". A null column in the chosen branch
                        ' gives an empty string.
                        If intHostOption > 0 Then
                            If Not IsDBNull(rstHostsList("ProfileName").Value) Then
                                strProfileName = rstHostsList("ProfileName").Value
                            Else
                                strProfileName = ""

                            End If
                        Else
                            If Not IsDBNull(rstHostsList("Host Name").Value) Then
                                strProfileName = rstHostsList("Host Name").Value
                            Else
                                strProfileName = ""
                            End If
                        End If

                        rstHostsList.MoveNext()
                    End While

                    ' The recordset is closed only when it opened, but the connection is closed
                    ' whenever dbOpen is set, whatever the recordset outcome.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(rstHostsList, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(rstHostsList)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(cnnManagerDB)
                Else
                    ReportHelpers.CloseDBConnectionEx(cnnManagerDB)
                End If

            End If
            ReportHelpers.LockWindowUpdate(0)
            Cursor.Current = Cursors.Default


            Exit Sub
        Catch excp As Exception
            ' On failure the same close steps run, each guarded by its flag so only handles that
            ' were opened are closed, and the wait cursor is reset.
            mGlob.WriteToLog(VB.Err.Number, VB.Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "LoadSelectedProfileForObjectEnum")
            If blnFlg Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(rstHostsList, True)
                Else
                    ReportHelpers.CloseRecordsetEx(rstHostsList)
                End If
            End If
            If dbOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(cnnManagerDB)
                Else
                    ReportHelpers.CloseDBConnectionEx(cnnManagerDB)
                End If
            End If
            Cursor.Current = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Looks up the SharedFolderInfo stored under the lower-cased key and sets its subfolder
    ''' options. The row argument only guards the update and is never read otherwise. A key that is
    ''' not in the collection makes Collection.Item throw, and with no handler here that exception
    ''' reaches the caller.
    ''' </summary>
    Private Sub SetIncludeSubFolders(ByRef objConbo As DataGridViewRow, ByRef strKey As String, ByRef blnIncludeSubFolders As Boolean, ByRef intSubFolderLevel As Short, ByRef colSharedFolders As Collection)
        If Not objConbo Is Nothing Then
            Dim objItemInfo As SharedFolderInfo = Nothing

            ' The tree walkers store keys with LCase, so lower-casing here matches entries
            ' whatever the case of the node text.
            objItemInfo = colSharedFolders.Item(LCase(strKey))
            objItemInfo.IncludeSubFolders = blnIncludeSubFolders
            objItemInfo.SubFolderLevel = intSubFolderLevel
        End If
    End Sub

    ''' <summary>
    ''' The report name goes to SearchEndTextBox, which is made read-only, and the description goes
    ''' to SearchStartTextBox.
    ''' </summary>
    Public Sub IntializeReportInfo(ByVal ReportName As String, ByVal ReportDescription As String)

        Try

            SearchEndTextBox.Text = ReportName
            SearchEndTextBox.ReadOnly = True
            SearchStartTextBox.Text = ReportDescription

        Catch excp As Exception
            mGlob.WriteToLog(VB.Err.Number, VB.Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "IntializeReportInfo")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the count query runs and finds no row in the search reports table
    ''' with this task name. It returns False when such a row exists, when the connection does not
    ''' open, or on any error.
    ''' </summary>
    Private Function IsValidSearchReport(ByVal strTaskName As String) As Boolean

        Dim cnnManagerDB As Object = Nothing
        Dim rstReport As Object = Nothing
        Dim dbOpen As Boolean = False
        Dim blnFlg As Boolean = False
        Dim mblnFlg As Boolean = False
        Dim strTableprefixname As String = String.Empty

        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                cnnManagerDB = CreateObject("ADODB.Connection")
                dbOpen = ReportHelpers.OpenConnection(cnnManagerDB, StartupModule.Gobj_Manager_DataHandler.DbName("Manager Power Search"))
            Else
                dbOpen = ReportHelpers.OpenDBConnectionEx(cnnManagerDB, StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"))
                strTableprefixname = StartupModule.Gobj_Manager_DataHandler.GetTableResName("Manager Power Search")
            End If

            If dbOpen Then


                rstReport = CreateObject("ADODB.Recordset")
                ' COUNT(*) returns exactly one row, so FldCount can be read without an EOF check
                ' once the recordset is open.
                rstReport = cnnManagerDB.Execute("Select count(*) as FldCount from [" & strTableprefixname & "tblSearchReports] where [TaskName]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
                ' An ADO State of zero means closed, so a recordset that did not open leaves the
                ' result False.
                If rstReport.state Then
                    ' Example: a count of 0 gives True; a count of 3 gives False.
                    If rstReport("FldCount").Value = 0 Then
                        mblnFlg = True
                    ElseIf rstReport("FldCount").Value > 0 Then
                        mblnFlg = False
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(rstReport, True)
                Else
                    ReportHelpers.CloseRecordsetEx(rstReport)
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(cnnManagerDB)
                Else
                    ReportHelpers.CloseDBConnectionEx(cnnManagerDB)
                End If
            End If


        Catch excp As Exception
            mGlob.WriteToLog(VB.Err.Number, VB.Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "IsValidSearchReport")
            If rstReport IsNot Nothing AndAlso rstReport.state Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(rstReport, True)
                Else
                    ReportHelpers.CloseRecordsetEx(rstReport)
                End If
            End If
            If dbOpen Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(cnnManagerDB)
                Else
                    ReportHelpers.CloseDBConnectionEx(cnnManagerDB)
                End If
            End If
        End Try

        ' The flag starts False, so every path that skips the count check returns False.
        Return mblnFlg


    End Function

    ''' <summary>
    ''' Runs a user-and-group enumeration for one domain. It sets the data handler's resource and
    ''' tab, wires the enumerator to the shared handler and connection manager, makes sure the
    ''' Enumerator database or SQL tables exist, fetches the domain's stored credentials and then
    ''' collects. Results go to the store through the handler and are not returned.
    ''' </summary>
    Private Sub CollectAllUserAndGroupAccounts(ByVal strEnumName As String, ByVal strDomain As String)

        Dim objEnumrator As NTFSChangeAuditorAnalyser.Enumerator
        Dim mstrPassword As String
        Dim mstrUserName As String
        Try

            ' These handler settings are made before the enumerator receives the handler and stay
            ' set after this method returns.
            StartupModule.Gobj_Manager_DataHandler.GStr_Resource = "Reports"
            StartupModule.Gobj_Manager_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"

            objEnumrator = New NTFSChangeAuditorAnalyser.Enumerator
            objEnumrator.GObj_DataHandler = StartupModule.Gobj_Manager_DataHandler
            objEnumrator.ConnectionMGRObject = NTFSSecurityManagementSuiteCommon.mVariables.gobjConnectionMGR
            ' The form's window handle is passed as a 32-bit integer.
            objEnumrator.PermissionsReportFolderNameWindowHandle = Me.Handle.ToInt32()
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' The Enumerator database or tables are checked before collection starts, since
                ' the enumerator writes through the same handler.
                StartupModule.Gobj_Manager_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                StartupModule.Gobj_Manager_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            mstrUserName = String.Empty
            mstrPassword = String.Empty

            ' The user name and password start empty and are filled through the ByRef arguments of
            ' this lookup.
            ADConnectionManager.GetUserNamePasswordForDomain(strDomain, mstrUserName, mstrPassword)

            objEnumrator.CollectUsersAndGroups(strEnumName, strDomain, mstrUserName, mstrPassword, False)
            objEnumrator = Nothing
        Catch excp As Exception
            mGlob.WriteToLog(VB.Err.Number, VB.Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "CollectAllUserAndGroupAccounts")
        End Try
    End Sub

    ''' <summary>
    ''' Binds the grid to the accounts of one server, read from tblDCAllAccounts under Access or
    ''' EnumerationtblDCAllAccounts in the named database under SQL Server. The server name gets two
    ''' leading backslashes before the match, so "DC1" matches stored "\\DC1". The grid is unbound
    ''' first, so a failed load leaves it empty.
    ''' </summary>
    Public Sub LoadDCAllAccountsListToListView(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strDBName As String)
        ' With On Error Resume Next, a failing statement is skipped. For example, a failed Fill
        ' leaves the grid unbound, but the close call still runs.
        On Error Resume Next

        Dim strquery As String = String.Empty
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strquery = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' The SQL Server form names the database and the dbo schema in the table reference
            ' itself, taking the database name from strDBName.
            strquery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblDCAllAccounts] where [ServerName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName)
        End If

        Dim cnnSQLServerInstance As System.Data.OleDb.OleDbConnection = Nothing
        Dim objConnection As System.Data.SqlClient.SqlConnection = Nothing
        Dim dmprcViewer As System.Data.OleDb.OleDbDataAdapter = Nothing
        Dim ds As System.Data.DataSet
        Dim Adapter As System.Data.SqlClient.SqlDataAdapter

        objgrdview.DataSource = Nothing

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then

            ' Under Access, strDBName is the database handed to the OLE DB open helper rather than
            ' part of the query.
            If ReportHelpers.OpenOLEDBConnection(cnnSQLServerInstance, strDBName) Then

                dmprcViewer = New System.Data.OleDb.OleDbDataAdapter(strquery, cnnSQLServerInstance)

                ds = New System.Data.DataSet
                dmprcViewer.Fill(ds, "ResultTable")
                objgrdview.DataSource = ds.Tables("ResultTable")
            End If

            ' The close helper is called whether or not the open succeeded.
            ReportHelpers.CloseOLEDBConnection(cnnSQLServerInstance)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.OpenSQLConnection(objConnection, "") Then

                Adapter = New System.Data.SqlClient.SqlDataAdapter(strquery, objConnection)

                ds = New System.Data.DataSet
                Adapter.Fill(ds, "ResultTable")
                objgrdview.DataSource = ds.Tables("ResultTable")
                Adapter = Nothing
            End If
            ReportHelpers.CloseSQLConnection(objConnection, False)
        End If


    End Sub

    ''' <summary>
    ''' Only sets the form-level cancel flag; nothing here stops work that is already running.
    ''' </summary>
    Private Sub HandleProcessCancel(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessCancelEventArgs) Handles objStatusUpdater.ProcessCancel
        _cancelRequested = True
    End Sub

    ''' <summary>
    ''' Dispatches a status-updater process by its name; an unknown name does nothing. Cancelling is
    ''' switched off and marquee progress is turned on before any branch runs.
    ''' </summary>
    Private Sub HandleProcessStart(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart

        objStatusUpdater.CanCancel = False
        objStatusUpdater.MarqueeStyle = True
        Dim intCurrent As Integer = 0
        Dim intTotalCount As Integer
        Dim strDCName As String

        Dim strWkName As String
        Dim objList As List(Of String)
        Dim strUserDomainGroupName As String

        Try
            Select Case e.ProcessName
                Case "AddItems"
                    AddAllItems()
                Case "AddAllDCAccounts"
                    ' Each selected domain controller key, then each selected workstation key, is
                    ' loaded from the Enumerator store. The store is the Access file name or the
                    ' SQL database name, depending on the back end. IIf evaluates both arguments,
                    ' so both name lookups run on every pass.
                    For Each strDCName In SelectedDC.Keys
                        AddDCAllAccountsListToListView(strDCName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.Gobj_Manager_DataHandler.DbName("Enumerator"), StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Enumerator")))
                    Next
                    For Each strWkName In SelectedWk.Keys
                        AddAllWksAccountsListToListView(strWkName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.Gobj_Manager_DataHandler.DbName("Enumerator"), StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Enumerator")))
                    Next
                Case "AddProfileShares"
                    AddSharesFromProfile(ResultsGrid, _shareDomains)
                Case "CollectSelectedShares"

                    ' The collection is created on first use, because the tree walkers add to it
                    ' when collecting.
                    If IsNothing(_sharedFolderCollection) Then
                        _sharedFolderCollection = New Collection
                    End If
                    objStatusUpdater.OnProcessStatusUpdate("Loading shares....")
                    ' The collect flag is True only while the collection is empty, so the tree is
                    ' registered once. Later runs only add checked shares to the grid. Example:
                    ' Count 0 passes True; Count 5 passes False.
                    CollectSelectedShares(_permissionsTree, False, IIf(_sharedFolderCollection.Count = 0, True, False))

                Case "CollectSelectedUsers"

                    ' The dictionary is reused and cleared, so each run starts empty before
                    ' CollectSelectedUsers1 fills it.
                    If IsNothing(_accountsByServer) Then
                        _accountsByServer = New Dictionary(Of String, List(Of String))
                    Else
                        _accountsByServer.Clear()
                    End If
                    CollectSelectedUsers1(_permissionsTree, False, False)
                    If _accountsByServer.Count > 0 Then
                        strUserDomainGroupName = ""
                        intTotalCount = _accountsByServer.Count
                        ' Each entry's key is passed with the first two list items to the summary
                        ' grid, and the status reads, for example, "Adding user or group accounts
                        ' 2 of 5". A list with fewer than two items throws; the handler below
                        ' catches it, and the remaining entries are skipped.
                        For Each objAccountEntry As KeyValuePair(Of String, List(Of String)) In _accountsByServer
                            intCurrent = intCurrent + 1
                            objStatusUpdater.OnProcessStatusUpdate("Adding user or group accounts " & intCurrent & " of " & intTotalCount)
                            objList = objAccountEntry.Value
                            strUserDomainGroupName = objAccountEntry.Key
                            AddCollectedUsersToGrid(SummaryGrid, objAccountEntry.Key, objList(0).ToString(), objList(1).ToString())
                        Next
                    End If
            End Select

        Catch excp As Exception
            ' Errors from any branch are logged under the name objStatusUpdater_ProcessStart.
            mGlob.WriteToLog(VB.Err.Number, VB.Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "objStatusUpdater_ProcessStart")
        End Try

    End Sub

    Public Sub AddAllItems()
        Try

        Catch excp As Exception
            mGlob.WriteToLog(VB.Err.Number, VB.Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "AddAllItems")
        End Try

    End Sub

    ''' <summary>
    ''' Walks the top-level nodes of the share tree. When blnCollect is set, each node whose tag
    ''' starts with the marker prefix becomes a new SharedFolderInfo keyed by its lower-cased text.
    ''' Unless cancelled, checked tagged nodes are added to ResultsGrid with their grandparent's
    ''' text, so tagged share nodes are expected two levels down. Each node then goes to
    ''' SearchSharesSubNodes for its subtree.
    ''' </summary>
    Public Sub CollectSelectedShares1(ByRef trvShareFolder As TreeView, ByVal blnIsCanelled As Boolean, ByVal blnCollect As Boolean)

        Dim strSNodeText As String = String.Empty
        Dim strSNodeTag As String = String.Empty
        Dim objShareItemInfo As SharedFolderInfo
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0
        Try

            ' Collecting requires _sharedFolderCollection to be created beforehand, as the process
            ' handler does.
            For Each objNode As TreeNode In trvShareFolder.Nodes
                If Not objNode Is Nothing Then

                    strSNodeTag = objNode.Tag
                    If blnCollect Then
                        If Not String.IsNullOrEmpty(strSNodeTag) AndAlso strSNodeTag.StartsWith("*$^&@") Then
                            objShareItemInfo = New SharedFolderInfo
                            objShareItemInfo.SharedFolderName = objNode.Text
                            blnIncludeSubFolders = objShareItemInfo.IncludeSubFolders
                            intSubFolderLevel = objShareItemInfo.SubFolderLevel
                            ' Keys are compared after LCase, so "Data" and "DATA" count as one
                            ' share, and the first node seen keeps the entry.
                            If Not _sharedFolderCollection.Contains(LCase(objNode.Text)) Then
                                _sharedFolderCollection.Add(objShareItemInfo, LCase(objNode.Text))
                            End If
                            objShareItemInfo = Nothing
                        End If
                    End If
                End If
                ' The tag test is repeated for checked nodes, so a checked node without the marker
                ' prefix is never added to the grid.
                If objNode.Checked Then
                    strSNodeText = objNode.Tag
                    If Not blnIsCanelled Then
                        If Not String.IsNullOrEmpty(strSNodeText) AndAlso strSNodeText.StartsWith("*$^&@") Then
                            AddSharedFolderToGrid(ResultsGrid, objNode.Text, objNode.Parent.Parent.Text)
                        End If
                    End If
                End If

                ' Every node is descended into, whether it is checked or not.
                SearchSharesSubNodes(objNode, blnIsCanelled, blnCollect)
            Next

        Catch excp As Exception
            mGlob.WriteToLog(VB.Err.Number, VB.Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "CollectSelectedShares")
        End Try
    End Sub

    ''' <summary>
    ''' Handles one node and then its immediate children the same way as the top-level walk, then
    ''' recurses into each child through SearchSharesSubNodes. For the present node, strSNodeText
    ''' holds the tag only when the node is checked; otherwise it stays empty and the grid add is
    ''' skipped.
    ''' </summary>
    Public Sub SearchSharesSubNodes1(ByRef PresentNode As System.Windows.Forms.TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)

        Dim strSNodeText As String = String.Empty
        Dim strSNodeTag As String = String.Empty
        Dim objShareItemInfo As SharedFolderInfo
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0

        Try

            If Not PresentNode Is Nothing Then
                strSNodeTag = PresentNode.Tag
                If blnCollect Then
                    If Not String.IsNullOrEmpty(strSNodeTag) AndAlso strSNodeTag.StartsWith("*$^&@") Then
                        objShareItemInfo = New SharedFolderInfo
                        objShareItemInfo.SharedFolderName = PresentNode.Text
                        blnIncludeSubFolders = objShareItemInfo.IncludeSubFolders
                        intSubFolderLevel = objShareItemInfo.SubFolderLevel
                        If Not _sharedFolderCollection.Contains(LCase(PresentNode.Text)) Then
                            _sharedFolderCollection.Add(objShareItemInfo, LCase(PresentNode.Text))
                        End If
                        objShareItemInfo = Nothing
                    End If
                End If
            End If
            If PresentNode.Checked Then
                strSNodeText = PresentNode.Tag
            End If
            If Not blnIsCancelled Then
                If Not String.IsNullOrEmpty(strSNodeText) AndAlso strSNodeText.StartsWith("*$^&@") Then
                    AddSharedFolderToGrid(ResultsGrid, PresentNode.Text, PresentNode.Parent.Parent.Text)
                End If
            End If

            ' Children get the same collect and add steps here before the recursive call handles
            ' their own children.
            If PresentNode.Nodes.Count > 0 Then
                For Each ChildNode As TreeNode In PresentNode.Nodes
                    If Not ChildNode Is Nothing Then
                        ' The tag is reset for each child, so a previous child's tag cannot carry
                        ' over into the collect test.
                        strSNodeTag = String.Empty
                        strSNodeTag = ChildNode.Tag
                        If blnCollect Then
                            If Not String.IsNullOrEmpty(strSNodeTag) AndAlso strSNodeTag.StartsWith("*$^&@") Then
                                objShareItemInfo = New SharedFolderInfo
                                objShareItemInfo.SharedFolderName = ChildNode.Text
                                blnIncludeSubFolders = objShareItemInfo.IncludeSubFolders
                                intSubFolderLevel = objShareItemInfo.SubFolderLevel
                                If Not _sharedFolderCollection.Contains(LCase(ChildNode.Text)) Then
                                    _sharedFolderCollection.Add(objShareItemInfo, LCase(ChildNode.Text))
                                End If
                                objShareItemInfo = Nothing

                            End If
                        End If
                        ' Reset for each child, so a previous checked child's tag cannot add an
                        ' unchecked one to the grid.
                        strSNodeText = String.Empty
                        If ChildNode.Checked Then
                            strSNodeText = ChildNode.Tag
                            If Not blnIsCancelled Then
                                If Not String.IsNullOrEmpty(strSNodeText) AndAlso strSNodeText.StartsWith("*$^&@") Then
                                    AddSharedFolderToGrid(ResultsGrid, ChildNode.Text, ChildNode.Parent.Parent.Text)
                                End If
                            End If

                        End If
                    End If
                    ' The recursion runs for every child, including one that fails the Nothing
                    ' check above.
                    SearchSharesSubNodes(ChildNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch excp As Exception
            mGlob.WriteToLog(VB.Err.Number, VB.Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "SearchSharesSubNodes")
        End Try
    End Sub

End Class
End Namespace
