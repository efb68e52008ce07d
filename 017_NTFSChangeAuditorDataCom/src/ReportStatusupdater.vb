Option Strict Off
Option Explicit On
Imports Pelvera.Windows.Application
Imports Microsoft.Win32
Imports System.IO
Imports System.Timers
Imports System.Text
Imports System.Windows.Forms
Imports NTFSSecurityManagementSuiteCommon

''' <summary>
''' Report-collection helper built on a Control so that it owns a window handle for Me.Invoke. The
''' caller sets the filter properties and calls CollectDataTable, which starts ProcessStatus. Its
''' ProcessStart handler first moves matching rows from SourceTable into TargetTable, then reads the
''' report rows back from TargetTable. The WHERE text built during migration is kept in
''' mSQLSearchQuery and reused by the report query, so migration must run before collection.
''' </summary>
Public Class ReportStatusupdater

    Inherits System.Windows.Forms.Control

    ''' <summary>
    ''' Passed as the caller name to mGlob.ExecuteQuery and mGlob.WriteToLog.
    ''' </summary>
    Dim mstrClassName As String = "ReportStatusupdater"

    ''' <summary>
    ''' Raises ProcessStart, which is handled by ProcessStatus_ProcessStart, once CollectDataTable
    ''' calls StartProcess.
    ''' </summary>
    Private WithEvents ProcessStatus As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(False)

#Region "Local Variables"

    ''' <summary>
    ''' Host and share entries that both WHERE builders turn into Domain, Host and Share clauses.
    ''' Nothing or an empty list adds no host filter.
    ''' </summary>
    Private marrShareSettings As List(Of HostShareSettings)
    ''' <summary>
    ''' Starts as the table the caller passes to CollectDataTable. ProcessStart replaces it with the
    ''' result of CollectReportDataTable, and it is then handed back through the ByRef argument.
    ''' </summary>
    Dim mSourceDataTable As DataTable
    ''' <summary>
    ''' SQL Server connection supplied by the caller. This class only checks that it is Open and
    ''' never opens, closes or disposes it.
    ''' </summary>
    Dim dbConn As SqlClient.SqlConnection
    ''' <summary>
    ''' SELECT column list for the current report, taken from GetSelectionQueryForReport.
    ''' </summary>
    Dim mSearchQuery As String = ""
    ''' <summary>
    ''' WHERE body (without the keyword) that MigrateEventsDataToEventsDumpsTable stores.
    ''' CollectReportDataTable reads it, so it stays empty unless migration ran first.
    ''' </summary>
    Dim mSQLSearchQuery As String = ""
    ''' <summary>
    ''' Full SELECT...FROM...WHERE...ORDER BY text of the last report query. CollectDataTable
    ''' returns it to the caller as SQLExportQuery.
    ''' </summary>
    Dim mstrExportQuery As String = ""

    ''' <summary>
    ''' Public field that is also exposed through IsEntireDB. When True, both WHERE builders leave
    ''' out the date range.
    ''' </summary>
    Public mblnEntireDBSelected As Boolean

    ' Declaring local variable for the properties
    Private mFromdate As Date
    ''' <summary>
    ''' Upper date bound. The builders compare against ToDate plus one day with "&lt;", so the whole
    ''' ToDate day is included.
    ''' </summary>
    Private mTodate As Date
    ''' <summary>
    ''' Either a single ID or the literal combined string "5140, 5142, 5143, 5144". The builders
    ''' compare against these exact strings, so spacing and order must match.
    ''' </summary>
    Private mstrEventid As String
    Private mSourceTable As String
    Private mTargetTable As String
    Private mstrReportName As String
    ''' <summary>
    ''' Appended as-is inside "AND (...)" to the WHERE body, so it must already be valid SQL for the
    ''' active backend.
    ''' </summary>
    Private mstrFilterQuery As String
    ''' <summary>
    ''' Each entry becomes an OR'd [Change made by] equality. Nothing or an empty list applies no
    ''' user filter.
    ''' </summary>
    Private mListOfUsers As List(Of String)
    ''' <summary>
    ''' Path of the Access database. It is used by mGlob.OpenConnection during migration and in the
    ''' OleDb connection string during collection.
    ''' </summary>
    Private mstrMDBName As String

#End Region

#Region "Public Property"
    ' Return the Collection  of the User shares selected for Migrating and Reporting.
    Public Property ShareSettingsCollection() As List(Of HostShareSettings)
        Get
            Return marrShareSettings
        End Get
        Set(value As List(Of HostShareSettings))
            marrShareSettings = value
        End Set
    End Property

    ' Holds the SourceEventsDump table name
    Public Property SourceTable() As String
        Get
            Return mSourceTable
        End Get
        Set(value As String)
            mSourceTable = value
        End Set
    End Property

    ' Holds the TargetEventsDump table name
    Public Property TargetTable() As String
        Get
            Return mTargetTable
        End Get
        Set(value As String)
            mTargetTable = value
        End Set
    End Property

    ' Hold the EventID of the report
    Public Property EventID() As String
        Get
            Return mstrEventid
        End Get
        Set(value As String)
            mstrEventid = value
        End Set
    End Property

    'Holds the From date selected for migrating the Events.
    Public Property FromDate() As Date
        Get
            Return mFromdate
        End Get
        Set(value As Date)
            mFromdate = value
        End Set
    End Property
    'Holds the To date selected for migrating the Events.
    Public Property ToDate() As Date
        Get
            Return mTodate
        End Get
        Set(value As Date)
            ' Example: a FromDate at midnight of day 1 and a ToDate at midnight of day 3 give the
            ' range ">= day 1 AND < day 4", which covers three full days.
            mTodate = value
        End Set
    End Property
    ' Holds whether the entire database is selected; when set, the date range is not applied.
    Public Property IsEntireDB() As Boolean
        Get
            Return mblnEntireDBSelected
        End Get
        Set(value As Boolean)
            mblnEntireDBSelected = value
        End Set
    End Property

    ' Holds the Report name for generating the Report
    Public Property ReportName() As String
        Get
            Return mstrReportName
        End Get
        Set(value As String)
            mstrReportName = value
        End Set
    End Property

    ' Allow the user to filter the value quickly in the Search form.
    Public Property QuickFilterQuery() As String
        Get
            Return mstrFilterQuery
        End Get
        Set(value As String)
            mstrFilterQuery = value
        End Set
    End Property

    ' Hold the List of the users available in the diff reports
    Public Property UsersList() As List(Of String)
        Get
            Return mListOfUsers
        End Get
        Set(value As List(Of String))
            mListOfUsers = value
        End Set
    End Property

    ' Holds the value of the MDBname
    Public Property MDBName() As String
        Get
            Return mstrMDBName
        End Get
        Set(value As String)
            mstrMDBName = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Forces the handle to exist at construction time. Control.Invoke needs a created handle to
    ''' marshal to, and the ProcessStart handler calls Me.Invoke.
    ''' </summary>
    Sub New()
        MyBase.New()

        CreateControl()
        If IsHandleCreated = False Then
            CreateHandle()
        End If
    End Sub

    ''' <summary>
    ''' Show report status dialog to collect data from particular table in events dump table
    ''' </summary>
    ''' <param name="parent">Parent form</param>
    ''' <param name="objTable">datatable to collect report data</param>
    ''' <param name="SQLExportQuery">SQL query based on DBSetting selection</param>
    Public Sub CollectDataTable(ByVal parent As Form, ByVal SQlCon As SqlClient.SqlConnection, ByRef objTable As DataTable,
                                ByRef SQLExportQuery As String)

        ' The input table and connection are parked in fields because the ProcessStart handler has
        ' no parameters that could carry them.
        mSourceDataTable = objTable
        dbConn = SQlCon
        ' The lines after this call read the fields that ProcessStart fills in. The handler's
        ' migration and collection must therefore have finished by the time StartProcess returns
        ' for the caller to see the results.
        ProcessStatus.StartProcess(parent, "Collect Events Data", Nothing)

        ' Copies the collected table, or Nothing on failure, back into the caller's variable.
        objTable = mSourceDataTable
        SQLExportQuery = mstrExportQuery

    End Sub

    ''' <summary>
    ''' Start collecting report table in collect events form
    ''' Migrate Events data to EventDumpTable
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ProcessStatus_ProcessStart(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles ProcessStatus.ProcessStart
        ' Collection cannot be cancelled once started.
        ProcessStatus.CanCancel = False

        ' Re-checks the handle because it may have been destroyed since construction, and Invoke
        ' below needs it.
        If IsHandleCreated = False Then
            CreateHandle()
        End If
        ProcessStatus.MarqueeStyle = True
        ' Status text is pushed through Me.Invoke so the update runs on the thread that owns this
        ' control's handle.
        Me.Invoke(Sub() ProcessStatus.OnProcessStatusUpdate("Preparing to collect report data. Please wait..."))
        ' Must run before CollectReportDataTable. It fills mSQLSearchQuery and moves the rows that
        ' the report then reads from TargetTable.
        MigrateEventsDataToEventsDumpsTable()
        mSourceDataTable = CollectReportDataTable()
    End Sub

#Region "Migration of data to eventdump"
    ''' <summary>
    ''' Applying updating from Source table to Destination table in the same database.
    ''' Delete the record from Source table
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MigrateEventsDataToEventsDumpsTable()
        Dim strSqlQuery As String
        strSqlQuery = ""
        Dim strDeleteQuery As String = String.Empty
        Dim objADOConn As Object = Nothing
        Try

            ' Access path: uses a late-bound ADODB connection, which Option Strict Off allows to
            ' be called without casts.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objADOConn = CreateObject("ADODB.Connection")
                ' If the connection does not open, nothing is migrated and no error is raised, so
                ' collection still runs against TargetTable.
                If mGlob.OpenConnection(objADOConn, MDBName) = True Then
                    Me.Invoke(Sub() ProcessStatus.OnProcessStatusUpdate(String.Format("Migrate data from '{0}' to '{1}' table. Please wait...", SourceTable, TargetTable)))
                    ' The insert filter adds a NOT EXISTS test for single event IDs, so rows
                    ' already in TargetTable are not copied again. The delete filter has no such
                    ' test, so every matching source row is removed.
                    strDeleteQuery = GetSqlWhereQueryForInsert(ShareSettingsCollection)
                    mSQLSearchQuery = GetSqlWhereQuery(ShareSettingsCollection)

                    ' INSERT ... SELECT * pairs columns by position, so SourceTable and
                    ' TargetTable need the same column order and types.
                    strSqlQuery = String.Format("INSERT INTO [{0}] SELECT * FROM [{1}] Where {2}", TargetTable, SourceTable, strDeleteQuery)
                    ' Run with adExecuteNoRecords, so no recordset is returned. If it throws,
                    ' control jumps to Catch and the DELETE below does not run.
                    objADOConn.Execute(strSqlQuery, , adExecuteNoRecords)
                    strSqlQuery = String.Format("DELETE FROM [{0}] Where {1}", SourceTable, mSQLSearchQuery)
                    objADOConn.Execute(strSqlQuery, , adExecuteNoRecords)
                End If
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' SQL Server path: if the caller's connection is not Open, nothing is migrated and
                ' mSQLSearchQuery stays as it was.
                If dbConn.State = ConnectionState.Open Then


                    Me.Invoke(Sub() ProcessStatus.OnProcessStatusUpdate(String.Format("Migrate data from '{0}' to '{1}' table. Please wait...", SourceTable, TargetTable)))
                    ' On this backend the same plain filter drives both the INSERT and the DELETE.
                    ' GetSqlWhereQueryForInsert is not used here.
                    mSQLSearchQuery = GetSqlWhereQuery(ShareSettingsCollection)
                    ' Copy data from Events Table to Events Dump Table
                    strSqlQuery = String.Format("INSERT INTO [{0}] SELECT * FROM [{1}] Where {2}", TargetTable, SourceTable, mSQLSearchQuery)

                    ' The DELETE runs only when mGlob.ExecuteQuery reports success for the INSERT,
                    ' so source rows are kept if the copy did not go through.
                    If mGlob.ExecuteQuery(strSqlQuery, dbConn, mstrClassName) Then
                        ' Delete the migrated records from Events table
                        Dim strDeleteSqlQuery As String
                        strDeleteSqlQuery = String.Format("DELETE FROM [{0}] Where {1}", SourceTable, mSQLSearchQuery)
                        mGlob.ExecuteQuery(strDeleteSqlQuery, dbConn, mstrClassName)
                    End If
                End If
            End If

        Catch ex As Exception
            ' Errors are logged and swallowed. ProcessStart still goes on to
            ' CollectReportDataTable.
            mGlob.WriteToLog(Err.Number, ex.Message, mstrClassName, "MigrateEventsDataToEventsDumpsTable")
        Finally
            ' An ADO State of 0 means closed, so only a connection left open is closed here.
            If Not (objADOConn Is Nothing) AndAlso objADOConn.State <> 0 Then objADOConn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Return the Query to fetch the records for Migrating and the SqlQuery for Deleting the migrated records after Migration
    ''' </summary>
    ''' <param name="ShareSettingsCollection"></param>
    ''' <returns>Sql Query to get the records for Migrating</returns>
    ''' <remarks></remarks>
    Public Function GetSqlWhereQuery(ByVal ShareSettingsCollection As List(Of HostShareSettings)) As String

        ' Returns the body of a WHERE clause without the keyword. Callers put it directly after
        ' "Where".
        Dim SearchQuery As String = ""
        Dim builderDateQuery As New StringBuilder("")
        Dim strDomainName As String = ""
        Dim strHostName As String = ""
        Dim strShareNames As String = ""
        Dim strHostShareQuery As String = ""
        Dim strShareQuery As String = ""
        Dim strTempUsersQuery As String = ""

        Try

            ' Constructing query for Host and Share Name
            If Not IsNothing(ShareSettingsCollection) AndAlso ShareSettingsCollection.Count > 0 Then
                For Each objShareSetting As HostShareSettings In ShareSettingsCollection
                    strDomainName = objShareSetting.DomainName
                    strHostName = objShareSetting.HostName
                    ' A ShareList equal to "\\" plus the HostName, compared case-insensitively,
                    ' selects the whole host. For example, HostName "FS1" with ShareList "\\fs1"
                    ' yields only the Domain and Host equality with no share terms.
                    If String.Equals("\\" & strHostName, objShareSetting.ShareList, StringComparison.InvariantCultureIgnoreCase) Then
                        If String.IsNullOrEmpty(strHostShareQuery) Then
                            strHostShareQuery = "([Domain Name] = " & mGlob.Quotes(strDomainName) & " AND [Host Name] = " & mGlob.Quotes(strHostName) & ")"
                        Else
                            strHostShareQuery = strHostShareQuery & " OR (" & "[Domain Name] = " & mGlob.Quotes(strDomainName) & " AND [Host Name] = " & mGlob.Quotes(strHostName) & ")"
                        End If
                    Else
                        strShareNames = objShareSetting.ShareList
                        ' The comma-separated ShareList is split with no trimming of spaces and no
                        ' removal of duplicates. Empty items between commas are kept too.
                        Dim arrUniqueUsers As String() = (From strUser In strShareNames.Split(CChar(","))).ToArray()
                        For Each strShare As String In arrUniqueUsers
                            ' Only leading line-feed characters are removed. For example "a,\nb"
                            ' gives "a" and "b", but "a, b" gives "a" and " b" with the space
                            ' kept.
                            strShare = strShare.TrimStart(CChar(vbLf))
                            ' Share-level IDs, including the combined string, match [Share Name]
                            ' exactly. Any EventID not named in either test adds no share terms.
                            If (Me.EventID = "5140" Or Me.EventID = "5142" Or Me.EventID = "5144" Or Me.EventID = "5143" Or Me.EventID = "5140, 5142, 5143, 5144") Then
                                If String.IsNullOrEmpty(strShareQuery) Then
                                    strShareQuery = "[Share Name] = " & mGlob.Quotes(strShare)
                                Else
                                    strShareQuery = strShareQuery & " OR [Share Name] = " & mGlob.Quotes(strShare)
                                End If
                            ElseIf (Me.EventID = "4663" Or Me.EventID = "4670") Then
                                If String.IsNullOrEmpty(strShareQuery) Then
                                    strShareQuery = "[Object Name] Like " & mGlob.Quotes("%" & strShare & "%")
                                Else
                                    strShareQuery = strShareQuery & " OR [Object Name] Like " & mGlob.Quotes("%" & strShare & "%")
                                End If

                            End If
                        Next
                        ' Example: Domain D, Host H, ShareList "S1,S2", EventID "5140" gives
                        ' ([Domain Name] = Quotes(D) AND [Host Name] = Quotes(H) AND ([Share Name]
                        ' = Quotes(S1) OR [Share Name] = Quotes(S2))).
                        If String.IsNullOrEmpty(strHostShareQuery) Then
                            strHostShareQuery = "([Domain Name] = " & mGlob.Quotes(strDomainName) & " AND [Host Name] = " & mGlob.Quotes(strHostName) & " AND " & "(" & strShareQuery & "))"
                        Else
                            strHostShareQuery = strHostShareQuery & " OR (" & "[Domain Name] = " & mGlob.Quotes(strDomainName) & " AND [Host Name] = " & mGlob.Quotes(strHostName) & " AND " & "(" & strShareQuery & "))"
                        End If

                        ' Cleared for each host entry so that one host's share terms do not leak
                        ' into the next group.
                        strShareQuery = ""
                    End If
                Next
            End If

            ' Construct the query based on the EventID Selection
            If IsEntireDB = True Then
                ' The combined ID string is expanded into four OR'd equalities. Each ID is written
                ' as a quoted literal rather than passed through mGlob.Quotes.
                If Me.EventID = "5140, 5142, 5143, 5144" Then
                    If Not String.IsNullOrEmpty(strHostShareQuery) Then
                        SearchQuery = "([Event ID] = '5140' OR [Event ID] = '5142' OR [Event ID] = '5143' OR [Event ID] = '5144') AND (" & strHostShareQuery & ")"
                    Else
                        SearchQuery = "([Event ID] = '5140' OR [Event ID] = '5142' OR [Event ID] = '5143' OR [Event ID] = '5144')"

                    End If
                Else
                    If Not String.IsNullOrEmpty(strHostShareQuery) Then
                        SearchQuery = " [Event ID] = " & mGlob.Quotes(Me.EventID) & " AND (" & strHostShareQuery & ")"
                    Else
                        ' A single ID is compared through mGlob.Quotes. The leading space in the
                        ' text is harmless because callers put it after "Where ".
                        SearchQuery = " [Event ID] = " & mGlob.Quotes(Me.EventID)
                    End If
                End If
            Else
                ' Constructing Query for Date range
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    builderDateQuery.Append("([Change made on] >= #" & Me.FromDate.ToString(Globalization.CultureInfo.InvariantCulture) & "# AND [Change made on] < #" & Me.ToDate.AddDays(1).ToString(Globalization.CultureInfo.InvariantCulture) & "#)")
                Else
                    builderDateQuery.Append("([Change made on] >=" & mGlob.Quotes(Me.FromDate.ToString(Globalization.CultureInfo.InvariantCulture)) & " AND [Change made on] < " & mGlob.Quotes(Me.ToDate.AddDays(1).ToString(Globalization.CultureInfo.InvariantCulture)) & ")")
                End If

                If Me.EventID = "5140, 5142, 5143, 5144" Then
                    If Not String.IsNullOrEmpty(strHostShareQuery) Then
                        SearchQuery = "([Event ID] = '5140' OR [Event ID] = '5142' OR [Event ID] = '5143' OR [Event ID] = '5144') AND " & builderDateQuery.ToString() & " AND (" & strHostShareQuery & ")"
                    Else
                        SearchQuery = "([Event ID] = '5140' OR [Event ID] = '5142' OR [Event ID] = '5143' OR [Event ID] = '5144') AND " & builderDateQuery.ToString()

                    End If
                Else
                    If Not String.IsNullOrEmpty(strHostShareQuery) Then
                        SearchQuery = " [Event ID] = " & mGlob.Quotes(Me.EventID) & " AND " & builderDateQuery.ToString() & " AND (" & strHostShareQuery & ")"
                    Else
                        SearchQuery = " [Event ID] = " & mGlob.Quotes(Me.EventID) & " AND " & builderDateQuery.ToString()
                    End If
                End If
            End If
            ' construct query for the reports 1) Premission change 2) Ownership Report 3) NTFS file system activity report
            If Not IsNothing(UsersList) AndAlso UsersList.Count > 0 Then
                For Each strUser As String In UsersList
                    If String.IsNullOrEmpty(strTempUsersQuery) Then
                        strTempUsersQuery = " [Change made by] = " & mGlob.Quotes(strUser)
                    Else
                        strTempUsersQuery = strTempUsersQuery & " OR [Change made by] = " & mGlob.Quotes(strUser)
                    End If
                Next
            End If
            If Not String.IsNullOrEmpty(strTempUsersQuery) Then
                SearchQuery = SearchQuery & " AND (" & strTempUsersQuery & ")"
            End If

            ' The quick filter is added last, so it narrows every other condition.
            If Not String.IsNullOrEmpty(QuickFilterQuery) Then
                SearchQuery = SearchQuery & " AND (" & QuickFilterQuery & ")"
            End If

            Return SearchQuery

        Catch ex As Exception
            ' Any exception is logged and an empty string is returned. The caller then builds SQL
            ' with an empty WHERE body.
            mGlob.WriteToLog(Err.Number, mstrClassName, "GetSQlSearchQuery", ex.Message)

            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Return the Query to fetch the records for Migrating and the SqlQuery for Deleting the migrated records after Migration
    ''' </summary>
    ''' <param name="ShareSettingsCollection"></param>
    ''' <returns>Sql Query to get the records for Migrating</returns>
    ''' <remarks></remarks>
    Public Function GetSqlWhereQueryForInsert(ByVal ShareSettingsCollection As List(Of HostShareSettings)) As String

        ' Builds the same filter as GetSqlWhereQuery for the INSERT step and then adds a NOT
        ' EXISTS test. A change to one builder's shared part must be made in both to keep the
        ' insert and delete selecting the same rows.
        Dim SearchQuery As String = ""
        Dim builderDateQuery As New StringBuilder("")
        Dim strDomainName As String = ""
        Dim strHostName As String = ""
        Dim strShareNames As String = ""
        Dim strHostShareQuery As String = ""
        Dim strShareQuery As String = ""
        Dim strTempUsersQuery As String = ""

        Try
            ' Constructing query for Host and Share Name
            If Not IsNothing(ShareSettingsCollection) AndAlso ShareSettingsCollection.Count > 0 Then
                For Each objShareSetting As HostShareSettings In ShareSettingsCollection
                    strDomainName = objShareSetting.DomainName
                    strHostName = objShareSetting.HostName
                    If String.Equals("\\" & strHostName, objShareSetting.ShareList, StringComparison.InvariantCultureIgnoreCase) Then
                        If String.IsNullOrEmpty(strHostShareQuery) Then
                            strHostShareQuery = "([Domain Name] = " & mGlob.Quotes(strDomainName) & " AND [Host Name] = " & mGlob.Quotes(strHostName) & ")"
                        Else
                            strHostShareQuery = strHostShareQuery & " OR (" & "[Domain Name] = " & mGlob.Quotes(strDomainName) & " AND [Host Name] = " & mGlob.Quotes(strHostName) & ")"
                        End If
                    Else
                        strShareNames = objShareSetting.ShareList
                        Dim arrUniqueUsers As String() = (From strUser In strShareNames.Split(CChar(","))).ToArray()
                        For Each strShare As String In arrUniqueUsers
                            strShare = strShare.TrimStart(CChar(vbLf))
                            If (Me.EventID = "5140" Or Me.EventID = "5142" Or Me.EventID = "5144" Or Me.EventID = "5143" Or Me.EventID = "5140, 5142, 5143, 5144") Then
                                If String.IsNullOrEmpty(strShareQuery) Then
                                    strShareQuery = "[Share Name] = " & mGlob.Quotes(strShare)
                                Else
                                    strShareQuery = strShareQuery & " OR [Share Name] = " & mGlob.Quotes(strShare)
                                End If
                            ElseIf (Me.EventID = "4663" Or Me.EventID = "4670") Then
                                If String.IsNullOrEmpty(strShareQuery) Then
                                    strShareQuery = "[Object Name] Like " & mGlob.Quotes("%" & strShare & "%")
                                Else
                                    strShareQuery = strShareQuery & " OR [Object Name] Like " & mGlob.Quotes("%" & strShare & "%")
                                End If
                            End If
                        Next
                        If String.IsNullOrEmpty(strHostShareQuery) Then
                            strHostShareQuery = "([Domain Name] = " & mGlob.Quotes(strDomainName) & " AND [Host Name] = " & mGlob.Quotes(strHostName) & " AND " & "(" & strShareQuery & "))"
                        Else
                            strHostShareQuery = strHostShareQuery & " OR (" & "[Domain Name] = " & mGlob.Quotes(strDomainName) & " AND [Host Name] = " & mGlob.Quotes(strHostName) & " AND " & "(" & strShareQuery & "))"
                        End If

                        strShareQuery = ""
                    End If
                Next
            End If

            ' Construct the query based on the EventID Selection
            If IsEntireDB = True Then
                If Me.EventID = "5140, 5142, 5143, 5144" Then
                    If Not String.IsNullOrEmpty(strHostShareQuery) Then
                        SearchQuery = "([Event ID] = '5140' OR [Event ID] = '5142' OR [Event ID] = '5143' OR [Event ID] = '5144') AND (" & strHostShareQuery & ")"
                    Else
                        SearchQuery = "([Event ID] = '5140' OR [Event ID] = '5142' OR [Event ID] = '5143' OR [Event ID] = '5144')"

                    End If
                Else
                    If Not String.IsNullOrEmpty(strHostShareQuery) Then
                        SearchQuery = " [Event ID] = " & mGlob.Quotes(Me.EventID) & " AND (" & strHostShareQuery & ")"
                    Else
                        SearchQuery = " [Event ID] = " & mGlob.Quotes(Me.EventID)
                    End If

                End If
            Else
                ' Constructing Query for Date range
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    builderDateQuery.Append("([Change made on] >= #" & Me.FromDate.ToString(Globalization.CultureInfo.InvariantCulture) & "# AND [Change made on] < #" & Me.ToDate.AddDays(1).ToString(Globalization.CultureInfo.InvariantCulture) & "#)")
                Else
                    builderDateQuery.Append("([Change made on] >=" & mGlob.Quotes(Me.FromDate.ToString(Globalization.CultureInfo.InvariantCulture)) & " AND [Change made on] < " & mGlob.Quotes(Me.ToDate.AddDays(1).ToString(Globalization.CultureInfo.InvariantCulture)) & ")")
                End If

                If Me.EventID = "5140, 5142, 5143, 5144" Then
                    If Not String.IsNullOrEmpty(strHostShareQuery) Then
                        SearchQuery = "([Event ID] = '5140' OR [Event ID] = '5142' OR [Event ID] = '5143' OR [Event ID] = '5144') AND " & builderDateQuery.ToString() & " AND (" & strHostShareQuery & ")"
                    Else
                        SearchQuery = "([Event ID] = '5140' OR [Event ID] = '5142' OR [Event ID] = '5143' OR [Event ID] = '5144') AND " & builderDateQuery.ToString()

                    End If
                Else
                    If Not String.IsNullOrEmpty(strHostShareQuery) Then
                        SearchQuery = " [Event ID] = " & mGlob.Quotes(Me.EventID) & " AND " & builderDateQuery.ToString() & " AND (" & strHostShareQuery & ")"
                    Else
                        SearchQuery = " [Event ID] = " & mGlob.Quotes(Me.EventID) & " AND " & builderDateQuery.ToString()
                    End If
                End If
            End If
            ' construct query for the reports 1) Premission change 2) Ownership Report 3) NTFS file system activity report
            If Not IsNothing(UsersList) AndAlso UsersList.Count > 0 Then
                For Each strUser As String In UsersList
                    If String.IsNullOrEmpty(strTempUsersQuery) Then
                        strTempUsersQuery = " [Change made by] = " & mGlob.Quotes(strUser)
                    Else
                        strTempUsersQuery = strTempUsersQuery & " OR [Change made by] = " & mGlob.Quotes(strUser)
                    End If
                Next
            End If
            If Not String.IsNullOrEmpty(strTempUsersQuery) Then
                SearchQuery = SearchQuery & " AND (" & strTempUsersQuery & ")"
            End If

            If Not String.IsNullOrEmpty(QuickFilterQuery) Then
                SearchQuery = SearchQuery & " AND (" & QuickFilterQuery & ")"
            End If

            ' Only the four single share IDs get this test. The combined "5140, 5142, 5143, 5144"
            ' string matches none of the branches and gets no duplicate check.
            If Me.EventID = "5140" Or Me.EventID = "5142" Or Me.EventID = "5144" Or Me.EventID = "5143" Then
                ' {0} is TargetTable and {1} is SourceTable. A source row is skipped when a target
                ' row matches it on every listed column. SQL "=" is never true for NULL, so a row
                ' with a NULL in any of these columns is not seen as present.
                SearchQuery = SearchQuery & String.Format(" AND NOT EXISTS (select * from [{0}] where (" _
                                                                & "[{1}].[Host Name] = [{0}].[Host Name] AND " _
                                                                & "[{1}].[Domain Name] = [{0}].[Domain Name] AND " _
                                                                & "[{1}].[Change made by] = [{0}].[Change made by] AND " _
                                                                & "[{1}].[Change made on] = [{0}].[Change made on] AND " _
                                                                & "[{1}].[Share Name] = [{0}].[Share Name] AND " _
                                                                & "[{1}].[Local Path] = [{0}].[Local Path] AND " _
                                                                & "[{1}].[Object Type] = [{0}].[Object Type] AND " _
                                                                & "[{1}].[Change Type] = [{0}].[Change Type] AND " _
                                                                & "[{1}].[Client Address] = [{0}].[Client Address] AND " _
                                                                & "[{1}].[Property Name] = [{0}].[Property Name] AND " _
                                                                & "[{1}].[Old Value] = [{0}].[Old Value] AND " _
                                                                & "[{1}].[New Value] = [{0}].[New Value] AND " _
                                                                & "[{1}].[Source] = [{0}].[Source] AND " _
                                                                & "[{1}].[Category] = [{0}].[Category] AND " _
                                                                & "[{1}].[Event ID] = [{0}].[Event ID] AND " _
                                                                & "[{1}].[Computer] = [{0}].[Computer] AND " _
                                                                & "[{1}].[Description] = [{0}].[Description]" _
                                                                & "))",
                                                               TargetTable, SourceTable)
            ElseIf Me.EventID = "4663" Or Me.EventID = "4670" Then
                ' The 4663 check compares process and access columns, in the same column order as
                ' the report's file-system query.
                If Me.EventID = "4663" Then
                    SearchQuery = SearchQuery & String.Format(" AND NOT EXISTS (select * from [{0}] where (" _
                                                                    & "[{1}].[Host Name] = [{0}].[Host Name] AND " _
                                                                    & "[{1}].[Domain Name] = [{0}].[Domain Name] AND " _
                                                                    & "[{1}].[Change made by] = [{0}].[Change made by] AND " _
                                                                    & "[{1}].[Change made on] = [{0}].[Change made on] AND " _
                                                                    & "[{1}].[Object Name] = [{0}].[Object Name] AND " _
                                                                    & "[{1}].[Local Path] = [{0}].[Local Path] AND " _
                                                                    & "[{1}].[Object Type] = [{0}].[Object Type] AND " _
                                                                    & "[{1}].[Process Name] = [{0}].[Process Name] AND " _
                                                                    & "[{1}].[Accesses] = [{0}].[Accesses] AND " _
                                                                    & "[{1}].[Accesses Description] = [{0}].[Accesses Description] AND " _
                                                                    & "[{1}].[Change Type] = [{0}].[Change Type] AND " _
                                                                    & "[{1}].[Source] = [{0}].[Source] AND " _
                                                                    & "[{1}].[Category] = [{0}].[Category] AND " _
                                                                    & "[{1}].[Event ID] = [{0}].[Event ID] AND " _
                                                                    & "[{1}].[Computer] = [{0}].[Computer] AND " _
                                                                    & "[{1}].[Description] = [{0}].[Description]" _
                                                                    & "))",
                                                                   TargetTable, SourceTable)
                ElseIf Me.EventID = "4670" Then
                    ' The 4670 check compares property and old/new value columns instead of
                    ' process and access columns.
                    SearchQuery = SearchQuery & String.Format(" AND NOT EXISTS (select * from [{0}] where (" _
                                                                    & "[{1}].[Host Name] = [{0}].[Host Name] AND " _
                                                                    & "[{1}].[Domain Name] = [{0}].[Domain Name] AND " _
                                                                    & "[{1}].[Change made by] = [{0}].[Change made by] AND " _
                                                                    & "[{1}].[Change made on] = [{0}].[Change made on] AND " _
                                                                    & "[{1}].[Object Name] = [{0}].[Object Name] AND " _
                                                                    & "[{1}].[Local Path] = [{0}].[Local Path] AND " _
                                                                    & "[{1}].[Object Type] = [{0}].[Object Type] AND " _
                                                                    & "[{1}].[Property Name] = [{0}].[Property Name] AND " _
                                                                    & "[{1}].[Property Name] = [{0}].[Property Name] AND " _
                                                                    & "[{1}].[Old Value] = [{0}].[Old Value] AND " _
                                                                    & "[{1}].[New Value] = [{0}].[New Value] AND " _
                                                                    & "[{1}].[Source] = [{0}].[Source] AND " _
                                                                    & "[{1}].[Category] = [{0}].[Category] AND " _
                                                                    & "[{1}].[Event ID] = [{0}].[Event ID] AND " _
                                                                    & "[{1}].[Computer] = [{0}].[Computer] AND " _
                                                                    & "[{1}].[Description] = [{0}].[Description]" _
                                                                    & "))",
                                                                   TargetTable, SourceTable)
                End If
            End If
            ' Returns the combined filter. On Access it goes into the INSERT, and the DELETE uses
            ' GetSqlWhereQuery instead.
            Return SearchQuery

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, mstrClassName, "GetSQlSearchQuery", ex.Message)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Returns query to read required fields
    ''' </summary>
    ''' <param name="ReportName">The selected report name</param>
    ''' <returns></returns>
    Public Function GetSelectionQueryForReport(ReportName As String)
        ' Has no declared return type, so it returns Object and the caller converts it with CType.
        ' A report name not listed here yields an empty string.
        Dim strSelectQuery As String = ""
        ' Names must match exactly, case included. CollectReportDataTable also compares two of
        ' these names, ignoring case.
        Select Case ReportName
            Case "Share Activity Reports - (All Changes)"
                strSelectQuery = "SELECT [Host Name], [Domain Name], [Share Name], [Local Path], [Change Type], [Client Address], [Property Name], " & _
                    "[Old Value], [New Value], [Event ID], [Change made by], [Change made on]"
            Case "Share Activity Reports - (Shares Accessed)"
                strSelectQuery = "SELECT [Host Name], [Domain Name], [Share Name], [Local Path], [Change Type], [Client Address], [Event ID], " & _
                    "[Change made by], [Change made on]"
            Case "Share Activity Reports - (Shares Added)", "Share Activity Reports - (Shares Deleted)"
                strSelectQuery = "SELECT [Host Name], [Domain Name], [Share Name], [Local Path], [Change Type], [Event ID], " & _
                    "[Change made by], [Change made on]"
            Case "Share Activity Reports - (Shares Modified)"
                strSelectQuery = "SELECT [Host Name], [Domain Name], [Share Name], [Local Path], [Change Type], [Property Name], " & _
                    "[Old Value], [New Value], [Event ID], [Change made by], [Change made on]"
            Case "Permissions Change Report", "Ownership Change Report"
                strSelectQuery = "SELECT [Host Name], [Domain Name], [Object Name], [Local Path], [Change Type], [Property Name], [Old Value], [New Value], [Event ID], [Change made by], [Change made on]"
            Case "File System Activity Report" 'File Read, File Write, and File Deletion etc
                ' DISTINCT collapses rows that are identical across all the listed columns, so
                ' repeated identical access events appear once.
                strSelectQuery = "SELECT DISTINCT [Host Name], [Domain Name], [Object Name], [Local Path], [Process Name], [Accesses], [Accesses Description], [Event ID], [Change made by], [Change made on]"
        End Select
        Return strSelectQuery
    End Function

    ''' <summary>
    ''' Collect the datatable for report
    ''' </summary>
    ''' <returns>datatable for report</returns>
    Public Function CollectReportDataTable() As DataTable

        ' If no branch returns, the function ends with the default value Nothing.
        Dim objTable As DataTable = Nothing
        Dim strOrder As String = ""

        Dim objADOConn As OleDb.OleDbConnection = Nothing
        Dim odbRecordsetAdapter As OleDb.OleDbDataAdapter = Nothing

        Try


            ' Access path: opens a new Jet OLE DB connection to MDBName rather than reusing the
            ' ADODB connection from migration.
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                objADOConn = New OleDb.OleDbConnection("Provider = Microsoft.jet.oledb.4.0; data source = " & MDBName)
                objADOConn.Open()
                If objADOConn.State = ConnectionState.Open Then
                    ' Newest changes first within each domain and host.
                    strOrder = " ORDER BY [Domain Name], [Host Name], [Change made on] Desc"

                    ' When this is empty because the report name is unknown, mstrExportQuery is
                    ' not rebuilt and keeps its earlier value.
                    mSearchQuery = CType(GetSelectionQueryForReport(ReportName), String)

                    ' The permissions and ownership reports read the same columns and are split on
                    ' [Property Name] = 'Owner'. Access uses "<>" here, while the SQL Server
                    ' branch uses "!=".
                    If String.Equals(ReportName, "Permissions Change Report", StringComparison.InvariantCultureIgnoreCase) Then
                        If Not String.IsNullOrEmpty(mSearchQuery) Then
                            ' Example: a filter of " [Event ID] = Quotes(4670)" gives "SELECT ...
                            ' FROM [Target] Where  [Event ID] = ... AND [Property Name] <> 'Owner'
                            ' ORDER BY ...".
                            mstrExportQuery = String.Format("{0} FROM [{1}] Where {2} {3} {4}", mSearchQuery, TargetTable, mSQLSearchQuery, " AND [Property Name] <> 'Owner' ", strOrder)
                        End If
                        'Generate the Ownership change Report whenever selected 'Ownership Report'
                    ElseIf String.Equals(ReportName, "Ownership Change Report", StringComparison.InvariantCultureIgnoreCase) Then
                        If Not String.IsNullOrEmpty(mSearchQuery) Then
                            mstrExportQuery = String.Format("{0} FROM [{1}] Where {2} {3} {4}", mSearchQuery, TargetTable, mSQLSearchQuery, " AND [Property Name] = 'Owner' ", strOrder)
                        End If
                    Else
                        If Not String.IsNullOrEmpty(mSearchQuery) Then
                            mstrExportQuery = String.Format("{0} FROM [{1}] Where {2} {3}", mSearchQuery, TargetTable, mSQLSearchQuery, strOrder)
                        End If
                    End If

                    ' Every report query reads from TargetTable, where migration has just copied
                    ' the matching rows.
                    odbRecordsetAdapter = New OleDb.OleDbDataAdapter(mstrExportQuery, objADOConn)

                    objTable = New DataTable
                    odbRecordsetAdapter.Fill(objTable)

                    If Not objTable Is Nothing Then
                        Return objTable
                    End If
                End If
            ElseIf (dbConn.State = ConnectionState.Open) Then

                strOrder = " ORDER BY [Domain Name], [Host Name], [Change made on] Desc"

                mSearchQuery = CType(GetSelectionQueryForReport(ReportName), String)

                If String.Equals(ReportName, "Permissions Change Report", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not String.IsNullOrEmpty(mSearchQuery) Then
                        mstrExportQuery = String.Format("{0} FROM [{1}] Where {2} {3} {4}", mSearchQuery, TargetTable, mSQLSearchQuery, " AND [Property Name] != 'Owner' ", strOrder)
                    End If
                    'Generate the Ownership change Report whenever selected 'Ownership Report'
                ElseIf String.Equals(ReportName, "Ownership Change Report", StringComparison.InvariantCultureIgnoreCase) Then
                    If Not String.IsNullOrEmpty(mSearchQuery) Then
                        mstrExportQuery = String.Format("{0} FROM [{1}] Where {2} {3} {4}", mSearchQuery, TargetTable, mSQLSearchQuery, " AND [Property Name] = 'Owner' ", strOrder)
                    End If
                Else
                    If Not String.IsNullOrEmpty(mSearchQuery) Then
                        mstrExportQuery = String.Format("{0} FROM [{1}] Where {2} {3}", mSearchQuery, TargetTable, mSQLSearchQuery, strOrder)
                    End If
                End If

                ' SQL Server rows are loaded through mGlob.OpenDataTableWithQuery on the caller's
                ' connection, which is left open.
                objTable = mGlob.OpenDataTableWithQuery(mstrExportQuery, dbConn, "CollectReportDataTable")

                If Not objTable Is Nothing Then
                    Return objTable
                End If
            End If

        Catch ex As Exception
            ' Returns Nothing on error, which ProcessStart stores and CollectDataTable hands back
            ' to the caller.
            mGlob.WriteToLog(Err.Number, ex.Message, mstrClassName, "CollectReportDataTable")
            Return Nothing
        Finally
            ' Disposes only the OleDb objects created here. dbConn belongs to the caller and is
            ' left untouched.
            If Not (objADOConn Is Nothing) Then objADOConn.Dispose() : objADOConn = Nothing
            If Not (odbRecordsetAdapter Is Nothing) Then odbRecordsetAdapter.Dispose() : odbRecordsetAdapter = Nothing

        End Try
    End Function
#End Region


End Class
