' Backs the revoke-permission wizard's choice of shares and accounts. Share-picking dialogs hand
' their trees to CollectSelectedShares, and report host lists are checked for enumeration data
' before their shares load into SourceGrid. Account lists are queried from the enumeration tables
' straight into a grid. Database work branches on ADConnectionManager.BackEndDatabase: Access goes
' through ADODB or OleDb, SQL Server through the Ex helpers or SqlClient. The handlers share form
' state (_searchInfo, _accountCollection, SourceGrid, TargetGrid and the report names), so each
' dialog's result is read only after ShowDialog returns.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSManagerNativeAPI


Namespace NtfsSecurityReports
Partial Friend Class RevokePermissionWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads share rows for the selected servers from tblShares and adds them to SourceGrid through
    ''' FnAddTextToListView. Errors are swallowed by On Error Resume Next, so a failed open or query
    ''' simply leaves the grid as it was.
    ''' </summary>
    Private Sub LoadSharesForServers(ByRef lvwListView As ListView, ByRef ServerName As String, ByRef colAccounts As Collection, ByVal colSelectedItems As List(Of String), ByVal strOLEDB As String)
        On Error Resume Next
        Dim blnAdded As Boolean
        Dim conn As Object = Nothing
        Dim rsShare As Object = Nothing
        Dim DomServerIteam As String

        Dim strServerCollection As String = ""
        If Not colSelectedItems Is Nothing Then
            If colSelectedItems.Count > 0 Then
                Dim ServerItem As String

                For Each ServerItem In colSelectedItems
                    DomServerIteam = ServerItem
                    ' Entries may come as DOMAIN\SERVER; only the text after the first backslash
                    ' is kept, so "CORP\FS01" becomes FS01 before it is prefixed with \\.
                    If InStr(DomServerIteam, "\") Then
                        DomServerIteam = Mid(DomServerIteam, InStr(DomServerIteam, "\") + 1)
                    End If
                    ' Builds a comma-separated list of quoted UNC server names; the trailing comma
                    ' is cut below when the list is wrapped in parentheses for the IN clause.
                    strServerCollection = strServerCollection & Quotes("\\" & DomServerIteam) & ","
                Next
            End If
        End If
        ' A non-empty string gives a non-zero length, which counts as True here. With no servers
        ' selected the query is skipped, but the first-row selection at the end still runs.
        If Len(strServerCollection) Then
            strServerCollection = "(" & Microsoft.VisualBasic.Left(strServerCollection, Len(strServerCollection) - 1) & ")"
            ' Access uses the ADODB Open/Close helpers with a forward-only, read-only cursor. SQL
            ' Server uses the Ex helpers and prefixes the table name with strOLEDB.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' Open database
                conn = CreateObject("ADODB.Connection")
                If OpenConnection(conn, ServerName) Then
                    rsShare = CreateObject("ADODB.Recordset")
                    If OpenRecordSet(rsShare, "Select * from [tblShares] where [ServerName] in " & strServerCollection, conn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly) Then
                        While Not rsShare.EOF()
                            FnAddTextToListView(SourceGrid, rsShare("Share Path").Value, _accountCollection, rsShare("DomainName").value, blnAdded)
                            ' The loop stops at the first row that FnAddTextToListView reports as
                            ' added, so later rows of the recordset are not visited.
                            If blnAdded Then
                                Exit While
                            End If
                            rsShare.MoveNext()
                        End While
                        CloseRecordset(rsShare, True)
                    End If
                    CloseConnection(conn)
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If OpenDBConnectionEx(conn, ServerName) Then
                    If OpenRecordsetEx(conn, rsShare, "Select * from [" & strOLEDB & "tblShares] where [ServerName] in " & strServerCollection) Then
                        While Not rsShare.EOF()
                            FnAddTextToListView(SourceGrid, rsShare("Share Path").Value, _accountCollection, rsShare("DomainName").value, blnAdded)
                            If blnAdded Then
                                Exit While
                            End If
                            rsShare.MoveNext()
                        End While
                        CloseRecordsetEx(rsShare)
                    End If
                    CloseDBConnectionEx(conn)
                End If
            End If
        End If

        ' Selecting the first row gives the grid a current item after loading, whether or not rows
        ' were added by this call.
        If SourceGrid.Rows.Count > 0 Then
            SourceGrid.Rows.Item(0).Selected = True
        End If
    End Sub
    ''' <summary>
    ''' Opens the enterprise share-selection dialog configured from
    ''' _permissionManagerInfo.ReportKey, collects the shares picked in it, and then loads report
    ''' hosts unless the input came from the program.
    ''' </summary>
    Private Sub SelectEnterpriseShares(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        On Error Resume Next
        Dim blnISAnyFoldersSelected As Boolean
        Dim objCancel As DialogResult
        objCancel = DialogResult.None
        IsInputAlreadyGiven = True
        _searchInfo.IsPermissionsReport = True
        _folderPathChanged = False
        _searchInfo.ReportID = _permissionManagerInfo.ReportKey
        _searchInfo.EnableApplyToOption = False
        _searchInfo.OperationMode = True
        _searchInfo.ReportName = _permissionManagerInfo.ReportKey

        _searchInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExportActionDefaultHostSelection
        ' The listed report keys enumerate with object type 1; any other key uses type 2.
        If _permissionManagerInfo.ReportKey = "Report213" Or _permissionManagerInfo.ReportKey = "Report222" Or _permissionManagerInfo.ReportKey = "Report211" Or _permissionManagerInfo.ReportKey = "Report213" Or _permissionManagerInfo.ReportKey = "Report214" Then
            _searchInfo.EnumObjectType = 1
        Else
            _searchInfo.EnumObjectType = 2
        End If

        frmEnterpriseWithShares.gobjReportInfo = _searchInfo
        objCancel = frmEnterpriseWithShares.ShowDialog
        ' On Cancel the dialog reference is cleared and nothing is collected, so the grid and
        ' _accountCollection stay unchanged.
        If objCancel = DialogResult.Cancel Then
            frmEnterpriseWithShares = Nothing
            Exit Sub
        End If
        blnISAnyFoldersSelected = False
        ' The flag passed to CollectSelectedShares is True only when no shares were already held
        ' in _accountCollection.
        If _accountCollection.Count = 0 Then
            blnISAnyFoldersSelected = True
        Else
            blnISAnyFoldersSelected = False
        End If
        ' Reads from whichever tab was active when the dialog closed: tab 0 means the enterprise
        ' tree, any other tab the report tree.
        CollectSelectedShares(IIf(frmEnterpriseWithShares.MainTabs.SelectedIndex = 0, frmEnterpriseWithShares.tvwEnterprise, frmEnterpriseWithShares.ReportTreeView), False, blnISAnyFoldersSelected)
        frmEnterpriseWithShares = Nothing
        If Not IsInputFromProgram Then
            ' Report keys 222 to 225 take their hosts from the temporary or search report; every
            ' other key takes them from REPORT_ID.
            If _permissionManagerInfo.ReportKey = "Report222" Or _permissionManagerInfo.ReportKey = "Report223" Or _permissionManagerInfo.ReportKey = "Report224" Or _permissionManagerInfo.ReportKey = "Report225" Then
                ProcessSpecicUserShareInput()
            Else
                ProcessServerShareInput()
            End If
        End If
        ' Enables cmdCancel when SourceGrid has rows or the helper finds a selected shared folder
        ' in it. HelpButton depends on the row count alone.
        cmdCancel.Enabled = (SourceGrid.Rows.Count > 0 Or IsAnySharedFolderSelectedInListviewBR(SourceGrid))
        HelpButton.Enabled = (SourceGrid.Rows.Count > 0)
    End Sub
    ''' <summary>
    ''' Opens the share-folder selection dialog with the current grid as reference and rebuilds the
    ''' share list from its tree. OK and Cancel handle the dialog's collection in opposite orders.
    ''' </summary>
    Private Sub SelectShareFolders(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim blnISAnyFoldersSelected As Boolean = False
        Dim retCode As DialogResult = DialogResult.None
        On Error Resume Next
        _searchInfo.IsPermissionsReport = True
        _searchInfo.IsSearchReport = True
        _searchInfo.ReportID = REPORT_ID
        _searchInfo.EnableApplyToOption = False
        _searchInfo.OperationMode = True
        _searchInfo.ReportName = REPORT_ID
        _searchInfo.IsSearchLoaded = IsSearchLoaded

        _searchInfo.ReferenceGridView = SourceGrid
        If IsSearchLoaded Then
            _searchInfo.TempReportName = SearchReportName
            _searchInfo.SearchReportName = SearchReportName
        Else
            _searchInfo.TempReportName = TempReportName
        End If
        ' EnumObjectType receives the tab name string here, whereas SelectEnterpriseShares gives
        ' it a number.
        _searchInfo.EnumObjectType = "Reports-Enumeration-Shares"
        _searchInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExportActionDefaultHostSelection
        Dim objSharesByServer As New NTFSSECURITYMANAGEMENTSUITE.frmShareFolderSelection
        objSharesByServer.OBJReportInfo = _searchInfo
        retCode = objSharesByServer.ShowDialog()
        ' On OK the dialog's collection replaces _accountCollection before the grid is cleared and
        ' refilled. The empty-check therefore reflects the new selection.
        If retCode = DialogResult.OK Then
            _accountCollection = objSharesByServer.colSharedFoldersInfo
            SourceGrid.Rows.Clear()

            If _accountCollection.Count = 0 Then
                blnISAnyFoldersSelected = True
            Else
                blnISAnyFoldersSelected = False
            End If
            CollectSelectedShares(objSharesByServer.SharesTree, False, blnISAnyFoldersSelected)
        ElseIf retCode = DialogResult.Cancel Then
            ' On Cancel the empty-check and the collect call still see the previous
            ' _accountCollection, which is replaced by the dialog's collection only afterwards.
            ' The True argument marks this as the cancel path for CollectSelectedShares.
            If _accountCollection.Count = 0 Then
                blnISAnyFoldersSelected = True
            Else
                blnISAnyFoldersSelected = False
            End If
            CollectSelectedShares(objSharesByServer.SharesTree, True, blnISAnyFoldersSelected)
            _accountCollection = objSharesByServer.colSharedFoldersInfo
        End If
    End Sub
    ''' <summary>
    ''' Handles reports numbered below 220. It loads the hosts saved for REPORT_ID and shows their
    ''' shares only when HasEnumeratedHosts confirms share enumeration data exists for them.
    ''' </summary>
    Public Sub ProcessServerShareInput()
        Dim intPos As Short
        Dim Inclusion As List(Of String)
        ' The numeric part of the report ID drives the branch: "Report213" gives 213 and passes
        ' the test. This method has no error handler, so a non-numeric remainder makes CShort
        ' throw to the caller.
        intPos = CShort(Replace(REPORT_ID, "Report", ""))
        If intPos < 220 Then
            Inclusion = New List(Of String)
            LoadReportHosts(REPORT_ID, Inclusion)
            Cursor.Current = Cursors.WaitCursor
            ' The database name comes from DbName for Access and from SingleSQLDbName for SQL
            ' Server. Both use the "Enumerator" key, and the table-name resource is the same for
            ' both.
            If HasEnumeratedHosts(Inclusion, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), GObj_DataHandler.GetTableResName("Enumerator")) = True Then
                LoadHostShares(Inclusion)
            End If
            fnAdjustColumns()
            ' Here cmdCancel needs more than one row, unlike the more-than-zero test after the
            ' enterprise dialog.
            cmdCancel.Enabled = (SourceGrid.Rows.Count > 1 Or IsAnySharedFolderSelectedInListviewBR(SourceGrid))
            Cursor.Current = Cursors.Default
        End If

    End Sub
    ''' <summary>
    ''' Counterpart of ProcessServerShareInput for reports numbered above 220. Report 220 itself
    ''' matches neither method. It makes sure _accountCollection exists before anything reads it.
    ''' </summary>
    Public Sub ProcessSpecicUserShareInput()
        Dim intPOs As Short
        Dim Inclusion As List(Of String)
        If _accountCollection Is Nothing Then
            _accountCollection = New Collection
        End If
        intPOs = CShort(Replace(REPORT_ID, "Report", ""))
        If intPOs > 220 Then
            Inclusion = New List(Of String)
            ' Hosts come from the temporary report unless a saved search is loaded, in which case
            ' the search report's hosts are used.
            If Not IsSearchLoaded Then
                LoadReportHosts(TempReportName, Inclusion)
            Else
                LoadReportHosts(SearchReportName, Inclusion)
            End If
            Cursor.Current = Cursors.WaitCursor
            If HasEnumeratedHosts(Inclusion, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), GObj_DataHandler.GetTableResName("Enumerator")) = True Then
                LoadHostShares(Inclusion)
            End If
            fnAdjustColumns()
            cmdCancel.Enabled = (SourceGrid.Rows.Count > 1 Or IsAnySharedFolderSelectedInListviewBR(SourceGrid))
            Cursor.Current = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Runs two queries and loads both results into one DataTable, "ResultTable", bound to the
    ''' grid. The first lists accounts of the given server, optionally limited to account types in
    ''' strFilter; the second is the caller's dcQuery.
    ''' </summary>
    Public Sub LoadAllAccountsListToListView(ByVal dcQuery As String, ByRef objgrdview As DataGridView, ByRef ServerName As String, ByRef strFilter As String, ByRef strDBName As String)
        On Error Resume Next
        Dim msDataAdptr As OleDb.OleDbDataAdapter
        Dim msDataAdptr1 As OleDb.OleDbDataAdapter
        Dim oledbCon As OleDb.OleDbConnection
        Dim msDataAdptr2 As SqlClient.SqlDataAdapter
        Dim msDataAdptr3 As SqlClient.SqlDataAdapter
        Dim sqlCon As SqlClient.SqlConnection
        Dim dsData As DataSet
        Dim Query As String = String.Empty
        If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            ' Without a filter the rows come back unordered. With a filter they are restricted to
            ' the listed types and sorted by account name.
            If ISEmpty(strFilter) Then
                Query = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]  = " & Quotes("\\" & ServerName)
            Else
                Query = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]  = " & Quotes("\\" & ServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
            If ISEmpty(strFilter) Then
                ' On SQL Server the table is addressed as
                ' [strDBName].dbo.EnumerationtblAllAccounts, while the connection below is opened
                ' with an empty name. On Access, strDBName is instead the database file to open.
                Query = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] = " & Quotes("\\" & ServerName)

            Else
                Query = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] = " & Quotes("\\" & ServerName) & " And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        End If

        oledbCon = Nothing
        msDataAdptr = Nothing
        msDataAdptr1 = Nothing

        sqlCon = Nothing
        ' The grid is unbound before loading, so a failed open leaves it empty rather than showing
        ' stale rows.
        objgrdview.DataSource = Nothing
        If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            If (OpenOLEDBConnection(oledbCon, strDBName)) Then
                msDataAdptr = New OleDb.OleDbDataAdapter(Query, oledbCon)
                msDataAdptr1 = New OleDb.OleDbDataAdapter(dcQuery, oledbCon)
                dsData = New DataSet
                msDataAdptr.Fill(dsData, "ResultTable")
                ' Filling the same table name a second time appends the dcQuery rows under the
                ' columns of the first result.
                msDataAdptr1.Fill(dsData, "ResultTable")
                objgrdview.DataSource = dsData.Tables("ResultTable")
            End If
            CloseOLEDBConnection(oledbCon)
        ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
            If (OpenSQLConnection(sqlCon, "")) Then
                msDataAdptr2 = New SqlClient.SqlDataAdapter(Query, sqlCon)
                msDataAdptr3 = New SqlClient.SqlDataAdapter(dcQuery, sqlCon)
                dsData = New DataSet
                msDataAdptr2.Fill(dsData, "ResultTable")
                msDataAdptr3.Fill(dsData, "ResultTable")
                objgrdview.DataSource = dsData.Tables("ResultTable")
                msDataAdptr2 = Nothing
            End If
            CloseSQLConnection(sqlCon, False)
        End If
    End Sub
    ''' <summary>
    ''' Returns True when at least one server in List has no tblStatus row for the domain taken from
    ''' RepKey. Each such server is appended once to colServers.
    ''' </summary>
    Private Function CollectServersWithoutStatus(ByVal List As List(Of String), ByRef RepKey As String, ByRef tableName As String, ByRef colServers As List(Of String), ByVal DbName As String) As Boolean
        Dim bytCount As Boolean
        Dim blnAdded As Boolean = False
        Dim DomainName As String
        Dim ServerName As String
        Try
            bytCount = False
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                ' With Access the status table has no database prefix, so DbName is blanked and
                ' the query names [tblStatus] directly.
                DbName = String.Empty
            End If
            ' The domain is everything after the first hyphen: "Report-CORP" gives CORP. A key
            ' without a hyphen makes InStr return 0, and the whole key is used.
            DomainName = Mid(RepKey, InStr(RepKey, "-") + 1)
            If List.Count > 0 Then
                For Each ServerName In List
                    If Not String.IsNullOrEmpty(ServerName) Then
                        If Not HasData("Select * from [" & DbName & "tblStatus] where [Src] = " & Quotes("\\" & ServerName) & "  And [ReportName] = " & Quotes(DomainName), tableName) Then
                            bytCount = True
                            If Not String.IsNullOrEmpty(ServerName) Then
                                ' Contains prevents duplicates, so a server listed twice in List
                                ' is added to colServers only once.
                                If (Not colServers.Contains(ServerName)) Then
                                    colServers.Add(ServerName)
                                End If
                            End If
                        End If
                    End If
                Next
            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmRevokePermissionWizard", "HostSelChangedForObjectEnumeration_Profile")
        End Try
        Return bytCount
    End Function
    ''' <summary>
    ''' Points GObj_DataHandler at the Reports resource and the user/group enumeration tab. When
    ''' Colls is not empty it makes sure the Enumerator store exists: CheckDb for Access,
    ''' CheckSQLDBTables for SQL Server.
    ''' </summary>
    Private Sub PrepareEnumerationTables(ByVal Colls As List(Of String))
        Dim j As Short
        Dim objUserGroupEnumerator As NTFSChangeAuditorAnalyser.Enumerator
        Dim Server As String
        Dim strServerTemp As String
        Dim strAllowedServers() As String = Nothing
        strServerTemp = String.Empty
        GObj_DataHandler.GStr_Resource = "Reports"
        GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
        objUserGroupEnumerator = New NTFSChangeAuditorAnalyser.Enumerator
        objUserGroupEnumerator.GObj_DataHandler = GObj_DataHandler
        j = 0
        If Colls.Count > 0 Then
            ' The array is sized to the list count so each server fills one slot by index j.
            ReDim strAllowedServers(Colls.Count - 1)
        End If
        If Colls.Count > 0 Then
            For Each Server In Colls
                strServerTemp = Server
                Dim strValue As String = strServerTemp
                If InStr(strValue, "\") Then
                    strValue = Mid(strValue, InStr(strValue, "\") + 1)
                End If
                strAllowedServers(j) = strValue
                j = j + 1
            Next
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
        End If
        objUserGroupEnumerator = Nothing
        strAllowedServers = Nothing
    End Sub


    ''' <summary>
    ''' Turns the three check flags into a quoted, comma-separated list of account types and loads
    ''' accounts with it. For example, User and Global checked gives 'User','Global Group'. With no
    ''' flag set, the filter is empty and all types are loaded.
    ''' </summary>
    Private Sub BuildAccountTypeFilter(ByRef objgrdview As DataGridView, ByRef Col As List(Of String), ByRef strAcctype As String, ByVal blnUser As Boolean, ByVal blnLocal As Boolean, ByVal blnGlobal As Boolean)
        On Error Resume Next
        Dim strFilter As String = ""
        If blnUser Then
            strFilter = strFilter & "'User',"
        End If
        If blnLocal Then
            strFilter = strFilter & "'Local Group ',"
        End If
        If blnGlobal Then
            strFilter = strFilter & "'Global Group',"
        End If
        If Not ISEmpty(strFilter) Then
            strFilter = Microsoft.VisualBasic.Left(strFilter, Len(strFilter) - 1)
        End If
        ' strAcctype is passed on as the database-name argument of the loader.
        LoadAllAccountsListToListView_Profile(objgrdview, Col, strFilter, strAcctype)
    End Sub
    ''' <summary>
    ''' Same result as LoadAllAccountsListToListView, but for several servers at once and without a
    ''' second query. DISTINCT removes repeated account rows.
    ''' </summary>
    Public Sub LoadAllAccountsListToListView_Profile(ByRef objgrdview As DataGridView, ByRef Servernames As List(Of String), ByRef strFilter As String, ByRef strDBName As String)
        On Error Resume Next

        Dim msDataAdptr As OleDb.OleDbDataAdapter
        Dim fstringmDataAdptr As OleDb.OleDbDataAdapter
        Dim oledbCon As OleDb.OleDbConnection
        Dim msDataAdptr2 As SqlClient.SqlDataAdapter
        Dim fstringmDataAdptr2 As SqlClient.SqlDataAdapter
        Dim sqlCon As SqlClient.SqlConnection

        Dim dsData As DataSet
        Dim Query As String = String.Empty
        Dim strServers As String = String.Empty
        Dim strServer As String
        For Each strServer In Servernames
            ' Single quotes in a server name are doubled before quoting. For example, srv1 and
            ' srv2 give '\\srv1','\\srv2' once the trailing comma is removed.
            strServers = strServers & "'\\" & Replace(strServer, "'", "''") & "',"
        Next
        ' An empty server list leaves "in ( )", which the database rejects. On Error Resume Next
        ' then leaves the grid unbound.
        If Not ISEmpty(strServers) Then
            strServers = Microsoft.VisualBasic.Left(strServers, Len(strServers) - 1)
        End If
        If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            If ISEmpty(strFilter) Then
                Query = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] in ( " & strServers & ")"
            Else
                Query = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] in (" & strServers & ")  And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
            If ISEmpty(strFilter) Then
                Query = "Select distinct [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] in ( " & strServers & ")"
            Else
                Query = "Select distinct [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] in (" & strServers & ")  And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        End If
        oledbCon = Nothing
        msDataAdptr = Nothing
        fstringmDataAdptr = Nothing
        sqlCon = Nothing
        objgrdview.DataSource = Nothing
        If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            If (OpenOLEDBConnection(oledbCon, strDBName)) Then
                msDataAdptr = New OleDb.OleDbDataAdapter(Query, oledbCon)
                dsData = New DataSet
                msDataAdptr.Fill(dsData, "ResultTable")
                objgrdview.DataSource = dsData.Tables("ResultTable")
            End If
            CloseOLEDBConnection(oledbCon)
        ElseIf (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
            If (OpenSQLConnection(sqlCon, "")) Then
                msDataAdptr2 = New SqlClient.SqlDataAdapter(Query, sqlCon)
                dsData = New DataSet
                msDataAdptr2.Fill(dsData, "ResultTable")
                objgrdview.DataSource = dsData.Tables("ResultTable")
                msDataAdptr2 = Nothing
            End If
            CloseSQLConnection(sqlCon, False)
        End If
    End Sub
    ''' <summary>
    ''' Validates the typed account name, adds it in lower case to TargetGrid when no existing row
    ''' matches, and reports invalid or duplicate names in a message box.
    ''' </summary>
    Private Sub AddAccountFromText(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' Assigning Nothing to a Boolean gives False, so blank input falls through to the
        ' invalid-name message.
        Dim blnValidObject As Boolean = Nothing
        Dim strAccname As String
        Dim Item As String = String.Empty

        strAccname = Trim(AccountInputTextBox.Text)
        If Not String.IsNullOrEmpty(strAccname) Then
            blnValidObject = IsValidAccountName(strAccname)
        End If
        If blnValidObject Then
            ' The duplicate check uses the trimmed name as typed, while the stored row is
            ' lower-cased.
            If Not ListItemPresentBR(TargetGrid, strAccname) Then
                TargetGrid.Rows.Add(LCase(strAccname))
                AccountInputTextBox.Text = String.Empty
            Else
                MessageBox.Show(Quotes(strAccname) & " already exists in the list.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Else
            MessageBox.Show("Enter a valid account name in domain \account name format.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        ' The first row is reselected after every attempt, including failed ones, so the grid
        ' always has a selection when rows exist.
        If TargetGrid.Rows.Count > 0 Then
            TargetGrid.Rows(0).Selected = True
        End If
        If AccountInputTextBox.Enabled Then
            AccountInputTextBox.Focus()
        End If
        UpdateAccountControls()
        ' cmdCancel follows whether TargetGrid holds any accounts after the add.
        cmdCancel.Enabled = (TargetGrid.Rows.Count > 0)

    End Sub
    Private Sub ShowAccountNameHelp(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ShowHelpTooltip("Enter user or group account names for which you" & vbNewLine & "would like to view permissions on files/folders. " & vbNewLine & vbNewLine & "Example. " & vbNewLine & "For Builtin account, BUILTIN\Administrators" & vbNewLine & "For domain account, <Domain Name>\<account Name>" & vbNewLine & "For Local account, <Server Name>\<Account name>", AccountInputTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)
    End Sub
    ''' <summary>
    ''' Shows a non-balloon tooltip on the given control for 5000 ms. The title and icon are
    ''' optional.
    ''' </summary>
    Private Sub ShowHelpTooltip(ByVal strMessage As String, ByRef objOwner As IWin32Window, Optional ByVal strTitle As String = "", Optional ByRef objIcon As ToolTipIcon = ToolTipIcon.None)
        With PathToolTip
            .ToolTipTitle = strTitle
            .ToolTipIcon = objIcon
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = System.Drawing.Color.AliceBlue
            .Show(strMessage, objOwner, 5000)
        End With
    End Sub
    ''' <summary>
    ''' Any mouse press on the form itself dismisses open help tooltips.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseDown(e)
        PathToolTip.RemoveAll()
    End Sub
    Private Sub OnAccountKeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles AccountInputTextBox.KeyDown
        ' Pressing Enter in the account box triggers the add handler, with BrowseFolderButton
        ' passed as the sender.
        If eventArgs.KeyValue = System.Windows.Forms.Keys.Enter Then
            AddAccountFromInput(BrowseFolderButton, New System.EventArgs())
        End If
    End Sub

End Class
End Namespace
