Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon.Utilities
Imports NTFSChangeAuditorDataCom.mFunctions
Imports NTFSChangeAuditorAnalyser.Database
Imports NTFSSECURITYMANAGEMENTSUITE

Namespace NtfsSecurityReports
Friend Class EventsReportForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Module tag passed to every WriteToLog call in this form, so a logged failure from any
    ''' handler here can be traced back to this report window together with the handler label given
    ''' alongside it.
    ''' </summary>
    Private Const MODULE_NAME As String = "frmEventsReports"
    ''' <summary>
    ''' Rebuilt on every CollectData call; after its own CollectData runs, its SQLQuery becomes the
    ''' starting export query for the unfiltered report.
    ''' </summary>
    Private eventReports As NTFSChangeAuditorDataCom.EventsReports
    ''' <summary>
    ''' Supplies the event ID, date range, entire-database flag and host/share list that every data
    ''' load and filter run here reads. While it is Nothing or its host list is empty, CollectData
    ''' loads no rows.
    ''' </summary>
    Private reportChangeSelectionInfo As EventsReportSelectionInfo
    ''' <summary>
    ''' Read only by the Activated handler, which skips its repaint while this is True.
    ''' </summary>
    Private _bIsLoading As Boolean
    ''' <summary>
    ''' Report title given to the constructor. It sets the caption, is passed as ReportName to the
    ''' data collectors, and selects the column list through GetSelectionQueryForReport. Its exact
    ''' text also picks the extra Property Name clause in cmdApplyAdvFilter.
    ''' </summary>
    Private _strReportsName As String
    ''' <summary>
    ''' Report kind used to pick the event ID, the filter field list, the saved-filter list and the
    ''' detail table for the selected row.
    ''' </summary>
    Private _ReportID As AuditReportType
    Private mobjReportTable As System.Data.DataTable
    Dim _strReportHeader As String
    ''' <summary>
    ''' SQL text behind the rows now in the grid. CollectData, the quick filter and the advanced
    ''' filter each rewrite it, and Export/E-mail hand it to the viewer or mail dialog, so it must
    ''' stay in step with what the grid shows.
    ''' </summary>
    Dim mvarSQLExportQuery As String
    ''' <summary>
    ''' Table that saved filters are read from and written to. CollectData sets it on each load,
    ''' prefixing the machine name only for the SQL Server back end when SQLDatabase equals
    ''' NTFS_AUDITOR.
    ''' </summary>
    Public mstrFilterTableName As String
    ''' <summary>
    ''' Recreated in CollectData. Before the first load it is Nothing, so quick filter handlers that
    ''' use it need a completed load first.
    ''' </summary>
    Public objQuickFilter As QuickFilterBuilder
    ''' <summary>
    ''' Last quick filter applied. NavigateSavedFilter replays it after a reload, unless a saved
    ''' filter name takes priority. cmdApplyAdvFilter always clears it, so a later refresh does not
    ''' bring it back.
    ''' </summary>
    Public mobjQuickFilterInfo As QuickFilterInfo
    ''' <summary>
    ''' Filter description built for the advanced filter designer dialog. tbrAdvFilter_ClickEx fills
    ''' it, reads IsDirty and FilterName after the dialog closes, and sets it to Nothing on exit.
    ''' </summary>
    Public mobjFilterInfo As SavedFilter
    ''' <summary>
    ''' Saved filter last applied through cmdApplyAdvFilter. CollectData passes it to
    ''' NavigateSavedFilter, so a refresh reapplies it while its name is set.
    ''' </summary>
    Public mobjSavedFilter As SavedFilter2

    ''' <summary>
    ''' Holds the field array from GetAdvancedFilterFields for the filter being designed. It is
    ''' handed to the designer as FieldsList.
    ''' </summary>
    Private mvarFilterData As Object
    ''' <summary>
    ''' Binding source used when the quick filter rebinds the grid to the DataTable returned by
    ''' CollectDataTable.
    ''' </summary>
    Public BindingSource1 As New BindingSource

    Private _blnAdvFilterApplied As Boolean
    Private mblnDataLoaded As Boolean

    ''' <summary>
    ''' Connection settings passed to GetSQLServerSettingsFromXML on each read of SQLDatabase. The
    ''' export and e-mail calls for the SQL Server back end forward the same fields.
    ''' </summary>
    Private m_blnTrustedConnection As Boolean
    Private m_strSQLServerName As String
    Private m_strUserName As String
    Private m_strPassword As String
    Private m_objAuthenticationMode As AuthenticationMode2
    ''' <summary>
    ''' Path of the file-based database that the MSAccess back end opens. The Load handler sets it,
    ''' so data calls made before Load get an empty path.
    ''' </summary>
    Private strCurrentDatabase As String

    Private Property CurrentDatabase() As String
        Get
            Return strCurrentDatabase
        End Get
        Set(ByVal value As String)
            strCurrentDatabase = value
        End Set
    End Property

    Public Property AdvFilterApplied() As Boolean
        Get
            Return _blnAdvFilterApplied
        End Get
        Set(ByVal value As Boolean)
            _blnAdvFilterApplied = value
        End Set
    End Property

    Public Property SQLExportQuery() As String
        Get
            Return mvarSQLExportQuery
        End Get
        Set(ByVal value As String)
            mvarSQLExportQuery = value
        End Set
    End Property

    Public Property ReportHeaderName() As String
        Get
            Return _strReportHeader
        End Get
        Set(ByVal value As String)
            _strReportHeader = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only: callers must set this before CollectData, because every query built in this form
    ''' reads its event ID, dates and host/share list.
    ''' </summary>
    Public WriteOnly Property EveReportSelectionInfo() As EventsReportSelectionInfo
        Set(ByVal value As EventsReportSelectionInfo)
            reportChangeSelectionInfo = value
        End Set
    End Property

    Public Property ObjQuickFilerInfo() As QuickFilterInfo
        Get
            Return mobjQuickFilterInfo
        End Get
        Set(ByVal value As QuickFilterInfo)
            mobjQuickFilterInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Callers can preset a SavedFilter2 with a SavedFilterName before CollectData. The load then
    ''' ends by applying that filter through NavigateSavedFilter.
    ''' </summary>
    Public Property objSavedFilter() As SavedFilter2
        Get
            Return mobjSavedFilter
        End Get
        Set(ByVal value As SavedFilter2)
            mobjSavedFilter = value
        End Set
    End Property

    Public Property FilterTable() As String
        Get
            Return mstrFilterTableName
        End Get
        Set(ByVal value As String)
            mstrFilterTableName = value
        End Set
    End Property

    ''' <summary>
    ''' Each read first passes the connection-setting fields to GetSQLServerSettingsFromXML, then
    ''' picks the database name from the trusted-connection flag. With a trusted connection on a
    ''' computer named PC1, the result is NTFS_AUDITOR &amp; "-PC1". That result no longer equals
    ''' NTFS_AUDITOR, so the table-name helpers drop their machine-name prefix.
    ''' </summary>
    Public ReadOnly Property SQLDatabase() As String
        Get
            GetSQLServerSettingsFromXML(m_strSQLServerName, m_objAuthenticationMode, m_strUserName, m_strPassword, m_blnTrustedConnection)
            If m_blnTrustedConnection Then
                Return mGlob.NTFS_AUDITOR & "-" & My.Computer.Name
            End If
            Return mGlob.NTFS_AUDITOR
        End Get
    End Property

    ''' <summary>
    ''' Parameterless form: the report name stays empty, so Load keeps the designer caption and
    ''' _ReportID keeps its default value.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Usual entry point. The header becomes both the caption text and the report name used to
    ''' build queries, and ReportID picks every report-specific branch below.
    ''' </summary>
    Friend Sub New(ByVal strReportHeader As String, ByVal ReportID As AuditReportType)
        MyBase.New()
        InitializeComponent()
        _strReportsName = strReportHeader
        _ReportID = ReportID
    End Sub

    ''' <summary>
    ''' One-time setup before any data exists. The grid is empty here, so the enabling helpers
    ''' called at the end switch off the filter controls and export actions until CollectData fills
    ''' the grid.
    ''' </summary>
    Private Sub frmEventsReports_Load(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' A report opened with the parameterless constructor skips this, so the caption, header
        ' and name box keep their designer values.
        If Not String.IsNullOrEmpty(_strReportsName) Then
            Me.Text = "NTFS Change Auditor" & " - " & "[" & _strReportsName & "]"
            _strReportHeader = _strReportsName
            Me.ReportNameTextBox.Text = _strReportsName
        End If

        ' Sets the database path here rather than in the constructor. It must run before
        ' CollectData, which uses it both as the MDB file and as the host for the saved filters.
        strCurrentDatabase = mGlob.CurrentPath("ChangeAuditor.dat", True)

        SetToolBarButtonsImage(Me.tbrAdvFilter, My.Forms.MainForm.img16by16)
        Me.grdReportData.ContextMenuStrip = Me.ContextMenu

        With Me.grdReportData
            .ReadOnly = True
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .RowHeadersVisible = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            ' An empty selection back colour, together with the cell painting handler, controls
            ' how selected rows are drawn in place of the default highlight.
            .DefaultCellStyle.SelectionBackColor = System.Drawing.Color.Empty
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right Or AnchorStyles.Left Or AnchorStyles.Top
        End With
        EnableDisableAdvFilterActions(True)
        EnableAdvancedFilters(True)
        EnableDisableActions()
        EnableEventViewerWindow()
        ' Both quick filter buttons start disabled. Only txtValue_TextChanged turns them on, once
        ' the value box holds non-blank text.
        cmdApplyQuickFilter.Enabled = False
        cmdClearQuickFilter.Enabled = False

    End Sub

    Private Sub frmEventsReports_Activated(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        ' Skips the repaint while _bIsLoading is set, so activating the window during a load does
        ' not redraw half-filled controls.
        If _bIsLoading Then Exit Sub
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Full reload of the report. It picks the saved-filter table, rebuilds the dump tables and
    ''' runs the event collector, then fills the grid from the collector's query. After that it
    ''' reapplies whichever saved or quick filter is remembered through NavigateSavedFilter. Any
    ''' error is logged rather than raised. Connections are closed in Finally, and an empty grid
    ''' always ends with the "No data available" text.
    ''' </summary>
    Public Sub CollectData(ByVal blnRefreshData As Boolean)
        Dim objOleDBConnection As System.Data.OleDb.OleDbConnection = Nothing
        Dim objSqlConnection As System.Data.SqlClient.SqlConnection = Nothing
        Try
            eventReports = New NTFSChangeAuditorDataCom.EventsReports()
            objQuickFilter = New QuickFilterBuilder

            ' Only the SQL Server back end uses a machine-specific filter table, and only when
            ' connected to the default auditor database name. The MSAccess back end and custom SQL
            ' databases share the plain table name.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mstrFilterTableName = "NTFS_Saved_Filters"
            Else
                If String.Equals(SQLDatabase, mGlob.NTFS_AUDITOR, StringComparison.InvariantCultureIgnoreCase) Then
                    mstrFilterTableName = System.Environment.MachineName & "NTFS_Saved_Filters"
                Else
                    mstrFilterTableName = "NTFS_Saved_Filters"
                End If
            End If

            If Not reportChangeSelectionInfo Is Nothing Then
                ' Without at least one host/share entry the collector is never run. The grid keeps
                ' its old contents, and only NavigateSavedFilter below still runs.
                If reportChangeSelectionInfo.HostShareSettings.Count > 0 Then
                    ' The report tables the rows are moved into, created as the event search does.
                    Dim objDumpTables As New ReportSearchControl With {.MDBFullPath = CurrentDatabase, .SQLDBName = SQLDatabase}
                    objDumpTables.CheckAndCreateDumpTables()
                    ' The collector receives the whole selection plus both database locations, and
                    ' is handed this form as its first argument. The SQLQuery it leaves behind is
                    ' read straight after.
                    With eventReports
                        .EventID = reportChangeSelectionInfo.EventID
                        .IsEntireDBSelected = reportChangeSelectionInfo.SearchEntireDB
                        .FromDate = CDate(reportChangeSelectionInfo.FromDate)
                        .ToDate = CDate(reportChangeSelectionInfo.ToDate)
                        .AllHostShareSettings = reportChangeSelectionInfo.HostShareSettings
                        .SQLDBName = SQLDatabase
                        .ReportName = _strReportsName
                        .MDBFileName = CurrentDatabase
                        .CollectData(Me)
                    End With

                    mvarSQLExportQuery = eventReports.SQLQuery
                    ' Adds a default order only when the collector's query has none. For example,
                    ' "SELECT ... FROM [T] WHERE x" becomes "SELECT ... FROM [T] WHERE x ORDER BY
                    ' [Host Name], [Domain Name], [Change made on] DESC". The text test is a plain
                    ' case-sensitive Contains.
                    If mvarSQLExportQuery.Contains("ORDER BY") = False Then
                        mvarSQLExportQuery = mvarSQLExportQuery & Space(1) & "ORDER BY [Host Name], [Domain Name], [Change made on] DESC"
                    End If


                    ' The same query text goes to either back end. Only the connection type
                    ' changes: the MSAccess back end opens the file at CurrentDatabase, and the
                    ' SQL Server back end opens SQLDatabase. If the open fails, the grid is not
                    ' refilled.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        If OpenOLEDBConnection(objOleDBConnection, CurrentDatabase) Then
                            FillGridEx(objOleDBConnection, Me.grdReportData, mvarSQLExportQuery)
                        End If
                    Else
                        If OpenSQLConnectionEx(SQLDatabase, objSqlConnection, "", "") Then
                            FillGridEx(objSqlConnection, Me.grdReportData, mvarSQLExportQuery)
                        End If
                    End If
                    Me.grdReportData.Visible = True
                    Me.grdReportData.BringToFront()
                    ' Order matters here. The export buttons, saved filter list and field list
                    ' depend on the freshly filled grid. EnableDisableAdvFilterActions needs the
                    ' field combo filled, and EnableAdvancedFilters reads the Enabled state that
                    ' call leaves on cboField.
                    EnableDisableActions()
                    LoadSavedFilters(cboAdvancedFilters)
                    ' Quick filter fields are loaded only when rows came back. With an empty
                    ' result the field combo stays as it was, and the enabling calls after it
                    ' leave the filter inputs disabled.
                    If Me.grdReportData.Rows.Count > 0 Then
                        objQuickFilter.LoadFieldsToCombo(Me.cboField, _ReportID, "")
                    End If
                    EnableDisableAdvFilterActions()
                    EnableAdvancedFilters()
                    EnableEventViewerWindow()
                End If
            End If
            ' Runs on every reload, even when no data was collected. A saved filter name on
            ' objSavedFilter wins. Otherwise a remembered quick filter condition is replayed.
            ' Either path re-queries and replaces the grid just filled.
            NavigateSavedFilter(objSavedFilter, _ReportID)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "Collect Data")
        Finally
            ' Runs on both success and failure, so a load that throws still shows the empty-data
            ' message rather than stale event text.
            If Me.grdReportData.Rows.Count = 0 Then
                Me.EventInfoText.Text = ""
                Me.EventInfoText.Text = "No data available"
            End If
            If Not objSqlConnection Is Nothing Then CloseSQLConnection(objSqlConnection, False)
            If Not objOleDBConnection Is Nothing Then objOleDBConnection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Fills the event detail pane from the first selected row. It reads cells by position: 0 is
    ''' the host, 1 the domain, 2 the object or share name, 3 the local path, and the last column is
    ''' the change time. These are the only keys passed to LoadEventLogsinGUI, so the report's
    ''' column order must keep that layout.
    ''' </summary>
    Private Sub grdReportData_SelectionChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles grdReportData.SelectionChanged

        Dim strDomain As String = ""
        Dim strEventID As String = ""
        Dim strComputer As String = ""
        Dim strObjectName As String = ""
        Dim strLocalPath As String = ""
        Dim strReportModifiedOn As String = ""

        With grdReportData
            .DefaultCellStyle.WrapMode = DataGridViewTriState.True
            .DefaultCellStyle.BackColor = Color.White
        End With

        With Me.grdReportData
            If .SelectedRows.Count > 0 Then
                .DefaultCellStyle.WrapMode = DataGridViewTriState.True
                strComputer = .SelectedRows(0).Cells(0).Value.ToString
                strDomain = .SelectedRows(0).Cells(1).Value.ToString
                strObjectName = .SelectedRows(0).Cells(2).Value.ToString
                strLocalPath = .SelectedRows(0).Cells(3).Value.ToString
                ' Each report kind maps to the fixed event ID string used to look the row up again
                ' in the dump table. Only the combined share report reads the ID from its own
                ' "Event ID" column, because its rows mix several kinds.
                If _ReportID = AuditReportType.SharesAdded Then
                    strEventID = "5142"
                    strReportModifiedOn = .SelectedRows(0).Cells(grdReportData.ColumnCount - 1).Value.ToString
                ElseIf _ReportID = AuditReportType.SharesDeleted Then
                    strEventID = "5144"
                    strReportModifiedOn = .SelectedRows(0).Cells(grdReportData.ColumnCount - 1).Value.ToString

                ElseIf _ReportID = AuditReportType.SharesAccess Then
                    strEventID = "5140"
                    strReportModifiedOn = .SelectedRows(0).Cells(grdReportData.ColumnCount - 1).Value.ToString

                ElseIf _ReportID = AuditReportType.SharesModified Then
                    strEventID = "5143"
                    strReportModifiedOn = .SelectedRows(0).Cells(grdReportData.ColumnCount - 1).Value.ToString

                ElseIf _ReportID = AuditReportType.PermissionChange Then
                    strEventID = "4670"
                    strReportModifiedOn = .SelectedRows(0).Cells(grdReportData.ColumnCount - 1).Value.ToString

                ElseIf _ReportID = AuditReportType.FileSystemActivity Then
                    strEventID = "4663"
                    strReportModifiedOn = .SelectedRows(0).Cells(grdReportData.ColumnCount - 1).Value.ToString

                ElseIf _ReportID = AuditReportType.OwnerChange Then
                    strEventID = "4670"
                    strReportModifiedOn = .SelectedRows(0).Cells(grdReportData.ColumnCount - 1).Value.ToString

                ElseIf _ReportID = AuditReportType.ShareAllChanges Then
                    strEventID = .SelectedRows(0).Cells("Event ID").Value.ToString
                    strReportModifiedOn = .SelectedRows(0).Cells(grdReportData.ColumnCount - 1).Value.ToString
                End If

                ' The pane is cleared before the lookup, so fields from the previous row never
                ' remain when the new row finds no match.
                EmptyEventViewerFields()
                LoadEventLogsinGUI(strDomain, strComputer, strObjectName, strLocalPath, strEventID, strReportModifiedOn, _ReportID)
            Else
                Me.EventInfoText.Text = ""
                Me.EventInfoText.Text = "No data available"
            End If
        End With
    End Sub

    ''' <summary>
    ''' Runs for every painted cell. For permission reports only column indexes 0 through 5 go to
    ''' MergeSelectedRow; for all other reports every column index does, with the same paint
    ''' arguments each time.
    ''' </summary>
    Private Sub grdReportData_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles grdReportData.CellPainting
        grdReportData.DefaultCellStyle.WrapMode = DataGridViewTriState.True
        If _ReportID = AuditReportType.PermissionChange Then
            For intIndex As Integer = 0 To 5 Step 1
                App.GridViews.GridViewEnhancer.MergeSelectedRow(sender, intIndex, e)
            Next
        Else
            For intIndex As Integer = 0 To (grdReportData.ColumnCount - 1) Step 1
                App.GridViews.GridViewEnhancer.MergeSelectedRow(sender, intIndex, e)
            Next
        End If
    End Sub

    ''' <summary>
    ''' When called for a cell in a selected row, it forces a white background, keeping selected
    ''' rows in the same colours as the rest of the grid.
    ''' </summary>
    Private Sub grdReportData_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs)
        If grdReportData.Rows.Item(e.RowIndex).Selected = True Then
            e.CellStyle.BackColor = Color.White
        End If

    End Sub

    Private Sub PaneCloseButton_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles PaneCloseButton.Click
        fraEventViewer.Visible = False
    End Sub

    ''' <summary>
    ''' The field, operator and value inputs are enabled only when the grid has rows, the field
    ''' combo has entries and blnEnable is True. For example, a filter that returns zero rows
    ''' disables all three and greys them with the Control colour. The OLE round trip only converts
    ''' the chosen SystemColors value back into a Color.
    ''' </summary>
    Private Sub EnableDisableAdvFilterActions(Optional ByVal blnEnable As Boolean = True)
        Dim blnRecordsAvailable As Boolean
        If Me.grdReportData.RowCount <> 0 Then
            blnRecordsAvailable = True
        Else
            blnRecordsAvailable = False
        End If

        blnRecordsAvailable = blnRecordsAvailable And blnEnable
        Me.cboField.Enabled = (Me.cboField.Items.Count <> 0) And blnRecordsAvailable
        Me.cboOperator.Enabled = (Me.cboField.Items.Count <> 0) And blnRecordsAvailable
        Me.txtValue.Enabled = (Me.cboField.Items.Count <> 0) And blnRecordsAvailable

        Me.cboField.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(IIf(Me.cboField.Enabled, System.Drawing.ColorTranslator.ToOle(SystemColors.Window), System.Drawing.ColorTranslator.ToOle(SystemColors.Control))))
        Me.cboOperator.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(IIf(Me.cboOperator.Enabled, System.Drawing.ColorTranslator.ToOle(SystemColors.Window), System.Drawing.ColorTranslator.ToOle(SystemColors.Control))))
        Me.txtValue.BackColor = System.Drawing.ColorTranslator.FromOle(CInt(IIf(Me.txtValue.Enabled, System.Drawing.ColorTranslator.ToOle(SystemColors.Window), System.Drawing.ColorTranslator.ToOle(SystemColors.Control))))

    End Sub

    ''' <summary>
    ''' A negative index means nothing is selected, so the operator list is left alone. Otherwise
    ''' the operators for that field index replace the list, and the first operator is preselected
    ''' so the apply handler's operator check passes.
    ''' </summary>
    Private Sub cboField_SelectedIndexChanged(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cboField.SelectedIndexChanged
        If cboField.SelectedIndex >= 0 Then
            With objQuickFilter
                .LoadFilterOperatorsToCombo(Me.cboOperator, Me.cboField.SelectedIndex)
                If Me.cboOperator.Items.Count > 0 Then
                    Me.cboOperator.SelectedIndex = 0
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Re-queries the report with one field/operator/value condition. Input is checked first, and
    ''' the criteria text comes from the quick filter builder. ReportStatusupdater then collects a
    ''' DataTable that is bound to the grid. Any saved filter is dropped, so only this condition
    ''' stays remembered for the next refresh. Errors are logged, and Finally updates the export
    ''' query and closes the SQL connection.
    ''' </summary>
    Private Sub cmdApplyQuickFilter_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApplyQuickFilter.Click

        Dim objFilterStatusupdater As New NTFSChangeAuditorDataCom.ReportStatusupdater
        Dim objDatatable As New System.Data.DataTable
        Dim objSqlConnection As System.Data.SqlClient.SqlConnection = Nothing
        Dim strReportQuery As String = ""
        Dim strFilterCriteria As String = ""
        Dim strTargetTable As String = ""
        Dim strSourceTable As String = ""
        Dim strReportField As String = ""
        Dim shareSettingList As New List(Of NTFSChangeAuditorDataCom.HostShareSettings)

        Dim blnValueDateTime As Boolean = False

        ' A new info object is created on each click, so the one a refresh would replay is always
        ' the latest attempt. This holds even when validation below exits early.
        mobjQuickFilterInfo = New QuickFilterInfo
        objSqlConnection = Nothing

        Me.grdReportData.Focus()

        Try
            If cboField.Items.Count > 0 Then
                If cboField.SelectedIndex = -1 Then
                    MessageBox.Show("Select a Field.", "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If
                If Me.cboOperator.Items.Count = 0 Or Me.cboOperator.SelectedIndex = -1 Then
                    MessageBox.Show("Select an operator.", "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Exit Sub
                End If

                ' Only the change-time field is validated as a date. Other fields take the trimmed
                ' text as given, and a date value later needs back-end-specific quoting.
                If cboField.Text = "[Change made on]" Then
                    If IsDate(txtValue.Text.Trim) = False Then
                        MessageBox.Show("Enter a valid date", "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                    blnValueDateTime = True
                End If

                ' In the modified-shares report the visible "[Share Name]" field is filtered
                ' through "[Object Name]" instead. Every other field name passes through as shown.
                If _ReportID = AuditReportType.SharesModified Then
                    If String.Equals(cboField.Text, "[Share Name]", StringComparison.InvariantCultureIgnoreCase) Then
                        strReportField = "[Object Name]"
                    Else
                        strReportField = cboField.Text
                    End If
                Else
                    strReportField = cboField.Text
                End If

                With mobjQuickFilterInfo
                    .QuickFilterFieldName = strReportField
                    .QuickFilterOperator = cboOperator.Text

                    If blnValueDateTime = True Then
                        ' For the MSAccess back end the date becomes a #yyyy-MM-dd HH:mm:ss#
                        ' literal with a 24-hour clock and invariant culture, so the query does
                        ' not depend on the user's regional format. SQL Server receives the text
                        ' exactly as typed.
                        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            Dim dblDateTime As DateTime = CDate(txtValue.Text.Trim())
                            .QuickFilterCondition = "#" & dblDateTime.ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "#"
                        Else
                            .QuickFilterCondition = txtValue.Text.Trim()
                        End If
                    Else
                        .QuickFilterCondition = txtValue.Text.Trim()
                    End If
                End With

                ' The grid is unbound and its columns dropped before querying. If the collection
                ' fails, the grid stays empty rather than showing unfiltered rows under a filter.
                Me.grdReportData.DataSource = Nothing
                Me.grdReportData.Columns.Clear()

                EmptyEventViewerFields()

                strFilterCriteria = objQuickFilter.GetFilterCriteria(mobjQuickFilterInfo.QuickFilterFieldName, _
                                                        mobjQuickFilterInfo.QuickFilterOperator, _
                                                        mobjQuickFilterInfo.QuickFilterCondition, _ReportID)

                ' The host/share entries are copied into a fresh list handed to the status
                ' updater, so the updater does not hold the selection object's own collection.
                If Not reportChangeSelectionInfo Is Nothing Then
                    If reportChangeSelectionInfo.HostShareSettings.Count > 0 Then
                        For Each objHostShare As NTFSChangeAuditorDataCom.HostShareSettings In reportChangeSelectionInfo.HostShareSettings
                            shareSettingList.Add(objHostShare)
                        Next
                    End If
                End If

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' For a date value on the MSAccess back end, every apostrophe in the criteria
                    ' becomes a space. The #...# literal built above therefore reaches the query
                    ' without quote marks around it.
                    If blnValueDateTime = True Then strFilterCriteria = strFilterCriteria.Replace("'", " ")

                    ' Source and dump table names depend on the event ID and back end; see
                    ' GetTableNameForReports. The MSAccess path passes the still-unopened SQL
                    ' connection and relies on MDBName instead.
                    GetTableNameForReports(reportChangeSelectionInfo.EventID, strSourceTable, strTargetTable)
                    With objFilterStatusupdater
                        .EventID = reportChangeSelectionInfo.EventID
                        .IsEntireDB = reportChangeSelectionInfo.SearchEntireDB
                        .FromDate = CDate(reportChangeSelectionInfo.FromDate)
                        .ToDate = CDate(reportChangeSelectionInfo.ToDate)
                        .ShareSettingsCollection = shareSettingList
                        .SourceTable = strSourceTable
                        .TargetTable = strTargetTable
                        .ReportName = _strReportsName
                        .MDBName = CurrentDatabase
                        .QuickFilterQuery = strFilterCriteria
                    End With

                    objFilterStatusupdater.CollectDataTable(Me, objSqlConnection, objDatatable, strReportQuery)

                Else
                    ' The SQL Server path opens its connection before configuring the updater and
                    ' does not set MDBName. If the open fails, nothing is collected and the grid
                    ' stays cleared.
                    If OpenSQLConnectionEx(SQLDatabase, objSqlConnection, "", "") Then
                        GetTableNameForReports(reportChangeSelectionInfo.EventID, strSourceTable, strTargetTable)
                        With objFilterStatusupdater
                            .EventID = reportChangeSelectionInfo.EventID
                            .IsEntireDB = reportChangeSelectionInfo.SearchEntireDB
                            .FromDate = CDate(reportChangeSelectionInfo.FromDate)
                            .ToDate = CDate(reportChangeSelectionInfo.ToDate)
                            .ShareSettingsCollection = shareSettingList
                            .SourceTable = strSourceTable
                            .TargetTable = strTargetTable
                            .ReportName = _strReportsName
                            .QuickFilterQuery = strFilterCriteria
                        End With
                        objFilterStatusupdater.CollectDataTable(Me, objSqlConnection, objDatatable, strReportQuery)
                    End If
                End If

                If Not objDatatable Is Nothing Then

                    Me.BindingSource1.DataSource = objDatatable
                    Me.grdReportData.DataSource = Me.BindingSource1

                    If Me.grdReportData.ColumnCount > 0 Then
                        ' The last column holds the change time. It gets a US-style 12-hour
                        ' format, fills the leftover width, and never shrinks below the first
                        ' column's width plus 5: a first column 120 pixels wide keeps it at least
                        ' 125.
                        Me.grdReportData.Columns(Me.grdReportData.ColumnCount - 1).DefaultCellStyle.Format = "MM/dd/yyyy hh:mm:ss tt"
                        Me.grdReportData.Columns(Me.grdReportData.ColumnCount - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                        Me.grdReportData.Columns(Me.grdReportData.ColumnCount - 1).MinimumWidth = Me.grdReportData.Columns(0).Width + 5
                    End If

                    objDatatable = Nothing
                End If

                ' Index 0 of the advanced filter list is the "--No Filter Applied--" entry added
                ' by LoadSavedFilters. Selecting it here shows that no saved filter is active
                ' alongside the quick filter.
                If Me.cboAdvancedFilters.Items.Count > 0 Then Me.cboAdvancedFilters.SelectedIndex = 0

                _blnAdvFilterApplied = False
                ' Clearing the saved filter matters because NavigateSavedFilter checks it first.
                ' Leaving it set would make the next refresh reapply the saved filter instead of
                ' this quick filter.
                Me.objSavedFilter = Nothing
                EnableDisableActions()
                EnableEventViewerWindow()
                SetStatusTextsOnChangeReportsFooter(Me.mobjQuickFilterInfo)

            End If
            Me.cmdApplyQuickFilter.Focus()
            If Me.cmdApplyQuickFilter.Enabled Then
                Me.cmdClearQuickFilter.Enabled = True
            End If

        Catch Ex As Exception
            mGlob.WriteToLog(Err.Number, Ex.Message, MODULE_NAME, "CmdQuickFilterClick")
        Finally
            ' The export query changes only when the collector handed back query text, so a failed
            ' run leaves the previous export query in place.
            If Not String.IsNullOrEmpty(strReportQuery) Then
                mvarSQLExportQuery = strReportQuery
            End If
            If Not objFilterStatusupdater Is Nothing Then
                objFilterStatusupdater = Nothing
            End If
            If Me.grdReportData.Rows.Count = 0 Then
                Me.EventInfoText.Text = ""
                Me.EventInfoText.Text = "No data available"
            End If
            If Not objSqlConnection Is Nothing Then CloseSQLConnection(objSqlConnection, False)
        End Try


    End Sub

    ''' <summary>
    ''' Does nothing when the value box is already blank. Otherwise it resets the inputs and calls
    ''' the apply handler directly, which runs even though clearing the text has just disabled the
    ''' apply button. Both steps are needed to reload the report without a condition.
    ''' </summary>
    Private Sub cmdClearQuickFilter_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClearQuickFilter.Click
        If Len(Trim(Me.txtValue.Text)) <> 0 Then
            Me.txtValue.Text = String.Empty
            If cboField.Items.Count > 0 Then Me.cboField.SelectedIndex = 0
            If cboOperator.Items.Count > 0 Then Me.cboOperator.SelectedIndex = 0
            cmdApplyQuickFilter_Click(cmdApplyQuickFilter, New System.EventArgs())
            Me.cmdClearQuickFilter.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Every advanced filter control is switched off first, then re-enabled only when blnEnable is
    ''' True and the quick filter field combo is enabled. Edit, delete and apply also need at least
    ''' one list entry. New filter needs no saved filters to exist.
    ''' </summary>
    Private Sub EnableAdvancedFilters(Optional ByVal blnEnable As Boolean = True)
        Me.cboAdvancedFilters.Enabled = False
        Me.tbrAdvFilter.Items.Item("newfilter").Enabled = False

        If cboAdvancedFilters.Items.Count > 0 Then Me.cboAdvancedFilters.Enabled = (blnEnable And Me.cboField.Enabled)
        If Me.cboAdvancedFilters.Enabled Then
            Me.cboAdvancedFilters.BackColor = SystemColors.Window
        Else
            Me.cboAdvancedFilters.BackColor = SystemColors.Control
        End If

        Me.tbrAdvFilter.Items.Item("newfilter").Enabled = (blnEnable And Me.cboField.Enabled)
        Me.tbrAdvFilter.Items.Item("editfilter").Enabled = (Me.cboAdvancedFilters.Items.Count <> 0) And blnEnable And Me.cboField.Enabled
        Me.tbrAdvFilter.Items.Item("deletefilter").Enabled = (Me.cboAdvancedFilters.Items.Count <> 0) And blnEnable And Me.cboField.Enabled

        Me.cmdApplyAdvFilter.Enabled = (Me.cboAdvancedFilters.Items.Count <> 0) And blnEnable And Me.cboField.Enabled
    End Sub

    ''' <summary>
    ''' Refills the combo with the saved filter names for this report, read from FilterTable and
    ''' CurrentDatabase. When any names come back, the placeholder "--No Filter Applied--" is
    ''' inserted at index 0 before them. Other handlers therefore read SelectedIndex &gt; 0 as "a
    ''' real filter is chosen". When no names are returned the combo stays empty. Errors are logged,
    ''' and the wait cursor is always reset.
    ''' </summary>
    Private Sub LoadSavedFilters(ByRef ctlCombobox As ComboBox)
        Dim sFilterNameIndex As Short
        Dim sFilterIndex As Short
        Dim objSavedFilter As SavedFilter2 = Nothing
        Dim strFilterNames As Object = Nothing

        Try
            Cursor.Current = Cursors.WaitCursor
            ctlCombobox.Items.Clear()
            ' This local SavedFilter2 hides the form's objSavedFilter property inside this method,
            ' so loading the list never changes which saved filter a refresh will replay.
            objSavedFilter = New SavedFilter2
            objSavedFilter.FilterTable = FilterTable
            objSavedFilter.ReportID = _ReportID
            objSavedFilter.MDBFileName = CurrentDatabase

            ' The names come back through the second argument as an array. UBound gives its last
            ' index, so an array of three names adds the placeholder plus three entries, four
            ' items in all.
            If objSavedFilter.GetSavedFilters(objSavedFilter.ReportID, strFilterNames) Then
                If Not IsNothing(strFilterNames) Then
                    sFilterIndex = CShort(ctlCombobox.Items.Add("--No Filter Applied--"))
                    For sFilterNameIndex = 0 To CShort(UBound(strFilterNames))
                        ctlCombobox.Items.Add(strFilterNames(sFilterNameIndex))
                    Next
                End If
            End If
            If ctlCombobox.Items.Count > 0 Then ctlCombobox.SelectedItem = ctlCombobox.Items(0)
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "LoadSavedFilters")
        Finally
            If Not objSavedFilter Is Nothing Then objSavedFilter = Nothing
            If Not IsNothing(strFilterNames) Then strFilterNames = Nothing
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Shared handler for the new, edit and delete toolbar buttons, told apart by item Name. A
    ''' first pass decides whether to build the filter description. New always does. Edit and delete
    ''' do only with a real filter selected past the placeholder. The second pass then runs the
    ''' dialog or deletion.
    ''' </summary>
    Private Sub tbrAdvFilter_ClickEx(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles deletefilter.Click, newfilter.Click, editfilter.Click
        Dim tbrButton As ToolStripItem = CType(eventSender, ToolStripItem)
        Dim fileterFrm As AdvancedFilterForm = Nothing
        Dim objStatusupdater As NTFSChangeAuditorDataCom.ReportStatusupdater = Nothing
        Dim strFilterName As String = String.Empty
        Dim blnMakeUIOperational As Boolean = False

        Try
            Select Case tbrButton.Name
                Case "deletefilter"
                    If Me.cboAdvancedFilters.Items.Count > 0 Then
                        If Me.cboAdvancedFilters.SelectedIndex > 0 Then blnMakeUIOperational = True
                    End If
                Case "editfilter"
                    If Me.cboAdvancedFilters.Items.Count > 0 Then
                        If Me.cboAdvancedFilters.SelectedIndex > 0 Then blnMakeUIOperational = True
                    End If
                Case "newfilter"
                    blnMakeUIOperational = True
            End Select

            Cursor.Current = Cursors.WaitCursor

            If blnMakeUIOperational Then
                objStatusupdater = New NTFSChangeAuditorDataCom.ReportStatusupdater
                ' The designer gets this report's column list from GetSelectionQueryForReport, the
                ' saved-filter table, and the field names from GetAdvancedFilterFields. When that
                ' returns Nothing, the new-filter branch exits before opening the dialog.
                mobjFilterInfo = New SavedFilter
                mobjFilterInfo.ReportID = CStr(_ReportID)
                mobjFilterInfo.CommaSeparatedFieldsList = CStr(objStatusupdater.GetSelectionQueryForReport(_strReportsName))
                mobjFilterInfo.FilterTableName = mstrFilterTableName
                mvarFilterData = GetAdvancedFilterFields(CStr(_ReportID))
                mobjFilterInfo.FieldsList = mvarFilterData
            End If

            Select Case tbrButton.Name
                Case "newfilter"
                    If blnMakeUIOperational Then
                        mobjFilterInfo.Mode = SavedFilter2.FilterMode.SavedFilterModeNew
                        Cursor.Current = Cursors.Default
                        If IsNothing(mobjFilterInfo.FieldsList) Then
                            Exit Sub
                        End If
                        fileterFrm = New AdvancedFilterForm(False)
                        fileterFrm.gAdvFilterInfo = mobjFilterInfo
                        fileterFrm.ShowDialog()
                        fileterFrm = Nothing
                        ' IsDirty reports whether the designer produced a filter to apply. A
                        ' filter saved under the reserved volatile name is applied without being
                        ' added to the list. Any other name reloads the list and selects the new
                        ' name before the apply runs.
                        If mobjFilterInfo.IsDirty = True Then
                            If LCase(mobjFilterInfo.FilterName) <> LCase("__@NTFSVolatileFilter@__") Then
                                'it is not a volatile filter & so assign the filter name to the
                                'respective filter management combos (adv filter combo) so that the user
                                'can edit the current filter that got applied as a volatile filter
                                LoadSavedFilters(Me.cboAdvancedFilters)
                                Me.cboAdvancedFilters.Text = mobjFilterInfo.FilterName
                            End If
                            'Since user had chosen a filter to be applied, we can carry out the filter
                            'process, Hence calling the click event of apply adv filter.
                            cmdApplyAdvFilter_Click(cmdApplyAdvFilter, New System.EventArgs())
                            EnableAdvancedFilters()
                        End If
                    End If
                Case "editfilter"
                    If Me.cboAdvancedFilters.Items.Count > 0 Then
                        If Me.cboAdvancedFilters.SelectedIndex > 0 Then
                            mobjFilterInfo.FilterName = cboAdvancedFilters.Text
                            mobjFilterInfo.Mode = SavedFilter2.FilterMode.SavedFilterModeEdit
                            mobjFilterInfo.FilterTableName = FilterTable
                            fileterFrm = New AdvancedFilterForm(True)
                            fileterFrm.gAdvFilterInfo = mobjFilterInfo
                            fileterFrm.ShowDialog()
                            fileterFrm = Nothing
                            'check if user had changed some thing in the Filter Designer else
                            'no need to refresh or show the dialog again
                            If mobjFilterInfo.IsDirty = True Then

                                'check if a new filter got created.....Say newfilter-n1 modifies
                                'the newly created filter then the newly created fiter name (newfilter-n1)
                                'will be returned in the mobjFilterInfo.FilterName property. The newfilter-n1
                                'does not exist in the Adv cboFilter combo and so populate n assign the newly
                                'created filter name to the cboFilter Combo...
                                If LCase(Me.cboAdvancedFilters.Text) <> LCase(mobjFilterInfo.FilterName) Then
                                    'if above condition matches...then a new filter is created....
                                    'populate the filter combo box & assign the newly added
                                    'filter name as in the mobjFilterInfo.FilterName property
                                    LoadSavedFilters(Me.cboAdvancedFilters)
                                    Me.cboAdvancedFilters.Text = mobjFilterInfo.FilterName

                                End If
                                cmdApplyAdvFilter_Click(cmdApplyAdvFilter, New System.EventArgs())
                            End If
                        Else
                            MessageBox.Show("Select a filter to edit.", "NTFS Change Auditor", _
                                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If
                    End If
                Case "deletefilter"
                    Cursor.Current = Cursors.Default

                    If Me.cboAdvancedFilters.SelectedIndex > 0 Then
                        If MessageBox.Show("Do you want to delete the filter " & Quotes(Me.cboAdvancedFilters.SelectedItem.ToString) & "?", "NTFS Change Auditor", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                            ' This assigns the form's objSavedFilter property, not a local. It is
                            ' set back to Nothing right after the delete, so the refresh below
                            ' finds no saved filter name to reapply.
                            objSavedFilter = New SavedFilter2
                            objSavedFilter.SavedFilterName = Me.cboAdvancedFilters.SelectedItem.ToString
                            objSavedFilter.FilterTable = FilterTable
                            ' The list reloads only when the delete succeeds. The advanced filter
                            ' flag is cleared and the report refreshed through the toolbar handler
                            ' either way.
                            If objSavedFilter.DeleteFilter(cboAdvancedFilters.Text, _ReportID) = True Then
                                LoadSavedFilters(Me.cboAdvancedFilters)
                            End If
                            _blnAdvFilterApplied = False
                            objSavedFilter = Nothing
                            EnableAdvancedFilters()
                            tbrChangeReports_Click(Refreshdata, New System.EventArgs())
                        End If
                    Else
                        MessageBox.Show("Select a filter to delete.", "NTFS Change Auditor", _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                    fileterFrm = Nothing
            End Select
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "tbrAdvFilter_Click")
        Finally
            If Not fileterFrm Is Nothing Then fileterFrm = Nothing
            ' The filter description is dropped on every exit path, so each toolbar click builds a
            ' fresh one with the current report's fields.
            If Not mobjFilterInfo Is Nothing Then mobjFilterInfo = Nothing
            Cursor.Current = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Applies the saved filter chosen in the combo. The query is "&lt;column list&gt; FROM
    ''' [&lt;dump table&gt;] Where &lt;host/share condition&gt;", with the saved filter's text
    ''' appended in parentheses and a fixed order added. It is sent to the grid through the active
    ''' back end. The placeholder entry clears any saved filter and refreshes the unfiltered report
    ''' instead. Quick filter inputs are reset because only one filter stays active.
    ''' </summary>
    Private Sub cmdApplyAdvFilter_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdApplyAdvFilter.Click
        Dim objOleDBConnection As System.Data.OleDb.OleDbConnection
        Dim objFilterStatusupdater As NTFSChangeAuditorDataCom.ReportStatusupdater
        Dim strReportQuery As String = ""
        Dim strAdvFilterCriteria As String = ""
        Dim strReportFilterCriteria As String = ""
        Dim strAppliedFilterName As String = ""
        Dim strReportTable As String = ""
        Dim strCurFilter As String = ""
        Dim objSqlConnection As System.Data.SqlClient.SqlConnection = Nothing

        objFilterStatusupdater = New NTFSChangeAuditorDataCom.ReportStatusupdater
        objOleDBConnection = Nothing
        objSqlConnection = Nothing
        Try
            If Me.cboAdvancedFilters.Items.Count > 0 Then
                If Me.cboAdvancedFilters.SelectedIndex > 0 Then
                    Me.Cursor = Cursors.WaitCursor
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        If OpenOLEDBConnection(objOleDBConnection, CurrentDatabase) Then

                            ' Grid, export query and detail pane are cleared before querying. A
                            ' failure further on therefore leaves an empty report and an empty
                            ' export query, never the old rows.
                            Me.grdReportData.DataSource = Nothing
                            Me.grdReportData.Rows.Clear()
                            Me.grdReportData.Columns.Clear()
                            mvarSQLExportQuery = String.Empty
                            EmptyEventViewerFields()


                            Me.objSavedFilter = New SavedFilter2
                            ' The MSAccess branch always reads saved filters from the plain
                            ' "NTFS_Saved_Filters" table, while the SQL Server branch below uses
                            ' FilterTable, which may carry the machine-name prefix.
                            objSavedFilter.FilterTable = "NTFS_Saved_Filters"
                            objSavedFilter.ReportID = _ReportID
                            objSavedFilter.MDBFileName = CurrentDatabase
                            objSavedFilter.SavedFilterName = Me.cboAdvancedFilters.SelectedItem.ToString
                            With objFilterStatusupdater
                                If Not reportChangeSelectionInfo Is Nothing Then
                                    If reportChangeSelectionInfo.HostShareSettings.Count > 0 Then
                                        .EventID = reportChangeSelectionInfo.EventID
                                        .IsEntireDB = reportChangeSelectionInfo.SearchEntireDB
                                        .FromDate = CDate(reportChangeSelectionInfo.FromDate)
                                        .ToDate = CDate(reportChangeSelectionInfo.ToDate)
                                        .MDBName = CurrentDatabase
                                        ' The WHERE part comes from the host/share selection and
                                        ' the SELECT part from the report's column list. Both stay
                                        ' empty when no selection or no host entries exist, and
                                        ' then no report query is built.
                                        strAdvFilterCriteria = objFilterStatusupdater.GetSqlWhereQuery(reportChangeSelectionInfo.HostShareSettings)
                                        strReportFilterCriteria = CStr(objFilterStatusupdater.GetSelectionQueryForReport(_strReportsName))
                                    End If
                                End If
                            End With

                            GetReportTableName(reportChangeSelectionInfo.EventID, strReportTable)

                            If Not String.IsNullOrEmpty(strAdvFilterCriteria) OrElse Not String.IsNullOrEmpty(strReportFilterCriteria) Then

                                ' The permission and ownership reports share one dump table and
                                ' are split by the row's Property Name. The permission report
                                ' drops "Owner" rows and the ownership report keeps only them.
                                ' Other reports use the WHERE text alone.
                                If _strReportsName = "Permissions Change Report" Then
                                    strReportQuery = String.Format("{0} FROM [{1}] Where {2} {3}", _
                                                                    strReportFilterCriteria, _
                                                                   strReportTable, _
                                                                   strAdvFilterCriteria, _
                                                                   " AND [Property Name] <> 'Owner'")
                                ElseIf _strReportsName = "Ownership Change Report" Then
                                    strReportQuery = String.Format("{0} FROM [{1}] Where {2} {3}", _
                                                                   strReportFilterCriteria, _
                                                                  strReportTable, _
                                                                  strAdvFilterCriteria, _
                                                                  " AND [Property Name] = 'Owner'")
                                Else
                                    strReportQuery = String.Format("{0} FROM [{1}] Where {2}", _
                                                                    strReportFilterCriteria, _
                                                                   strReportTable, _
                                                                   strAdvFilterCriteria)
                                End If

                            End If


                            '******************************************************************************
                            'Now to see if we can change the quick filter for the selected advanced filter 
                            'in data fetching we need to use the table name: "NTFS_Saved_Filters"
                            If objSavedFilter.GetAdvancedFilterQuery(strCurFilter) AndAlso Not String.IsNullOrEmpty(strCurFilter) Then
                                'adding the advanced filter to the existing export query
                                Me.mvarSQLExportQuery = strReportQuery & Space(1) & "AND (" & strCurFilter & ")"
                            End If

                            ' The order clause is added only when the saved filter produced a
                            ' query. For example, "SELECT ... FROM [T] Where W AND (F)" becomes
                            ' "SELECT ... FROM [T] Where W AND (F) ORDER BY [Domain Name], [Host
                            ' Name], [Change made on] Desc ". A saved filter with no text leaves
                            ' the export query empty for FillGridEx.
                            If Not String.IsNullOrEmpty(mvarSQLExportQuery) Then
                                mvarSQLExportQuery = mvarSQLExportQuery & " " & "ORDER BY [Domain Name], [Host Name], [Change made on] Desc "
                            End If

                            FillGridEx(objOleDBConnection, Me.grdReportData, mvarSQLExportQuery)

                            strAppliedFilterName = Me.cboAdvancedFilters.Text
                            _blnAdvFilterApplied = True

                            ' Quick filter controls return to their first entries with an empty
                            ' value. This shows that the saved filter alone now governs the rows,
                            ' and the value change disables the quick filter buttons.
                            If Me.cboField.Items.Count > 0 Then Me.cboField.SelectedIndex = 0
                            If Me.cboOperator.Items.Count > 0 Then Me.cboOperator.SelectedIndex = 0
                            Me.txtValue.Text = String.Empty

                            EnableDisableActions()
                            EnableEventViewerWindow()
                            SetStatusTextsOnChangeReportsFooter(Nothing, Me.objSavedFilter)

                        End If
                    ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        'Connecting to either the auditor database or a custom audit database
                        If OpenSQLConnectionEx(SQLDatabase, objSqlConnection, "", "") Then
                            Me.grdReportData.DataSource = Nothing
                            Me.grdReportData.Rows.Clear()
                            Me.grdReportData.Columns.Clear()
                            mvarSQLExportQuery = String.Empty
                            EmptyEventViewerFields()

                            Me.objSavedFilter = New SavedFilter2
                            ' Unlike the MSAccess branch, this one reads the saved filter from
                            ' FilterTable, which CollectData may have given the machine-name
                            ' prefix.
                            objSavedFilter.FilterTable = FilterTable
                            objSavedFilter.ReportID = _ReportID
                            objSavedFilter.SavedFilterName = Me.cboAdvancedFilters.SelectedItem.ToString

                            With objFilterStatusupdater
                                If Not reportChangeSelectionInfo Is Nothing Then
                                    If reportChangeSelectionInfo.HostShareSettings.Count > 0 Then
                                        .EventID = reportChangeSelectionInfo.EventID
                                        .IsEntireDB = reportChangeSelectionInfo.SearchEntireDB
                                        .FromDate = CDate(reportChangeSelectionInfo.FromDate)
                                        .ToDate = CDate(reportChangeSelectionInfo.ToDate)

                                        strAdvFilterCriteria = objFilterStatusupdater.GetSqlWhereQuery(reportChangeSelectionInfo.HostShareSettings)
                                        strReportFilterCriteria = CStr(objFilterStatusupdater.GetSelectionQueryForReport(_strReportsName))
                                    End If
                                End If
                            End With

                            GetReportTableName(reportChangeSelectionInfo.EventID, strReportTable)

                            If Not String.IsNullOrEmpty(strAdvFilterCriteria) OrElse Not String.IsNullOrEmpty(strReportFilterCriteria) Then

                                ' Same split by Property Name as the MSAccess branch, written with
                                ' the != operator for SQL Server.
                                If _strReportsName = "Permissions Change Report" Then
                                    strReportQuery = String.Format("{0} FROM [{1}] Where {2} {3}", _
                                                                    strReportFilterCriteria, _
                                                                   strReportTable, _
                                                                   strAdvFilterCriteria, _
                                                                   " AND [Property Name] != 'Owner'")
                                ElseIf _strReportsName = "Ownership Change Report" Then
                                    strReportQuery = String.Format("{0} FROM [{1}] Where {2} {3}", _
                                                                   strReportFilterCriteria, _
                                                                  strReportTable, _
                                                                  strAdvFilterCriteria, _
                                                                  " AND [Property Name] = 'Owner'")
                                Else
                                    strReportQuery = String.Format("{0} FROM [{1}] Where {2}", _
                                                                    strReportFilterCriteria, _
                                                                   strReportTable, _
                                                                   strAdvFilterCriteria)
                                End If

                            End If


                            '******************************************************************************
                            'Now to see if we can change the quick filter for the selected advanced filter 
                            'in data fetching we need to use the table name: "NTFS_Saved_Filters"
                            If objSavedFilter.GetAdvancedFilterQuery(strCurFilter) AndAlso Not String.IsNullOrEmpty(strCurFilter) Then
                                'adding the advanced filter to the existing export query
                                Me.mvarSQLExportQuery = strReportQuery & Space(1) & "AND (" & strCurFilter & ")"
                            End If

                            If Not String.IsNullOrEmpty(mvarSQLExportQuery) Then
                                mvarSQLExportQuery = mvarSQLExportQuery & " " & "ORDER BY [Domain Name], [Host Name], [Change made on] Desc "
                            End If

                            FillGridEx(objSqlConnection, Me.grdReportData, mvarSQLExportQuery)


                            strAppliedFilterName = Me.cboAdvancedFilters.Text
                            _blnAdvFilterApplied = True

                            If Me.cboField.Items.Count > 0 Then Me.cboField.SelectedIndex = 0
                            If Me.cboOperator.Items.Count > 0 Then Me.cboOperator.SelectedIndex = 0
                            Me.txtValue.Text = String.Empty

                            EnableDisableActions()
                            EnableEventViewerWindow()
                            SetStatusTextsOnChangeReportsFooter(Nothing, Me.objSavedFilter)


                        End If
                    End If

                Else
                    ' The placeholder entry means "no saved filter". The form forgets the saved
                    ' filter first, so the refresh below reloads the plain report without
                    ' NavigateSavedFilter reapplying it.
                    Me.objSavedFilter = Nothing
                    _blnAdvFilterApplied = False
                    strAppliedFilterName = String.Empty
                    tbrChangeReports_Click(Refreshdata, New System.EventArgs())
                End If
            End If
        Catch ex As Exception
            mGlob.WriteToLog(0, ex.Message, MODULE_NAME, "cmdApplyAdvFilter_Click")
        Finally
            If Not objSqlConnection Is Nothing Then CloseSQLConnection(objSqlConnection, False)
            If Not objOleDBConnection Is Nothing Then objOleDBConnection.Close()
            If Me.grdReportData.Rows.Count = 0 Then
                Me.EventInfoText.Text = ""
                Me.EventInfoText.Text = "No data available"
            End If
            ' The quick filter info is dropped on every exit, so a later refresh replays the saved
            ' filter, or nothing, never an earlier quick filter.
            If Not Me.mobjQuickFilterInfo Is Nothing Then Me.mobjQuickFilterInfo = Nothing
            Me.Cursor = Cursors.Default
        End Try
    End Sub


    ''' <summary>
    ''' Routes toolbar and context menu items by their Name. The refresh names reload the report,
    ''' including any remembered filter. The export and e-mail names pass on the current export
    ''' query. Items whose Name matches none of these strings do nothing.
    ''' </summary>
    Private Sub tbrChangeReports_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles email.Click, Export.Click, EmailMenuItem.Click, Refreshdata.Click, RefreshMenuItem.Click, ExportMenuItem.Click
        Dim tbrButton As ToolStripItem = CType(eventSender, ToolStripItem)

        Try
            Select Case tbrButton.Name
                Case "Refreshdata", "mnuRefresh"
                    Me.Cursor = Cursors.WaitCursor
                    EmptyEventViewerFields()
                    CollectData(_blnAdvFilterApplied)
                    Me.Cursor = Cursors.Default
                Case "Export", "email", "mnuExport", "mnuEmail"
                    ExportOrEmailCurrentReport(tbrButton.Name, mvarSQLExportQuery)
            End Select
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "tbrChangeReports_Click")
        End Try
    End Sub

    ''' <summary>
    ''' The strExportQuery argument decides whether anything happens at all. The viewer and e-mail
    ''' calls then receive the form's mvarSQLExportQuery, the report name and a host list from
    ''' GetSourceInfoforReports. Action names are compared case-insensitively, and an empty query is
    ''' logged instead of opening a dialog.
    ''' </summary>
    Public Sub ExportOrEmailCurrentReport(ByVal strAction As String, ByVal strExportQuery As String)

        Dim strReportsInfo As String

        Me.Refresh()

        strReportsInfo = GetSourceInfoforReports()

        If Not String.IsNullOrEmpty(strExportQuery) Then
            If String.Compare(strAction, "Export", True) = 0 OrElse String.Compare(strAction, "mnuExport", True) = 0 Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ShowExportViewerEx(mvarSQLExportQuery, NTFSSecurityManagementSuiteCommon.mVariables.ReportViewerShowTypeEnum.ShowExportDialog, _strReportsName, strReportsInfo, CurrentDatabase, Me.grdReportData.ColumnCount, "")
                Else
                    ' SQLDatabase is the first of these arguments to be evaluated, so its getter
                    ' runs GetSQLServerSettingsFromXML before the server, user, password and mode
                    ' fields are read for the call.
                    ShowExportViewer(mvarSQLExportQuery, NTFSSecurityManagementSuiteCommon.mVariables.ReportViewerShowTypeEnum.ShowExportDialog, _strReportsName, strReportsInfo, SQLDatabase, m_strSQLServerName, m_strUserName, m_strPassword, m_objAuthenticationMode, Me.grdReportData.ColumnCount, "")
                End If

            ElseIf String.Compare(strAction, "email", True) = 0 OrElse String.Compare(strAction, "mnuEmail", True) = 0 Then
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ShowEmailDialogEx(_strReportsName, strReportsInfo, mvarSQLExportQuery, True, CurrentDatabase)
                Else
                    ShowEmailDialog(_strReportsName, strReportsInfo, mvarSQLExportQuery, True, SQLDatabase, m_strSQLServerName, m_strUserName, m_strPassword, m_objAuthenticationMode)
                End If
            End If
        Else
            mGlob.WriteToLog(Err.Number, "Unable to Export/E-mail Report. SQLQuery is empty for Report Services Component", MODULE_NAME, "ExportOrEmailCurrentReport")
        End If
    End Sub

    ''' <summary>
    ''' Enter (character code 13) runs the find as if its button were clicked. The character is then
    ''' written back unchanged, and the key is marked handled only when its code is 0.
    ''' </summary>
    Private Sub txtFindValue_KeyPress(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles FindTextBox.KeyPress
        Dim KeyAscii As Short = CShort(Asc(eventArgs.KeyChar))

        If KeyAscii = 13 Then
            FindData_Click(FindDataButton, New System.EventArgs())
        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Old highlights are wiped from every cell first, so even a blank search clears the last
    ''' result. The search itself runs only on non-blank text with at least one row, through
    ''' FindData.FindDataInReport.
    ''' </summary>
    Private Sub FindData_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles FindDataButton.Click

        Dim objFindData As NTFSSECURITYMANAGEMENTSUITE.FindData
        Dim objGrid As DataGridView = Me.grdReportData

        objGrid.DefaultCellStyle.BackColor = SystemColors.Window
        ClearGridDefaultBackColor(objGrid, SystemColors.Window)

        If Me.FindTextBox.Text.Trim.Length = 0 Then Exit Sub
        If objGrid.RowCount >= 1 Then
            Dim strFindText As String = Me.FindTextBox.Text.Trim
            objFindData = New NTFSSECURITYMANAGEMENTSUITE.FindData
            objFindData.FindDataInReport(objGrid, strFindText)
            objFindData = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Resets every cell's style back colour. DefaultColor must hold a Color value, because it is
    ''' cast with CType on each cell.
    ''' </summary>
    Public Sub ClearGridDefaultBackColor(ByRef SourceGrid As DataGridView, ByVal DefaultColor As Object)
        Dim intColIndex As Integer
        Dim intRowIndex As Integer

        For intRowIndex = 0 To (SourceGrid.RowCount - 1) Step 1
            For intColIndex = 0 To (SourceGrid.ColumnCount - 1) Step 1
                SourceGrid.Rows(intRowIndex).Cells(intColIndex).Style.BackColor = CType(DefaultColor, Color)
            Next
        Next

    End Sub

    Private Sub EmptyEventViewerFields()
        ' Resume Next lets each remaining box still be cleared if one assignment fails.
        On Error Resume Next
        Me.DateTimeTextBox.Text = ""
        Me.SourceTextBox.Text = ""
        Me.CategoryTextBox.Text = ""
        Me.TypeTextBox.Text = ""
        Me.EventIdTextBox.Text = ""
        Me.UserTextBox.Text = ""
        Me.ComputerTextBox.Text = ""
        Me.DescriptionTextBox.Text = ""
        Me.EventInfoText.Text = ""
    End Sub

    ''' <summary>
    ''' Export and e-mail toolbar buttons are enabled only while the grid holds at least one row.
    ''' </summary>
    Private Sub EnableDisableActions()
        Dim blnRecordsAvailable As Boolean
        If Me.grdReportData.RowCount <> 0 Then
            blnRecordsAvailable = True
        Else
            blnRecordsAvailable = False
        End If

        Me.Export.Enabled = blnRecordsAvailable
        Me.email.Enabled = blnRecordsAvailable
    End Sub

    ''' <summary>
    ''' Export and e-mail menu items are shown only when the grid has rows. Refresh stays visible
    ''' either way, so an empty report can still be reloaded.
    ''' </summary>
    Private Sub EnableEventViewerWindow()
        If Me.grdReportData.RowCount = 0 Then
            Me.ExportMenuItem.Visible = False
            Me.EmailMenuItem.Visible = False
            Me.RefreshMenuItem.Visible = True
        Else
            Me.ExportMenuItem.Visible = True
            Me.EmailMenuItem.Visible = True
            Me.RefreshMenuItem.Visible = True
        End If

    End Sub
    ''' <summary>
    ''' Finds the dump table row matching the selected grid row and shows it in the detail boxes and
    ''' the formatted summary. The match uses domain, host, event ID, object or share name, local
    ''' path and change time. The table and name column come from the report type. Only the first
    ''' matching row is shown, and "No data available" appears when none match.
    ''' </summary>
    Private Sub LoadEventLogsinGUI(ByVal strDomain As String, ByVal strComputer As String, ByVal strObjectName As String, ByVal strLocalPath As String, ByVal strEventid As String, ByVal strModifiedOn As String, ByVal ReportID As AuditReportType)
        Dim strEventLogDescription As String = ""
        Dim bSameDatabase As Boolean
        Dim objSqlDatareader As System.Data.SqlClient.SqlDataReader = Nothing
        Dim objOleDBConnection As System.Data.OleDb.OleDbConnection = Nothing
        Dim objOleDBDatareader As System.Data.OleDb.OleDbDataReader = Nothing
        Dim strSQL As String = ""
        Dim strTableName As String = ""
        Dim objSqlConnection As System.Data.SqlClient.SqlConnection = Nothing
        Dim dtChangemade As Date

        ' The change-time text is parsed with the current culture by CDate. This happens before
        ' the Try, so a value CDate cannot parse is not logged here.
        dtChangemade = CDate(strModifiedOn.ToString(System.Globalization.CultureInfo.InvariantCulture))
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                If OpenOLEDBConnection(objOleDBConnection, CurrentDatabase) Then
                    ' All share report types read the share dump table and match the grid's object
                    ' value against [Share Name]. The permission, ownership and file reports match
                    ' [Object Name] instead.
                    If ReportID = AuditReportType.SharesAccess Or ReportID = AuditReportType.SharesAdded Or ReportID = AuditReportType.SharesDeleted Or ReportID = AuditReportType.SharesModified Or ReportID = AuditReportType.ShareAllChanges Then
                        strTableName = "NTFS_Share_Events_Dumps"
                        ' The MSAccess back end uses positional ? markers, so the five parameters
                        ' added below must stay in this column order: domain, host, event ID,
                        ' name, local path. Their @ names are ignored. The change time is written
                        ' in as a #...# literal in invariant culture.
                        strSQL = ("SELECT * FROM [" & strTableName & "] WHERE  [Domain Name]=? AND [Host Name]=? AND [Event ID]=? AND [Share Name] = ? AND [Local Path] = ? AND [Change made on] =#" & dtChangemade.ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "#")


                    ElseIf ReportID = AuditReportType.PermissionChange Then
                        strTableName = "NTFS_Change_Events_Dumps"
                        strSQL = ("SELECT * FROM [" & strTableName & "] WHERE  [Domain Name]=? AND [Host Name]=? AND [Event ID]=? AND [Object Name] = ? AND [Local Path] = ? AND [Property Name] <> 'Owner' AND [Change made on] =#" & dtChangemade.ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "#")

                    ElseIf ReportID = AuditReportType.FileSystemActivity Then
                        strTableName = "NTFS_File_Events_Dumps"
                        strSQL = ("SELECT * FROM [" & strTableName & "] WHERE  [Domain Name]=? AND [Host Name]=? AND [Event ID]=? AND [Object Name] = ? AND [Local Path] = ? AND [Change made on] =#" & dtChangemade.ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "#")

                    ElseIf ReportID = AuditReportType.OwnerChange Then
                        strTableName = "NTFS_Change_Events_Dumps"
                        strSQL = ("SELECT * FROM [" & strTableName & "] WHERE  [Domain Name]= ? AND [Host Name]= ? AND [Event ID]= ? AND [Object Name] = ? AND [Local Path] = ? AND [Property Name] = 'Owner' AND [Change made on] = #" & dtChangemade.ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "#")
                    End If

                    If Not String.IsNullOrEmpty(strSQL) Then
                        Dim objOleDBCommand As New System.Data.OleDb.OleDbCommand(strSQL, objOleDBConnection)
                        With objOleDBCommand.Parameters
                            .AddWithValue("@DomainName", strDomain)
                            .AddWithValue("@HostName", strComputer)
                            .AddWithValue("@EventID", strEventid)
                            .AddWithValue("@ObjectName", strObjectName)
                            .AddWithValue("@LocalPath", strLocalPath)
                        End With
                        objOleDBDatareader = objOleDBCommand.ExecuteReader()
                    End If
                    ' A missing reader, when no report type matched and no SQL was built, counts
                    ' as no rows, the same as an empty result.
                    If Not objOleDBDatareader Is Nothing AndAlso objOleDBDatareader.HasRows = True Then

                        Me.EventDetailsPanel.Enabled = True
                        While objOleDBDatareader.Read
                            Me.DateTimeTextBox.Text = objOleDBDatareader.Item("Change made on").ToString
                            Me.SourceTextBox.Text = objOleDBDatareader.Item("Source").ToString
                            Me.CategoryTextBox.Text = objOleDBDatareader.Item("Category").ToString
                            Me.EventIdTextBox.Text = objOleDBDatareader.Item("Event ID").ToString
                            Me.UserTextBox.Text = objOleDBDatareader.Item("Change made by").ToString
                            Me.ComputerTextBox.Text = objOleDBDatareader.Item("Computer").ToString
                            Me.DescriptionTextBox.Text = objOleDBDatareader.Item("Description").ToString

                            ' The summary text starts with a blank line and puts a blank line
                            ' between entries. Each label such as "Source: " is found again below
                            ' with Find and gets the bold font at its position.
                            strEventLogDescription = ""
                            strEventLogDescription += "" & vbNewLine
                            strEventLogDescription = strEventLogDescription & "Date & Time: " & objOleDBDatareader.Item("Change made on").ToString & vbNewLine & vbNewLine
                            strEventLogDescription = strEventLogDescription & "Source: " & objOleDBDatareader.Item("Source").ToString & vbNewLine & vbNewLine
                            strEventLogDescription = strEventLogDescription & "Category: " & objOleDBDatareader.Item("Category").ToString & vbNewLine & vbNewLine
                            strEventLogDescription = strEventLogDescription & "Event ID: " & objOleDBDatareader.Item("Event ID").ToString & vbNewLine & vbNewLine
                            strEventLogDescription = strEventLogDescription & "User: " & objOleDBDatareader.Item("Change made by").ToString & vbNewLine & vbNewLine
                            strEventLogDescription = strEventLogDescription & "Computer: " & objOleDBDatareader.Item("Computer").ToString & vbNewLine & vbNewLine
                            strEventLogDescription = strEventLogDescription & "Description: " & objOleDBDatareader.Item("Description").ToString
                            Me.EventInfoText.Text = ""
                            Me.EventInfoText.Text = strEventLogDescription

                            Dim eventarray As New System.Drawing.Font(Me.EventInfoText.Font, System.Drawing.FontStyle.Bold)
                            Me.EventInfoText.SelectionStart = Me.EventInfoText.Find("Date & Time: ")
                            Me.EventInfoText.SelectionFont = eventarray

                            Me.EventInfoText.SelectionStart = Me.EventInfoText.Find("Source: ")
                            Me.EventInfoText.SelectionFont = eventarray

                            Me.EventInfoText.SelectionStart = Me.EventInfoText.Find("Category: ")
                            Me.EventInfoText.SelectionFont = eventarray

                            Me.EventInfoText.SelectionStart = Me.EventInfoText.Find("Event ID: ")
                            Me.EventInfoText.SelectionFont = eventarray

                            Me.EventInfoText.SelectionStart = Me.EventInfoText.Find("User: ")
                            Me.EventInfoText.SelectionFont = eventarray

                            Me.EventInfoText.SelectionStart = Me.EventInfoText.Find("Computer: ")
                            Me.EventInfoText.SelectionFont = eventarray

                            Me.EventInfoText.SelectionStart = Me.EventInfoText.Find("Description: ")
                            Me.EventInfoText.SelectionFont = eventarray

                            ' Only the first matching row is displayed. The loop leaves after one
                            ' pass even when several rows share the same keys.
                            Exit While
                        End While
                        objOleDBDatareader.Close()
                        objOleDBDatareader = Nothing
                    Else
                        Me.EventInfoText.Text = ""
                        Me.EventInfoText.Text = "No data available"
                    End If
                End If

            Else

                If OpenSQLConnectionEx(SQLDatabase, objSqlConnection, "", "") Then

                    'Check for same database connection. Required if the user has made a custom
                    'connection to a database different from the auditor database
                    If String.Equals(SQLDatabase, mGlob.NTFS_AUDITOR, StringComparison.InvariantCultureIgnoreCase) Then
                        bSameDatabase = True
                    End If

                    If ReportID = AuditReportType.SharesAccess Or ReportID = AuditReportType.SharesAdded Or ReportID = AuditReportType.SharesDeleted Or ReportID = AuditReportType.SharesModified Or ReportID = AuditReportType.ShareAllChanges Then
                        If bSameDatabase Then 'if the audit database is selected then we have to show the computer name in the table name
                            strTableName = System.Environment.MachineName & "NTFS_Share_Events_Dumps"
                        Else ' else point to the custom audit database table name
                            strTableName = "NTFS_Share_Events_Dumps"
                        End If

                        ' SQL Server binds by name, so here the change time is also a parameter,
                        ' passed as invariant-culture text rather than a literal inside the query.
                        strSQL = ("SELECT * FROM [" & strTableName & "] WHERE  [Domain Name]=@DomainName AND [Host Name]=@HostName AND [Event ID]=@EventID AND [Share Name] = @ObjectName AND [Local Path] = @LocalPath AND [Change made on] =@ChangeMadeOn")

                    ElseIf ReportID = AuditReportType.PermissionChange Then

                        If bSameDatabase Then 'if the audit database is selected then we have to show the computer name in the table name
                            strTableName = System.Environment.MachineName & "NTFS_Change_Events_Dumps"
                        Else ' else point to the custom audit database table name
                            strTableName = "NTFS_Change_Events_Dumps"
                        End If

                        strSQL = ("SELECT * FROM [" & strTableName & "] WHERE  [Domain Name]=@DomainName" _
                        & " AND [Host Name]=@HostName AND [Event ID]=@EventID AND [Object Name] = @ObjectName AND [Local Path] = @LocalPath AND [Property Name] != 'Owner' AND [Change made on] =@ChangeMadeOn")

                    ElseIf ReportID = AuditReportType.FileSystemActivity Then
                        If bSameDatabase Then 'if the audit database is selected then we have to show the computer name in the table name
                            strTableName = System.Environment.MachineName & "NTFS_File_Events_Dumps"
                        Else ' else point to the custom audit database table name
                            strTableName = "NTFS_File_Events_Dumps"
                        End If

                        strSQL = ("SELECT * FROM [" & strTableName & "] WHERE  [Domain Name]=@DomainName" _
                        & " AND [Host Name]=@HostName AND [Event ID]=@EventID AND [Object Name] = @ObjectName AND [Local Path] = @LocalPath AND [Change made on] =@ChangeMadeOn")

                    ElseIf ReportID = AuditReportType.OwnerChange Then

                        If bSameDatabase Then 'if the audit database is selected then we have to show the computer name in the table name
                            strTableName = System.Environment.MachineName & "NTFS_Change_Events_Dumps"
                        Else ' else point to the custom audit database table name
                            strTableName = "NTFS_Change_Events_Dumps"
                        End If

                        strSQL = ("SELECT * FROM [" & strTableName & "] WHERE  [Domain Name]=@DomainName" _
                        & " AND [Host Name]=@HostName AND [Event ID]=@EventID AND [Object Name] = @ObjectName AND [Local Path] = @LocalPath AND [Property Name] = 'Owner' AND [Change made on] =@ChangeMadeOn")
                    End If

                    If Not String.IsNullOrEmpty(strSQL) Then
                        Dim objSqlCommand As New System.Data.SqlClient.SqlCommand(strSQL, objSqlConnection)
                        With objSqlCommand.Parameters
                            .AddWithValue("@DomainName", strDomain)
                            .AddWithValue("@HostName", strComputer)
                            .AddWithValue("@EventID", strEventid)
                            .AddWithValue("@ObjectName", strObjectName)
                            .AddWithValue("@LocalPath", strLocalPath)
                            ' The change time is converted back to text in the invariant culture
                            ' before binding, so the database has to read it as a date in that
                            ' form.
                            .AddWithValue("@ChangeMadeOn", dtChangemade.ToString(System.Globalization.CultureInfo.InvariantCulture))
                        End With
                        objSqlDatareader = objSqlCommand.ExecuteReader()
                    End If
                    If Not objSqlDatareader Is Nothing AndAlso objSqlDatareader.HasRows = True Then
                        Me.EventDetailsPanel.Enabled = True
                        While objSqlDatareader.Read
                            Me.DateTimeTextBox.Text = objSqlDatareader.Item("Change made on").ToString
                            Me.SourceTextBox.Text = objSqlDatareader.Item("Source").ToString
                            Me.CategoryTextBox.Text = objSqlDatareader.Item("Category").ToString
                            Me.EventIdTextBox.Text = objSqlDatareader.Item("Event ID").ToString
                            Me.UserTextBox.Text = objSqlDatareader.Item("Change made by").ToString
                            Me.ComputerTextBox.Text = objSqlDatareader.Item("Computer").ToString
                            Me.DescriptionTextBox.Text = objSqlDatareader.Item("Description").ToString

                            strEventLogDescription = ""
                            strEventLogDescription += "" & vbNewLine
                            strEventLogDescription = strEventLogDescription & "Date & Time: " & objSqlDatareader.Item("Change made on").ToString & vbNewLine & vbNewLine
                            strEventLogDescription = strEventLogDescription & "Source: " & objSqlDatareader.Item("Source").ToString & vbNewLine & vbNewLine
                            strEventLogDescription = strEventLogDescription & "Category: " & objSqlDatareader.Item("Category").ToString & vbNewLine & vbNewLine
                            strEventLogDescription = strEventLogDescription & "Event ID: " & objSqlDatareader.Item("Event ID").ToString & vbNewLine & vbNewLine
                            strEventLogDescription = strEventLogDescription & "User: " & objSqlDatareader.Item("Change made by").ToString & vbNewLine & vbNewLine
                            strEventLogDescription = strEventLogDescription & "Computer: " & objSqlDatareader.Item("Computer").ToString & vbNewLine & vbNewLine
                            strEventLogDescription = strEventLogDescription & "Description: " & objSqlDatareader.Item("Description").ToString
                            Me.EventInfoText.Text = ""
                            Me.EventInfoText.Text = strEventLogDescription

                            Dim eventarray As New System.Drawing.Font(Me.EventInfoText.Font, System.Drawing.FontStyle.Bold)
                            Me.EventInfoText.SelectionStart = Me.EventInfoText.Find("Date & Time: ")
                            Me.EventInfoText.SelectionFont = eventarray

                            Me.EventInfoText.SelectionStart = Me.EventInfoText.Find("Source: ")
                            Me.EventInfoText.SelectionFont = eventarray

                            Me.EventInfoText.SelectionStart = Me.EventInfoText.Find("Category: ")
                            Me.EventInfoText.SelectionFont = eventarray

                            Me.EventInfoText.SelectionStart = Me.EventInfoText.Find("Event ID: ")
                            Me.EventInfoText.SelectionFont = eventarray

                            Me.EventInfoText.SelectionStart = Me.EventInfoText.Find("User: ")
                            Me.EventInfoText.SelectionFont = eventarray

                            Me.EventInfoText.SelectionStart = Me.EventInfoText.Find("Computer: ")
                            Me.EventInfoText.SelectionFont = eventarray

                            Me.EventInfoText.SelectionStart = Me.EventInfoText.Find("Description: ")
                            Me.EventInfoText.SelectionFont = eventarray

                            Exit While
                        End While
                        objSqlDatareader.Close()
                        objSqlDatareader = Nothing
                    Else
                        Me.EventInfoText.Text = ""
                        Me.EventInfoText.Text = "No data available"
                    End If

                End If
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "LoadEventLogsinGUI")
        Finally
            ' The SQL reader is not closed on its own here. Both connections are closed and the
            ' OLE DB reader is closed if it is still open, even after an error.
            If Not objSqlConnection Is Nothing Then CloseSQLConnection(objSqlConnection, False)
            If Not objOleDBDatareader Is Nothing Then objOleDBDatareader.Close()
            If Not objOleDBConnection Is Nothing Then objOleDBConnection.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Joins each selected host as "host(domain)" with "|" between entries. Two hosts H1 and H2 in
    ''' domains D1 and D2 give "H1(D1)|H2(D2)". The result is empty when no selection or no host
    ''' entries exist.
    ''' </summary>
    Public Function GetSourceInfoforReports() As String
        GetSourceInfoforReports = ""

        If Not reportChangeSelectionInfo Is Nothing Then
            If reportChangeSelectionInfo.HostShareSettings.Count > 0 Then
                For Each objHostShare As NTFSChangeAuditorDataCom.HostShareSettings In reportChangeSelectionInfo.HostShareSettings
                    If String.IsNullOrEmpty(GetSourceInfoforReports) Then
                        GetSourceInfoforReports = objHostShare.HostName & "(" & objHostShare.DomainName & ")"
                    Else
                        GetSourceInfoforReports = GetSourceInfoforReports & "|" & objHostShare.HostName & "(" & objHostShare.DomainName & ")"
                    End If

                Next
            End If
        End If
    End Function
    ''' <summary>
    ''' Maps an event ID to the listener source table and the dump target table. "4670" uses the
    ''' change tables, "4663" the file tables, and any other ID the share tables. For example, event
    ''' "4663" on SQL Server's NTFS_AUDITOR database on machine SRV gives
    ''' "SRVNTFS_Listener_File_Events" and "SRVNTFS_File_Events_Dumps".
    ''' </summary>
    Public Sub GetTableNameForReports(ByVal EventID As String, ByRef SourceTable As String, ByRef TargetTable As String)
        Dim blnIsConToAuditorDb As Boolean
        ' Both outputs are reset first, so a caller's old values never survive a call.
        SourceTable = ""
        TargetTable = ""

        If String.Equals(SQLDatabase, mGlob.NTFS_AUDITOR, StringComparison.InvariantCultureIgnoreCase) Then
            blnIsConToAuditorDb = True
        End If

        Select Case EventID
            Case "4670"
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    SourceTable = "NTFS_Listener_Change_Events"
                    TargetTable = "NTFS_Change_Events_Dumps"
                Else
                    If blnIsConToAuditorDb = True Then
                        SourceTable = System.Environment.MachineName & "NTFS_Listener_Change_Events"
                        TargetTable = System.Environment.MachineName & "NTFS_Change_Events_Dumps"

                    Else
                        SourceTable = "NTFS_Listener_Change_Events"
                        TargetTable = "NTFS_Change_Events_Dumps"

                    End If
                End If

            Case "4663"
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    SourceTable = "NTFS_Listener_File_Events"
                    TargetTable = "NTFS_File_Events_Dumps"

                Else
                    If blnIsConToAuditorDb = True Then
                        SourceTable = System.Environment.MachineName & "NTFS_Listener_File_Events"
                        TargetTable = System.Environment.MachineName & "NTFS_File_Events_Dumps"

                    Else
                        SourceTable = "NTFS_Listener_File_Events"
                        TargetTable = "NTFS_File_Events_Dumps"

                    End If
                End If


            Case Else
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    SourceTable = "NTFS_Listener_Share_Events"
                    TargetTable = "NTFS_Share_Events_Dumps"
                Else
                    If blnIsConToAuditorDb = True Then
                        SourceTable = System.Environment.MachineName & "NTFS_Listener_Share_Events"
                        TargetTable = System.Environment.MachineName & "NTFS_Share_Events_Dumps"
                    Else
                        SourceTable = "NTFS_Listener_Share_Events"
                        TargetTable = "NTFS_Share_Events_Dumps"
                    End If
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Replays the remembered filter after a reload. A non-empty saved filter name comes first.
    ''' Otherwise a quick filter with a non-empty condition is replayed, provided the field combo
    ''' has entries. Each replay re-queries and exits. Only when neither applies are the footer
    ''' labels updated for the plain grid.
    ''' </summary>
    Private Sub NavigateSavedFilter(ByVal ReportSavedFilter As SavedFilter2, ByVal ReportID As AuditReportType)
        Dim strFilterName As String = String.Empty
        If Not ReportSavedFilter Is Nothing Then
            strFilterName = ReportSavedFilter.SavedFilterName
        End If
        If Not String.IsNullOrEmpty(strFilterName) Then
            ' Setting the text selects the matching list entry, which cmdApplyAdvFilter needs past
            ' the placeholder. A name missing from the list leaves SelectedIndex unchanged.
            Me.cboAdvancedFilters.Text = strFilterName
            cmdApplyAdvFilter_Click(cmdApplyAdvFilter, New System.EventArgs())
            Exit Sub
        Else
            If Not Me.mobjQuickFilterInfo Is Nothing Then
                Dim strCriteria As String = Me.mobjQuickFilterInfo.QuickFilterCondition
                If Not String.IsNullOrEmpty(strCriteria) AndAlso Me.cboField.Items.Count <> 0 Then
                    ' The remembered field, operator and value are put back into the controls
                    ' because cmdApplyQuickFilter_Click reads them from the controls, not from the
                    ' info object.
                    Me.cboField.Text = mobjQuickFilterInfo.QuickFilterFieldName
                    Me.cboOperator.Text = mobjQuickFilterInfo.QuickFilterOperator
                    Me.txtValue.Text = mobjQuickFilterInfo.QuickFilterCondition
                    cmdApplyQuickFilter_Click(cmdApplyQuickFilter, New System.EventArgs())
                    Exit Sub
                End If
            End If
        End If
        'if control reaches here then just display the empty grid
        SetStatusTextsOnChangeReportsFooter(Me.mobjQuickFilterInfo, ReportSavedFilter)
    End Sub
    ''' <summary>
    ''' Stamps the generation time and status, then the filter label. Any grid with at least one
    ''' column reports Success, even with zero rows. The filter label checks the quick filter before
    ''' the saved filter, and neither given means "Not Applied".
    ''' </summary>
    Private Sub SetStatusTextsOnChangeReportsFooter(Optional ByVal ReportQuickFilter As QuickFilterInfo = Nothing, Optional ByVal ReportSavedFilter As SavedFilter2 = Nothing)
        Dim strCriteria As String = String.Empty
        Dim strFilterName As String

        With Me
            .lblReportTimeStamp.Text = "Generated On: " & Now.ToString("dd MMM, yyyy hh:mm:ss tt")

            If Me.grdReportData.RowCount >= 0 AndAlso Me.grdReportData.ColumnCount > 0 Then
                .lblReportStatus.Text = "Status: " & "Success"
            Else
                .lblReportStatus.Text = "Status: " & "Failed"
            End If

            'it could happen that user had applied some filter but the report failed to generate
            'So we need to check the report status too. Thats why the check for the report
            'status as shown below.....
            If ReportSavedFilter Is Nothing AndAlso ReportQuickFilter Is Nothing Then
                .ReportFilterStatusLabel.Text = "Filter: " & "Not Applied"
                Exit Sub
            End If

            If Not ReportQuickFilter Is Nothing Then
                ' Passing a quick filter only picks this branch. The condition tested is the
                ' form's own mobjQuickFilterInfo, so a blank condition there shows "Not Applied".
                strCriteria = mobjQuickFilterInfo.QuickFilterCondition
                If Not String.IsNullOrEmpty(strCriteria) Then
                    .ReportFilterStatusLabel.Text = "Filter: " & "Applied"
                    Exit Sub
                End If
                .ReportFilterStatusLabel.Text = "Filter: " & "Not Applied"
                Exit Sub
            End If
            If Not ReportSavedFilter Is Nothing Then
                strFilterName = ReportSavedFilter.SavedFilterName
                ' A saved filter without a name leaves the filter label as it was.
                If Not String.IsNullOrEmpty(strFilterName) Then
                    .ReportFilterStatusLabel.Text = "Filter: " & "Applied"
                End If
            End If
        End With
    End Sub


    ''' <summary>
    ''' Returns the bracketed field names the advanced filter designer offers for a report type, or
    ''' Nothing for any type not listed. New String(n) has upper bound n, so PermissionChange gets
    ''' 12 names and SharesAdded 9. Every list ends with "[Change made on]".
    ''' </summary>
    Public Function GetAdvancedFilterFields(ByVal strReportID As String) As String()
        Select Case strReportID
            Case AuditReportType.PermissionChange
                Return New String(11) {"[Host Name]", "[Domain Name]", "[Share Name]", "[Local Path]", "[Change Type]", "[Client Address]", "[Property Name]", "[Old Value]", "[New Value]", "[Event ID]", "[Change made by]", "[Change made on]"}
            Case AuditReportType.SharesAdded
                Return New String(8) {"[Host Name]", "[Domain Name]", "[Share Name]", "[Local Path]", "[Change Type]", "[Event ID]", "[Client Address]", "[Change made by]", _
                                     "[Change made on]"}
            Case AuditReportType.SharesDeleted, AuditReportType.SharesAccess
                Return New String(7) {"[Host Name]", "[Domain Name]", "[Share Name]", "[Local Path]", "[Change Type]", "[Event ID]", "[Change made by]", _
                                      "[Change made on]"}
            Case AuditReportType.SharesModified
                Return New String(10) {"[Host Name]", "[Domain Name]", "[Share Name]", "[Local Path]", "[Change Type]", "[Property Name]", "[Old Value]", "[New Value]", "[Event ID]", _
                                       "[Change made by]", "[Change made on]"}
            Case AuditReportType.FileSystemActivity
                Return New String(9) {"[Host Name]", "[Domain Name]", "[Object Name]", "[Local Path]", "[Process Name]", "[Accesses]", "[Accesses Description]", "[Event ID]", _
                                      "[Change made by]", "[Change made on]"}
            Case AuditReportType.OwnerChange, AuditReportType.ShareAllChanges
                Return New String(10) {"[Host Name]", "[Domain Name]", "[Object Name]", "[Local Path]", "[Change Type]", "[Property Name]", "[Old Value]", "[New Value]", _
                                       "[Event ID]", "[Change made by]", "[Change made on]"}


        End Select
        Return Nothing
    End Function
    ''' <summary>
    ''' Picks the dump table a report's query reads from, using the same event ID and back-end rules
    ''' as the target table of GetTableNameForReports. Every branch assigns ReportTable.
    ''' </summary>
    Public Sub GetReportTableName(ByVal EventID As String, ByRef ReportTable As String)
        Dim blnIsConToAuditorDb As Boolean
        If String.Equals(SQLDatabase, mGlob.NTFS_AUDITOR, StringComparison.InvariantCultureIgnoreCase) Then
            blnIsConToAuditorDb = True
        End If

        Select Case EventID
            Case "4670"
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportTable = "NTFS_Change_Events_Dumps"
                Else
                    If blnIsConToAuditorDb = True Then
                        ReportTable = System.Environment.MachineName & "NTFS_Change_Events_Dumps"
                    Else
                        ReportTable = "NTFS_Change_Events_Dumps"
                    End If
                End If

            Case "4663"
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportTable = "NTFS_File_Events_Dumps"
                Else
                    If blnIsConToAuditorDb = True Then
                        ReportTable = System.Environment.MachineName & "NTFS_File_Events_Dumps"
                    Else
                        ReportTable = "NTFS_File_Events_Dumps"
                    End If
                End If

            Case Else
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportTable = "NTFS_Share_Events_Dumps"
                Else
                    If blnIsConToAuditorDb = True Then
                        ReportTable = System.Environment.MachineName & "NTFS_Share_Events_Dumps"
                    Else
                        ReportTable = "NTFS_Share_Events_Dumps"
                    End If
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Quick filter apply and clear are enabled together, only while the trimmed value text is
    ''' non-empty. Blanking the value therefore disables both until the user types again.
    ''' </summary>
    Private Sub txtValue_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtValue.TextChanged
        Me.cmdApplyQuickFilter.Enabled = Not (Len(Trim(Me.txtValue.Text)) = 0)

        If Me.cmdApplyQuickFilter.Enabled Then
            Me.cmdClearQuickFilter.Enabled = True
        Else
            Me.cmdClearQuickFilter.Enabled = False
        End If
    End Sub


End Class
End Namespace
