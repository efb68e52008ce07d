' Reads saved searches and their folder lists from the manager database, loads domain connection
' and alert settings from XML files in the Settings folder, and builds report table schemas and
' grid contents. The database methods pick ADODB calls for an Access back end or the Ex helper
' calls otherwise, based on ADConnectionManager.BackEndDatabase, and close the recordset and
' connection with the matching call. The XML readers fill in passwords by passing user names to
' GetPassWordFromVault. Errors are written with mGlob.WriteToLog and not rethrown, so callers get
' an empty, partial or Nothing result instead.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.Channel.BaseClasses
Imports NTFSChangeAuditorUtility
Imports System.IO
Imports System.Xml.Serialization
Imports System.Net
Namespace NtfsSecurityReports
Partial Module ReportHelpers
    ''' <summary>
    ''' Returns a map from saved-search task name to its description. Rows with a null TaskName are
    ''' skipped, and so is the UNSAVED_SEARCH entry in any letter case. A duplicate task name makes
    ''' Dictionary.Add throw; the Catch logs it and the dictionary filled so far is returned.
    ''' </summary>
    Public Function LoadManagerSavedSearchReports() As Dictionary(Of String, String)
        Dim oConn As Object = Nothing
        Dim oRecord As Object = Nothing
        Dim bTrack As Boolean = False
        Dim bIsRecordSetOpen As Boolean = False
        Dim dic As New Dictionary(Of String, String)
        Try
            ' The same back-end test is repeated at open, read and close, so each object is opened
            ' and closed through the same family of helpers.
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                oConn = CreateObject("ADODB.Connection")
                ' bTrack stays False if the connection fails to open, and then nothing is read or
                ' closed.
                bTrack = OpenConnection(oConn, Gobj_Manager_DataHandler.DbName(MANAGER_POWER_SEARCH))
            Else
                bTrack = OpenDBConnectionEx(oConn, Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_POWER_SEARCH))
            End If
            If (bTrack = True) Then
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    oRecord = CreateObject("ADODB.Recordset")
                    bIsRecordSetOpen = OpenRecordSet(oRecord, "Select * from [tblSearchReports]", oConn, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    ' On the non-Access back end the table name carries a prefix from
                    ' GetTableResName.
                    bIsRecordSetOpen = mGlob.OpenRecordsetEx(oConn, oRecord, "Select * from [" & Gobj_Manager_DataHandler.GetTableResName(MANAGER_POWER_SEARCH) & "tblSearchReports]")
                End If
                If (bIsRecordSetOpen) Then
                    ' Resets the legacy Err object so that a later Err.Number in the log reflects
                    ' only errors raised from here on.
                    Err.Clear()
                    Do Until (oRecord.Eof)
                        If (IsDBNull(oRecord("TaskName").value) = False) Then
                            If (String.Equals(oRecord("TaskName").value, UNSAVED_SEARCH, StringComparison.InvariantCultureIgnoreCase) = False) Then
                                ' Adds the raw field values, with TaskName as the key.
                                dic.Add(oRecord("TaskName").value, oRecord("Description").value)
                            End If
                        End If
                        oRecord.MoveNext()
                    Loop
                    ' The recordset is closed only when it opened; the connection close below runs
                    ' whenever the connection opened.
                    If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                        CloseRecordset(oRecord, True)
                    Else
                        CloseRecordsetEx(oRecord)
                    End If
                End If
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    CloseConnection(oConn)
                Else
                    CloseDBConnectionEx(oConn)
                End If
            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "LoadManagerSavedSearchReports")
        End Try
        Return dic
    End Function
    ''' <summary>
    ''' Appends to the caller's list, without clearing it, the "Folder Path" values of
    ''' tblSharedFoldersList rows whose TaskName matches strTaskName. The list must already exist,
    ''' and nothing is added when the connection or recordset fails to open.
    ''' </summary>
    Public Sub GetManagerSavedSearchShareFolderList(ByVal strTaskName As String, ByRef lstItems As List(Of String))
        Dim oConn As Object = Nothing
        Dim oRecord As Object = Nothing
        Dim bTrack As Boolean = False
        Dim bIsRecordSetOpen As Boolean = False
        Try
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                oConn = CreateObject("ADODB.Connection")
                bTrack = OpenConnection(oConn, Gobj_Manager_DataHandler.DbName(MANAGER_POWER_SEARCH))
            Else
                bTrack = OpenDBConnectionEx(oConn, Gobj_Manager_DataHandler.SingleSQLDbName(MANAGER_POWER_SEARCH))
            End If
            If (bTrack = True) Then
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    oRecord = CreateObject("ADODB.Recordset")
                    ' The task name passes through Quotes before it is joined into the WHERE
                    ' clause.
                    bIsRecordSetOpen = OpenRecordSet(oRecord, "Select * from [tblSharedFoldersList] where [TaskName]=" & Quotes(strTaskName), oConn, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic)
                Else
                    bIsRecordSetOpen = mGlob.OpenRecordsetEx(oConn, oRecord, "Select * from [" & Gobj_Manager_DataHandler.GetTableResName(MANAGER_POWER_SEARCH) & "tblSharedFoldersList] where [TaskName]=" & Quotes(strTaskName))
                End If
                If (bIsRecordSetOpen) Then
                    ' Reads rows only if no legacy Err error is pending from the open calls.
                    If (Err.Number = 0) Then
                        Do Until (oRecord.Eof)
                            If (IsDBNull(oRecord("Folder Path").value.ToString) = False) Then
                                lstItems.Add(oRecord("Folder Path").value.ToString)
                            End If
                            oRecord.Movenext()
                        Loop
                    End If
                    If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                        CloseRecordset(oRecord, True)
                    Else
                        CloseRecordsetEx(oRecord)
                    End If
                End If
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    CloseConnection(oConn)
                Else
                    CloseDBConnectionEx(oConn)
                End If
            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-mGlob", "GetManagerSavedSearchShareFolderList")
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when a service named "NTFS Listener Service" exists. Otherwise it shows a modal
    ''' MessageDialog and returns False. If the check throws, the error is logged and the function
    ''' returns the Boolean default, False, without showing the dialog.
    ''' </summary>
    Public Function CheckForListenerService() As Boolean
        Try
            If WindowsService.IsExists("NTFS Listener Service") Then
                Return True
            Else
                Dim fmSvcAlert As New MessageDialog("The service 'NTFS Listener Service' is not installed in your machine." & vbNewLine, True, "")
                fmSvcAlert.ShowDialog()
                Return False
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-mGlob", "CheckForServiceAndInstall")
        End Try
    End Function
    ''' <summary>
    ''' Two Nothing values compare equal, and Nothing against any string is unequal.
    ''' </summary>
    Public Function IsStringsEqualsIgnoringCase(ByVal [String1] As String, ByVal [String2] As String) As Boolean
        'This function compares two strings in case insensitive method.
        Return String.Equals([String1], [String2], StringComparison.InvariantCultureIgnoreCase)
    End Function
    ''' <summary>
    ''' Chains the XML reader and DomainTableToDetails. Any failure, a missing file or an empty
    ''' table all give Nothing.
    ''' </summary>
    Public Function GetConnectionManagerDetailsFromXML() As List(Of DomainConnectionDetails)
        Dim dtDomainSettings As DataTable = Nothing
        GetConnectionManagerDetailsFromXML = Nothing
        Try
            dtDomainSettings = GetDomainServerSettingsFromXML()
            ' The table is converted here, before the Finally disposes it.
            GetConnectionManagerDetailsFromXML = DomainTableToDetails(dtDomainSettings)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-mGlob", "GetConnectionManagerDetails")
        Finally
            If Not dtDomainSettings Is Nothing Then
                dtDomainSettings.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Converts each row of a domain settings table into a DomainConnectionDetails, looking up the
    ''' saved password for the row's user name. A null or empty table returns Nothing.
    ''' </summary>
    Public Function DomainTableToDetails(ByVal DomainTable As DataTable) As List(Of DomainConnectionDetails)
        Try
            If (Not DomainTable Is Nothing AndAlso DomainTable.Rows.Count > 0) Then
                Dim DomainDetailsList As New List(Of DomainConnectionDetails)
                For Each dRow As DataRow In DomainTable.Rows
                    Dim DomainDetails As New DomainConnectionDetails
                    With DomainDetails
                        ' The columns match the "Domain Settings" schema built by SetReportHeader.
                        ' A DBNull in a Boolean or Integer column fails the conversion, so the
                        ' whole call logs and returns Nothing.
                        .DomainName = dRow.Item("Domain Name")
                        .UserName = dRow.Item("User Name")
                        .AuthInfo = GetPassWordFromVault(dRow.Item("User Name"))
                        .IsCredentialSaved = dRow.Item("Is Credential Saved")
                        ' CInt converts the stored option, so a value such as "2" read from XML
                        ' becomes 2.
                        .DCNameInputOption = CInt(dRow.Item("Option Selected"))
                    End With
                    DomainDetailsList.Add(DomainDetails)
                Next
                If Not DomainDetailsList.Count > 0 Then
                    Return Nothing
                Else
                    Return DomainDetailsList
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-mGlob", "DomainTableToDetails")
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the "Profile Details" table read from ConnectionDetails.xml in the Settings folder.
    ''' When the file is missing, it returns an empty table with the "Domain Settings" columns. When
    ''' the file has no such table, or the table has no rows, it returns Nothing, and it also
    ''' returns Nothing on any read error.
    ''' </summary>
    Public Function GetDomainServerSettingsFromXML() As DataTable
        Dim dsDomainSettings As New DataSet
        Dim dtDomainSettings As New DataTable("Profile Details")
        Dim dRow As DataRow = Nothing
        Try
            Dim strConnectionDetailsFilePath As String = Path.Combine(mGlob.CurrentPath("Settings", True), "ConnectionDetails.xml")
            ' Adding Column name and  type for  Report Table
            SetReportHeader("Domain Settings", dtDomainSettings)
            If (File.Exists(strConnectionDetailsFilePath)) Then
                dsDomainSettings.ReadXml(strConnectionDetailsFilePath)
                ' This replaces the prepared table with the one ReadXml created.
                ' DataTableCollection.Item returns Nothing when the file has no table by that
                ' name.
                dtDomainSettings = dsDomainSettings.Tables.Item("Profile Details")
                If (Not dtDomainSettings Is Nothing) AndAlso (dtDomainSettings.Rows.Count <= 0) Then
                    dtDomainSettings = Nothing
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-mGlob", "GetServerSettingsFromXML")
            dtDomainSettings = Nothing
        Finally
            ' The result is assigned in Finally so that every path, including the Catch, returns
            ' the current dtDomainSettings.
            GetDomainServerSettingsFromXML = dtDomainSettings
            If Not dtDomainSettings Is Nothing Then
                dtDomainSettings.Dispose()
                dsDomainSettings.Dispose()
            End If
            dRow = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Deserializes a list of ListenerMissionSettings from EventLogAlertSettings.xml, fills each
    ''' entry's password from the vault by its user name, and sets flags on each event entry. It
    ''' returns Nothing if the file is missing, the list is empty or anything throws.
    ''' </summary>
    Public Function GetAlertSettingsFromXML() As List(Of Channel.ListenerMissionSettings)
        Dim lstAlertSettings As List(Of Channel.ListenerMissionSettings) = Nothing
        Try
            Dim _sFilePath As String = Path.Combine(mGlob.CurrentPath("Settings", True), "EventLogAlertSettings.xml")
            If (File.Exists(_sFilePath)) Then
                Dim fs As FileStream = New FileStream(_sFilePath, FileMode.Open, FileAccess.Read)
                ' The Using disposes the stream even when Deserialize throws; the Close inside it
                ' is an extra step.
                Using (fs)
                    Dim ser As XmlSerializer = Nothing
                    ser = New XmlSerializer(GetType(List(Of Channel.ListenerMissionSettings)))
                    lstAlertSettings = DirectCast(ser.Deserialize(fs), List(Of Channel.ListenerMissionSettings))
                    fs.Close()
                End Using
                If (Not lstAlertSettings Is Nothing AndAlso lstAlertSettings.Count > 0) Then
                    For Index As Integer = 0 To lstAlertSettings.Count - 1
                        With lstAlertSettings.Item(Index)
                            ' The cast to NTFSConnection is required to reach UserName and
                            ' Password on each entry. An entry that is not an NTFSConnection
                            ' throws, and the whole list is discarded.
                            DirectCast(lstAlertSettings.Item(Index), NTFSConnection).Password = GetPassWordFromVault(DirectCast(lstAlertSettings(Index), NTFSConnection).UserName)
                            For EIDIndex = 0 To .EventIDInfo.Count - 1
                                ' Every event entry gets IsEnhanceADChange = True. Only entries
                                ' with a non-empty Sender also get IsAlertChanges = True. For
                                ' example, an entry with Sender "" ends up with IsAlertChanges
                                ' left as deserialized.
                                If (CType(.EventIDInfo.Item(EIDIndex), Channel.EventInfoForAlerts).Sender = "") Then
                                    .EventIDInfo.Item(EIDIndex).IsEnhanceADChange = True
                                Else
                                    .EventIDInfo.Item(EIDIndex).IsEnhanceADChange = True
                                    .EventIDInfo.Item(EIDIndex).IsAlertChanges = True
                                End If
                            Next
                        End With
                    Next
                    Return lstAlertSettings
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-mGlob", "GetEmailAlertSettingsFromXML")
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the stored password for a user profile, or String.Empty. The empty result comes back
    ''' when the name is empty, the profile is missing, the credential is Nothing, the password is
    ''' empty or an error is thrown. Only the missing-profile, empty-password and exception cases
    ''' are logged.
    ''' </summary>
    Public Function GetPassWordFromVault(ByVal UserName As String) As String
        Try
            If (Not String.IsNullOrEmpty(UserName)) Then
                If ProfileManagment.IsProfileExists(UserName) Then
                    Dim nc As Net.NetworkCredential
                    nc = ProfileManagment.GetNetworkCredential(UserName)
                    If (nc Is Nothing) Then
                        ' Exit Try skips to the final Return, so a Nothing credential yields
                        ' String.Empty with no log entry.
                        Exit Try
                    End If
                    If (Not String.IsNullOrEmpty(nc.Password)) Then
                        Return nc.Password
                    Else
                        mGlob.WriteToLog(Err.Number, String.Format("User name - '{0}' returned empty password from vault", UserName), "NTFSSecurityManagementSuite-Main-mGlob", "GetPassWordFromVault")
                        Return String.Empty
                    End If
                Else
                    mGlob.WriteToLog(Err.Number, String.Format("User name - '{0}' does not exists", UserName), "NTFSSecurityManagementSuite-Main-mGlob", "GetPassWordFromVault")
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-mGlob", "GetPassWordFromVault")
        End Try
        Return String.Empty
    End Function
    ''' <summary>
    ''' Replaces the columns of the caller's table with the fixed layout named by SettingsName.
    ''' Clearing first lets the same table be set up again without duplicate-column errors. An
    ''' unknown name sets the caller's variable to Nothing through ByRef. A Nothing table is logged
    ''' and left unchanged.
    ''' </summary>
    Public Sub SetReportHeader(ByVal SettingsName As String, ByRef SettingsDataTable As DataTable)
        Try
            If (SettingsDataTable Is Nothing) Then
                mGlob.WriteToLog(Err.Number, "DataTable is Nothing", "NTFSSecurityManagementSuite-Main-mGlob", "SetReportHeader")
                Exit Sub
            End If
            ' Adding Column name and  type for  Report Table
            SettingsDataTable.Columns.Clear()
            Select Case SettingsName
                Case "Domain Settings"
                    SettingsDataTable.Columns.Add("Domain Name", GetType(String))
                    SettingsDataTable.Columns.Add("Option Selected", GetType(Integer))
                    SettingsDataTable.Columns.Add("Is Logon Context", GetType(Boolean))
                    SettingsDataTable.Columns.Add("User Name", GetType(String))
                    SettingsDataTable.Columns.Add("Is Credential Saved", GetType(Boolean))
                    SettingsDataTable.Columns.Add("Connection Status", GetType(String))
                    ' "Forest Name" is declared as Boolean, not String.
                    SettingsDataTable.Columns.Add("Forest Name", GetType(Boolean))
                Case "SQL Server Settings"
                    SettingsDataTable.Columns.Add("SQL Server Name", GetType(String))
                    SettingsDataTable.Columns.Add("Authentication Mode", GetType(String))
                    SettingsDataTable.Columns.Add("User Name", GetType(String))
                Case "SMTP Server Settings"
                    SettingsDataTable.Columns.Add("SMTP Server Name", GetType(String))
                    SettingsDataTable.Columns.Add("From Address", GetType(String))
                Case "Search Events Templates"
                    SettingsDataTable.Columns.Add("Search EntireDB", GetType(Boolean))
                    SettingsDataTable.Columns.Add("From Date", GetType(String))
                    SettingsDataTable.Columns.Add("To Date", GetType(String))
                    SettingsDataTable.Columns.Add("Event IDs", GetType(String))
                    SettingsDataTable.Columns.Add("Host Names", GetType(String))
                    SettingsDataTable.Columns.Add("Report Name", GetType(String))
                Case "EventLogServiceSettings"
                    Dim col As DataColumnCollection = SettingsDataTable.Columns
                    ' key(1) declares a two-element array; only element 0 is set, to the "Host
                    ' Name" column.
                    Dim key(1) As DataColumn
                    Dim dc As New DataColumn("Host Name", GetType(String))
                    SettingsDataTable.Columns.Add(dc)
                    key(0) = dc
                    ' The primary key is set while "Host Name" is the only column. The remaining
                    ' columns are added after it.
                    SettingsDataTable.PrimaryKey = key
                    col.AddRange(New DataColumn() { _
                                        New DataColumn("Domain Name", GetType(String)), _
                                        New DataColumn("Status", GetType(String)), _
                                        New DataColumn("Log Path Name", GetType(String))})
                Case "EmailAlertsSettings"
                    ' With isIDAsKey True, "Event ID" becomes the key, so each event ID can appear
                    ' only once in the settings table.
                    AddAlertColumns(SettingsName, SettingsDataTable, True)
                Case "EmailAlertsSummary"
                    Dim col As DataColumnCollection = SettingsDataTable.Columns
                    ' The summary puts host, domain and user columns before the alert columns and
                    ' sets no key, so the same event ID may repeat across hosts.
                    col.AddRange(New DataColumn() { _
                                          New DataColumn("Host Name", GetType(String)), _
                                          New DataColumn("Domain Name", GetType(String)), _
                                          New DataColumn("User Name", GetType(String))})
                    AddAlertColumns(SettingsName, SettingsDataTable, False)
                Case Else
                    SettingsDataTable = Nothing
                    Exit Sub
            End Select
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-mGlob", "SetReportHeader")
        End Try
    End Sub
    ''' <summary>
    ''' Appends "Event ID" and then the shared alert columns, all typed String. If isIDAsKey is set,
    ''' "Event ID" becomes the primary key. settingsName is not read here.
    ''' </summary>
    Private Sub AddAlertColumns(ByVal settingsName As String, ByVal settingsDataTable As DataTable, ByVal isIDAsKey As Boolean)
        Dim eventId As New DataColumn("Event ID", GetType(String))
        settingsDataTable.Columns.Add(eventId)
        If (isIDAsKey) Then
            Dim key(1) As DataColumn
            key(0) = eventId
            settingsDataTable.PrimaryKey = key
        End If
        Dim col As DataColumnCollection = settingsDataTable.Columns
        col.AddRange(New DataColumn() { _
                                          New DataColumn("Share/Folder/File Name", GetType(String)), _
                                          New DataColumn("E-mail Alert Configured", GetType(String)), _
                                          New DataColumn("Recipients", GetType(String)), _
                                          New DataColumn("Sender", GetType(String)), _
                                          New DataColumn("SMTP Server Name", GetType(String)), _
                                          New DataColumn("Send Alerts for every __ events", GetType(String)), _
                                          New DataColumn("Description", GetType(String))})
    End Sub
    ''' <summary>
    ''' Runs strQuery on an already open SqlConnection and binds the first result table to the grid.
    ''' It then styles the last column as a date that fills the remaining width. An empty query
    ''' returns at once without touching the grid.
    ''' </summary>
    Sub FillGridEx(ByVal SQLCon As System.Data.SqlClient.SqlConnection, ByRef Grd As DataGridView, ByVal strQuery As String)
        Dim dat As SqlClient.SqlDataAdapter
        Dim cnDBConnection As SqlClient.SqlConnection = Nothing
        Dim ds As DataSet = Nothing
        If String.IsNullOrEmpty(strQuery) Then
            Exit Sub
        End If
        Try
            Cursor.Current = Cursors.WaitCursor
            ' Clearing the columns first lets the new binding generate columns for the new result
            ' set.
            Grd.Columns.Clear()
            Grd.Parent.Refresh()
            ' Suspends painting of the grid's parent window while the grid is rebuilt. The
            ' matching LockWindowUpdate(0) in Finally must always run, or the window stays frozen.
            LockWindowUpdate(Grd.Parent.Handle.ToInt32)
            ' The query runs only when the connection is open; this method does not open it.
            If Not (SQLCon Is Nothing) AndAlso SQLCon.State = ConnectionState.Open Then
                dat = New SqlClient.SqlDataAdapter(strQuery, SQLCon)
                ds = New DataSet
                dat.Fill(ds, "ResultTable")
            End If
            Err.Clear()
            If ds.Tables("ResultTable").Rows.Count > 0 Then
                ' DataSet table lookup ignores case when only one table matches, so "Resulttable"
                ' finds the "ResultTable" filled above.
                Grd.DataSource = ds.Tables("Resulttable")
            Else
                Grd.DataSource = ds.Tables("Resulttable")
            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-mGlob", "FillGridView")
        Finally
            If Grd.ColumnCount > 0 Then
                ' Assumes the last column holds a date/time and formats it as month/day/year with
                ' 12-hour time.
                Grd.Columns.Item(Grd.ColumnCount - 1).DefaultCellStyle.Format = "MM/dd/yyyy hh:mm:ss tt"
                Grd.Columns.Item(Grd.ColumnCount - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                ' Keeps the fill column at least 5 pixels wider than the first column, so a first
                ' column 100 wide gives a minimum width of 105.
                Grd.Columns.Item(Grd.ColumnCount - 1).MinimumWidth = Grd.Columns.Item(0).Width + 5
            End If
            Err.Clear()
            Grd.RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            If Not (cnDBConnection Is Nothing) Then
                cnDBConnection.Close()
                cnDBConnection = Nothing
            End If
            LockWindowUpdate(0)
            Cursor.Current = Cursors.Default
        End Try
    End Sub
End Module
End Namespace
