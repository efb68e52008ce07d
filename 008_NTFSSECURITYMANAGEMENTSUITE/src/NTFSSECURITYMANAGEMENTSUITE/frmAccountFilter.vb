' Collects user and group accounts for the entries in SelectedDC, reads the enumerated accounts
' back from the enumeration database and shows them in AccountsGrid, with a contains search on
' account name. ADConnectionManager.BackEndDatabase picks the backend: Access through OLE DB or
' SQL Server. On load, CollectAllUserAndGroupAccounts fills the database first, then domain
' accounts and member-server accounts are read from two tables and combined in one grid. The
' unfiltered loaders and LoadAllAccountsListFiltered merge their rows onto the DataTable already
' bound to the grid, so that bound table is the state passed between them, and callers set
' DataSource to Nothing before a fresh load. Server lists reach the loaders as comma-joined
' strings placed inside an SQL IN clause, and SetNoItemCaption runs after each load.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports
Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmAccountFilter
    ''' <summary>
    ''' Module name passed with every log entry from this form. Each handler also passes its own
    ''' label, and some labels differ from the method names, for example
    ''' "CollectAllPrincipalAccounts" and "tsbClear.Click".
    ''' </summary>
    Const ModuleString = "NTFSSecurityManagementSuite-Main-FrmAccountFilter"
    ''' <summary>
    ''' Backing store for SelServerNames; the form's code reads only its keys, as member server
    ''' names.
    ''' </summary>
    Private _DcNames As Dictionary(Of String, String) = New Dictionary(Of String, String)()
    ''' <summary>
    ''' Backing store for SelectedDC. Each key is passed to CollectUsersAndGroups as its first
    ''' argument and goes into the domain account query. Each value is the server used for the
    ''' credential lookup and the collection.
    ''' </summary>
    Private _IsloadAccounts As Dictionary(Of String, String) = New Dictionary(Of String, String)()
    Private _IsWksEnum As Boolean = False
    Public Property IsWksEnum() As Boolean
        Get
            Return _IsWksEnum
        End Get
        Set(ByVal value As Boolean)
            _IsWksEnum = value
        End Set
    End Property
    ''' <summary>
    ''' SelectedDC reads and writes _IsloadAccounts, while SelServerNames uses _DcNames, so trace
    ''' data by property name rather than by field name.
    ''' </summary>
    Public Property SelectedDC() As Dictionary(Of String, String)
        Get
            Return _IsloadAccounts
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _IsloadAccounts = value
        End Set
    End Property
    Public Property SelServerNames() As Dictionary(Of String, String)
        Get
            Return _DcNames
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _DcNames = value
        End Set
    End Property
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        ' Setting DialogResult lets the code that opened the form with ShowDialog tell OK from
        ' Cancel; Close then dismisses the form.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        ' Reports Cancel to the caller of ShowDialog before closing.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' Collects the user and group accounts of the selected domains
    ''' </summary>
    ''' <param name="strDCList">selected domains and their servers</param>
    ''' <param name="IsUserSelected">whether user accounts are collected</param>
    Private Sub CollectAllUserAndGroupAccounts(ByVal strDCList As Dictionary(Of String, String), ByVal IsUserSelected As Boolean)
        Dim objEnum As NTFSChangeAuditorAnalyser.Enumerator
        Dim key, User, Pass, ServerName As String
        Try
            ' These properties live on the shared StartupModule.GObj_DataHandler, so they are
            ' process-wide. LoadMemberServerAccountsToListView later overwrites the resource with
            ' "Power Search", and whichever method runs last leaves its values in place.
            StartupModule.GObj_DataHandler.GStr_Resource = "Reports"
            StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"

            objEnum = New NTFSChangeAuditorAnalyser.Enumerator
            objEnum.GObj_DataHandler = StartupModule.GObj_DataHandler
            objEnum.ConnectionMGRObject = NTFSSecurityManagementSuiteCommon.mVariables.gobjConnectionMGR
            ' The form's window handle is handed to the enumerator as a 32-bit integer.
            objEnum.PermissionsReportFolderNameWindowHandle = Me.Handle.ToInt32

            ' Makes sure the enumeration database (Access) or its tables (SQL Server) exist before
            ' collection writes to them. With any other backend value neither check runs.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                StartupModule.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            ' Entries are collected one after another. An exception from any of them ends the
            ' loop, so the remaining entries are skipped. The error is only logged, and the load
            ' handler then goes on to read whatever the database already holds.
            For Each key In strDCList.Keys
                ServerName = String.Empty
                strDCList.TryGetValue(key, ServerName)
                ' User and Pass are reset for every entry, so credentials from the previous server
                ' are not passed on if the lookup leaves them unchanged.
                User = String.Empty
                Pass = String.Empty
                NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetUserNamePasswordForDomain(ServerName, User, Pass)
                objEnum.CollectUsersAndGroups(key, ServerName, User, Pass, IsUserSelected)
            Next
            objEnum = Nothing

        Catch ex As Exception
            ' Inside a Catch block the Err object holds the caught exception, so Err.Number and
            ' Err.Description describe ex.
            mGlob.WriteToLog(Err.Number, Err.Description, ModuleString, "CollectAllUserAndGroupAccounts")
        End Try
    End Sub
    ''' <summary>
    ''' Add the All Accounts to a List
    ''' </summary>
    Private Sub frmAccountFilter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strSelectedUserGrp, strMemberServers As String
        Dim strDBName As String
        strSelectedUserGrp = String.Empty
        strMemberServers = String.Empty
        ' Collection runs before any reading, so the grid shows freshly enumerated rows. False is
        ' passed as IsUserSelected.
        Try

            ''Load All user and Group Accounts
            CollectAllUserAndGroupAccounts(SelectedDC, False)

            ' All user and Group Accounts load
            For Each strServerName In SelectedDC.Keys
                ' Builds the IN list: each key gets a "\\" prefix, goes through mGlob.Quotes, and
                ' is joined with commas. For keys A and B the result is Quotes("\\A") & "," &
                ' Quotes("\\B") once the trailing comma is cut below.
                strSelectedUserGrp = strSelectedUserGrp & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName) & ","
            Next
            ' Removes the one trailing comma left by the loop; with no keys the string stays empty
            ' and nothing is cut.
            If strSelectedUserGrp.EndsWith(",") Then
                strSelectedUserGrp = strSelectedUserGrp.Remove(strSelectedUserGrp.Length - 1, 1)
            End If
            ' The query runs only when there is at least one key, since an empty list would leave
            ' "in  ()" in the SQL.
            If SelectedDC.Keys.Count > 0 Then
                ' IIf is an ordinary function, so both DbName and SingleSQLDbName are called
                ' whatever the backend. Only the result matching the backend is kept, and it is
                ' converted from Object to String on assignment.
                strDBName = IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator"))
                ' The grid is not cleared here, so these rows are merged with anything already
                ' bound; on first load nothing is bound.
                LoadDCAllAccountsListToListView(AccountsGrid, strSelectedUserGrp, strDBName)
            End If

            ' Prepares the data handler and the enumeration database once per member server. No
            ' rows are added to the grid by this call.
            For Each strServerName In SelServerNames.Keys
                LoadMemberServerAccountsToListView(strServerName)
            Next
            'Select All Domain Computers
            For Each strServerName In SelServerNames.Keys
                Dim strDCame As String = strServerName
                ' Same list format as the domain list above, built from the member server keys.
                strMemberServers = strMemberServers & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strDCame) & ","
            Next
            If strMemberServers.EndsWith(",") Then
                strMemberServers = strMemberServers.Remove(strMemberServers.Length - 1, 1)
            End If
            If SelServerNames.Keys.Count > 0 Then
                strDBName = IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator"))
                ' Member-server rows from tblAllAccounts are merged onto the domain rows already
                ' bound, so the grid ends up holding both sets.
                LoadAllAccountsListToListView(AccountsGrid, strMemberServers, strDBName)
            End If
            SetNoItemCaption()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, ModuleString, "frmAccountFilter_Load")
        End Try
    End Sub

    ''' <summary>
    ''' Load all the user and group accounts to DataGrid
    ''' </summary>
    ''' <param name="objgrdview">Pass the control</param>
    ''' <param name="strServerName">list of selected servers</param>
    ''' <param name="strDBName">Name of db</param>
    Sub LoadDCAllAccountsListToListView(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strDBName As String)
        ' With On Error Resume Next a failing statement, such as a bad query or failed cast, is
        ' skipped and the next one runs. No error reaches the caller, and what the grid shows
        ' afterwards depends on which statement failed.
        On Error Resume Next
        Dim strQuery As String = String.Empty
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' strServerName is pasted straight into the IN clause, so it must already be the
            ' comma-separated list of quoted values the callers build.
            strQuery = "Select [Account Name],[Account Type],[ServerName] as [Server Name] from [tblDCAllAccounts] where [ServerName] in  (" & strServerName & ")"
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' The SQL Server table is named by three parts: the database from strDBName, schema
            ' dbo, and the GetSQLTablesName() prefix followed by "EnumerationtblDCAllAccounts".
            ' This lets the query run on the connection opened below with an empty database name.
            strQuery = "Select [Account Name],[Account Type],[ServerName] as [Server Name]  from [" & strDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & "EnumerationtblDCAllAccounts] where [ServerName] in  (" & strServerName & ")"
        End If
        Dim cn As OleDb.OleDbConnection = Nothing
        Dim Adp As OleDb.OleDbDataAdapter = Nothing
        Dim cmd As SqlClient.SqlConnection = Nothing
        Dim dsTemp As DataSet
        Dim sqlAdp As SqlClient.SqlDataAdapter
        Dim dtAlreadyLoaded As New DataTable
        ' The table already bound is kept so its rows can be carried into the new result. If the
        ' bound source is not a DataTable the cast fails and is skipped, leaving the new empty
        ' table.
        If objgrdview.DataSource IsNot Nothing Then
            dtAlreadyLoaded = CType(objgrdview.DataSource, DataTable)
        Else
            objgrdview.DataSource = Nothing
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If ReportHelpers.OpenOLEDBConnection(cn, strDBName) Then
                Adp = New OleDb.OleDbDataAdapter(strQuery, cn)
                dsTemp = New DataSet
                Adp.Fill(dsTemp, "ResultTable")
                ' Existing rows are merged into the freshly filled table, which then becomes the
                ' source; an empty old table is skipped. Fill adds no primary key by default, so
                ' Merge appends rows, and loading the same server twice lists its accounts twice.
                If dtAlreadyLoaded IsNot Nothing And dtAlreadyLoaded.Rows.Count > 0 Then
                    dsTemp.Tables("ResultTable").Merge(dtAlreadyLoaded)
                End If
                objgrdview.DataSource = dsTemp.Tables("ResultTable")
            End If
            ' The connection is closed whether or not it opened.
            ReportHelpers.CloseOLEDBConnection(cn)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.OpenSQLConnection(cmd, "") Then
                sqlAdp = New SqlClient.SqlDataAdapter(strQuery, cmd)
                dsTemp = New DataSet
                sqlAdp.Fill(dsTemp, "ResultTable")
                If dtAlreadyLoaded IsNot Nothing And dtAlreadyLoaded.Rows.Count > 0 Then
                    dsTemp.Tables("ResultTable").Merge(dtAlreadyLoaded)
                End If
                objgrdview.DataSource = dsTemp.Tables("ResultTable")
                sqlAdp = Nothing
            End If
            ReportHelpers.CloseSQLConnection(cmd, False)
        End If
    End Sub
    ''' <summary>
    ''' Load the accounts on find or browse click filtered by the username
    ''' </summary>
    Private Sub tsbFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindButton.Click
        Dim strSearchKey As String = String.Empty
        Dim strSelectedUserGrp As String = String.Empty
        Dim strMemberServers As String = String.Empty

        Try
            ' Trimming makes a key of only spaces count as empty, so it takes the unfiltered
            ' branch.
            strSearchKey = SearchKeyTextBox.Text.Trim()

            If Not String.IsNullOrEmpty(strSearchKey) Then
                ''Load All user and Group Accounts
                ' All user and Group Accounts load
                For Each strServerName In SelectedDC.Keys
                    strSelectedUserGrp = strSelectedUserGrp & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName) & ","
                Next
                For Each strServerName In SelServerNames.Keys
                    Dim strServer As String = strServerName
                    strMemberServers = strMemberServers & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServer) & ","
                Next
                If strSelectedUserGrp.EndsWith(",") Then
                    strSelectedUserGrp = strSelectedUserGrp.Remove(strSelectedUserGrp.Length - 1, 1)
                End If
                If strMemberServers.EndsWith(",") Then
                    strMemberServers = strMemberServers.Remove(strMemberServers.Length - 1, 1)
                End If
                ' LoadDCAllAccountsFiltered empties the grid itself, so the result starts with
                ' matching domain accounts only. Matching member-server accounts are then merged
                ' onto them.
                LoadDCAllAccountsFiltered(AccountsGrid, strSelectedUserGrp, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), strSearchKey)
                If SelServerNames.Keys.Count > 0 Then
                    ' Member servers are queried only when there are some, keeping an empty IN
                    ' list out of the SQL.
                    LoadAllAccountsListFiltered(AccountsGrid, strMemberServers, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), strSearchKey)
                End If
            Else
                'Load all by clearing the filter
                For Each key1 In SelectedDC.Keys
                    strSelectedUserGrp = strSelectedUserGrp & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & key1) & ","
                Next
                If strSelectedUserGrp.EndsWith(",") Then
                    strSelectedUserGrp = strSelectedUserGrp.Remove(strSelectedUserGrp.Length - 1, 1)
                End If
                ' The unfiltered loaders merge with the current grid, so it is emptied first.
                AccountsGrid.DataSource = Nothing
                ' Reloads every selected domain in one query using the comma-joined list built
                ' above.
                LoadDCAllAccountsListToListView(AccountsGrid, strSelectedUserGrp, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")))
                For Each key2 In SelServerNames.Keys
                    strMemberServers = strMemberServers & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & key2) & ","
                Next
                If strMemberServers.EndsWith(",") Then
                    strMemberServers = strMemberServers.Remove(strMemberServers.Length - 1, 1)
                End If
                ' The member-server reload merges onto the domain rows, as on form load.
                If SelServerNames.Keys.Count > 0 Then
                    LoadAllAccountsListToListView(AccountsGrid, strMemberServers, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")))
                End If
            End If
            SetNoItemCaption()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, ModuleString, "tsbFind_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Load the user and groups based on the username
    ''' </summary>
    ''' <param name="objgrdview">pass the control name</param>
    ''' <param name="strServerName">list of computers and domain queried</param>
    ''' <param name="strDBName">Name of DB</param>
    ''' <param name="strUserName">Username</param>
    Sub LoadDCAllAccountsFiltered(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strDBName As String, ByVal strUserName As String)
        On Error Resume Next
        Dim strQuery As String = String.Empty
        Dim likeAccName As String
        likeAccName = String.Empty
        ' Wraps the key in % wildcards for a contains match, so "adm" becomes "%adm%" and matches
        ' "sysadmin" or "dbadmin". Any _ or [ typed into the key keeps its LIKE meaning.
        likeAccName = "%" & strUserName & "%"
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' The Access query uses the positional ? placeholder. OleDb binds parameters by order,
            ' so the "@AccountName" name given to AddWithValue is not matched against the SQL
            ' text.
            strQuery = "Select [Account Name],[Account Type],[ServerName] as [Server Name] from [tblDCAllAccounts] where [ServerName] in (" & strServerName & ") and [Account Name] like ?"
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' SQL Server binds @AccountName by name. Only the account pattern is a parameter; the
            ' server list and database names are concatenated into the SQL.
            strQuery = "Select [Account Name],[Account Type],[ServerName] as [Server Name] from [" & strDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & "EnumerationtblDCAllAccounts] where [ServerName] in  (" & strServerName & ") and [Account Name] like @AccountName"
        End If
        Dim cn As OleDb.OleDbConnection = Nothing
        Dim Adp As OleDb.OleDbDataAdapter = Nothing
        Dim cmd As SqlClient.SqlConnection = Nothing
        Dim dsTemp As DataSet
        Dim sqlAdp As SqlClient.SqlDataAdapter
        Dim dtAlreadyLoaded As New DataTable
        ' Unlike the unfiltered loaders, this one clears the grid first. dtAlreadyLoaded therefore
        ' stays the new empty table, the Merge below adds no rows, and the result holds only this
        ' query's matches.
        objgrdview.DataSource = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If ReportHelpers.OpenOLEDBConnection(cn, strDBName) Then
                Adp = New OleDb.OleDbDataAdapter(strQuery, cn)
                Adp.SelectCommand.Parameters.AddWithValue("@AccountName", likeAccName)
                dsTemp = New DataSet
                Adp.Fill(dsTemp, "ResultTable")
                If dtAlreadyLoaded IsNot Nothing Then
                    dsTemp.Tables("ResultTable").Merge(dtAlreadyLoaded)
                End If
                objgrdview.DataSource = dsTemp.Tables("ResultTable")
            End If
            ReportHelpers.CloseOLEDBConnection(cn)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.OpenSQLConnection(cmd, "") Then
                sqlAdp = New SqlClient.SqlDataAdapter(strQuery, cmd)
                sqlAdp.SelectCommand.Parameters.AddWithValue("@AccountName", likeAccName)
                dsTemp = New DataSet
                sqlAdp.Fill(dsTemp, "ResultTable")
                If dtAlreadyLoaded IsNot Nothing Then
                    dsTemp.Tables("ResultTable").Merge(dtAlreadyLoaded)
                End If
                objgrdview.DataSource = dsTemp.Tables("ResultTable")
                sqlAdp = Nothing
            End If
            ReportHelpers.CloseSQLConnection(cmd, False)
        End If
    End Sub
    ''' <summary>
    ''' Empties the search box and rebuilds the unfiltered grid. Each domain and each member server
    ''' is loaded by its own query rather than one IN list, so the number of round trips equals the
    ''' number of keys.
    ''' </summary>
    Private Sub tsbClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearButton.Click
        Dim strSelectedUserGrp As String
        Try
            ' The grid is emptied first. Each load below merges onto the rows of the loads
            ' before it.
            SearchKeyTextBox.Clear()
            AccountsGrid.DataSource = Nothing
            ''Load All user and Group Accounts
            For Each key In SelectedDC.Keys
                ' Each key is sent as a one-item list, e.g. Quotes("\\A") on its own, so each IN
                ' clause holds a single value.
                strSelectedUserGrp = NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & key)
                LoadDCAllAccountsListToListView(AccountsGrid, strSelectedUserGrp, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")))
            Next
            For Each key1 In SelServerNames.Keys
                strSelectedUserGrp = NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & key1)
                LoadAllAccountsListToListView(AccountsGrid, strSelectedUserGrp, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")))
            Next
            SetNoItemCaption()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, ModuleString, "tsbClear.Click")
        End Try
    End Sub

    Public Sub EnumerateSecurityPrincipals(ByVal strDCQuery As String, ByVal dctSelectedItems As Dictionary(Of Integer, String), ByVal IsUser As Boolean, ByVal IsLocalGroup As Boolean, ByVal isGlobalGroup As Boolean)
        Dim sCurrentUser As String = String.Empty
        Dim MemberArray As List(Of String) = New List(Of String)()
        Try

            ' InStr returns the 1-based position of the first backslash or 0, and a nonzero value
            ' counts as True. Mid from that position plus one keeps the text after it, so
            ' "CORP\SRV1" becomes "SRV1".
            If InStr(sCurrentUser, "\") Then
                sCurrentUser = Mid(sCurrentUser, InStr(sCurrentUser, "\") + 1)
            End If
            ' With an empty name both loads are skipped. Otherwise the server is prepared and its
            ' tblAllAccounts rows are merged into the grid.
            If Not String.IsNullOrEmpty(sCurrentUser) Then
                LoadMemberServerAccountsToListView(sCurrentUser)
                LoadAllAccountsListToListView(AccountsGrid, sCurrentUser, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")))
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, ModuleString, "EnumerateSecurityPrincipals")
        End Try

    End Sub

    ''' <summary>
    '''  Load the Member Servers user and Group accounts
    ''' </summary>
    ''' <param name="objgrdview">pass the control name</param>
    ''' <param name="ServerName">select list of computers and domains queried</param>
    ''' <param name="strDBName">Name of DB</param>
    Sub LoadAllAccountsListToListView(ByRef objgrdview As DataGridView, ByRef ServerName As String, ByRef strDBName As String)
        ' Works like LoadDCAllAccountsListToListView but reads the member-server table:
        ' tblAllAccounts, or the prefix plus "EnumerationtblAllAccounts" on SQL Server.
        On Error Resume Next
        Dim strQuery As String = String.Empty

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strQuery = "Select [Account Name],[Account Type],[ServerName] as [Server Name]  from [tblAllAccounts] where [ServerName] in (" & ServerName & ")"
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strQuery = "Select [Account Name],[Account Type],[ServerName] as [Server Name]  from [" & strDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & "EnumerationtblAllAccounts] where [ServerName] in (" & ServerName & ")"
        End If
        Dim cn As OleDb.OleDbConnection = Nothing
        Dim Adp As OleDb.OleDbDataAdapter = Nothing
        ' Here a new SqlConnection is created before it is handed to OpenSQLConnection, whereas
        ' the domain loaders pass Nothing.
        Dim cmd As SqlClient.SqlConnection = New SqlClient.SqlConnection()
        Dim dsTemp As DataSet
        Dim sqlAdp As SqlClient.SqlDataAdapter
        Dim dtAlreadyLoaded As New DataTable
        If objgrdview.DataSource IsNot Nothing Then
            dtAlreadyLoaded = CType(objgrdview.DataSource, DataTable)
        Else
            objgrdview.DataSource = Nothing
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If ReportHelpers.OpenOLEDBConnection(cn, strDBName) Then
                Adp = New OleDb.OleDbDataAdapter(strQuery, cn)
                dsTemp = New DataSet
                Adp.Fill(dsTemp, "ResultTable")
                ' Merges whenever a table is bound, without the row-count check of the domain
                ' loader; merging an empty table adds no rows.
                If dtAlreadyLoaded IsNot Nothing Then
                    dsTemp.Tables("ResultTable").Merge(dtAlreadyLoaded)
                End If
                objgrdview.DataSource = dsTemp.Tables("ResultTable")
            End If
            ReportHelpers.CloseOLEDBConnection(cn)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.OpenSQLConnection(cmd, "") Then
                sqlAdp = New SqlClient.SqlDataAdapter(strQuery, cmd)
                dsTemp = New DataSet
                sqlAdp.Fill(dsTemp, "ResultTable")
                If dtAlreadyLoaded IsNot Nothing Then
                    dsTemp.Tables("ResultTable").Merge(dtAlreadyLoaded)
                End If
                objgrdview.DataSource = dsTemp.Tables("ResultTable")
                sqlAdp = Nothing
            End If
            ReportHelpers.CloseSQLConnection(cmd, False)
        End If
    End Sub


    ''' <summary>
    '''  Load the Member Servers user and Group accounts based on Username
    ''' </summary>
    ''' <param name="objgrdview">pass the control name</param>
    ''' <param name="ServerName">selected list of computers and domains queried</param>
    ''' <param name="strDBName">Name of DB</param>
    ''' <param name="strUserName">Username</param>
    Sub LoadAllAccountsListFiltered(ByRef objgrdview As DataGridView, ByRef ServerName As String, ByRef strDBName As String, ByVal strUserName As String)
        ' Applies the %key% filter to the member-server table. It keeps and merges the grid's
        ' current table instead of clearing it, which is how tsbFind_Click gets domain and
        ' member-server matches into one grid.
        On Error Resume Next
        Dim strQuery As String = String.Empty
        Dim likeAccName As String
        likeAccName = String.Empty
        ' Same contains pattern as LoadDCAllAccountsFiltered, e.g. "srv" becomes "%srv%".
        likeAccName = "%" & strUserName & "%"
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strQuery = "Select [Account Name],[Account Type],[ServerName] as [Server Name] from [tblAllAccounts] where [ServerName] in  (" & ServerName & ") and [Account Name] like ?"
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strQuery = "Select [Account Name],[Account Type],[ServerName] as [Server Name] from [" & strDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & "EnumerationtblAllAccounts] where [ServerName] in  (" & ServerName & ") and [Account Name] like @AccountName"
        End If
        Dim cn As OleDb.OleDbConnection = Nothing
        Dim Adp As OleDb.OleDbDataAdapter = Nothing
        Dim cmd As SqlClient.SqlConnection = New SqlClient.SqlConnection()
        Dim dsTemp As DataSet
        Dim sqlAdp As SqlClient.SqlDataAdapter
        Dim dtAlreadyLoaded As New DataTable
        If objgrdview.DataSource IsNot Nothing Then
            dtAlreadyLoaded = CType(objgrdview.DataSource, DataTable)
        Else
            objgrdview.DataSource = Nothing
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If ReportHelpers.OpenOLEDBConnection(cn, strDBName) Then
                Adp = New OleDb.OleDbDataAdapter(strQuery, cn)
                ' Bound by position to the single ? in the Access query.
                Adp.SelectCommand.Parameters.AddWithValue("@AccountName", likeAccName)
                dsTemp = New DataSet
                Adp.Fill(dsTemp, "ResultTable")
                If dtAlreadyLoaded IsNot Nothing Then
                    dsTemp.Tables("ResultTable").Merge(dtAlreadyLoaded)
                End If
                objgrdview.DataSource = dsTemp.Tables("ResultTable")
            End If
            ReportHelpers.CloseOLEDBConnection(cn)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.OpenSQLConnection(cmd, "") Then
                sqlAdp = New SqlClient.SqlDataAdapter(strQuery, cmd)
                sqlAdp.SelectCommand.Parameters.AddWithValue("@AccountName", likeAccName)
                dsTemp = New DataSet
                sqlAdp.Fill(dsTemp, "ResultTable")
                If dtAlreadyLoaded IsNot Nothing Then
                    dsTemp.Tables("ResultTable").Merge(dtAlreadyLoaded)
                End If
                objgrdview.DataSource = dsTemp.Tables("ResultTable")
                sqlAdp = Nothing
            End If
            ReportHelpers.CloseSQLConnection(cmd, False)
        End If
    End Sub
    ''' <summary>
    ''' Prepares the data handler and the enumeration database for a member server.
    ''' </summary>
    Private Sub LoadMemberServerAccountsToListView(ByVal strMemberServerName As String)
        Dim ObjNTFSAuditorEnumerator As NTFSChangeAuditorAnalyser.Enumerator
        Dim IarrModuleData As Int16 = 0
        Dim sarrModuledata() As String = Nothing

        Try
            ' Overwrites the shared handler's resource set by CollectAllUserAndGroupAccounts.
            ' After form load with member servers, the handler keeps "Power Search".
            StartupModule.GObj_DataHandler.GStr_Resource = "Power Search"
            StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"

            ObjNTFSAuditorEnumerator = New NTFSChangeAuditorAnalyser.Enumerator
            ObjNTFSAuditorEnumerator.GObj_DataHandler = StartupModule.GObj_DataHandler
            IarrModuleData = 0

            ' ReDim with upper bound 1 gives a two-element array (indexes 0 and 1); only index 0
            ' is filled below.
            ReDim sarrModuledata(IarrModuleData + 1)
            Dim strTempServerName As String = strMemberServerName

            ' Keeps only the part after the first backslash, as in EnumerateSecurityPrincipals.
            If InStr(strTempServerName, "\") Then
                strTempServerName = Mid(strTempServerName, InStr(strTempServerName, "\") + 1)
            End If

            sarrModuledata(IarrModuleData) = strTempServerName

            ' Ensures the enumeration database or tables exist for the chosen backend.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                StartupModule.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

        Catch ex As Exception
            ' Errors from this method are logged under the label "CollectAllPrincipalAccounts".
            mGlob.WriteToLog(Err.Number, Err.Description, ModuleString, "CollectAllPrincipalAccounts")
        Finally
            ' Finally drops both references whether or not an error was caught.
            ObjNTFSAuditorEnumerator = Nothing
            sarrModuledata = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Handles KeyDown on the search box: Enter runs the same search as the Find button, and other
    ''' keys pass through.
    ''' </summary>
    Private Sub frmAccountFilter_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles SearchKeyTextBox.KeyDown
        If e.KeyValue = Keys.Enter Then
            tsbFind_Click(FindButton, New EventArgs)
        End If
    End Sub

    ''' <summary>
    ''' Set the caption if the user and group accounts are not 0
    ''' </summary>
    Public Sub SetNoItemCaption()
        Try
            ' With rows present the label is hidden and sent behind the grid. With none it is
            ' shown and brought in front so it covers the empty grid.
            If AccountsGrid.Rows.Count > 0 Then
                NoItemLabel.Visible = False
                NoItemLabel.SendToBack()
            Else
                NoItemLabel.Visible = True
                NoItemLabel.BringToFront()
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, ModuleString, "SetNoItemCaption")
        End Try
    End Sub

End Class
End Namespace
