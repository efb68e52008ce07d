' Shows a searchable grid of audited NTFS events and a detail pane for the selected event, reading
' from an Access file or a SQL Server database according to the configured back end. PrepareReport
' and the new-search handler both build a ReportSearchControl from the current
' SearchEventsSettings, keep its export query, fill the grid over a connection held in a form
' field, and release their resources in Finally. Selecting a row reads host, domain, event ID and
' time from fixed cell positions, maps the event ID to a dumps table, and LoadEventDatainGUI shows
' the first matching row from that table. The stored query is reused later for export and e-mail,
' together with server settings that the SQLDatabase getter refreshes on every read. Toolbar
' buttons and context-menu items share one click handler that dispatches by item name.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Globalization
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmSearchEventsReports
    ''' <summary>
    ''' Passed to WriteToLog together with the method name in every Catch block, so log entries can
    ''' be traced back to this form.
    ''' </summary>
    Private mModuleName As String = "frmSearchEventsReports"

    ''' <summary>
    ''' Search criteria, set through SearchSettingsObject or taken from the new-search dialog;
    ''' PrepareReport reads it without a null check, so it must be assigned before PrepareReport
    ''' runs.
    ''' </summary>
    Private mobjSearchSettings As SearchEventsSettings
    Private mstrPreviousExportPath As String = ""
    Private m_strSortBy As String = ""
    ''' <summary>
    ''' Replaced after each search with the generator's query and then reused as is by the export
    ''' and e-mail handlers until the next search.
    ''' </summary>
    Private mstrSQLExportQuery As String = ""       'Holds the SQL Query for Export/E-mail
    Private mstrSQLExportQuery_2 As String
    Private strFirstReportData As String = ""

    'Create SQL Server connection by using SqlConnection object
    Private mobjcnSQL As SqlConnection = Nothing
    ''' <summary>
    ''' Table passed to CollectTable; it is created at the start of each report build and disposed
    ''' in Finally, so it is Nothing between builds.
    ''' </summary>
    Private mobjDtblCache As DataTable = Nothing
    ''' <summary>
    ''' Generator created for each search, read once for its SQLExportQuery, then released in
    ''' Finally.
    ''' </summary>
    Private mobjSQLGenerator As ReportSearchControl
    ''' <summary>
    ''' True when SQLDatabase carries no machine-name prefix; in that case the SQL table names
    ''' chosen on row selection get the machine name prepended.
    ''' </summary>
    Private mSingleDBUsed As Boolean
    Private mblnReportFlag As Boolean
    Private mblnIsComputerName As Boolean
    Private mstrSQLServerName As String
    ''' <summary>
    ''' Instance, port, authentication mode and the computer-name flag are overwritten each time
    ''' SQLDatabase is read, and the export and e-mail calls pass them on for SQL back ends.
    ''' </summary>
    Private mstrSQLServerInstance As String
    Private mstrPort As String
    Private mAuthenticationMode As ReportHelpers.AuthenticationMode2

    ''' <summary>
    ''' Access connection shared by PrepareReport and btnNewSearch_Click and opened through
    ''' ReportHelpers.OpenOLEDBConnection.
    ''' </summary>
    Private mobjMDBOLEDBConnection As OleDbConnection = Nothing

    ''' <summary>
    ''' Full path of the Access report file, set in OnLoad; it also becomes the generator's
    ''' MDBFullPath and the source path for Access exports.
    ''' </summary>
    Private m_strReportPath As String = String.Empty

    ''' <summary>
    ''' Must be assigned before PrepareReport is called, because PrepareReport dereferences the
    ''' settings immediately.
    ''' </summary>
    Public Property SearchSettingsObject() As SearchEventsSettings
        Get
            Return mobjSearchSettings
        End Get
        Set(ByVal Value As SearchEventsSettings)
            mobjSearchSettings = Value
        End Set
    End Property
    Public Property SQlExportQuery() As String
        Get
            Return Me.mstrSQLExportQuery
        End Get
        Set(ByVal Value As String)
            Me.mstrSQLExportQuery = Value
        End Set
    End Property
    Public Property SingleDBUsed() As Boolean
        Get
            Return Me.mSingleDBUsed
        End Get
        Set(ByVal Value As Boolean)
            Me.mSingleDBUsed = Value
        End Set
    End Property
    ''' <summary>
    ''' Every read has side effects: it reloads the server settings into the form's fields, so
    ''' callers that read it several times refresh those fields each time.
    ''' </summary>
    Public ReadOnly Property SQLDatabase() As String
        Get
            Dim strMachineName As String = ""
            ' The form's authentication mode, instance, port and computer-name flag are passed in;
            ' strMachineName is a local and whatever it receives is discarded.
            NTFSSecurityManagementSuiteCommon.Utilities.GetSQLServerSettingsFromXML(strMachineName, mAuthenticationMode, Me.mstrSQLServerInstance, Me.mstrPort, Me.mblnIsComputerName)
            ' With the flag set on a machine named SRV01 the result is "SRV01-" followed by
            ' NTFS_AUDITOR; otherwise it is NTFS_AUDITOR alone.
            If Me.mblnIsComputerName = True Then
                Return Environment.MachineName & "-" & NTFSSecurityManagementSuiteCommon.mGlob.NTFS_AUDITOR
            Else
                Return NTFSSecurityManagementSuiteCommon.mGlob.NTFS_AUDITOR
            End If
        End Get
    End Property
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' Prepares the grid for read-only, whole-row viewing and, for the Access back end, makes sure
    ''' the report file exists before any search runs.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        Me.Text = "NTFS Change Auditor - [Search Change Reports]"

        With Me

            ' Tab pages from the designer are removed so the form starts with none.
            Me.tabReportTabs1.TabPages.Clear()
            Me.grdReportData.ContextMenuStrip = Me.GridContextMenu

            ' The second argument is passed as True to CurrentPath; the resulting path is reused
            ' by every query and export on this form.
            m_strReportPath = _
NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("ChangeAuditor.dat", True)

            With Me.grdReportData
                'Set the grid read only so as to prevent editing of contents in the grid.
                .ReadOnly = True
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .RowHeadersVisible = True
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.TopLeft
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                .Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Right
            End With
            ' The file is created and its service tables are checked only when it does not exist
            ' yet; an existing file is used as found. Creation must come before the table check,
            ' which works on that file.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                'Create the blank mdb file
                If System.IO.File.Exists(m_strReportPath) = False Then
                    StartupModule.GObj_ChangeAudit_DataHandler.CreateMDB(m_strReportPath)
                    StartupModule.GObj_ChangeAudit_DataHandler.CheckForServiceTables(m_strReportPath)
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Builds the report for the current settings: it sets the title, picks the database, has
    ''' ReportSearchControl produce the query, fills the grid over the configured back end and then
    ''' updates the button state and the timestamp.
    ''' </summary>
    Public Sub PrepareReport()
        Try
            ' A whole-database search shows only the report name; otherwise both dates are
            ' appended in MM/dd/yyyy form with the invariant culture, so the title reads the same
            ' under any regional setting.
            If mobjSearchSettings.SelectEntireDB = True Then
                Me.SearchTemplateNameBox.Text = mobjSearchSettings.ReportName
            Else
                With mobjSearchSettings
                    Me.SearchTemplateNameBox.Text = _
                        String.Format("{0} [From {1} To {2}]", .ReportName, .StartDate.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture), .ToDate.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture))
                End With
            End If
            ExportOrEmailToolStripButtonEnable()
            ChangeCurDirectoryToolStripMenuItemVisible()
            Me.grdReportData.DataSource = Nothing
            Me.grdReportData.Rows.Clear()
            'call the procedure for generating report
            mobjDtblCache = New DataTable
            ' Equal only when SQLDatabase returned NTFS_AUDITOR without a machine prefix, which
            ' happens when the computer-name flag is off.
            If String.Equals(Me.SQLDatabase, NTFSSecurityManagementSuiteCommon.mGlob.NTFS_AUDITOR, StringComparison.InvariantCultureIgnoreCase) Then
                Me.mSingleDBUsed = True
            Else
                Me.mSingleDBUsed = False
            End If

            mobjSQLGenerator = New ReportSearchControl
            mobjSQLGenerator.SearchSettingsObject = mobjSearchSettings
            mobjSQLGenerator.SQLDBName = Me.SQLDatabase
            mobjSQLGenerator.MDBFullPath = Me.m_strReportPath
            ' The form, the cache table and the SQL connection field are handed over; afterwards
            ' only SQLExportQuery is read from the generator.
            mobjSQLGenerator.CollectTable(Me, Me.mobjDtblCache, mobjcnSQL)
            Me.SQlExportQuery = mobjSQLGenerator.SQLExportQuery

            ' A default sort on host, domain, event ID and newest change first is added only when
            ' the generated query has none; btnNewSearch_Click does not add this clause.
            If Me.SQlExportQuery.Contains("ORDER BY") = False Then
                Me.SQlExportQuery = Me.SQlExportQuery & " ORDER BY [Host Name], [Domain Name], [Event ID], [Change made on] DESC"
            End If
            If Not String.IsNullOrEmpty(Me.SQlExportQuery) Then
                ' The same query text is run against Access through OLE DB or against SQL Server,
                ' depending on the configured back end; if the connection cannot be opened the
                ' grid stays empty.
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    If ReportHelpers.OpenOLEDBConnection(Me.mobjMDBOLEDBConnection, Me.m_strReportPath) Then
                        ReportHelpers.FillGridEx(Me.mobjMDBOLEDBConnection, Me.grdReportData, SQlExportQuery)
                    End If
                Else
                    If NTFSChangeAuditorAnalyser.Database.OpenSQLConnectionEx(Me.SQLDatabase, Me.mobjcnSQL, "", "") Then
                        ReportHelpers.FillGridEx(Me.mobjcnSQL, Me.grdReportData, SQlExportQuery)
                    End If
                End If
            End If
            ' Called again after the fill so that Export and E-mail follow the rows that were just
            ' loaded.
            ExportOrEmailToolStripButtonEnable()
            ChangeCurDirectoryToolStripMenuItemVisible()

            ' An empty result leaves a message in the detail box instead of blank text.
            If grdReportData.Rows.Count = 0 Then
                Me.EventInfoBox.Text = ""
                Me.EventInfoBox.Text = "No data available."
            End If
        Catch ex As Exception
            ' The error is logged and not rethrown; Finally still releases resources and stamps
            ' the status line.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, mModuleName, "PrepareReport")
        Finally
            ' Cleanup runs on success and on failure: the cache is disposed, the generator
            ' released and both possible connections closed.
            If Not Me.mobjDtblCache Is Nothing Then
                Me.mobjDtblCache.Dispose()
                Me.mobjDtblCache = Nothing
            End If
            If Not Me.mobjSQLGenerator Is Nothing Then
                Me.mobjSQLGenerator = Nothing
            End If
            If Me.mobjcnSQL IsNot Nothing Then
                ReportHelpers.CloseSQLConnection(Me.mobjcnSQL, False)
            End If
            If Me.mobjMDBOLEDBConnection IsNot Nothing Then
                ReportHelpers.CloseOLEDBConnection(Me.mobjMDBOLEDBConnection)
            End If
            ' Runs even after an exception, so the timestamp and status always reflect the grid as
            ' it is left.
            UpdateReportertime()
        End Try
    End Sub

    ''' <summary>
    ''' Export and E-mail are enabled only when the grid has at least one row.
    ''' </summary>
    Private Sub ExportOrEmailToolStripButtonEnable()
        If grdReportData.Rows.Count > 0 Then
            Me.Export.Enabled = True
            Me.email.Enabled = True
        Else
            Export.Enabled = False
            email.Enabled = False
        End If
    End Sub

    Private Sub UpdateReportertime()
        ' The time uses a 12-hour clock with an AM/PM marker and month abbreviations from the
        ' current culture.
        Me.lblReportTimeStamp.Text = "Generated On: " & Now.ToString("dd MMM, yyyy hh:mm:ss tt")
        ' Success depends on the grid having at least one column; a result with columns and zero
        ' rows still reports Success.
        If Me.grdReportData.RowCount >= 0 AndAlso Me.grdReportData.ColumnCount > 0 Then
            Me.lblReportStatus.Text = "Status: Success"
        Else
            Me.lblReportStatus.Text = "Status: Failed"
        End If
    End Sub

    ''' <summary>
    ''' Blanks every detail field before a new event is shown so that values from the previous
    ''' selection cannot remain; On Error Resume Next lets the remaining fields be cleared if one
    ''' assignment fails.
    ''' </summary>
    Private Sub EmptyInfoDisplayArea()
        On Error Resume Next
        Me.DateTimeBox.Text = ""
        Me.SourceBox.Text = ""
        Me.CategoryBox.Text = ""
        Me.TypeBox.Text = ""
        Me.EventIdBox.Text = ""
        Me.UserBox.Text = ""
        Me.ComputerBox.Text = ""
        Me.DescriptionBox.Text = ""
        Me.EventInfoBox.Text = ""
    End Sub
    ''' <summary>
    ''' Works out which dumps table holds the selected event and asks LoadEventDatainGUI to show its
    ''' details.
    ''' </summary>
    Private Sub grdReportData_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grdReportData.SelectionChanged
        Dim strReportName As String = ""
        Dim strEventId As String = ""
        Dim strDomainName As String = ""
        Dim strServerName As String = ""
        Dim strServerCode As String = ""
        Dim strDateTime As String = ""
        strServerCode = ""      'This will contain the first value from SQL column named Server Name
        strEventId = ""         'This will contain the event ID value
        strDomainName = ""      'This will contain the domain name value
        strServerName = ""      'This will contain the machine name value
        Try
            Me.grdReportData.DefaultCellStyle.WrapMode = DataGridViewTriState.True
            Dim objDataGrid As DataGridView
            objDataGrid = Me.grdReportData

            ' With no selected row the detail box shows a message and no query is run.
            If objDataGrid.SelectedRows.Count > 0 Then
                objDataGrid.DefaultCellStyle.WrapMode = DataGridViewTriState.True
                ' Relies on the grid's column order: cell 0 host, cell 1 domain, cell 4 event ID,
                ' cell 6 change time. A cell whose Value is Nothing raises an exception here,
                ' which the Catch logs.
                strServerName = objDataGrid.SelectedRows(0).Cells(0).Value.ToString()
                strDomainName = objDataGrid.SelectedRows(0).Cells(1).Value.ToString()
                strEventId = objDataGrid.SelectedRows(0).Cells(4).Value.ToString()
                strDateTime = objDataGrid.SelectedRows(0).Cells(6).Value.ToString()

                ' Event IDs 5140, 5142, 5143 and 5144 map to the share table, 4670 to the change
                ' table and 4663 to the file table; any other ID leaves strReportName empty.
                If strEventId = "5140" OrElse strEventId = "5142" OrElse strEventId = "5144" OrElse strEventId = "5143" Then
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        strReportName = "NTFS_Share_Events_Dumps"
                    Else
                        ' On SQL Server with mSingleDBUsed set, the machine name is prepended
                        ' without a separator, so machine SRV01 gives
                        ' SRV01NTFS_Share_Events_Dumps; Access always uses the plain name.
                        If Me.mSingleDBUsed = True Then
                            strReportName = System.Environment.MachineName & "NTFS_Share_Events_Dumps"
                        Else
                            strReportName = "NTFS_Share_Events_Dumps"
                        End If
                    End If
                Else
                    If strEventId = "4670" Then
                        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            strReportName = "NTFS_Change_Events_Dumps"
                        Else
                            If Me.mSingleDBUsed = True Then
                                strReportName = System.Environment.MachineName & "NTFS_Change_Events_Dumps"
                            Else
                                strReportName = "NTFS_Change_Events_Dumps"
                            End If
                        End If
                    ElseIf strEventId = "4663" Then
                        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            strReportName = "NTFS_File_Events_Dumps"
                        Else
                            If Me.mSingleDBUsed = True Then
                                strReportName = System.Environment.MachineName & "NTFS_File_Events_Dumps"
                            Else
                                strReportName = "NTFS_File_Events_Dumps"
                            End If
                        End If
                    End If
                End If
                ' Clearing first means that a lookup which returns no row leaves empty fields
                ' instead of the previous event.
                Call EmptyInfoDisplayArea()
                LoadEventDatainGUI(strDomainName, strServerName, strEventId, strDateTime, strReportName)
            Else
                Me.EventInfoBox.Text = ""
                Me.EventInfoBox.Text = "No data available"
            End If


        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, mModuleName, "grdReportData_SelectionChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Runs for every painted cell; MergeSelectedRow is called for each column index except the
    ''' last one.
    ''' </summary>
    Private Sub grdReportData_CellPaint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles grdReportData.CellPainting
        Me.grdReportData.DefaultCellStyle.WrapMode = DataGridViewTriState.True
        ' With 7 columns the loop passes indexes 0 to 5; with fewer than 2 columns it does not
        ' run.
        For iColIndex As Integer = 0 To Me.grdReportData.ColumnCount - 2
            Me.grdReportData.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            App.GridViews.GridViewEnhancer.MergeSelectedRow(sender, iColIndex, e)
        Next
    End Sub
    ''' <summary>
    ''' Queries the chosen dumps table for the row matching domain, host, event ID and exact change
    ''' time, and fills the detail boxes and a formatted summary from the first row found.
    ''' </summary>
    Private Sub LoadEventDatainGUI(ByVal sDomainName As String, ByVal sHostName As String, ByVal strEventId As String, ByVal strTime As String, ByVal strReportName As String)
        Dim objMDBConnection As OleDbConnection
        Dim oledb_dr As OleDbDataReader
        Dim sqloledb_dr As SqlDataReader
        Dim sqlDBConnection As SqlConnection = Nothing
        Dim dtTime As Date
        Dim strqry As String = ""
        ' CDate parses the grid text with the current culture; this line sits outside the Try, so
        ' a text it cannot parse raises to grdReportData_SelectionChanged, whose Catch logs it.
        dtTime = CDate(strTime.ToString(CultureInfo.InvariantCulture))

        Try
            ' The Access branch writes the time as a #...# literal, while the SQL branch passes it
            ' as a quoted string.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                If ReportHelpers.OpenOLEDBConnection(objMDBConnection, Me.m_strReportPath) = True Then
                    If strEventId = "5140" OrElse strEventId = "5142" OrElse strEventId = "5144" OrElse strEventId = "5143" Then
                        ' Access compares against a #...# literal in 24-hour form, written with
                        ' the invariant culture. A time of 14:05:09 is written as 14:05:09.
                        strqry = "SELECT * FROM [" & strReportName & "] WHERE  [Domain Name]=" & _
                            NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sDomainName) & " AND [Host Name]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sHostName) & _
                            " AND [Event ID]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strEventId) & " AND [Change made on] =" & "#" & dtTime.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "#"
                    Else
                        If strEventId = "4670" Then
                            strqry = "SELECT * FROM [" & strReportName & "] WHERE  [Domain Name]=" & _
                                NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sDomainName) & " AND [Host Name]=" & _
                                NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sHostName) & " AND [Event ID]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strEventId) & " AND [Change made on] =" & "#" & dtTime.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "#"
                        ElseIf strEventId = "4663" Then
                            strqry = "SELECT * FROM [" & strReportName & "] WHERE  [Domain Name]=" & _
NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sDomainName) & " AND [Host Name]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sHostName) & _
" AND [Event ID]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strEventId) & " AND [Change made on] =" & "#" & dtTime.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "#"
                        End If

                    End If

                    ' If the event ID matched none of the branches, strqry is still empty when it
                    ' reaches the reader call.
                    oledb_dr = NTFSChangeAuditorAnalyser.Database.OpenMDBDataReaderWithQuery(strqry, objMDBConnection, "LoadEventLogsinGUI")
                    ' A missing reader and a reader with no rows both lead to the "No data
                    ' available" message.
                    If Not oledb_dr Is Nothing AndAlso oledb_dr.HasRows Then
                        Me.EventDetailsPanel.Enabled = True
                        ' Only the first matching row is used; Exit While stops the loop after it.
                        While oledb_dr.Read()
                            Me.DateTimeBox.Text = oledb_dr("Change made on").ToString
                            Me.SourceBox.Text = oledb_dr("Source").ToString
                            Me.CategoryBox.Text = oledb_dr("Category").ToString
                            Me.EventIdBox.Text = oledb_dr("Event ID").ToString
                            Me.UserBox.Text = oledb_dr("Change made by").ToString
                            Me.ComputerBox.Text = oledb_dr("Computer").ToString
                            Me.DescriptionBox.Text = oledb_dr("Description").ToString
                            Dim strEvent As String = ""
                            Dim fnt As Font
                            strEvent = strEvent & vbNewLine
                            strEvent = strEvent & "Date & Time: " & oledb_dr("Change made on").ToString() & vbNewLine & vbNewLine
                            strEvent = strEvent & "Source: " & oledb_dr("Source").ToString() & vbNewLine & vbNewLine
                            strEvent = strEvent & "Category: " & oledb_dr("Category").ToString() & vbNewLine & vbNewLine
                            strEvent = strEvent & "Event ID: " & oledb_dr("Event ID").ToString() & vbNewLine & vbNewLine
                            strEvent = strEvent & "User: " & oledb_dr("Change made by").ToString() & vbNewLine & vbNewLine
                            strEvent = strEvent & "Computer: " & oledb_dr("Computer").ToString() & vbNewLine & vbNewLine
                            strEvent = strEvent & "Description: " & oledb_dr("Description").ToString
                            Me.EventInfoBox.Text = ""
                            Me.EventInfoBox.Text = strEvent
                            ' Each label is found in the text just assigned, and the bold font is
                            ' applied at the position Find returns; the labels always exist
                            ' because they were written into strEvent above.
                            fnt = New Font(Me.EventInfoBox.Font, FontStyle.Bold)
                            Me.EventInfoBox.SelectionStart = Me.EventInfoBox.Find("Date & Time: ")
                            Me.EventInfoBox.SelectionFont = fnt
                            Me.EventInfoBox.SelectionStart = Me.EventInfoBox.Find("Source: ")
                            Me.EventInfoBox.SelectionFont = fnt
                            Me.EventInfoBox.SelectionStart = Me.EventInfoBox.Find("Category: ")
                            Me.EventInfoBox.SelectionFont = fnt
                            Me.EventInfoBox.SelectionStart = Me.EventInfoBox.Find("Event ID: ")
                            Me.EventInfoBox.SelectionFont = fnt
                            Me.EventInfoBox.SelectionStart = Me.EventInfoBox.Find("User: ")
                            Me.EventInfoBox.SelectionFont = fnt
                            Me.EventInfoBox.SelectionStart = Me.EventInfoBox.Find("Computer: ")
                            Me.EventInfoBox.SelectionFont = fnt
                            Me.EventInfoBox.SelectionStart = Me.EventInfoBox.Find("Description: ")
                            Me.EventInfoBox.SelectionFont = fnt
                            Exit While
                        End While
                        'close the reader
                        oledb_dr.Close()
                        oledb_dr = Nothing

                    Else
                        Me.EventInfoBox.Text = ""
                        Me.EventInfoBox.Text = "No data available"
                    End If

                End If
            Else
                ' SQL Server branch: it builds the same three queries but compares the change time
                ' to a quoted string.
                If NTFSChangeAuditorAnalyser.Database.OpenSQLConnectionEx(Me.SQLDatabase, sqlDBConnection, "", "") Then
                    If strEventId = "5140" OrElse strEventId = "5142" OrElse strEventId = "5144" OrElse strEventId = "5143" Then
                        ' The invariant culture's general format gives month/day/year with a
                        ' 24-hour time, so a change at 9:30 PM is written with 21:30:00 inside the
                        ' quotes.
                        strqry = "SELECT * FROM [" & strReportName & "] WHERE  [Domain Name]=" & _
                            NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sDomainName) & " AND [Host Name]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sHostName) & _
                            " AND [Event ID]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strEventId) & " AND [Change made on] =" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(dtTime.ToString(CultureInfo.InvariantCulture))
                    Else
                        If strEventId = "4670" Then
                            strqry = "SELECT * FROM [" & strReportName & "] WHERE  [Domain Name]=" & _
                                NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sDomainName) & " AND [Host Name]=" & _
                                NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sHostName) & " AND [Event ID]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strEventId) & " AND [Change made on] =" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(dtTime.ToString(CultureInfo.InvariantCulture))
                        ElseIf strEventId = "4663" Then
                            strqry = "SELECT * FROM [" & strReportName & "] WHERE  [Domain Name]=" & _
                        NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sDomainName) & " AND [Host Name]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(sHostName) & _
                        " AND [Event ID]=" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strEventId) & " AND [Change made on] =" & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(dtTime.ToString(CultureInfo.InvariantCulture))
                        End If
                    End If

                    ' The SQL reader fills the same boxes and summary as the Access branch, field
                    ' for field.
                    sqloledb_dr = NTFSChangeAuditorAnalyser.Database.OpenDataReaderWithQuery(strqry, sqlDBConnection, "LoadEventLogsinGUI")
                    If Not sqloledb_dr Is Nothing AndAlso sqloledb_dr.HasRows Then
                        Me.EventDetailsPanel.Enabled = True
                        While sqloledb_dr.Read()
                            Me.DateTimeBox.Text = sqloledb_dr("Change made on").ToString
                            Me.SourceBox.Text = sqloledb_dr("Source").ToString
                            Me.CategoryBox.Text = sqloledb_dr("Category").ToString
                            Me.EventIdBox.Text = sqloledb_dr("Event ID").ToString
                            Me.UserBox.Text = sqloledb_dr("Change made by").ToString
                            Me.ComputerBox.Text = sqloledb_dr("Computer").ToString
                            Me.DescriptionBox.Text = sqloledb_dr("Description").ToString
                            Dim strEvent As String = ""
                            Dim fnt As Font
                            strEvent = strEvent & vbNewLine
                            strEvent = strEvent & "Date & Time: " & sqloledb_dr("Change made on").ToString() & vbNewLine & vbNewLine
                            strEvent = strEvent & "Source: " & sqloledb_dr("Source").ToString() & vbNewLine & vbNewLine
                            strEvent = strEvent & "Category: " & sqloledb_dr("Category").ToString() & vbNewLine & vbNewLine
                            strEvent = strEvent & "Event ID: " & sqloledb_dr("Event ID").ToString() & vbNewLine & vbNewLine
                            strEvent = strEvent & "User: " & sqloledb_dr("Change made by").ToString() & vbNewLine & vbNewLine
                            strEvent = strEvent & "Computer: " & sqloledb_dr("Computer").ToString() & vbNewLine & vbNewLine
                            strEvent = strEvent & "Description: " & sqloledb_dr("Description").ToString
                            Me.EventInfoBox.Text = ""
                            Me.EventInfoBox.Text = strEvent
                            fnt = New Font(Me.EventInfoBox.Font, FontStyle.Bold)
                            Me.EventInfoBox.SelectionStart = Me.EventInfoBox.Find("Date & Time: ")
                            Me.EventInfoBox.SelectionFont = fnt
                            Me.EventInfoBox.SelectionStart = Me.EventInfoBox.Find("Source: ")
                            Me.EventInfoBox.SelectionFont = fnt
                            Me.EventInfoBox.SelectionStart = Me.EventInfoBox.Find("Category: ")
                            Me.EventInfoBox.SelectionFont = fnt
                            Me.EventInfoBox.SelectionStart = Me.EventInfoBox.Find("Event ID: ")
                            Me.EventInfoBox.SelectionFont = fnt
                            Me.EventInfoBox.SelectionStart = Me.EventInfoBox.Find("User: ")
                            Me.EventInfoBox.SelectionFont = fnt
                            Me.EventInfoBox.SelectionStart = Me.EventInfoBox.Find("Computer: ")
                            Me.EventInfoBox.SelectionFont = fnt
                            Me.EventInfoBox.SelectionStart = Me.EventInfoBox.Find("Description: ")
                            Me.EventInfoBox.SelectionFont = fnt
                            Exit While
                        End While
                        sqloledb_dr.Close()
                        sqloledb_dr = Nothing
                    Else
                        Me.EventInfoBox.Text = ""
                        Me.EventInfoBox.Text = "No data available"
                    End If
                End If

            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, mModuleName, "LoadEventLogsinGUI")
        Finally
            ' Both connection variables are checked because only one of them is opened, depending
            ' on the back end; the readers are then released as well.
            If sqlDBConnection IsNot Nothing Then
                ReportHelpers.CloseSQLConnection(sqlDBConnection, False)
            End If
            If Not objMDBConnection Is Nothing Then
                ReportHelpers.CloseOLEDBConnection(objMDBConnection)
            End If
            If Not sqloledb_dr Is Nothing Then
                sqloledb_dr = Nothing
            End If
            If Not oledb_dr Is Nothing Then
                oledb_dr = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Refresh stays visible in both cases so an empty report can be run again; Export and E-mail
    ''' appear only when there are rows.
    ''' </summary>
    Private Sub ChangeCurDirectoryToolStripMenuItemVisible()
        If grdReportData.RowCount = 0 Then
            Me.RefreshMenuItem.Visible = True
            Me.ExportMenuItem.Visible = False
            Me.EmailMenuItem.Visible = False
        Else
            Me.RefreshMenuItem.Visible = True
            Me.ExportMenuItem.Visible = True
            Me.EmailMenuItem.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Buttons and context-menu items share this handler; it switches on the clicked item's Name,
    ''' and a name that no Case lists does nothing.
    ''' </summary>
    Private Sub tbrChangeReports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Refreshdata.Click, Export.Click, email.Click, RefreshMenuItem.Click, ExportMenuItem.Click, EmailMenuItem.Click
        Dim toolButton As System.Windows.Forms.ToolStripItem = CType(sender, System.Windows.Forms.ToolStripItem)
        Try
            Select Case toolButton.Name
                Case "Refreshdata", "mnuRefresh"
                    Me.Cursor = Cursors.WaitCursor
                    EmptyInfoDisplayArea()
                    ' Clearing the detail pane first keeps old event details from showing next to
                    ' the refreshed grid.
                    PrepareReport()
                    Me.Cursor = Cursors.Default
                Case "Export", "email", "mnuExport", "mnuEmail"
                    ExportOrEmailCurrentReport(toolButton.Name, SQlExportQuery)
            End Select
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, mModuleName, "tbrChangeReports_Click")
        End Try

    End Sub
    ''' <summary>
    ''' Sends the current report to the export viewer or the e-mail dialog. Access callers pass the
    ''' report file path, while SQL Server callers pass the database name and the stored connection
    ''' settings.
    ''' </summary>
    Public Sub ExportOrEmailCurrentReport(ByVal strAction As String, ByVal strExportQuery As String)
        Dim StrTitle As String
        Me.Refresh()
        StrTitle = GetSourceInfoforReports()
        ' The parameter only decides whether anything happens; the viewers receive the form's
        ' SQlExportQuery, not strExportQuery.
        If Not String.IsNullOrEmpty(strExportQuery) Then
            If String.Compare(strAction, "Export", True) = 0 OrElse String.Compare(strAction, "mnuExport", True) = 0 Then
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' The grid's column count is passed along with the query, the title box text
                    ' and the source summary.
                    ReportHelpers.ShowExportViewerEx(Me.SQlExportQuery, NTFSSecurityManagementSuiteCommon.mVariables.ReportViewerShowTypeEnum.ShowExportDialog, Me.SearchTemplateNameBox.Text, StrTitle, Me.m_strReportPath, Me.grdReportData.ColumnCount, "")
                Else
                    ReportHelpers.ShowExportViewer(Me.SQlExportQuery, NTFSSecurityManagementSuiteCommon.mVariables.ReportViewerShowTypeEnum.ShowExportDialog, Me.SearchTemplateNameBox.Text, StrTitle, Me.SQLDatabase, Me.mstrSQLServerName, Me.mstrSQLServerInstance, Me.mstrPort, Me.mAuthenticationMode, Me.grdReportData.ColumnCount, "")
                End If
            ElseIf String.Compare(strAction, "email", True) = 0 OrElse String.Compare(strAction, "mnuEmail", True) = 0 Then
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.ShowEmailDialogEx(Me.SearchTemplateNameBox.Text, StrTitle, Me.SQlExportQuery, True, Me.m_strReportPath)
                Else
                    ReportHelpers.ShowEmailDialog(Me.SearchTemplateNameBox.Text, StrTitle, Me.SQlExportQuery, True, Me.SQLDatabase, Me.mstrSQLServerName, Me.mstrSQLServerInstance, Me.mstrPort, Me.mAuthenticationMode)
                End If
            End If
        Else
            ' With an empty query nothing is shown and the attempt is only logged.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, "Unable to Export/E-mail Report. SQLQuery is empty for Report Services Component", mModuleName, "ExportOrEmailCurrentReport")
        End If
    End Sub
    'Report title shows name of machines on which the report has been generated
    Public Function GetSourceInfoforReports() As String
        Dim aTargetsinfo() As String
        Dim sDomainName As String
        Dim sHostName As String
        ' Returns an empty string when no settings object is set.
        GetSourceInfoforReports = ""
        sHostName = ""
        If Not Me.SearchSettingsObject Is Nothing Then
            ' HostNames is a |-separated list of host;domain pairs, so "HOSTA;DOM1|HOSTB;DOM2"
            ' becomes "HOSTA (DOM1) | HOSTB (DOM2)".
            aTargetsinfo = Me.SearchSettingsObject.HostNames.Split("|"c)
            For Each strLine As String In aTargetsinfo
                ' Every entry must contain a semicolon; otherwise IndexOf returns -1, Substring
                ' raises an exception and this function does not catch it. An empty HostNames
                ' gives one empty entry and fails in the same way.
                sHostName = strLine.Substring(0, strLine.IndexOf(";"))
                sDomainName = strLine.Substring(strLine.IndexOf(";") + 1)
                If String.IsNullOrEmpty(GetSourceInfoforReports) Then
                    GetSourceInfoforReports = sHostName & " (" & sDomainName & ")"
                Else
                    GetSourceInfoforReports = GetSourceInfoforReports & " | " & sHostName & " (" & sDomainName & ")"
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' Clears earlier highlights before anything else, so a click with an empty search box just
    ''' removes the previous highlighting.
    ''' </summary>
    Private Sub FindData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindButton.Click
        Dim ffindData As FindData
        Dim objGrid As DataGridView = Me.grdReportData
        objGrid.DefaultCellStyle.BackColor = SystemColors.Window
        ClearGridDefaultBackColor(objGrid, SystemColors.Window)
        If Me.FindTextBox.Text.Trim.Length = 0 Then
            Exit Sub
        End If
        ' FindDataInReport runs only when the grid has at least one row.
        If objGrid.RowCount >= 1 Then
            Dim tbrfindtext As String
            tbrfindtext = Me.FindTextBox.Text.Trim()
            ffindData = New FindData
            ffindData.FindDataInReport(objGrid, tbrfindtext)
            ffindData = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Resets every cell's back colour; DefaultColor must hold a Color, otherwise the cast raises
    ''' InvalidCastException. The work grows with rows times columns.
    ''' </summary>
    Public Sub ClearGridDefaultBackColor(ByRef SourceGrid As DataGridView, ByVal DefaultColor As Object)
        For RowCount As Integer = 0 To SourceGrid.RowCount - 1
            For ColCount As Integer = 0 To SourceGrid.ColumnCount - 1
                SourceGrid.Rows(RowCount).Cells(ColCount).Style.BackColor = CType(DefaultColor, Color)
            Next
        Next
    End Sub
    Private Sub tbrFindValue_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FindTextBox.KeyPress
        Dim nIKey As Short
        nIKey = CShort(Asc(e.KeyChar))
        ' Character code 13 (Enter) in the find box starts a search, exactly as a click on the
        ' Find button would.
        If nIKey = 13 Then
            'Call the Find button procedure to find data in the grid
            FindData_Click(FindButton, New System.EventArgs)
        End If
        e.KeyChar = Chr(nIKey)
        ' A key whose character code is 0 is marked handled so the text box ignores it.
        If nIKey = 0 Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Runs the search dialog and, on OK, replaces the settings and rebuilds the grid in the same
    ''' way as PrepareReport, but without the default ORDER BY.
    ''' </summary>
    Private Sub btnNewSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewSearchButton.Click
        Dim dlgResult As System.Windows.Forms.DialogResult = DialogResult.Cancel
        Dim fNewSearch As New frmSearchEvents
        ' The dialog is shown before the Try, but the Finally below still disposes it whatever the
        ' result.
        dlgResult = fNewSearch.ShowDialog()
        Try
            If dlgResult = DialogResult.OK Then
                mobjDtblCache = New DataTable
                mobjSearchSettings = fNewSearch.SearchEveSettingsObject
                If mobjSearchSettings.SelectEntireDB = True Then
                    Me.SearchTemplateNameBox.Text = mobjSearchSettings.ReportName
                Else
                    With mobjSearchSettings
                        Me.SearchTemplateNameBox.Text = _
                            String.Format("{0} [From {1} To {2}]", .ReportName, .StartDate.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture), .ToDate.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture))
                    End With
                End If
                Me.grdReportData.DataSource = Nothing
                ' Columns are cleared as well as rows, so no columns from the previous result stay
                ' in the grid.
                Me.grdReportData.Columns.Clear()
                Me.grdReportData.Rows.Clear()
                ChangeCurDirectoryToolStripMenuItemVisible()
                ExportOrEmailToolStripButtonEnable()
                EmptyInfoDisplayArea()
                mobjSQLGenerator = New ReportSearchControl
                mobjSQLGenerator.SearchSettingsObject = mobjSearchSettings
                mobjSQLGenerator.SQLDBName = Me.SQLDatabase
                mobjSQLGenerator.MDBFullPath = Me.m_strReportPath
                ' The generator gets the new settings, the current database name and the Access
                ' path, just as in PrepareReport.
                mobjSQLGenerator.CollectTable(Me, Me.mobjDtblCache, mobjcnSQL)
                Me.SQlExportQuery = mobjSQLGenerator.SQLExportQuery

                ' The grid is filled only when the generator produced a query; otherwise the grid
                ' stays empty and the no-data message appears below.
                If Not String.IsNullOrEmpty(SQlExportQuery) Then
                    'Fill the grdreportdata
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        If ReportHelpers.OpenOLEDBConnection(Me.mobjMDBOLEDBConnection, Me.m_strReportPath) Then
                            ReportHelpers.FillGridEx(Me.mobjMDBOLEDBConnection, Me.grdReportData, SQlExportQuery)
                        End If
                    Else
                        If NTFSChangeAuditorAnalyser.Database.OpenSQLConnectionEx(Me.SQLDatabase, Me.mobjcnSQL, "", "") Then
                            ReportHelpers.FillGridEx(Me.mobjcnSQL, Me.grdReportData, SQlExportQuery)
                        End If
                    End If
                End If
                ExportOrEmailToolStripButtonEnable()
                ChangeCurDirectoryToolStripMenuItemVisible()

                If Me.grdReportData.Rows.Count = 0 Then
                    Me.EventInfoBox.Text = ""
                    Me.EventInfoBox.Text = "No data available."
                End If
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, mModuleName, "btnNewSearch_Click")
        Finally
            ' The cache and generator are released and the dialog disposed; the timestamp is
            ' updated even if nothing was selected or an error occurred.
            If Not Me.mobjDtblCache Is Nothing Then
                Me.mobjDtblCache.Dispose()
                Me.mobjDtblCache = Nothing
            End If
            If Not fNewSearch Is Nothing Then
                fNewSearch.Dispose()
                fNewSearch = Nothing
            End If
            If Not Me.mobjSQLGenerator Is Nothing Then
                Me.mobjSQLGenerator = Nothing
            End If
            UpdateReportertime()
        End Try
    End Sub
    ''' <summary>
    ''' This only hides the event viewer frame; nothing here shows it again.
    ''' </summary>
    Private Sub EventViewer_cmdEventViewerPaneClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClosePaneButton.Click
        Me.fraEventViewer.Visible = False
    End Sub


End Class
End Namespace
