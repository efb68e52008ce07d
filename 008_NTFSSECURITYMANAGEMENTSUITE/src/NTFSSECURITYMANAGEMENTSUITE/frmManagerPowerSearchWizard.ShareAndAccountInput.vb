' Gathers the shares and accounts that a permissions search wizard works on, from selection
' dialogs and from the enumerator database tables. ADConnectionManager.BackEndDatabase decides
' every query and connection path: Access goes through ADO or OleDb against file tables, and SQL
' Server goes through the Ex helpers or SqlClient against prefixed or database-qualified tables.
' The state shared between the methods is _searchInfo, which is filled before each dialog, along
' with _sharedFolderCollection and ResultsGrid for selected shares and SummaryGrid for typed
' accounts. A share selection first fills _searchInfo, then shows the dialog, then collects the
' checked shares. After that, one of the two Process routines compares the hosts against their
' status rows and collects shares for the hosts that lack them. The enabled state of cmdCancel and
' PreviousButton follows the row counts after each of these steps.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mVariables
Imports NTFSSecurityManagementSuiteCommon.mdlReportGlobals
Imports NTFSSecurityManagementSuiteCommon.SearchInfo
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmManagerPowerSearchWizard
    Inherits System.Windows.Forms.Form

    '##Variables For Permissions Report

    Private Sub LoadSharesIntoListView(ByRef lvwAccounts As ListView, ByRef m_DBName As String, ByRef colSharedFoldersInfo As Collection, ByVal vstrComputers As List(Of String), ByVal sDatabaseName As String)
        ' Builds an IN list from the host names, reads the matching tblShares rows, and adds one
        ' ResultsGrid row per share through AddSharedFolderRow. On Error Resume Next means a
        ' failing open, query or row is skipped and the method carries on to the final selection
        ' step.
        On Error Resume Next
        Dim globalcatalog_conn As Object = Nothing
        Dim RecordsetADO As Object = Nothing
        Dim strShareName As String
        Dim strcomputers As String = ""

        If vstrComputers IsNot Nothing Then
            If vstrComputers.Count > 0 Then
                For Each obj As String In vstrComputers
                    strShareName = obj
                    ' Keeps only the text after the first backslash, so "DOMAIN\SRV1" becomes
                    ' "SRV1", which is then prefixed to "\\SRV1" and quoted by mGlob.Quotes.
                    If InStr(strShareName, "\") <> 0 Then : strShareName = Mid(strShareName, InStr(strShareName, "\") + 1) : End If
                    strcomputers = strcomputers + mGlob.Quotes("\\" + strShareName) + ","
                Next
            End If
        End If

        ' Len is nonzero only when at least one host was added, so with no hosts no query runs and
        ' only the first-row selection below is attempted.
        If Len(strcomputers) Then
            ' Drops the trailing comma and wraps the list in parentheses, so two hosts give
            ' ("\\A","\\B") in quoted form, ready for the IN clause.
            strcomputers = "(" + Microsoft.VisualBasic.Left(strcomputers, Len(strcomputers) - 1) + ")"
            ' The Access path creates late-bound ADODB objects and queries tblShares inside the
            ' opened file, while the SQL Server path prefixes the table name with sDatabaseName.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                globalcatalog_conn = CreateObject("ADODB.Connection")
                If ReportHelpers.OpenConnection(globalcatalog_conn, m_DBName) Then
                    RecordsetADO = CreateObject("ADODB.Recordset")
                    ' Not applies after the comparison, so this reads as Not (result = False) and
                    ' the loop runs only when OpenRecordSet returned True.
                    If Not ReportHelpers.OpenRecordSet(RecordsetADO, "Select * from [tblShares] where [ServerName] in " & strcomputers, globalcatalog_conn, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly) = False Then
                        While Not RecordsetADO.EOF
                            AddSharedFolderRow(ResultsGrid, RecordsetADO("Share Path").Value, _sharedFolderCollection, RecordsetADO("DomainName").value)
                            RecordsetADO.MoveNext()
                        End While
                        ' The recordset is closed before its connection, and both closes happen
                        ' only inside their successful-open branches.
                        ReportHelpers.CloseRecordset(RecordsetADO, True)
                    End If
                    ReportHelpers.CloseConnection(globalcatalog_conn)
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If ReportHelpers.OpenDBConnectionEx(globalcatalog_conn, m_DBName) Then
                    ' sDatabaseName is joined directly to "tblShares" inside one bracketed name,
                    ' so it must already carry any separator it needs.
                    If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(globalcatalog_conn, RecordsetADO, "Select * from [" & sDatabaseName & "tblShares] where [ServerName] in " & strcomputers) Then
                        While Not RecordsetADO.EOF
                            AddSharedFolderRow(ResultsGrid, RecordsetADO("Share Path").Value, _sharedFolderCollection, RecordsetADO("DomainName").value)
                            RecordsetADO.MoveNext()
                        End While
                        ReportHelpers.CloseRecordsetEx(RecordsetADO)
                    End If
                    ReportHelpers.CloseDBConnectionEx(globalcatalog_conn)
                End If
            End If
        End If

        ' Gives the grid a selected row whenever it has rows, whether or not a query ran in this
        ' call.
        If ResultsGrid.Rows.Count > 0 Then ResultsGrid.Rows(0).Selected = True
    End Sub
    ''' <summary>
    ''' Handles AddServer: fills _searchInfo for shared-folder selection and shows
    ''' frmEnterpriseWithShares modally. It then reads the checked shares from whichever tree the
    ''' active tab shows and hands off to the status check that matches the report key.
    ''' </summary>
    Private Sub OnEnterpriseSelectClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddServer.Click
        On Error Resume Next
        Dim m_DefSelection As Boolean
        Dim selResult As DialogResult = Windows.Forms.DialogResult.None

        ' Flags in ReportHelpers that input has been given, before the dialog opens.
        ReportHelpers.IsInputAlreadyGiven = True
        'Set the necessary values in the report info

        _searchInfo.IsPermissionsReport = True
        _searchInfo.ReportID = _reportSelection.ReportKey
        _searchInfo.EnableApplyToOption = False
        _searchInfo.OperationMode = True
        _searchInfo.ReportName = _reportSelection.ReportKey
        _searchInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection

        ' Report keys 211, 213, 214 and 222 select object type "1", and every other key selects
        ' "2"; for example, Report223 gives "2".
        If _reportSelection.ReportKey = "Report213" Or _reportSelection.ReportKey = "Report222" Or _reportSelection.ReportKey = "Report211" _
                Or _reportSelection.ReportKey = "Report213" Or _reportSelection.ReportKey = "Report214" Then
            _searchInfo.EnumObjectType = CStr(1)
        Else
            _searchInfo.EnumObjectType = CStr(2)
        End If

        'Load the main frmenterprise form
        frmEnterpriseWithShares.gobjReportInfo = _searchInfo
        selResult = frmEnterpriseWithShares.ShowDialog
        ' On Cancel the form reference is released and nothing else changes, so the shares, grid
        ' and button states keep their earlier values.
        If selResult = Windows.Forms.DialogResult.Cancel Then
            frmEnterpriseWithShares = Nothing
            Exit Sub
        End If

        m_DefSelection = False
        ' The default-selection flag is True only while no shares have been collected yet, and
        ' CollectSelectedShares receives it.
        If _sharedFolderCollection.Count = 0 Then : m_DefSelection = True : Else : m_DefSelection = False : End If
        ' IIf evaluates both branches, so both trees are read. A SelectedIndex of
        ' 0 on the tabs picks the enterprise tree; any other index picks the scan-profile tree.
        CollectSelectedShares(CType(IIf(frmEnterpriseWithShares.MainTabs.SelectedIndex = 0, frmEnterpriseWithShares.tvwEnterprise, frmEnterpriseWithShares.ReportTreeView), TreeView), False, m_DefSelection)
        ' Released only after the trees have been read, because CollectSelectedShares needs the
        ' form's controls.
        frmEnterpriseWithShares = Nothing

        ' When the input comes from the program rather than the user, the status check and share
        ' collection are skipped.
        If Not IsInputFromProgram Then
            ' Keys 222 to 225 go to the specific-user routine and all others go to the server
            ' routine; each routine then applies its own numeric test on REPORT_ID.
            If _reportSelection.ReportKey = "Report222" Or _reportSelection.ReportKey = "Report223" Or _reportSelection.ReportKey = "Report224" _
                    Or _reportSelection.ReportKey = "Report225" Then
                ProcessSpecicUserShareInput()
            Else
                ProcessServerShareInput()
            End If
        End If

        ' Enabled when the grid has any row or when ReportHelpers reports a selected shared folder
        ' in it.
        cmdCancel.Enabled = CBool(ResultsGrid.Rows.Count > 0 Or ReportHelpers.IsAnySharedFolderSelectedInListviewBR(ResultsGrid))

        PreviousButton.Enabled = CBool(ResultsGrid.Rows.Count > 0)
        UpdateControlStates()
    End Sub
    ''' <summary>
    ''' Opens frmShareFolderSelection with a _searchInfo that carries the grid reference and the
    ''' report name. It then collects the checked shares from its SharesTree, and the order of steps
    ''' differs between OK and Cancel.
    ''' </summary>
    Private Sub OnShareFolderSelectClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim m_DefSelection As Boolean = False
        Dim selResult As DialogResult = Windows.Forms.DialogResult.None
        Dim objshareselectionfm As frmShareFolderSelection
        On Error Resume Next

        'Set the necessary values in the report info

        _searchInfo.IsPermissionsReport = True
        _searchInfo.IsSearchReport = True
        _searchInfo.ReportID = REPORT_ID
        _searchInfo.EnableApplyToOption = False
        _searchInfo.OperationMode = True
        _searchInfo.ReportName = REPORT_ID
        _searchInfo.IsSearchLoaded = IsSearchLoaded
        _searchInfo.ReferenceGridView = ResultsGrid
        ' With a loaded search, both the temporary and the search name become SearchReportName;
        ' otherwise only TempReportName is set and SearchReportName keeps its earlier value.
        If IsSearchLoaded Then
            _searchInfo.TempReportName = SearchReportName
            _searchInfo.SearchReportName = SearchReportName
        Else
            _searchInfo.TempReportName = TempReportName
        End If

        _searchInfo.EnumObjectType = "Reports-Enumeration-Shares"
        _searchInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection

        'Load the share folder selection form
        objshareselectionfm = New frmShareFolderSelection()
        objshareselectionfm.OBJReportInfo = _searchInfo
        selResult = objshareselectionfm.ShowDialog
        ' On OK the dialog's collection replaces the current one and the grid is cleared before
        ' collecting. Because of this, the default-selection flag below reflects the dialog's
        ' collection.
        If selResult = Windows.Forms.DialogResult.OK Then
            _sharedFolderCollection = objshareselectionfm.colSharedFoldersInfo
            ResultsGrid.Rows.Clear()

            If _sharedFolderCollection.Count = 0 Then : m_DefSelection = True : Else : m_DefSelection = False : End If
            CollectSelectedShares(objshareselectionfm.SharesTree, False, m_DefSelection)
            Exit Sub
        ElseIf selResult = Windows.Forms.DialogResult.Cancel Then
            ' On Cancel the flag is computed from the collection held before the dialog.
            ' CollectSelectedShares runs with True, and only afterwards is the dialog's collection
            ' taken over.
            If _sharedFolderCollection.Count = 0 Then : m_DefSelection = True : Else : m_DefSelection = False : End If
            CollectSelectedShares(objshareselectionfm.SharesTree, True, m_DefSelection)
            _sharedFolderCollection = objshareselectionfm.colSharedFoldersInfo
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Runs only for report IDs below 220; for example, "Report213" becomes 213 and proceeds, while
    ''' "Report223" does nothing. CShort raises an exception if the text left after removing
    ''' "Report" is not numeric, and no handler here catches it.
    ''' </summary>
    Public Sub ProcessServerShareInput()
        Dim NewReportID As Short
        NewReportID = CShort(Replace(REPORT_ID, "Report", ""))
        If NewReportID < 220 Then
            Dim objParamValueList As New List(Of String)
            ' Fills objParamValueList with the host names recorded for REPORT_ID, and the status
            ' check and share collection below use that list.
            LoadHostNamesForTask(REPORT_ID, objParamValueList)
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' IIf evaluates both DbName and SingleSQLDbName before choosing one by backend. Shares
            ' are collected only when AnyHostLacksStatus returns True for the
            ' "Reports-Enumeration-Shares" entry.
            If AnyHostLacksStatus(objParamValueList, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.Gobj_Manager_DataHandler.DbName("Enumerator"), StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Enumerator")), StartupModule.Gobj_Manager_DataHandler.GetTableResName("Enumerator")) = True Then
                CollectSharesForHosts(objParamValueList)
            End If
            UpdateControlStates()
            ' This routine requires more than one grid row, or a selected folder, to enable
            ' cmdCancel.
            cmdCancel.Enabled = CBool(ResultsGrid.Rows.Count > 1 Or ReportHelpers.IsAnySharedFolderSelectedInListviewBR(ResultsGrid))
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Creates an empty collection when none exists, so later Count checks on
    ''' _sharedFolderCollection have an object to read.
    ''' </summary>
    Public Sub ProcessSpecicUserShareInput()
        Dim NewReportID As Short
        If _sharedFolderCollection Is Nothing Then : _sharedFolderCollection = New Collection : End If
        NewReportID = CShort(Replace(REPORT_ID, "Report", ""))
        ' Runs only for IDs above 220, such as Report223. An ID of exactly 220 passes neither this
        ' test nor the test in ProcessServerShareInput.
        If NewReportID > 220 Then
            Dim objParamValueList As New List(Of String)
            ' Host names come from the temporary report unless a saved search is loaded, in which
            ' case they come from that search's name.
            If Not IsSearchLoaded Then
                LoadHostNamesForTask(TempReportName, objParamValueList)
            Else
                LoadHostNamesForTask(SearchReportName, objParamValueList)
            End If

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            If AnyHostLacksStatus(objParamValueList, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.Gobj_Manager_DataHandler.DbName("Enumerator"), StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Enumerator")), StartupModule.Gobj_Manager_DataHandler.GetTableResName("Enumerator")) = True Then
                CollectSharesForHosts(objParamValueList)
            End If
            UpdateControlStates()


            cmdCancel.Enabled = CBool(ResultsGrid.Rows.Count > 1 Or ReportHelpers.IsAnySharedFolderSelectedInListviewBR(ResultsGrid))
            System.Windows.Forms.Cursor.Current = Cursors.Default

        End If
    End Sub


#Region "Load AllAccounts names to list view for Search Profile"
    ''' <summary>
    ''' Queries the accounts of one server, optionally narrowed to account types, and binds the
    ''' result to objgrdview. dcQuery is filled into the same ResultTable, so its rows are appended
    ''' to the account rows in one bound table.
    ''' </summary>
    Public Sub LoadAllAccountsListToListView(ByVal dcQuery As String, ByRef objgrdview As DataGridView, ByRef ServerName As String, ByRef strFilter As String, ByRef strDBName As String)
        On Error Resume Next

        Dim strsql As String = String.Empty
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' Without a type filter there is no ORDER BY; with one, the rows are sorted by account
            ' name.
            If mGlob.ISEmpty(strFilter) Then
                strsql = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]  = " + mGlob.Quotes("\\" & ServerName)
            Else
                strsql = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]  = " + mGlob.Quotes("\\" & ServerName) + " And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If mGlob.ISEmpty(strFilter) Then
                ' SQL Server names the database explicitly as [strDBName].dbo, while Access reads
                ' tblAllAccounts from the file that strDBName opens.
                strsql = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] = " + mGlob.Quotes("\\" & ServerName)
            Else
                strsql = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] = " + mGlob.Quotes("\\" & ServerName) + " And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        End If

        Dim oledbCn As OleDbConnection = Nothing
        Dim oledbda As OleDbDataAdapter = Nothing
        Dim oledbda1 As OleDbDataAdapter = Nothing

        Dim sqlCn As SqlClient.SqlConnection = Nothing
        Dim sqlda As SqlClient.SqlDataAdapter
        Dim sqlda1 As SqlClient.SqlDataAdapter

        Dim dset As DataSet

        ' The grid is unbound first, so a failed open or query leaves it with no data source.
        objgrdview.DataSource = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If ReportHelpers.OpenOLEDBConnection(oledbCn, strDBName) = True Then

                oledbda = New OleDbDataAdapter(strsql, oledbCn)
                oledbda1 = New OleDbDataAdapter(dcQuery, oledbCn)

                dset = New DataSet
                oledbda.Fill(dset, "ResultTable")
                ' Fill into an existing table name adds rows to that table, which is how both
                ' result sets end up together.
                oledbda1.Fill(dset, "ResultTable")
                objgrdview.DataSource = dset.Tables("ResultTable")
            End If
            ' Runs whether or not the open succeeded.
            ReportHelpers.CloseOLEDBConnection(oledbCn)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' The connection is opened with an empty name, so here strDBName only reaches the
            ' query text.
            If ReportHelpers.OpenSQLConnection(sqlCn, "") = True Then
                sqlda = New SqlClient.SqlDataAdapter(strsql, sqlCn)
                sqlda1 = New SqlClient.SqlDataAdapter(dcQuery, sqlCn)
                dset = New DataSet
                sqlda.Fill(dset, "ResultTable")
                sqlda1.Fill(dset, "ResultTable")
                objgrdview.DataSource = dset.Tables("ResultTable")
                sqlda = Nothing
            End If
            ReportHelpers.CloseSQLConnection(sqlCn, False)
        End If


    End Sub
#End Region

    Private Sub HandleNoOpClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)


    End Sub

    ''' <summary>
    ''' Checks each non-empty folder for a tblStatus row whose Src is "\\folder" and whose
    ''' ReportName is the part of ServerName after the first hyphen. Folders with no such row are
    ''' added once to colSharedFoldersInfo, and the result becomes True.
    ''' </summary>
    Private Function FindServersWithoutStatus(ByVal colSharedFolders As List(Of String), ByRef ServerName As String, ByRef DBNAME As String, ByRef colSharedFoldersInfo As List(Of String), ByVal sQueryResName As String) As Boolean
        Dim Strsql As String
        Dim shareName As String

        Try
            FindServersWithoutStatus = False


            'Out of foreach for performance
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' Access tables live in the opened file, so the prefix is dropped; the parameter
                ' is ByVal, so the caller's value is unchanged.
                sQueryResName = String.Empty
            End If
            ' "Reports-Enumeration-Shares" has its first hyphen at position 8, so this yields
            ' "Enumeration-Shares". With no hyphen, InStr returns 0 and Mid from 1 keeps the whole
            ' string.
            shareName = Mid(ServerName, InStr(ServerName, "-") + 1)
            If colSharedFolders.Count > 0 Then
                For Each objColsharedFolders As String In colSharedFolders
                    If Not String.IsNullOrEmpty(objColsharedFolders) Then
                        Strsql = "Select * from [" & sQueryResName & "tblStatus] where [Src] = " + mGlob.Quotes("\\" + objColsharedFolders) + "  And [ReportName] = " + mGlob.Quotes(shareName)

                        If Not ReportHelpers.HasData(Strsql, DBNAME) Then
                            FindServersWithoutStatus = True
                            'Add the host to the result list
                            If Not String.IsNullOrEmpty(objColsharedFolders) AndAlso Not colSharedFoldersInfo.Contains(objColsharedFolders) Then
                                colSharedFoldersInfo.Add(objColsharedFolders)
                            End If
                        End If

                    End If

                Next

            End If

        Catch ex As Exception
            ' On an exception the status of the remaining folders is unknown, so the result is True.
            FindServersWithoutStatus = True
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "FindServersWithoutStatus")
        End Try

    End Function
    ''' <summary>
    ''' Points the shared data handler at the user-groups enumeration tab and builds a server-name
    ''' array from the list. It then asks the handler to check the Enumerator database or SQL tables
    ''' for the active backend.
    ''' </summary>
    Private Sub PrepareEnumeratorDatabase(ByVal slist As List(Of String))

        Dim cnt As Short
        Dim obj As NTFSChangeAuditorAnalyser.Enumerator
        Dim serverName As String
        Dim sLocation As String
        Dim ServerNames() As String = Nothing
        sLocation = String.Empty
        StartupModule.Gobj_Manager_DataHandler.GStr_Resource = "Reports"
        StartupModule.Gobj_Manager_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"

        obj = New NTFSChangeAuditorAnalyser.Enumerator()
        obj.GObj_DataHandler = StartupModule.Gobj_Manager_DataHandler

        cnt = 0


        If slist.Count > 0 Then
            ' The array is sized to the list, so cnt runs from 0 to Count - 1 in the loop below.
            ReDim ServerNames(slist.Count - 1)
        End If

        'Save the loaded Servers name to list
        If slist.Count > 0 Then
            For Each sItem As String In slist
                sLocation = sItem

                serverName = sLocation

                ' As with the share hosts, only the text after the first backslash is kept.
                If InStr(serverName, "\") <> 0 Then : serverName = Mid(serverName, InStr(serverName, "\") + 1) : End If

                ServerNames(cnt) = serverName
                cnt += 1
            Next


            ' The database check runs only when the list has at least one entry.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                StartupModule.Gobj_Manager_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                StartupModule.Gobj_Manager_DataHandler.CheckSQLDBTables("Enumerator")
            End If
        End If

        obj = Nothing
        ServerNames = Nothing


    End Sub
    ''' <summary>
    ''' Appends the quoted type names to whatever strFilter already holds and drops the trailing
    ''' comma. For example, User plus Global Group gives 'User','Global Group', ready for an IN
    ''' clause. The literals are matched against stored values exactly as written.
    ''' </summary>
    Private Sub BuildAccountTypeFilter(ByRef lvwAccounts As DataGridView, ByRef lvwItems As List(Of String), ByRef strFilter As String, ByVal IsUser As Boolean, ByVal IsLocalGroup As Boolean, ByVal IsGlobalGroup As Boolean)
        On Error Resume Next

        If IsUser = True Then strFilter = strFilter & "'User',"
        If IsLocalGroup = True Then strFilter = strFilter & "'Local Group ',"
        If IsGlobalGroup = True Then strFilter = strFilter & "'Global Group',"

        If Not mGlob.ISEmpty(strFilter) Then
            strFilter = Strings.Left(strFilter, Len(strFilter) - 1)
        End If
        EnableCancelIfRows()

    End Sub

#Region "Load AllAccounts names to list view for Search Profile"
    ''' <summary>
    ''' Builds one IN list over all given servers and binds the distinct account rows, optionally
    ''' filtered by type, to objgrdview.
    ''' </summary>
    Public Sub LoadAllAccountsListToListView_Profile(ByRef objgrdview As DataGridView, ByRef Servernames As List(Of String), ByRef strFilter As String, ByRef strDBName As String)
        On Error Resume Next

        Dim strsql As String = String.Empty
        Dim strservername As String = String.Empty
        For Each obj As String In Servernames
            ' Doubles single quotes inside each name, so SRV'1 becomes '\\SRV''1', which keeps the
            ' literal intact.
            strservername = strservername & "'\\" & Replace(obj, "'", "''") & "',"
        Next
        ' With an empty server list the IN clause is left empty. The query then fails, On Error
        ' Resume Next skips it, and the grid ends with no data source.
        If Not mGlob.ISEmpty(strservername) Then
            strservername = Strings.Left(strservername, Len(strservername) - 1)
        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If mGlob.ISEmpty(strFilter) Then
                strsql = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] in ( " & strservername & ")"
            Else
                strsql = "Select distinct [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName] in (" & strservername & ")  And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If mGlob.ISEmpty(strFilter) Then
                strsql = "Select distinct [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] in ( " & strservername & ")"
            Else
                strsql = "Select distinct [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[EnumerationtblAllAccounts] where [ServerName] in (" & strservername & ")  And [Account Type] in (" & strFilter & ") order by [Account Name]"
            End If
        End If
        Dim oledbCn As OleDbConnection = Nothing
        Dim oledbda As OleDbDataAdapter = Nothing
        Dim sqlCn As SqlClient.SqlConnection = Nothing
        Dim sqlda As SqlClient.SqlDataAdapter

        Dim dset As DataSet

        objgrdview.DataSource = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If ReportHelpers.OpenOLEDBConnection(oledbCn, strDBName) = True Then

                oledbda = New OleDbDataAdapter(strsql, oledbCn)
                dset = New DataSet
                oledbda.Fill(dset, "ResultTable")
                objgrdview.DataSource = dset.Tables("ResultTable")

            End If
            ReportHelpers.CloseOLEDBConnection(oledbCn)

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            If ReportHelpers.OpenSQLConnection(sqlCn, "") = True Then
                sqlda = New SqlClient.SqlDataAdapter(strsql, sqlCn)
                dset = New DataSet
                sqlda.Fill(dset, "ResultTable")
                objgrdview.DataSource = dset.Tables("ResultTable")
                sqlda = Nothing
            End If
            ReportHelpers.CloseSQLConnection(sqlCn, False)

        End If
    End Sub
#End Region
    ''' <summary>
    ''' Trims and validates the typed account and adds it in lower case to SummaryGrid unless
    ''' ReportHelpers finds it already listed. Invalid or duplicate input shows a warning and leaves
    ''' the text box as typed.
    ''' </summary>
    Private Sub OnAddAccountClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim blnAlreadyadded As Boolean
        Dim strUserName As String
        Dim bln_IsValidName As Boolean

        bln_IsValidName = False
        strUserName = Trim(AccountSearchTextBox.Text)

        ' An empty entry skips validation, so it falls through to the invalid-name message.
        If Not String.IsNullOrEmpty(strUserName) Then
            bln_IsValidName = NTFSSecurityManagementSuiteCommon.mGlob.IsValidAccountName(strUserName)
        End If

        If bln_IsValidName = True Then

            blnAlreadyadded = ReportHelpers.ListItemPresentBR(SummaryGrid, strUserName)

            If blnAlreadyadded = False Then
                SummaryGrid.Rows.Add(LCase(strUserName))
                AccountSearchTextBox.Text = String.Empty
            Else
                System.Windows.Forms.MessageBox.Show(mGlob.Quotes(strUserName) & " already exists in the list.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        Else
            System.Windows.Forms.MessageBox.Show("Enter a valid account name in domain \account name format.", GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If


        ' Selects the first row whenever the grid has rows, including after a rejected entry.
        If SummaryGrid.Rows.Count > 0 Then
            SummaryGrid.Rows(0).Selected = True

        End If


        If AccountSearchTextBox.Enabled Then AccountSearchTextBox.Focus()

        EnableCancelIfRows()

        ' Comes after EnableCancelIfRows, so this is the last assignment to cmdCancel in the
        ' handler.
        cmdCancel.Enabled = SummaryGrid.Rows.Count > 0

    End Sub
    ''' <summary>
    ''' Shows a balloon tip on the account text box with the expected domain\account formats and
    ''' examples.
    ''' </summary>
    Private Sub OnAccountsHelpClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        ShowBalloonTip("Enter user or group account names for which you" & ControlChars.CrLf & "would like to view permissions on files/folders. " & ControlChars.CrLf & ControlChars.CrLf & "Example. " & ControlChars.CrLf & "For Builtin account, BUILTIN\Administrators" & ControlChars.CrLf & "For domain account, <Domain Name>\<account Name>" & ControlChars.CrLf & "For Local account, <Server Name>\<Account name>", AccountSearchTextBox, "Specify User/Group Accounts", ToolTipIcon.Info)

    End Sub

End Class
End Namespace
