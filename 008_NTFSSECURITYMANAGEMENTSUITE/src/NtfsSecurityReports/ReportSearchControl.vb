' Searches NTFS audit events by event ID, host/domain pair and date range, in either an Access
' database (through ADODB and OLE DB) or a SQL Server database, chosen by
' ADConnectionManager.BackEndDatabase. CollectTable stores the caller's DataTable and SQL
' connection and starts a status process. Its ProcessStart handler runs three steps in a fixed
' order: create any missing dump tables, move the matching rows from the listener tables into the
' dump tables, then read the dump tables back into that same DataTable while building a UNION ALL
' export query. The move fills the share, change and file event-ID lists and the auditor flag, and
' the read depends on them. One WHERE builder serves both the move and the read, so the read
' applies exactly the filter that selected the moved rows.
Imports System.Data.OleDb
Imports System.Text
Imports NTFSChangeAuditorAnalyser
Imports System.Data.SqlClient
Imports Pelvera.Windows.Application.UI

Namespace NtfsSecurityReports
''' <summary>
''' Inherits Control only to own a window handle for the Invoke status calls; the class has no
''' painting or layout code.
''' </summary>
Friend Class ReportSearchControl
    Inherits System.Windows.Forms.Control

    ''' <summary>A status update marshalled to the control's thread through Invoke.</summary>
    Private Delegate Sub StatusCallback()

    ''' <summary>
    ''' Source name passed to WriteToLog and to Database.ExecuteQuery, so that log entries from this
    ''' class carry one label.
    ''' </summary>
    Private msFILE_NAME As String = "frmSearchEventsReports"

    ''' <summary>
    ''' WithEvents binds ProcessStart to ProcessStatus_ProcessStart below, and that handler does all
    ''' of the search work.
    ''' </summary>
    Private WithEvents ProcessStatus As ProcessStatusUpdater = New ProcessStatusUpdater(False)
    ''' <summary>
    ''' Result table. CollectTable swaps in the caller's table, and each Fill in CollectDataFromDB
    ''' appends to it, so share, change and file rows build up in this single instance.
    ''' </summary>
    Private oTable As DataTable = New DataTable
    Private oSQlCon As SqlConnection

    ''' <summary>
    ''' Compared case-insensitively with mGlob.NTFS_AUDITOR. On a match, every SQL Server table name
    ''' gets Environment.MachineName as a prefix.
    ''' </summary>
    Public Property SQLDBName As String

    ''' <summary>
    ''' Backed by mcurReportPath. It is the Access file path used to open the ADODB and OLE DB
    ''' connections and to test whether tables exist.
    ''' </summary>
    Public Property MDBFullPath As String
        Get
            Return mcurReportPath
        End Get
        Set(value As String)
            mcurReportPath = value
        End Set
    End Property

    ''' <summary>
    ''' Supplies EventIDs as a comma-separated list, HostNames as "host;domain" entries joined by
    ''' "|", SelectEntireDB, StartDate and ToDate. All three steps read it.
    ''' </summary>
    Public Property SearchSettingsObject As NTFSSECURITYMANAGEMENTSUITE.SearchEventsSettings

    ''' <summary>
    ''' Dump table that the current category reads in CollectDataFromDB, prefixed with the machine
    ''' name for the auditor database.
    ''' </summary>
    Private mSourceTableName As String
    ''' <summary>
    ''' WHERE clause shared by one category's INSERT and DELETE in CheckandMoveData. It is cleared
    ''' after each category.
    ''' </summary>
    Private whereQuery As String
    ''' <summary>
    ''' Written to the log by CollectDataFromDB's Catch. The blocks in that method declare locals
    ''' with the same name, so only the assignments written as Me.sWhere reach this field.
    ''' </summary>
    Private sWhere As String
    ''' <summary>
    ''' Each category read in CollectDataFromDB appends its SELECT here, joined by " UNION ALL ". No
    ''' code in this class clears it, so each run adds to whatever it already holds.
    ''' </summary>
    Public SQLExportQuery As String

    ''' <summary>
    ''' Listener table that the current category moves rows out of.
    ''' </summary>
    Private mSourceDBObj As String

    ''' <summary>
    ''' Dump table that the current category moves rows into.
    ''' </summary>
    Private mDestDBObj As String

    ''' <summary>
    ''' IDs 5140, 5142, 5143 and 5144, added by CheckandMoveData. CollectDataFromDB reads this list
    ''' to decide whether to query the share dump table.
    ''' </summary>
    Private ShareEvents As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Holds "4663" once for each time that ID appears in EventIDs.
    ''' </summary>
    Private FileEvents As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Holds "4670" once for each time that ID appears in EventIDs.
    ''' </summary>
    Private ChangeEvents As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Set only in CheckandMoveData's SQL Server branch, but CollectDataFromDB uses it to choose
    ''' table names, so the move must run before the read.
    ''' </summary>
    Private mIsAuditorDB As Boolean

    Private mcurReportPath As String

    ''' <summary>
    ''' Entry point. StartProcess raises ProcessStart under the name "Search EventIDs", and the
    ''' handler fills Me.oTable. No step replaces oTable, so objTable gets back the same instance
    ''' that was passed in, now filled.
    ''' </summary>
    Public Sub CollectTable(parent As Form, ByRef objTable As DataTable, SQlCon As SqlConnection)

        Me.oTable = objTable
        Me.oSQlCon = SQlCon
        'Data collection process

        ProcessStatus.StartProcess(parent, "Search EventIDs", Nothing)
        ' Hands the filled table back through the ByRef parameter.
        objTable = Me.oTable
    End Sub

    ' Handles the process initiation
    Private Sub ProcessStatus_ProcessStart(ByVal sender As System.Object, ByVal e As ProcessStartEventArgs) Handles ProcessStatus.ProcessStart
        Dim sProcName As String
        ' Cancelling is turned off because none of the three steps checks for a cancel request.
        ProcessStatus.CanCancel = False
        ' Invoke throws if the control has no window handle. The control may never be shown, so a
        ' handle is created here before the first status update.
        If Not Me.IsHandleCreated Then
            Me.CreateHandle()
        End If

        sProcName = e.ProcessName
        ' The name must match the one CollectTable passes to StartProcess. Any other name falls
        ' through and does nothing.
        Select Case sProcName

            Case "Search EventIDs"
                ' Marquee style is used because no step reports a count or percentage.
                ProcessStatus.MarqueeStyle = True
                Me.Invoke(New StatusCallback(Sub() Me.ProcessStatus.OnProcessStatusUpdate("Preparing to collect report data. Please wait...")))
                ' The order is required. The INSERTs need the dump tables to exist, and
                ' CollectDataFromDB relies on the event lists and mIsAuditorDB that
                ' CheckandMoveData sets.
                CheckAndCreateDumpTables()
                CheckandMoveData()
                CollectDataFromDB()

        End Select
    End Sub


    ''' <summary>
    ''' Moves rows, one event category at a time, from each listener table into its dump table. It
    ''' uses an INSERT ... SELECT followed by a DELETE with the same WHERE, so a matching row ends
    ''' up only in the dump. Categories whose list stays empty are skipped. In the Finally block the
    ''' SQL connection is closed and the shared query fields are reset.
    ''' </summary>
    Public Sub CheckandMoveData()
        Dim oConnection As Object = Nothing
        Dim sSelectQuery As String = String.Empty
        Dim sDeleteQuery As String = String.Empty
        Dim arrExportObjects As String() = Nothing
        Dim arrEventID() As String = Nothing
        Dim arrHostNames() As String = Nothing
        Dim arrHostmap As List(Of String) = Nothing


        Try
            If Not SearchSettingsObject Is Nothing Then
                If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    ' Late-bound ADODB connection. Its execute calls pass adExecuteNoRecords
                    ' because the statements return no rows.
                    oConnection = CreateObject("ADODB.Connection")
                    If ReportHelpers.OpenConnection(oConnection, Me.MDBFullPath) Then

                        ' IDs are compared as exact strings, so an entry with a space around it ("
                        ' 4670") or an unlisted ID matches no Case and is dropped. "4663,4670"
                        ' gives FileEvents = {"4663"} and ChangeEvents = {"4670"}.
                        arrEventID = SearchSettingsObject.EventIDs.Split(",")
                        For Each eventID In arrEventID
                            Select Case eventID

                                Case "5140", "5142", "5144", "5143"
                                    ShareEvents.Add(eventID)
                                Case "4670"
                                    ChangeEvents.Add(eventID)
                                Case "4663"
                                    FileEvents.Add("4663")
                            End Select
                        Next
                        ' String.Split never returns Nothing, and an empty HostNames yields one
                        ' empty entry, so the Nothing and Length checks below always pass once a
                        ' list is non-empty.
                        arrHostNames = SearchSettingsObject.HostNames.Split("|")
                        If ShareEvents IsNot Nothing AndAlso ShareEvents.Count > 0 Then

                            If arrHostNames IsNot Nothing AndAlso arrHostNames.Length > 0 Then
                                whereQuery = GetEID_HostLogonQuery(ShareEvents.ToArray(), arrHostNames)
                            End If

                            mSourceDBObj = "NTFS_Listener_Share_Events"
                            mDestDBObj = "NTFS_Share_Events_Dumps"


                            Me.Invoke(New StatusCallback(Sub() Me.ProcessStatus.OnProcessStatusUpdate(String.Format("Migrate data from '{0}' to '{1}' table. Please wait...", mSourceDBObj, mDestDBObj))))
                            ' SELECT * maps columns by position, so the dump table's columns must
                            ' appear in the same order as the listener table's.
                            sSelectQuery = String.Format("INSERT INTO [{0}] SELECT * FROM [{1}] WHERE {2}", mDestDBObj, mSourceDBObj, whereQuery)
                            oConnection.execute(sSelectQuery, , adExecuteNoRecords)

                            ' Runs only after the INSERT succeeded. A failing ADODB execute raises
                            ' an error that jumps to the Catch, which skips this DELETE and every
                            ' later category.
                            sDeleteQuery = String.Format("DELETE FROM [{0}] WHERE {1}", mSourceDBObj, whereQuery)
                            oConnection.execute(sDeleteQuery, , adExecuteNoRecords)
                            ' Cleared so that the next category cannot reuse this category's
                            ' clause or table names.
                            whereQuery = ""
                            sSelectQuery = ""
                            sDeleteQuery = ""
                            mSourceDBObj = ""
                            mDestDBObj = ""

                        End If


                        If ChangeEvents IsNot Nothing AndAlso ChangeEvents.Count > 0 Then

                            If arrHostNames IsNot Nothing AndAlso arrHostNames.Length > 0 Then
                                whereQuery = GetEID_HostLogonQuery(ChangeEvents.ToArray(), arrHostNames)
                            End If

                            mSourceDBObj = "NTFS_Listener_Change_Events"
                            mDestDBObj = "NTFS_Change_Events_Dumps"


                            Me.Invoke(New StatusCallback(Sub() Me.ProcessStatus.OnProcessStatusUpdate(String.Format("Migrate data from '{0}' to '{1}' table. Please wait...", mSourceDBObj, mDestDBObj))))
                            sSelectQuery = String.Format("INSERT INTO [{0}] SELECT * FROM [{1}] WHERE {2}", mDestDBObj, mSourceDBObj, whereQuery)
                            oConnection.execute(sSelectQuery, , adExecuteNoRecords)

                            sDeleteQuery = String.Format("DELETE FROM [{0}] WHERE {1}", mSourceDBObj, whereQuery)
                            oConnection.execute(sDeleteQuery, , adExecuteNoRecords)
                            whereQuery = ""
                            sSelectQuery = ""
                            sDeleteQuery = ""
                            mSourceDBObj = ""
                            mDestDBObj = ""
                        End If

                        If FileEvents IsNot Nothing AndAlso FileEvents.Count > 0 Then

                            If arrHostNames IsNot Nothing AndAlso arrHostNames.Length > 0 Then
                                whereQuery = GetEID_HostLogonQuery(FileEvents.ToArray(), arrHostNames)
                            End If

                            mSourceDBObj = "NTFS_Listener_File_Events"
                            mDestDBObj = "NTFS_File_Events_Dumps"


                            Me.Invoke(New StatusCallback(Sub() Me.ProcessStatus.OnProcessStatusUpdate(String.Format("Migrate data from '{0}' to '{1}' table. Please wait...", mSourceDBObj, mDestDBObj))))
                            sSelectQuery = String.Format("INSERT INTO [{0}] SELECT * FROM [{1}] WHERE {2}", mDestDBObj, mSourceDBObj, whereQuery)
                            oConnection.execute(sSelectQuery, , adExecuteNoRecords)

                            sDeleteQuery = String.Format("DELETE FROM [{0}] WHERE {1}", mSourceDBObj, whereQuery)
                            oConnection.execute(sDeleteQuery, , adExecuteNoRecords)
                            whereQuery = ""
                            sSelectQuery = ""
                            sDeleteQuery = ""
                            mSourceDBObj = ""
                            mDestDBObj = ""
                        End If
                    End If
                ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    ' The SQL Server path does the same move through Database.ExecuteQuery on
                    ' oSQlCon. It also records whether this is the auditor database, because that
                    ' choice changes every table name.
                    If Database.OpenSQLConnectionEx(Me.SQLDBName, Me.oSQlCon, "", "") Then
                        ' The comparison ignores case. For a machine named SRV1, the auditor
                        ' tables become "SRV1NTFS_Listener_Share_Events" and so on, with no
                        ' separator.
                        If (String.Equals(Me.SQLDBName, NTFSSecurityManagementSuiteCommon.mGlob.NTFS_AUDITOR, StringComparison.InvariantCultureIgnoreCase)) Then
                            Me.mIsAuditorDB = True
                        Else
                            Me.mIsAuditorDB = False
                        End If
                        arrEventID = SearchSettingsObject.EventIDs.Split(",")
                        For Each eventID In arrEventID
                            Select Case eventID

                                Case "5140", "5142", "5144", "5143"
                                    ShareEvents.Add(eventID)
                                Case "4670"
                                    ChangeEvents.Add(eventID)
                                Case "4663"
                                    FileEvents.Add("4663")
                            End Select
                        Next
                        arrHostNames = SearchSettingsObject.HostNames.Split("|")
                        If ShareEvents IsNot Nothing AndAlso ShareEvents.Count > 0 Then

                            If arrHostNames IsNot Nothing AndAlso arrHostNames.Length > 0 Then
                                whereQuery = GetEID_HostLogonQuery(ShareEvents.ToArray(), arrHostNames)
                            End If

                            If Me.mIsAuditorDB Then
                                mSourceDBObj = Environment.MachineName & "NTFS_Listener_Share_Events"
                                mDestDBObj = Environment.MachineName & "NTFS_Share_Events_Dumps"
                            Else
                                mSourceDBObj = "NTFS_Listener_Share_Events"
                                mDestDBObj = "NTFS_Share_Events_Dumps"
                            End If

                            Me.Invoke(New StatusCallback(Sub() Me.ProcessStatus.OnProcessStatusUpdate(String.Format("Migrate data from '{0}' to '{1}' table. Please wait...", mSourceDBObj, mDestDBObj))))
                            sSelectQuery = String.Format("INSERT INTO [{0}] SELECT * FROM [{1}] WHERE {2}", mDestDBObj, mSourceDBObj, whereQuery)
                            ' The DELETE is issued only when ExecuteQuery reports that the copy
                            ' succeeded, so a failed INSERT leaves the source rows in the listener
                            ' table.
                            If Database.ExecuteQuery(sSelectQuery, Me.oSQlCon, Me.msFILE_NAME) Then

                                sDeleteQuery = String.Format("DELETE FROM [{0}] WHERE {1}", mSourceDBObj, whereQuery)
                                Database.ExecuteQuery(sDeleteQuery, Me.oSQlCon, Me.msFILE_NAME)

                            End If

                            ' Cleared in either case, so the next category starts with empty
                            ' fields.
                            whereQuery = ""
                            sSelectQuery = ""
                            sDeleteQuery = ""
                            mSourceDBObj = ""
                            mDestDBObj = ""

                        End If


                        ' Same move as the share block, for ID 4670 between the change tables.
                        If ChangeEvents IsNot Nothing AndAlso ChangeEvents.Count > 0 Then

                            If arrHostNames IsNot Nothing AndAlso arrHostNames.Length > 0 Then
                                whereQuery = GetEID_HostLogonQuery(ChangeEvents.ToArray(), arrHostNames)
                            End If

                            If Me.mIsAuditorDB Then
                                mSourceDBObj = Environment.MachineName & "NTFS_Listener_Change_Events"
                                mDestDBObj = Environment.MachineName & "NTFS_Change_Events_Dumps"
                            Else
                                mSourceDBObj = "NTFS_Listener_Change_Events"
                                mDestDBObj = "NTFS_Change_Events_Dumps"
                            End If
                            Me.Invoke(New StatusCallback(Sub() Me.ProcessStatus.OnProcessStatusUpdate(String.Format("Migrate data from '{0}' to '{1}' table. Please wait...", mSourceDBObj, mDestDBObj))))
                            sSelectQuery = String.Format("INSERT INTO [{0}] SELECT * FROM [{1}] WHERE {2}", mDestDBObj, mSourceDBObj, whereQuery)
                            If Database.ExecuteQuery(sSelectQuery, Me.oSQlCon, Me.msFILE_NAME) Then

                                sDeleteQuery = String.Format("DELETE FROM [{0}] WHERE {1}", mSourceDBObj, whereQuery)
                                Database.ExecuteQuery(sDeleteQuery, Me.oSQlCon, Me.msFILE_NAME)

                            End If
                            whereQuery = ""
                            sSelectQuery = ""
                            sDeleteQuery = ""
                            mSourceDBObj = ""
                            mDestDBObj = ""

                        End If

                        ' Same move as the share block, for ID 4663 between the file tables.
                        If FileEvents IsNot Nothing AndAlso FileEvents.Count > 0 Then

                            If arrHostNames IsNot Nothing AndAlso arrHostNames.Length > 0 Then
                                whereQuery = GetEID_HostLogonQuery(FileEvents.ToArray(), arrHostNames)
                            End If

                            If Me.mIsAuditorDB Then
                                mSourceDBObj = Environment.MachineName & "NTFS_Listener_File_Events"
                                mDestDBObj = Environment.MachineName & "NTFS_File_Events_Dumps"
                            Else
                                mSourceDBObj = "NTFS_Listener_File_Events"
                                mDestDBObj = "NTFS_File_Events_Dumps"
                            End If

                            Me.Invoke(New StatusCallback(Sub() Me.ProcessStatus.OnProcessStatusUpdate(String.Format("Migrate data from '{0}' to '{1}' table. Please wait...", mSourceDBObj, mDestDBObj))))
                            sSelectQuery = String.Format("INSERT INTO [{0}] SELECT * FROM [{1}] WHERE {2}", mDestDBObj, mSourceDBObj, whereQuery)
                            If Database.ExecuteQuery(sSelectQuery, Me.oSQlCon, Me.msFILE_NAME) Then

                                sDeleteQuery = String.Format("DELETE FROM [{0}] WHERE {1}", mSourceDBObj, whereQuery)
                                Database.ExecuteQuery(sDeleteQuery, Me.oSQlCon, Me.msFILE_NAME)
                            End If
                            whereQuery = ""
                            sSelectQuery = ""
                            sDeleteQuery = ""
                            mSourceDBObj = ""
                            mDestDBObj = ""
                        End If

                    End If
                End If
            End If
        Catch ex As Exception
            ' Logs the VB Err.Number together with the exception message under this method's name.
            ' The exception is not rethrown, so the handler goes on to CollectDataFromDB.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, Me.msFILE_NAME, "CheckandMoveData")
        Finally
            ' The SQL connection is closed here whichever backend was used. CollectDataFromDB
            ' opens it again.
            If oSQlCon IsNot Nothing Then
                ReportHelpers.CloseSQLConnection(oSQlCon, False)
            End If
            If oConnection IsNot Nothing Then
                oConnection = Nothing
            End If
            ' Resets the shared fields even after an error, so that a later call starts without a
            ' stale clause.
            whereQuery = ""
            sSelectQuery = ""
            sDeleteQuery = ""
            mSourceDBObj = ""
            mDestDBObj = ""
            arrExportObjects = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Reads the matching rows from each dump table whose category list is non-empty. It appends
    ''' them to Me.oTable and records each SELECT in SQLExportQuery. It returns oTable, or Nothing
    ''' after a logged exception. The WHERE is rebuilt with the same builder as the move, so rows
    ''' that an earlier run left in a dump table are read too, whenever they match.
    ''' </summary>
    Public Function CollectDataFromDB() As DataTable

        Dim oAdapter As SqlDataAdapter = Nothing
        Dim oParentEventIDs As List(Of String) = Nothing

        Dim arrEventID() As String = Nothing
        Dim arrHostNames() As String = Nothing

        Dim selectQuery As String = ""

        Dim sShareSelectQuery As String = ""
        Dim sChangeSelectQuery As String = ""
        Dim sFileSelectQuery As String = ""

        Dim oCnn As OleDbConnection = Nothing
        Dim oDtadpt As OleDbDataAdapter = Nothing

        Try
            If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                ' When the OLE DB connection fails to open, no query runs, and the method still
                ' goes on to trim SQLExportQuery and return the table.
                If ReportHelpers.OpenOLEDBConnection(oCnn, Me.MDBFullPath) Then

                    Me.Invoke(New StatusCallback(Sub() Me.ProcessStatus.OnProcessStatusUpdate("Preparing to finalize the report. Please wait...")))

                    arrHostNames = SearchSettingsObject.HostNames.Split("|")
                    arrEventID = SearchSettingsObject.EventIDs.Split(",")


                    ' Only the lists filled by CheckandMoveData decide which tables are read. If
                    ' that step did not run, all three lists are empty and no rows are read.
                    If ShareEvents IsNot Nothing AndAlso ShareEvents.Count > 0 Then
                        ' The share dump table has a Share Name column and no Object Name column.
                        ' The alias gives all three category queries the same column names, which
                        ' Fill and the UNION ALL both need.
                        selectQuery = "SELECT DISTINCT [Host Name], [Domain Name], [Share Name] AS [Object Name], [Local Path], [Event ID], [Change made by], [Change made on], [Source],[Category], [Computer], [Description]"
                        If arrHostNames IsNot Nothing AndAlso arrHostNames.Length > 0 Then

                            mSourceTableName = "NTFS_Share_Events_Dumps"

                            ' Local variable that shadows the sWhere field within this block.
                            Dim sWhere As String = GetEID_HostLogonQuery(ShareEvents.ToArray(), arrHostNames)


                            If (Not String.IsNullOrEmpty(sWhere)) Then
                                sShareSelectQuery = String.Format("{0} FROM [{1}] WHERE {2}", selectQuery, mSourceTableName, sWhere)
                                ' ORDER BY goes only on the query used to fill the table. The
                                ' stored SELECT omits it, because a UNION ALL accepts ORDER BY
                                ' only at its end.
                                oDtadpt = New System.Data.OleDb.OleDbDataAdapter(sShareSelectQuery + " ORDER BY [Host Name], [Domain Name], [Change made on] DESC", oCnn)
                                ' Fill adds rows to the existing table. The first fill creates the
                                ' columns, and later fills match columns by name, which is why the
                                ' share query uses the alias.
                                oDtadpt.Fill(Me.oTable)

                                If Not String.IsNullOrEmpty(Me.SQLExportQuery) Then
                                    ' With share and file categories, the result is "SELECT ...
                                    ' FROM [NTFS_Share_Events_Dumps] WHERE ... UNION ALL SELECT
                                    ' ... FROM [NTFS_File_Events_Dumps] WHERE ...".
                                    Me.SQLExportQuery = Me.SQLExportQuery & Space(1) & "UNION ALL" & Space(1) & sShareSelectQuery
                                Else
                                    Me.SQLExportQuery = sShareSelectQuery
                                End If

                                Me.sWhere = ""
                                sShareSelectQuery = ""

                            End If


                        End If
                    End If

                    ' Change events use the Object Name column directly.
                    If ChangeEvents IsNot Nothing AndAlso ChangeEvents.Count > 0 Then
                        selectQuery = "SELECT DISTINCT [Host Name], [Domain Name], [Object Name], [Local Path], [Event ID], [Change made by], [Change made on], [Source],[Category], [Computer], [Description]"
                        If arrHostNames IsNot Nothing AndAlso arrHostNames.Length > 0 Then

                            mSourceTableName = "NTFS_Change_Events_Dumps"


                            Dim sWhere As String = GetEID_HostLogonQuery(ChangeEvents.ToArray(), arrHostNames)

                            If (Not String.IsNullOrEmpty(sWhere)) Then
                                sChangeSelectQuery = String.Format("{0} FROM [{1}] WHERE {2}", selectQuery, mSourceTableName, sWhere)
                                oDtadpt = New System.Data.OleDb.OleDbDataAdapter(sChangeSelectQuery + " ORDER BY [Host Name], [Domain Name], [Change made on] DESC", oCnn)
                                oDtadpt.Fill(Me.oTable)
                                If Not String.IsNullOrEmpty(Me.SQLExportQuery) Then
                                    Me.SQLExportQuery = Me.SQLExportQuery & Space(1) & "UNION ALL" & Space(1) & sChangeSelectQuery
                                Else
                                    Me.SQLExportQuery = sChangeSelectQuery
                                End If
                                sWhere = ""

                            End If

                        End If
                    End If

                    ' File events use the Object Name column directly.
                    If FileEvents IsNot Nothing AndAlso FileEvents.Count > 0 Then
                        selectQuery = "SELECT DISTINCT [Host Name], [Domain Name], [Object Name], [Local Path], [Event ID], [Change made by], [Change made on], [Source],[Category], [Computer], [Description]"
                        If arrHostNames IsNot Nothing AndAlso arrHostNames.Length > 0 Then

                            mSourceTableName = "NTFS_File_Events_Dumps"


                            Dim sWhere As String = GetEID_HostLogonQuery(FileEvents.ToArray(), arrHostNames)

                            If (Not String.IsNullOrEmpty(sWhere)) Then
                                sFileSelectQuery = String.Format("{0} FROM [{1}] WHERE {2}", selectQuery, mSourceTableName, sWhere)
                                oDtadpt = New System.Data.OleDb.OleDbDataAdapter(sFileSelectQuery + " ORDER BY [Host Name], [Domain Name], [Change made on] DESC", oCnn)
                                oDtadpt.Fill(Me.oTable)

                                If Not String.IsNullOrEmpty(Me.SQLExportQuery) Then
                                    Me.SQLExportQuery = Me.SQLExportQuery & Space(1) & "UNION ALL" & Space(1) & sFileSelectQuery
                                Else
                                    Me.SQLExportQuery = sFileSelectQuery
                                End If
                                sWhere = ""
                                sFileSelectQuery = ""

                            End If

                        End If
                    End If
                End If
                ' Trims the leading and trailing spaces left by the concatenation.
                Me.SQLExportQuery = Me.SQLExportQuery.Trim

                Return Me.oTable
            ElseIf (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                ' The connection must be opened again here, because CheckandMoveData closed it in
                ' its Finally block.
                If Database.OpenSQLConnectionEx(Me.SQLDBName, oSQlCon, "", "") Then

                    Me.Invoke(New StatusCallback(Sub() Me.ProcessStatus.OnProcessStatusUpdate("Preparing to finalize the report. Please wait...")))

                    arrHostNames = SearchSettingsObject.HostNames.Split("|")
                    arrEventID = SearchSettingsObject.EventIDs.Split(",")


                    If ShareEvents IsNot Nothing AndAlso ShareEvents.Count > 0 Then
                        ' SQL Server accepts a quoted string after AS as a column alias, so this
                        ' yields the same Object Name column as the Access query.
                        selectQuery = "SELECT DISTINCT [Host Name], [Domain Name], [Share Name] AS 'Object Name', [Local Path], [Event ID], [Change made by], [Change made on], [Source],[Category], [Computer], [Description]"
                        If arrHostNames IsNot Nothing AndAlso arrHostNames.Length > 0 Then

                            ' Relies on mIsAuditorDB, which CheckandMoveData set earlier in this
                            ' run.
                            If Me.mIsAuditorDB Then
                                mSourceTableName = Environment.MachineName & "NTFS_Share_Events_Dumps"
                            Else
                                mSourceTableName = "NTFS_Share_Events_Dumps"
                            End If

                            Dim sWhere As String = GetEID_HostLogonQuery(ShareEvents.ToArray(), arrHostNames)


                            If (Not String.IsNullOrEmpty(sWhere)) Then
                                sShareSelectQuery = String.Format("{0} FROM [{1}] WHERE {2}", selectQuery, mSourceTableName, sWhere)
                                ' Uses the connection opened just above, which closes again in the
                                ' Finally block.
                                oAdapter = New SqlDataAdapter(sShareSelectQuery + " ORDER BY [Host Name], [Domain Name], [Change made on] DESC", Me.oSQlCon)
                                oAdapter.Fill(Me.oTable)

                                If Not String.IsNullOrEmpty(Me.SQLExportQuery) Then
                                    Me.SQLExportQuery = Me.SQLExportQuery & Space(1) & "UNION ALL" & Space(1) & sShareSelectQuery
                                Else
                                    Me.SQLExportQuery = sShareSelectQuery
                                End If

                                Me.sWhere = ""
                                sShareSelectQuery = ""

                            End If


                        End If
                    End If

                    If ChangeEvents IsNot Nothing AndAlso ChangeEvents.Count > 0 Then
                        selectQuery = "SELECT DISTINCT [Host Name], [Domain Name], [Object Name], [Local Path], [Event ID], [Change made by], [Change made on], [Source],[Category], [Computer], [Description]"
                        If arrHostNames IsNot Nothing AndAlso arrHostNames.Length > 0 Then

                            If Me.mIsAuditorDB Then
                                mSourceTableName = Environment.MachineName & "NTFS_Change_Events_Dumps"
                            Else
                                mSourceTableName = "NTFS_Change_Events_Dumps"
                            End If

                            Dim sWhere As String = GetEID_HostLogonQuery(ChangeEvents.ToArray(), arrHostNames)

                            If (Not String.IsNullOrEmpty(sWhere)) Then
                                sChangeSelectQuery = String.Format("{0} FROM [{1}] WHERE {2}", selectQuery, mSourceTableName, sWhere)
                                oAdapter = New SqlDataAdapter(sChangeSelectQuery + " ORDER BY [Host Name], [Domain Name], [Change made on] DESC", Me.oSQlCon)
                                oAdapter.Fill(Me.oTable)
                                If Not String.IsNullOrEmpty(Me.SQLExportQuery) Then
                                    Me.SQLExportQuery = Me.SQLExportQuery & Space(1) & "UNION ALL" & Space(1) & sChangeSelectQuery
                                Else
                                    Me.SQLExportQuery = sChangeSelectQuery
                                End If
                                sWhere = ""

                            End If

                        End If
                    End If

                    If FileEvents IsNot Nothing AndAlso FileEvents.Count > 0 Then
                        selectQuery = "SELECT DISTINCT [Host Name], [Domain Name], [Object Name], [Local Path], [Event ID], [Change made by], [Change made on], [Source],[Category], [Computer], [Description]"
                        If arrHostNames IsNot Nothing AndAlso arrHostNames.Length > 0 Then

                            If Me.mIsAuditorDB Then
                                mSourceTableName = Environment.MachineName & "NTFS_File_Events_Dumps"
                            Else
                                mSourceTableName = "NTFS_File_Events_Dumps"
                            End If

                            Dim sWhere As String = GetEID_HostLogonQuery(FileEvents.ToArray(), arrHostNames)

                            If (Not String.IsNullOrEmpty(sWhere)) Then
                                sFileSelectQuery = String.Format("{0} FROM [{1}] WHERE {2}", selectQuery, mSourceTableName, sWhere)
                                oAdapter = New SqlDataAdapter(sFileSelectQuery + " ORDER BY [Host Name], [Domain Name], [Change made on] DESC", Me.oSQlCon)
                                oAdapter.Fill(Me.oTable)

                                If Not String.IsNullOrEmpty(Me.SQLExportQuery) Then
                                    Me.SQLExportQuery = Me.SQLExportQuery & Space(1) & "UNION ALL" & Space(1) & sFileSelectQuery
                                Else
                                    Me.SQLExportQuery = sFileSelectQuery
                                End If
                                sWhere = ""
                                sFileSelectQuery = ""

                            End If

                        End If
                    End If
                End If
                Me.SQLExportQuery = Me.SQLExportQuery.Trim

                Return Me.oTable
            End If
        Catch ex As Exception
            ' Logs the message together with the sWhere field. The method then returns Nothing
            ' instead of the partly filled table.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, String.Format("Error {0}, Query {1}", ex.Message, Me.sWhere), Me.msFILE_NAME, "CollectDataFromDB")
            Return Nothing
        Finally
            ' Both connection kinds are closed whichever branch ran. A Return executed in Try
            ' still delivers its value after this block.
            If oSQlCon IsNot Nothing Then
                ReportHelpers.CloseSQLConnection(oSQlCon, False)
            End If
            If oCnn IsNot Nothing Then
                ReportHelpers.CloseOLEDBConnection(oCnn)
            End If
            If oDtadpt IsNot Nothing Then
                oDtadpt = Nothing
            End If
            If oAdapter IsNot Nothing Then
                oAdapter = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds the WHERE clause that both the move and the report use: event IDs joined with OR,
    ''' host/domain pairs joined with OR, then ANDed with the date range. With q standing for
    ''' mGlob.Quotes, IDs 4663 and hosts "SRV1;CORP|SRV2;CORP" give ([Event ID] =q(4663))
    ''' AND (([Host Name] = q(SRV1) AND [Domain Name] = q(CORP)) OR ([Host Name] = q(SRV2) AND
    ''' [Domain Name] = q(CORP))) AND the date range.
    ''' </summary>
    Private Function GetEID_HostLogonQuery(ByVal arrEventID As String(), ByVal arrHostNames As String()) As String
        Dim eidQuery As String = "", sHostQuery As String = ""
        Dim sHostName As String = "", sDomainname As String = ""
        Dim arrHostCredential As String()

        Dim sbWhere As StringBuilder = New StringBuilder("")

        Try
            ' Event IDs are joined by OR. {"5140","5142"} gives [Event ID] =q(5140) OR [Event ID]
            ' =q(5142), where q stands for the Quotes wrapper.
            If (arrEventID IsNot Nothing AndAlso arrEventID.Length > 0) Then
                For Each eid In arrEventID
                    If (String.IsNullOrEmpty(eidQuery)) Then
                        eidQuery = String.Format("[Event ID] ={0}", NTFSSecurityManagementSuiteCommon.mGlob.Quotes(eid))
                    Else
                        eidQuery = String.Format("{0}{1}OR [Event ID] ={2}", eidQuery, Space(1), NTFSSecurityManagementSuiteCommon.mGlob.Quotes(eid))
                    End If
                Next
            End If

            If (arrHostNames IsNot Nothing AndAlso arrHostNames.Length > 0) Then
                For Each HostCred In arrHostNames
                    ' Each entry is split at its first ';', and the rest becomes the domain. An
                    ' entry without ';' makes IndexOf return -1 and Substring throw. The Catch
                    ' then logs the error and the function returns Nothing.
                    sHostName = HostCred.Substring(0, HostCred.IndexOf(";"))
                    sDomainname = HostCred.Substring(HostCred.IndexOf(";") + 1)
                    If (String.IsNullOrEmpty(sHostQuery)) Then
                        sHostQuery = String.Format("([Host Name] = {0} AND [Domain Name] = {1})", NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sHostName), NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sDomainname))
                    Else

                        sHostQuery = String.Format("{0} OR ([Host Name] = {1} AND [Domain Name] = {2})", sHostQuery, NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sHostName), NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sDomainname))
                    End If
                Next
            End If

            With Me.SearchSettingsObject
                ' When SelectEntireDB is set, the date range is left out, so every row matching
                ' the IDs and hosts qualifies.
                If (.SelectEntireDB) Then
                    sbWhere.Append(String.Format("({0}) AND ({1})", eidQuery, sHostQuery))
                Else
                    If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                        ' Access date literals are wrapped in # and written as MM/dd/yyyy HH:mm:ss
                        ' in the invariant culture. The upper bound is ToDate plus one day,
                        ' exclusive. A ToDate at midnight therefore takes in every time on that
                        ' day, and a ToDate at 14:00 extends to 14:00 on the next day.
                        sbWhere.Append(String.Format("({0}) AND ({1}) AND ([Change made on] >=  #" & .StartDate.ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "# AND  [Change made on] < #" & .ToDate.AddDays(1).ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "#)", eidQuery, sHostQuery))
                    Else
                        ' Here too the upper bound is ToDate plus one day, exclusive. Both bounds
                        ' are passed as quoted strings in invariant-culture format for SQL Server
                        ' to convert.
                        sbWhere.Append(String.Format("({0}) AND ({1}) AND ([Change made on] >={2} AND [Change made on] < {3})", eidQuery, sHostQuery, NTFSSecurityManagementSuiteCommon.mGlob.Quotes(.StartDate.ToString(System.Globalization.CultureInfo.InvariantCulture)), NTFSSecurityManagementSuiteCommon.mGlob.Quotes(.ToDate.AddDays(1).ToString(System.Globalization.CultureInfo.InvariantCulture))))
                    End If

                End If
            End With


            ' One clause serves both the INSERT and DELETE in CheckandMoveData and the reads in
            ' CollectDataFromDB.
            Return sbWhere.ToString


        Catch ex As Exception
            ' Logged under the label "GetWhereQuery". No value is assigned on this path, so the
            ' function returns Nothing.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, Me.msFILE_NAME, "GetWhereQuery")
        End Try

    End Function

    ''' <summary>
    ''' Creates the three dump tables when they are missing. Failures are logged, and the later
    ''' steps still run. The events report (EventsReportForm.CollectData) calls it too, before it
    ''' moves rows into them.
    ''' </summary>
    Friend Sub CheckAndCreateDumpTables()
        Dim sChangeDumps As String = ""
        Dim sFileDumps As String = ""
        Dim ObjConnection As Object
        Dim sShareDumps As String = ""
        Dim s_Query_1 As String
        Dim s_Query_2 As String
        Dim s_Query_3 As String
        Try

            ' In Access, table existence is checked through DataHandler.TableExists on the file
            ' path, separately from the ADODB connection used for CREATE TABLE.
            If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                ObjConnection = CreateObject("ADODB.Connection")
                If ReportHelpers.OpenConnection(ObjConnection, Me.MDBFullPath) Then
                    sChangeDumps = "NTFS_Change_Events_Dumps"
                    sFileDumps = "NTFS_File_Events_Dumps"
                    sShareDumps = "NTFS_Share_Events_Dumps"
                    If (Not NTFSChangeAuditorAnalyser.DataHandler.TableExists(Me.MDBFullPath, sShareDumps)) Then

                        ' Share dump layout, with Share Name, Client Address, and Old and New
                        ' Value. Because the move uses SELECT *, the column order here must match
                        ' the listener table's.
                        s_Query_1 = "CREATE TABLE " & "[" & sShareDumps & "]" & "([Host Name] TEXT(255), [Domain Name] TEXT(25), [ReportGenerated Date] DateTime, [Change made by] TEXT(255), [Change made on] DateTime, [Share Name] MEMO, [Local Path] MEMO, [Object Type] TEXT(50), [Change Type] TEXT(30), [Client Address] TEXT(40), [Property Name] TEXT(50), [Old Value] MEMO, [New Value] MEMO, [Source] TEXT(255), [Category]  TEXT(100), [Event ID]  TEXT(10), [Computer]  TEXT(255), [Description]  MEMO)"
                        ObjConnection.execute(s_Query_1, , adExecuteNoRecords)
                    End If
                    If (Not NTFSChangeAuditorAnalyser.DataHandler.TableExists(Me.MDBFullPath, sFileDumps)) Then

                        ' File dump layout, with Object Name, Process Name, Accesses and Accesses
                        ' Description.
                        s_Query_2 = "CREATE TABLE " & "[" & sFileDumps & "]" & "([Host Name] TEXT(255), [Domain Name] TEXT(25), [ReportGenerated Date] DateTime, [Change made by] TEXT(255), [Change made on] DateTime, [Object Name] MEMO, [Local Path] MEMO, [Object Type] TEXT(50), [Process Name] MEMO, [Accesses] TEXT(150), [Accesses Description] TEXT(255), [Change Type] TEXT(30), [Source] TEXT(255), [Category]  TEXT(100), [Event ID]  TEXT(10), [Computer]  TEXT(255), [Description]  MEMO)"
                        ObjConnection.execute(s_Query_2, , adExecuteNoRecords)
                    End If

                    If (Not NTFSChangeAuditorAnalyser.DataHandler.TableExists(Me.MDBFullPath, sChangeDumps)) Then

                        ' Change dump layout, with Object Name, Property Name, and Old and New
                        ' Value.
                        s_Query_3 = "CREATE TABLE " & "[" & sChangeDumps & "]" & "([Host Name] TEXT(255), [Domain Name] TEXT(25), [ReportGenerated Date] DateTime, [Change made by] TEXT(255), [Change made on] DateTime, [Object Name] MEMO, [Local Path] MEMO, [Object Type] TEXT(50), [Property Name] TEXT(50), [Old Value] MEMO, [New Value] MEMO, [Change Type] TEXT(30), [Source] TEXT(255), [Category]  TEXT(100), [Event ID]  TEXT(10), [Computer]  TEXT(255), [Description]  MEMO)"
                        ObjConnection.execute(s_Query_3, , adExecuteNoRecords)
                    End If
                End If
            ElseIf (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
                ' Applies the same machine-name prefix rule as CheckandMoveData, so both methods
                ' address the same tables.
                If Database.OpenSQLConnectionEx(Me.SQLDBName, Me.oSQlCon, "", "") Then

                    If (String.Equals(Me.SQLDBName, NTFSSecurityManagementSuiteCommon.mGlob.NTFS_AUDITOR, StringComparison.InvariantCultureIgnoreCase)) Then
                        sChangeDumps = Environment.MachineName & "NTFS_Change_Events_Dumps"
                        sFileDumps = Environment.MachineName & "NTFS_File_Events_Dumps"
                        sShareDumps = Environment.MachineName & "NTFS_Share_Events_Dumps"
                    Else
                        sChangeDumps = "NTFS_Change_Events_Dumps"
                        sFileDumps = "NTFS_File_Events_Dumps"
                        sShareDumps = "NTFS_Share_Events_Dumps"
                    End If

                    If (Not Database.DoesTableExistsInDatabase(Me.oSQlCon, sShareDumps)) Then
                        ' Uses nvarchar(max) where the Access layout uses MEMO, with the same
                        ' column order as the Access table.
                        s_Query_1 = "CREATE TABLE " & "[" & sShareDumps & "]" & "([Host Name] nvarchar(255), [Domain Name] nvarchar(25), [ReportGenerated Date] DateTime, [Change made by] nvarchar(255), [Change made on] DateTime, [Share Name] nvarchar(max), [Local Path] nvarchar(max), [Object Type] nvarchar(50), [Change Type] nvarchar(30), [Client Address] nvarchar(40), [Property Name] nvarchar(50), [Old Value] nvarchar(max), [New Value] nvarchar(max), [Source] nvarchar(255), [Category]  nvarchar(100), [Event ID]  nvarchar(10), [Computer]  nvarchar(255), [Description]  nvarchar(max))"
                        ' Passes this method's name, not msFILE_NAME, as the source label for
                        ' ExecuteQuery.
                        Database.ExecuteQuery(s_Query_1, Me.oSQlCon, "CheckAndCreateDumpTables")
                    End If

                    If (Not Database.DoesTableExistsInDatabase(Me.oSQlCon, sFileDumps)) Then
                        s_Query_2 = "CREATE TABLE " & "[" & sFileDumps & "]" & "([Host Name] nvarchar(255), [Domain Name] nvarchar(25), [ReportGenerated Date] DateTime, [Change made by] nvarchar(255), [Change made on] DateTime, [Object Name] nvarchar(max), [Local Path] nvarchar(max), [Object Type] nvarchar(50), [Process Name] nvarchar(max), [Accesses] nvarchar(150), [Accesses Description] nvarchar(255), [Change Type] nvarchar(30), [Source] nvarchar(255), [Category]  nvarchar(100), [Event ID]  nvarchar(10), [Computer]  nvarchar(255), [Description]  nvarchar(max))"
                        Database.ExecuteQuery(s_Query_2, Me.oSQlCon, "CheckAndCreateDumpTables")
                    End If

                    If (Not Database.DoesTableExistsInDatabase(Me.oSQlCon, sChangeDumps)) Then
                        s_Query_3 = "CREATE TABLE " & "[" & sChangeDumps & "]" & "([Host Name] nvarchar(255), [Domain Name] nvarchar(25), [ReportGenerated Date] DateTime, [Change made by] nvarchar(255), [Change made on] DateTime, [Object Name] nvarchar(max), [Local Path] nvarchar(max), [Object Type] nvarchar(50), [Property Name] nvarchar(50), [Old Value] nvarchar(max), [New Value] nvarchar(max), [Change Type] nvarchar(30), [Source] nvarchar(255), [Category]  nvarchar(100), [Event ID]  nvarchar(10), [Computer]  nvarchar(255), [Description]  nvarchar(max))"
                        Database.ExecuteQuery(s_Query_3, Me.oSQlCon, "CheckAndCreateDumpTables")
                    End If
                End If
            End If


        Catch ex As Exception
            ' Logs the error and returns normally, so the move and read steps still run
            ' afterwards.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, Me.msFILE_NAME, "CheckAndCreateDumpTables")
        End Try
    End Sub

End Class
End Namespace
