' Keeps the shared ConnectionTable of domain connections and a cache of each domain's AD computers
' in tblADServers. It mirrors connection rows into a grid, adds and deletes entries through
' dialogs, and binds to a selected domain. Binding credentials come from a saved profile, from
' TempProfileTable or from a password prompt. EstablishLDAPConnection stores the credentials it
' finds in ServerEnumUserName and ServerEnumPassword, and the enumeration routines read those
' values. The back end is chosen by BackEndDatabase; for SQL Server, table names take the
' GetSQLTablesName() & "MainDB" prefix. Each method catches its own errors and writes them to the
' log instead of raising them.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.ServiceProcess
Imports System.Windows.Forms

Partial Public Class ADConnectionManager

    ''' <summary>
    ''' Holds the dictionary last built by EnumerateADComputersForDomain, keyed by host name. It is
    ''' the same instance that method returns through dctServerItems, and it is replaced only when
    ''' that method runs to its end.
    ''' </summary>
    Private Shared DctLastADComputerItems As Dictionary(Of String, String)

    ''' <summary>
    ''' Sets the status text of one ConnectionTable row, found by primary key, which Rows.Find
    ''' requires to exist on the table. An empty domain name or an empty table leaves everything
    ''' untouched.
    ''' </summary>
    Public Shared Sub UpdateConnectionTable(strDomainName As String, ConnectionState As String)
        Try
            If Not String.IsNullOrEmpty(strDomainName) AndAlso ConnectionTable.Rows.Count > 0 Then
                ' Find returns Nothing for a domain with no row, and IndexOf(Nothing) then gives
                ' -1, so the indexer below throws and the Catch logs it.
                Dim index As Integer = ConnectionTable.Rows.IndexOf(ConnectionTable.Rows.Find(strDomainName))
                ConnectionTable.Rows(index).Item("Connection Status") = ConnectionState
                ' AcceptChanges marks the edited row unchanged, so the status edit is not kept as
                ' a pending change on the table.
                ConnectionTable.AcceptChanges()
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "UpdateConnectionTable")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from ConnectionTable, one grid row per table row that has a domain name.
    ''' The grid must already have columns named DomainName, UserName, Password, ConnectionStatus
    ''' and ForestName. The parameter is ByRef, but only the grid's rows are changed.
    ''' </summary>
    Public Shared Sub LoadExistingConnection(ByRef dgStore As DataGridView)
        Dim drRow As DataRow()
        Dim drowData As DataRow
        Dim lngRowCount As Integer
        Dim strPassword As String

        Try

            ' An empty table still clears the grid, so rows from an earlier load never linger.
            If ConnectionTable.Rows.Count <= 0 Then
                dgStore.Rows.Clear()
                Return
            End If

            dgStore.Rows.Clear()
            drRow = ConnectionTable.Select("[Domain Name]<>" & Quotes(""))
            ' lngRowCount is the index of the grid row just added. It stays in step with the loop
            ' because the grid was cleared and rows are only appended.
            lngRowCount = 0

            For Each drowData In drRow
                dgStore.Rows.Add()
                dgStore.Rows(lngRowCount).Cells("DomainName").Value = drowData.Item("Domain Name").ToString
                dgStore.Rows(lngRowCount).Cells("UserName").Value = drowData.Item("User Name").ToString
                ' Reset before each call, so a value SetPassWordChar filled in for the previous
                ' row cannot carry over into this row's Password cell.
                strPassword = String.Empty
                SetPassWordChar(drowData.Item("User Name").ToString, strPassword, drowData.Item("Domain Name").ToString)
                dgStore.Rows(lngRowCount).Cells("Password").Value = strPassword
                dgStore.Rows(lngRowCount).Cells("ConnectionStatus").Value = drowData.Item("Connection Status").ToString

                ' String.Equals here is case-sensitive, so only the exact text "Connected", as
                ' written by UpdateConnectionTable, turns green. Any other value, including an
                ' empty status, is shown red.
                If String.Equals(drowData.Item("Connection Status").ToString(), "Connected") Then
                    dgStore.Rows(lngRowCount).Cells("ConnectionStatus").Style.ForeColor = Color.Green
                Else
                    dgStore.Rows(lngRowCount).Cells("ConnectionStatus").Style.ForeColor = Color.Red
                End If

                dgStore.Rows(lngRowCount).Cells("ForestName").Value = drowData.Item("Forest Name").ToString
                lngRowCount += 1
            Next ' drowData
            dgStore.Refresh()

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadExistingConnection")
        Finally
            drRow = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Asks for confirmation, removes every ConnectionTable row whose Domain Name matches, then
    ''' reloads the grid. When the event listener service is installed on this machine, the prompt
    ''' warns that the domain's alert settings go too; both branches remove rows the same way.
    ''' blnDomainDeleted is only ever set to True, on a Yes answer. The grid reload runs whether the
    ''' user answered Yes or No.
    ''' </summary>
    Public Shared Sub DeleteConnectionEntry(DomainName As String, dgGrid As DataGridView, Optional ByRef blnDomainDeleted As Boolean = False)
        Dim drRow As DataRow()
        Dim drRows As DataRow
        Dim drRows1 As DataRow
        Dim blnServerServiceInstalled As Boolean
        Dim strMsg As String = ""

        Try
            If ConnectionTable.Rows.Count <= 0 Then
                Exit Sub
            End If

            ' Lists the Windows services installed on the local machine and looks for the listener
            ' by service name. If the list cannot be read, control goes to the Catch before any
            ' prompt is shown or row removed.
            blnServerServiceInstalled = ServiceController.GetServices(Environment.MachineName).Any(Function(sc) sc.ServiceName = SERVICE_EVENT_LISTENER_NAME)

            If blnServerServiceInstalled Then
                strMsg = String.Format("Deleting the domain/server '{0}' will also remove the corresponding alert settings configured for this domain/server. Do you want to continue?", DomainName)
                If MessageBox.Show(strMsg, GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                    ' Select returns an array snapshot, so removing rows inside the loop does not
                    ' disturb the enumeration. A domain with several matching rows has all of them
                    ' removed.
                    drRow = ConnectionTable.Select("[Domain Name]=" & Quotes(DomainName))
                    For Each drRows In drRow
                        ConnectionTable.Rows.Remove(drRows)
                    Next ' drRows
                    blnDomainDeleted = True
                End If
            Else
                If MessageBox.Show("Do you want to delete '" & DomainName & "' from the list?", GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                    drRow = ConnectionTable.Select("[Domain Name]=" & Quotes(DomainName))

                    For Each drRows1 In drRow
                        ConnectionTable.Rows.Remove(drRows1)
                    Next

                    blnDomainDeleted = True
                End If
            End If

            ' Reloading from the table keeps the grid in step with ConnectionTable after removal;
            ' on a No answer it simply redraws the same rows.
            LoadExistingConnection(dgGrid)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "DeleteConnectionEntry")
        Finally
            drRow = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Opens the enumeration dialog in Create mode. The grid is reloaded from ConnectionTable only
    ''' when the dialog returns OK, so a row added through the dialog appears only after that.
    ''' </summary>
    Public Shared Sub MakeNewConnection(dgGrid As DataGridView)
        Dim dlgNewConnection As frmEnumeration
        Try
            dlgNewConnection = New frmEnumeration
            dlgNewConnection.Text = "Add domain or server"
            dlgNewConnection.OperationMode = frmEnumeration.Mode.Create
            If dlgNewConnection.ShowDialog() = DialogResult.OK Then
                LoadExistingConnection(dgGrid)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "MakeNewConnection")
        End Try
    End Sub

    ''' <summary>
    ''' Binds to the domain in the first selected grid row and stores the credentials used. If a
    ''' saved profile exists for the row's user name, it binds through MakeBinding with the profile
    ''' password and writes the status to the grid and to ConnectionTable. Otherwise it takes the
    ''' user name and password from TempProfileTable when a row exists there. It prompts for a
    ''' password when none is found and the connection is not a logon-context one, then hands off to
    ''' ConnectToServer.
    ''' </summary>
    Public Shared Function EstablishLDAPConnection(dgConnectEntries As DataGridView) As Boolean
        Dim strDoaminName As String
        Dim strEntryPassword As String
        Dim blnConnected As Boolean = False
        Dim strUserName As String
        Dim blnfromProfile As Boolean
        Dim drProfileRow As DataRow
        Dim dlgPassword As frmPasswordConnect
        Try
            blnfromProfile = False

            processupdater.OnProcessStatusUpdate("Connecting...")
            processupdater.OnProcessStatusUpdate("Initializing connection....")
            ' Credentials from a previous call are cleared first, so a lookup that finds nothing
            ' cannot reuse another domain's user name and password.
            ServerEnumUserName = String.Empty
            ServerEnumPassword = String.Empty

            If dgConnectEntries.Rows.Count > 0 AndAlso dgConnectEntries.SelectedRows.Count > 0 Then ' Make sure there is a row
                ' and has one or more rows selected
                strDoaminName = dgConnectEntries.SelectedRows.Item(0).Cells("DomainName").Value.ToString()
                ' Only the first selected row is used, even when several rows are selected.
                strUserName = dgConnectEntries.SelectedRows.Item(0).Cells("UserName").Value.ToString()
                strEntryPassword = String.Empty

                ' Check whether profile exists for the given user.
                If ProfileManagment.IsProfileExists(strUserName) Then
                    ' Gets the password from the profile.
                    strEntryPassword = ProfileManagment.GetPasswordForProfile(strUserName)
                    ' Fills blnfromProfile by reference from the connection row's Is LogonContext
                    ' flag. On this branch the flag is passed to MakeBinding, but the profile
                    ' password is used either way.
                    FindLogonContextFromConnectionTable(strDoaminName, blnfromProfile)

                    ' Connect to the server with the user name and password of the profile

                    If MakeBinding(strDoaminName, strUserName, strEntryPassword, blnfromProfile, processupdater.UpdaterUI, Nothing, False) Then
                        processupdater.OnProcessStatusUpdate("Binding to domain:" & Space(1) & strDoaminName)
                        dgConnectEntries.SelectedRows.Item(0).Cells("ConnectionStatus").Value = "Connected"
                        dgConnectEntries.SelectedRows.Item(0).Cells("ConnectionStatus").Style.BackColor = Color.Green
                        ' Store the credtentials to the module level variables.
                        ' These varibles will be used further to enumarate servers
                        ' for the given domain
                        ServerEnumUserName = strUserName
                        ServerEnumPassword = strEntryPassword

                        ' The authenticated user ID and password will be updated in the 
                        ' global table. Later these credentials will be used for 
                        ' 1. enumerating servers for the given domain
                        ' 2. Generating reports
                        processupdater.OnProcessStatusUpdate("Updating connection information....")
                        ' Writing the status into ConnectionTable as well means a later
                        ' LoadExistingConnection shows this row as connected.
                        UpdateConnectionTable(strDoaminName, "Connected")
                        blnConnected = True
                    Else
                        dgConnectEntries.SelectedRows.Item(0).Cells("ConnectionStatus").Value = "Not Connected"
                        dgConnectEntries.SelectedRows.Item(0).Cells("ConnectionStatus").Style.ForeColor = Color.Red
                    End If
                Else
                    ' Here profile doesn't exists.
                    ' Check whether the password can be retrieved from 
                    ' connection table, otherwise password has to be retrieved from
                    ' temp profile table.
                    FindLogonContextFromConnectionTable(strDoaminName, blnfromProfile)
                    ' The grid's user name is a default. A TempProfileTable row for the domain
                    ' replaces it below.
                    ServerEnumUserName = strUserName

                    ' Here need to get the password from the tempprofile table
                    If Not TempProfileTable Is Nothing Then
                        If TempProfileTable.Rows.Count > 0 Then

                            ' TempProfileTable is looked up by primary key on the domain name.
                            ' Columns 1 and 2 are read by position into the user name and
                            ' password, and column 3 is compared as text with "TRUE".
                            drProfileRow = TempProfileTable.Rows.Find(strDoaminName)

                            If Not drProfileRow Is Nothing Then
                                ServerEnumUserName = drProfileRow.Item(1).ToString
                                ServerEnumPassword = drProfileRow.Item(2).ToString

                                ' This only ever raises the flag; a "FALSE" value leaves whatever
                                ' FindLogonContextFromConnectionTable set above.
                                If String.Equals(drProfileRow.Item(3).ToString(), "TRUE", StringComparison.InvariantCultureIgnoreCase) Then
                                    blnfromProfile = True
                                End If
                            End If
                        End If
                    Else
                        ' Connection can be made with the same user name which was previously
                        ' used. So password has to be retrieved from connection table.
                        FindLogonContextFromConnectionTable(strDoaminName, blnfromProfile)
                    End If

                    ' if blnFromProfile is True then connection can be made with the current logged on credentials
                    ' so no need to show the password connect form
                    If Not blnfromProfile Then
                        ' Use the password retrieved from the connection table
                        ' or temp profile table for making connection
                        If String.IsNullOrEmpty(ServerEnumPassword) Then
                            ' The prompt appears only when the connection is not logon-context and
                            ' no stored password was found. If the user cancels,
                            ' ServerEnumPassword stays empty.
                            dlgPassword = New frmPasswordConnect(strDoaminName, strUserName)
                            If dlgPassword.ShowDialog(processupdater.UpdaterUI) = DialogResult.OK Then
                                ServerEnumUserName = strUserName
                                ServerEnumPassword = dlgPassword.txtPassword.Text
                            End If
                            ' The dialog is disposed whether the user pressed OK or cancelled,
                            ' after its text box has been read.
                            dlgPassword.Dispose()
                        End If
                    End If

                    If Not blnfromProfile Then
                        ' Example: no profile, no temp row, not logon-context, and the user
                        ' cancels the prompt. blnfromProfile is False and the password is empty,
                        ' so ConnectToServer is never called and the grid row keeps its old
                        ' status.
                        If Not String.IsNullOrEmpty(ServerEnumUserName) AndAlso
                                            Not String.IsNullOrEmpty(ServerEnumPassword) Then ' Only if password was entered through the password dialog or available in the temp profile table
                            ' Connect to the server
                            ConnectToServer(strDoaminName, blnfromProfile, processupdater.UpdaterUI, dgConnectEntries)
                        End If
                    Else
                        ' A logon-context connection goes ahead with no user name or password
                        ' check.
                        ConnectToServer(strDoaminName, blnfromProfile, processupdater.UpdaterUI, dgConnectEntries)
                    End If
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EstablishLDAPConnection")
        End Try
    End Function

    ''' <summary>
    ''' Fills tblADServers for one domain, but only when the table has no rows for that domain yet.
    ''' It checks the binding, enumerates with the credentials in ServerEnumUserName and
    ''' ServerEnumPassword, and saves the result. A failed binding deletes the domain's rows
    ''' instead. It returns True only when a fresh enumeration was saved; existing data, a failed
    ''' binding or an exception all give False.
    ''' </summary>
    Public Shared Function CollectADComputersInDomain(strDomainName As String, strDatabaseName As String) As Boolean
        Dim blnIsServerEnumerated As Boolean
        Dim dcComputerItems As Dictionary(Of String, String)
        Dim blnLocalBinding As Boolean
        Dim strSummaryDB As String

        Try
            blnIsServerEnumerated = False
            dcComputerItems = New Dictionary(Of String, String)
            blnLocalBinding = False
            strSummaryDB = String.Empty

            ' For Access, strSummaryDB stays empty, so the HasData queries read plain
            ' [tblADServers]. The domain name has its single quotes doubled so it stays one SQL
            ' literal.
            If BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                strSummaryDB = GetSQLTablesName() & "MainDB"
            End If

            ' Here check and enumerate the data only if not present in the table
            If Not HasData("Select * from [" & strSummaryDB & "tblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'", strDatabaseName) Then
                ' Here need to check for the connection before enumeration
                If GetBindingOptions(strDomainName, blnLocalBinding, Nothing, True) Then
                    ' Here check if the servers enumerated in the current domain
                    If Not HasData("Select * from [" & strSummaryDB & "tblADServers] where [Domain Name]='" & Replace(strDomainName, "'", "''") & "'", strDatabaseName) Then
                        ' Here enumerate the servers/workstations in the given domain
                        dcComputerItems = EnumerateComputersTreeNode(strDomainName, ServerEnumUserName, ServerEnumPassword, blnLocalBinding)

                        ' Save the enumerated computers to table
                        SaveADComputersInDomainToDB(strDomainName, strDatabaseName, dcComputerItems)
                        ' Set only after SaveADComputersInDomainToDB returns. That method logs its
                        ' own errors, so a failed save can still report True here.
                        blnIsServerEnumerated = True
                    End If
                Else
                    ' Clear the entries for the current domain from the tblADServers table
                    If BackEndDatabase <> mGlob.backendDatabase.SQLServer Then
                        ' Deleting the domain's cached rows means the next successful call finds
                        ' no data and enumerates again.
                        Zap("tblADServers", strDatabaseName, "[Domain Name]=" & Quotes(strDomainName))
                    Else
                        ZapSQLTable("[" & strSummaryDB & "tblADServers]", strDatabaseName, "[Domain Name]=" & Quotes(strDomainName))
                    End If
                    blnIsServerEnumerated = False
                End If

            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectADComputersInDomain")
        End Try
        Return blnIsServerEnumerated
    End Function

    ''' <summary>
    ''' Appends one tblADServers row per dictionary entry, with the key as Host Name, the value as
    ''' Server Type and the given domain as Domain Name. It opens its own connection and recordset
    ''' and closes both before returning. It does not remove existing rows;
    ''' CollectADComputersInDomain calls it only after finding no rows for the domain.
    ''' </summary>
    Public Shared Sub SaveADComputersInDomainToDB(strDomainName As String, strDatabaseName As String,
                                    dcComputerItems As Dictionary(Of String, String))
        Dim objDBConnection As Object = Nothing
        Dim objRs As Object = Nothing
        Dim blnSummaryDBConnected As Boolean
        Dim SummaryRsOpened As Boolean
        Dim strHostName As String
        Dim strOUName As String

        Try
            blnSummaryDBConnected = False
            SummaryRsOpened = False

            'Make connection with the Database
            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objDBConnection = CreateObject("ADODB.Connection")
                objRs = CreateObject("ADODB.Recordset")
                ' For Access, the ADO objects are created here. For SQL Server, nothing is
                ' created; objDBConnection and objRs start as Nothing and are passed straight to
                ' the Ex helpers.
                blnSummaryDBConnected = OpenConnection(objDBConnection, strDatabaseName)
            ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnSummaryDBConnected = OpenDBConnectionEx(objDBConnection, strDatabaseName)
            End If

            If blnSummaryDBConnected Then
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' The where 1=2 filter matches no row, so the recordset opens empty and serves
                    ' only as a cursor for appending rows with the table's columns.
                    SummaryRsOpened = OpenRecordSet(objRs, "Select * from [tblADServers] where 1=2", objDBConnection, CursorTypeEnum.adOpenForwardOnly,
                                                    LockTypeEnum.adLockOptimistic, CursorLocationEnum.adUseClient)
                ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    SummaryRsOpened = OpenRecordsetEx(objDBConnection, objRs, "Select * from [" & GetSQLTablesName() & "MainDBtblADServers] where 1=2")
                End If

                If SummaryRsOpened Then
                    For Each strHostName In dcComputerItems.Keys
                        strOUName = String.Empty
                        ' The key comes from the same dictionary, so TryGetValue always finds it
                        ' and strOUName becomes that entry's value.
                        dcComputerItems.TryGetValue(strHostName, strOUName)
                        ' Entries keyed by an empty string are skipped, so no row with a blank
                        ' Host Name is written.
                        If Not String.IsNullOrEmpty(strHostName) Then
                            ' AddNew, the field assignments and Update are late-bound calls on the
                            ' recordset object, allowed by Option Strict Off. Each AddNew and
                            ' Update pair writes one row in turn.
                            objRs.Addnew()
                            objRs("Domain Name") = strDomainName
                            objRs("Host Name") = strHostName
                            objRs("Server Type") = strOUName
                            objRs.Update()
                        End If
                    Next ' strhostname
                End If

                ' The recordset is closed inside the connected branch, before the connection; the
                ' connection close below runs even when connecting failed.
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    CloseRecordset(objRs, True)
                Else
                    CloseRecordsetEx(objRs)
                End If
            End If

            If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(objDBConnection)
            Else
                CloseDBConnectionEx(objDBConnection)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SaveADComputersInDomainToDB")
        Finally
            If objDBConnection IsNot Nothing Then objDBConnection = Nothing
            If objRs IsNot Nothing Then objRs = Nothing
        End Try
    End Sub

    ' Checks whether AD computers or computer items present for the given ad domain
    ' if not enumerate the items and place it in the class variable
    Public Shared Sub EnumerateADComputersForDomain(strDomainName As String, ByRef dctServerItems As Dictionary(Of String, String))
        ' Runs only after GetBindingOptions succeeds. Each computer kind switched on by
        ' IsADDomainControllers, IsADServers and IsADWorkstations is enumerated and saved if
        ' tblADServers has no rows of that Server Type for the domain and the run was not
        ' cancelled. dcComputerItems keeps only the last kind enumerated. When it is empty, the
        ' domain's list is read back from the table instead. A failed binding deletes the domain's
        ' rows and returns an empty dictionary.
        Dim blnIsServerEnumerated As Boolean
        Dim dcComputerItems As Dictionary(Of String, String)
        Dim objDBConnection As Object
        Dim objRs As Object
        Dim blnIsDBConnected As Boolean
        Dim blnLocalBinding As Boolean
        Dim blnIsRecordsetOpened As Boolean
        Dim strSummaryDB As String

        Try
            blnIsServerEnumerated = False
            dcComputerItems = New Dictionary(Of String, String)
            objDBConnection = Nothing
            objRs = Nothing
            blnIsDBConnected = False
            blnLocalBinding = False
            blnIsRecordsetOpened = False
            strSummaryDB = String.Empty

            processupdater.OnProcessStatusUpdate("Enumerating servers...")

            processupdater.OnProcessStatusUpdate("Enumerating servers for:" & Space(1) & strDomainName)

            ' Same prefix rule as in CollectADComputersInDomain: empty for Access, prefixed MainDB
            ' table name for SQL Server.
            If BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                strSummaryDB = GetSQLTablesName() & "MainDB"
            End If

            ' Here need to check for the connection before enumeration
            If GetBindingOptions(strDomainName, blnLocalBinding, processupdater.UpdaterUI, True) Then
                ' Here check if the servers enumerated in the current domain
                ' Enumerate the details only if AD Objects is configured else not
                If IsADDomainControllers Then
                    ' IIf evaluates both of its arguments, so CurrentPath and GetSQLDBName are
                    ' both called whatever the back end. The Access list file or the SQL database
                    ' name is then chosen.
                    If Not HasData("Select * from [" & strSummaryDB & "tblADServers] where [Domain Name]=" & "'" & Replace(strDomainName, "'", "''") & "'" &
                                       " AND [Server Type] = 'DC'",
                                        IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), GetSQLDBName())) Then
                        ' Enumerate the servers/workstations in the given domain
                        dcComputerItems = EnumerateDCComputersTreeNode(strDomainName, ServerEnumUserName, ServerEnumPassword, LocalBinding)

                        ' isCancelled is checked after enumeration returns, so a cancelled run
                        ' keeps its items in dcComputerItems but does not write them to the table.
                        If Not isCancelled Then
                            ' Save the enumerated computers to table
                            SaveADComputerListToDB(strDomainName, dcComputerItems)
                        End If

                    End If
                End If

                If IsADServers Then
                    If Not HasData("Select * from [" & strSummaryDB & "tblADServers] where [Domain Name]=" & "'" & Replace(strDomainName, "'", "''") & "'" &
                                       " AND [Server Type] = 'Server'",
                                        IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), GetSQLDBName())) Then
                        ' Enumerate the servers/workstations in the given domain
                        dcComputerItems = EnumerateServerComputersTreeNode(strDomainName, ServerEnumUserName, ServerEnumPassword, LocalBinding)

                        If Not isCancelled Then
                            ' Save the enumerated computers to table
                            SaveADComputerListToDB(strDomainName, dcComputerItems)
                        End If

                    End If
                End If

                If IsADWorkstations Then
                    If Not HasData("Select * from [" & strSummaryDB & "tblADServers] where [Domain Name]=" & "'" & Replace(strDomainName, "'", "''") & "'" &
                                       " AND [Server Type] = 'Workstation'",
                                        IIf(BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath("NTFSSAMain.lst", True), GetSQLDBName())) Then
                        ' Enumerate the servers/workstations in the given domain
                        dcComputerItems = EnumerateWorkstationComputersTreeNode(strDomainName, ServerEnumUserName, ServerEnumPassword, LocalBinding)

                        If Not isCancelled Then
                            ' Save the enumerated computers to table
                            SaveADComputerListToDB(strDomainName, dcComputerItems)
                        End If

                    End If
                End If


                ' Example: DCs not yet stored, while servers and workstations already are.
                ' dcComputerItems then holds only the DC list and the table is not read. Only when
                ' nothing was enumerated, or every result was empty, is the full stored list
                ' loaded.
                If dcComputerItems.Count = 0 Then
                    ' Gets the Enumerated servers from the table for the given domain
                    If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        objDBConnection = CreateObject("ADODB.Connection")
                        objRs = CreateObject("ADODB.Recordset")
                        blnIsDBConnected = OpenConnection(objDBConnection, CurrentPath("NTFSSAMain.lst", True))
                    ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        blnIsDBConnected = OpenDBConnectionEx(objDBConnection, GetSQLDBName())
                    End If


                    If blnIsDBConnected Then
                        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then

                            ' Reads back the domain's stored rows. The text from Where() is
                            ' concatenated directly after the domain condition.
                            blnIsRecordsetOpened = OpenRecordSet(objRs,
                                                        "Select * from tblADServers" & " where [Domain Name]='" &
                                                        Replace(strDomainName, "'", "''") & "'" & Where(), objDBConnection, CursorTypeEnum.adOpenForwardOnly,
                                                        LockTypeEnum.adLockReadOnly, CursorLocationEnum.adUseClient)
                        ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                            blnIsRecordsetOpened = OpenRecordsetEx(objDBConnection, objRs, "Select * from [" & GetSQLTablesName() & "MainDBtblADServers]" & " where [Domain Name]='" &
                                                        Replace(strDomainName, "'", "''") & "'" & Where())
                        End If

                        If blnIsRecordsetOpened Then
                            Do While Not objRs.EOF
                                processupdater.OnProcessStatusUpdate("Enumerating servers for:" & Space(1) & strDomainName)

                                ' A repeated host name makes Add throw, so control jumps to the
                                ' Catch and the assignments to DctLastADComputerItems and dctServerItems are skipped.
                                ' The value stored here is the domain name, not the Server Type
                                ' that the enumeration functions supply.
                                dcComputerItems.Add(CStr(objRs("Host Name").value), strDomainName)
                                ' Without MoveNext the loop would never reach EOF; each pass adds
                                ' exactly one stored row.
                                objRs.MoveNext()
                            Loop
                        End If

                        If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            CloseRecordset(objRs, True)
                        Else
                            CloseRecordsetEx(objRs)
                        End If
                    End If

                    If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        CloseConnection(objDBConnection)
                    Else
                        CloseDBConnectionEx(objDBConnection)
                    End If
                End If

            Else
                ' Clear the entries for the current domain from the tblADServers table
                If BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Access deletes from the list file found through CurrentPath, and SQL Server
                    ' from the prefixed table in GetSQLDBName(). Either way the domain's cached
                    ' computers are removed, so a later successful binding enumerates again.
                    Zap("tblADServers", CurrentPath("NTFSSAMain.lst", True), "[Domain Name]=" & Quotes(strDomainName))
                ElseIf BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    ZapSQLTable("[" & GetSQLTablesName() & "MainDBtblADServers]", GetSQLDBName(), "[Domain Name]=" & Quotes(strDomainName))
                End If
            End If

            ' Assign to class variable
            DctLastADComputerItems = dcComputerItems
            ' The caller receives the same dictionary instance held in DctLastADComputerItems, so changes made through
            ' either reference are seen by both.
            dctServerItems = dcComputerItems

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "EnumerateADComputersForDomain")
        End Try
    End Sub

    ''' <summary>
    ''' Fills the user name, password and logon-context flag for a domain. The user name and flag
    ''' come from ConnectionTable, looked up by domain key and then by forest name. A saved profile
    ''' for that user supplies the password. Otherwise, the TempProfileTable is used only when the
    ''' connection is not a logon-context one. Any output with no match is left as the caller passed
    ''' it.
    ''' </summary>
    Public Shared Sub GetBindingCredentials(StrDomainName As String, ByRef strUserName As String, ByRef strPassword As String, ByRef blnLocalConnect As Boolean)
        Dim blnLogonContext As Boolean = False
        Try
            FindUserNameFromConnectionTable(StrDomainName, strUserName, blnLogonContext)
            ' The flag is copied out before the password lookup, so callers get it even if a later
            ' step throws.
            blnLocalConnect = blnLogonContext

            ' The profile check uses the user name just filled in. If no connection row matched,
            ' it uses whatever name the caller passed.
            If ProfileManagment.IsProfileExists(strUserName) Then
                ' Gets the password from the profile.
                strPassword = ProfileManagment.GetPasswordForProfile(strUserName)
            Else
                ' Gets the password from the temp profile table
                If Not blnLogonContext AndAlso TempProfileTable.Rows.Count > 0 AndAlso TempProfileTable.Rows.Contains(StrDomainName) Then
                    ' Rows.Contains and Rows.Find both need a primary key on TempProfileTable.
                    ' Column 2 is read by position, the same column EstablishLDAPConnection reads
                    ' as the password.
                    Dim drProfileRow As DataRow = TempProfileTable.Rows.Find(StrDomainName)
                    If drProfileRow IsNot Nothing Then
                        strPassword = drProfileRow.Item(2).ToString
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetBindingCredentials")
        End Try
    End Sub

    ''' <summary>
    ''' Leaves strPassword unchanged when no profile exists for the user. Unlike the other methods
    ''' here, it logs ex.Message.
    ''' </summary>
    Public Shared Sub GetPasswordFromProfile(strUserName As String, ByRef strPassword As String)
        Try
            If ProfileManagment.IsProfileExists(strUserName) Then
                strPassword = ProfileManagment.GetPasswordForProfile(strUserName)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "GetPasswordFromProfile")
        End Try
    End Sub

    ''' <summary>
    ''' Tries the primary key first. Only when no row has that key does it scan every row for a
    ''' Forest Name equal to the argument, ignoring case. The scan does not stop at a match, so the
    ''' last matching row wins. Example: rows A and B share forest name X; searching for X returns
    ''' B's user name and flag.
    ''' </summary>
    Public Shared Sub FindUserNameFromConnectionTable(strDomainName As String, ByRef strUsername As String, ByRef blnIsLocal As Boolean)
        Dim intIndex As Integer
        Dim drRow As DataRow
        Dim intRowIndex As Integer
        Try
            If Not String.IsNullOrEmpty(strDomainName) AndAlso ConnectionTable.Rows.Count > 0 Then
                ' Find returns Nothing when no row has the key, and IndexOf(Nothing) gives -1,
                ' which sends the lookup to the forest scan.
                intIndex = ConnectionTable.Rows.IndexOf(ConnectionTable.Rows.Find(strDomainName))
                If intIndex > -1 Then
                    ' CStr and CBool throw on a DBNull cell. The Catch then logs it, and
                    ' strUsername may already be set while blnIsLocal is not.
                    strUsername = CStr(ConnectionTable.Rows(intIndex).Item("User Name"))
                    blnIsLocal = CBool(ConnectionTable.Rows(intIndex).Item("Is LogonContext"))
                ElseIf intIndex = -1 Then
                    ' Look for the entry by its forest name
                    For Each drRow In ConnectionTable.Rows
                        ' The ToString call turns a DBNull Forest Name into an empty string, so
                        ' rows without a forest name never match a non-empty argument.
                        If String.Equals(drRow.Item("Forest Name").ToString(), strDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                            intRowIndex = ConnectionTable.Rows.IndexOf(drRow)
                            strUsername = CStr(ConnectionTable.Rows(intRowIndex).Item("User Name"))
                            blnIsLocal = CBool(ConnectionTable.Rows(intRowIndex).Item("Is LogonContext"))
                        End If
                    Next ' drRow
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindUserNameFromConnectionTable")
        End Try
    End Sub

    ''' <summary>
    ''' Same lookup order as FindUserNameFromConnectionTable, but only the logon-context flag is
    ''' returned. blnIsLocal keeps its incoming value when nothing matches.
    ''' </summary>
    Public Shared Sub FindLogonContextFromConnectionTable(strDomainName As String, ByRef blnIsLocal As Boolean)
        Dim intIndex As Integer
        Dim drRow As DataRow
        Dim intRowIndex As Integer
        Try
            If Not String.IsNullOrEmpty(strDomainName) AndAlso ConnectionTable.Rows.Count > 0 Then
                intIndex = ConnectionTable.Rows.IndexOf(ConnectionTable.Rows.Find(strDomainName))
                If intIndex > -1 Then
                    ' EstablishLDAPConnection relies on this ByRef output to decide whether a
                    ' password prompt is needed.
                    blnIsLocal = CBool(ConnectionTable.Rows(intIndex).Item("Is LogonContext"))
                ElseIf intIndex = -1 Then
                    ' Look for the entry by its forest name
                    For Each drRow In ConnectionTable.Rows
                        ' As in FindUserNameFromConnectionTable, the scan runs to the end, so the
                        ' last row whose forest name matches sets the flag.
                        If String.Equals(drRow.Item("Forest Name").ToString(), strDomainName, StringComparison.InvariantCultureIgnoreCase) Then
                            intRowIndex = ConnectionTable.Rows.IndexOf(drRow)
                            blnIsLocal = CBool(ConnectionTable.Rows(intRowIndex).Item("Is LogonContext"))
                        End If
                    Next ' drRow
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindLogonContextFromConnectionTable")
        End Try
    End Sub

    End Class
