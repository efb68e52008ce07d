' Shows a history of permission-change tasks read from the tblViewReport table of the "ViewReport"
' database, filtered by a date range and a task type, in a grid that can be searched, exported or
' emailed. On load, initializedate presets the date pickers from the stored dates. The Show
' History button and F5 call Collect, which opens a progress dialog controller with this form as
' its data collector. Prepare then runs CollectReport inside that dialog and closes it.
' CollectReport builds an ADO query, copies the rows into a DataTable held in the shared ReportDS,
' binds the grid, and keeps the query text in strQuery so that export and email reuse the same
' selection.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NtfsSecurityReports
Imports NTFSSecurityManagementSuiteCommon.mVariables
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.ReportServices
Imports System.ComponentModel

Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmPermissionsChangeHistory
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Module name written to the log by the Show History handler's error path.
    ''' </summary>
    Private Const Me_ModuleName As String = "NTFSMANAGER-Main-ChangeHistory"
    Dim GPrmManager As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo
    ''' <summary>
    ''' Single DataSet shared by initializedate and CollectReport; each clears its Tables before
    ''' adding one table, so after either finishes successfully, table 0 is the one it just filled.
    ''' </summary>
    Dim ReportDS As New DataSet("Report")
    Private m_ReportName As String
    Private m_ReportSection As String
    Private m_ReportDBName As String
    Private m_ReportHeaderName As String
    Private m_ReportFromDate As String
    Private m_ReportToDate As String
    Private m_ViewMode As String
    ''' <summary>
    ''' Stamp of the last successful collection; it stays empty until CollectReport gets that far,
    ''' and export then leaves out the "Generated on" entry.
    ''' </summary>
    Private m_ReportDate As String = String.Empty
    ''' <summary>
    ''' Controller for the modal progress dialog; Collect creates a new one each run, and
    ''' CollectReport reads its hidden text box for "C" and pushes progress text through it.
    ''' </summary>
    Private WithEvents objProcessingDlg As NtfsSecurityReports.ProgressDialogController
    Private WithEvents objProgressDlg As NtfsSecurityReports.ProgressDialog
    ''' <summary>
    ''' Refresh flag stored by Collect and read by Prepare, which hands it to CollectReport.
    ''' </summary>
    Private FlgIsreferesh As Boolean = False
    ''' <summary>
    ''' Set True near the end of Load; the Show History handler does nothing while it is False.
    ''' </summary>
    Private FlgIsload As Boolean
    ''' <summary>
    ''' Last SQL text built by CollectReport; export and email send it with the ViewReport database
    ''' name, so their output matches the grid's selection. It is reset to empty at the start of
    ''' each collection.
    ''' </summary>
    Public strQuery As String = String.Empty


    Public Property ReportHeaderName() As String
        Get
            ReportHeaderName = m_ReportHeaderName
        End Get
        Set(ByVal Value As String)
            m_ReportHeaderName = Value
        End Set
    End Property
    Public Property isReferesh() As Boolean
        Get
            Return FlgIsreferesh
        End Get
        Set(ByVal Value As Boolean)
            FlgIsreferesh = Value
        End Set
    End Property
    Public Property isload() As Boolean
        Get
            Return FlgIsload
        End Get
        Set(ByVal Value As Boolean)
            FlgIsload = Value
        End Set
    End Property
    Public Property ReportDate() As String
        Get
            Return m_ReportDate
        End Get
        Set(ByVal Value As String)
            m_ReportDate = Value
        End Set
    End Property
    Public Property ReportDBName() As String
        Get
            ReportDBName = m_ReportDBName
        End Get
        Set(ByVal Value As String)
            m_ReportDBName = Value
        End Set
    End Property
    Public Property Fromdate() As String
        Get
            Fromdate = m_ReportFromDate
        End Get
        Set(ByVal Value As String)
            m_ReportFromDate = Value
        End Set
    End Property
    Public Property Todate() As String
        Get
            Todate = m_ReportToDate
        End Get
        Set(ByVal Value As String)
            m_ReportToDate = Value
        End Set
    End Property
    Public Property Viewmode() As String
        Get
            Viewmode = m_ViewMode
        End Get
        Set(ByVal Value As String)
            m_ViewMode = Value
        End Set
    End Property


    ''' <summary>
    ''' Each time the form gets focus, it registers itself again as the data handler for
    ''' "ViewReport" and tells MainForm that no data is available.
    ''' </summary>
    Private Sub frmChangeHistory_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        SetDataHandlerforViewReport(Me, "ViewReport")
        MainForm.SetDataAvailable(False)
    End Sub
    ''' <summary>
    ''' Undoes the ViewReport registration and clears the global StopMerge flag when the form
    ''' closes.
    ''' </summary>
    Private Sub frmChangeHistory_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        FormUnLoadforViewReport()
        StopMerge = False
    End Sub
    ''' <summary>
    ''' F5 reruns the collection as a refresh; Enter (key code 13) searches the grid only while the
    ''' find box has focus, so Enter pressed elsewhere is ignored here.
    ''' </summary>
    Private Sub frmChangeHistory_KeyDown(eventSender As Object, eventArgs As KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        If KeyCode = System.Windows.Forms.Keys.F5 Then
            Collect(blnRefresh:=True)
        End If
        If KeyCode = 13 And txtFind.Focused Then
            SearchData(txtFind.Text.Trim, dgvReportViewer)
        End If
    End Sub

    Private Sub frmChangeHistory_Load(eventSender As Object, eventArgs As EventArgs) Handles MyBase.Load
        ' CheckDb for ViewReport runs before initializedate opens that same database below.
        StartupModule.GObj_DataHandler.CheckDb("ViewReport")
        SelectComboBox.SelectedItem = "Show All"
        InitializeDataGridView(dgvReportViewer, True)
        ' Today is only a starting value; initializedate overwrites both pickers when the table
        ' holds dates.
        FromPicker.Value = Date.Now.ToShortDateString
        ToPicker.Value = Date.Now.ToShortDateString
        initializedate()
        SetToolBarButtonsImage(tbrTools, MainForm.img16by16)

        isload = True
        txtStatus.Text = "Loading data..."
        Me.StatusPanel.Visible = False
        dgvReportViewer.Columns.Clear()
        ' Global count of open child windows, incremented for this form.
        GI_ActiveWindows = GI_ActiveWindows + 1

        ' The form takes five sixths of MainForm's display width and two thirds of its height; for
        ' example, a 1200x900 area gives 1000x600.
        If MainForm.tmrAction.Enabled = True Then
            Me.Width = CInt(MainForm.DisplayRectangle.Width - ((MainForm.DisplayRectangle.Width) / 6))
        Else
            Me.Width = CInt(MainForm.DisplayRectangle.Width - (MainForm.DisplayRectangle.Width / 6))
        End If
        Me.Height = CInt(MainForm.DisplayRectangle.Height - ((MainForm.DisplayRectangle.Height) / 3))
        Me.dgvReportViewer.Focus()
    End Sub
    ''' <summary>
    ''' One handler for all toolbar buttons, dispatched on the item Name; a name with no case only
    ''' runs the backend restore at L1.
    ''' </summary>
    Private Sub tbrTools_ButtonClick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles preview.Click, export.Click, filter.Click, customize.Click, exportplus.Click, printplus.Click, favorites.Click, refreshex.Click, print.Click, email.Click
        Dim TmpToolStrip As ToolStripItem = CType(eventSender, ToolStripItem)
        Dim bln1EvaluationMode As Boolean
        On Error GoTo ErrHandler
        Dim lngMaxRows As Long
        Dim strMaxRows As String
        Dim FileStruct As Object
        Dim Report_Main As Pelvera.ReportServices.Main
        Dim collection As System.Collections.Generic.Dictionary(Of String, String)
        Dim eoption As String
        Dim dt As DataTable

        Dim BlnSessionDecrypted As Boolean

        Dim timefrom As String = FromPicker.Value.ToShortDateString()
        Dim Timeto As String = ToPicker.Value.ToShortDateString()

        ' The backend is set to MS Access for the length of the click; a prior SQL Server setting
        ' is remembered in BlnSessionDecrypted and put back at L1, which both the normal path and
        ' the error handler reach.
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            BlnSessionDecrypted = True
        End If
        NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess

        If NTFSSecurityManagementSuiteCommon.mGlob.gFennodexEvalType = NTFSSecurityManagementSuiteCommon.mGlob.FENNODEXEvalType.Evaluation Then
            bln1EvaluationMode = True
        Else
            bln1EvaluationMode = False
        End If
        Select Case TmpToolStrip.Name
            Case "refreshex"
                Me.dgvReportViewer.Columns.Clear()
                Collect(blnRefresh:=True)
            Case "export"
                ' Fixed title used as the "Report Name" entry of the export metadata.
                ReportHeaderName = "Change History"
                Report_Main = Nothing
                FileStruct = Nothing
                collection = Nothing
                mGlob.CheckEval(False, NTFSSecurityManagementSuiteCommon.mVariables.gstrCurrentModuleName, NTFSSecurityManagementSuiteCommon.mVariables.gstrCurrentModuleVersion)
                collection = New Dictionary(Of String, String)
                With collection
                    .Add("Report Name", ReportHeaderName)
                    If Not String.IsNullOrEmpty(ReportDate) Then .Add("Generated on", ReportDate)
                End With
                eoption = ""
                ' The row limit and license type are read only when the current module name equals
                ' "NTFS Security Manager", ignoring case; otherwise strMaxRows stays Nothing and
                ' eoption stays empty.
                If (String.Equals(NTFSSecurityManagementSuiteCommon.mVariables.gstrCurrentModuleName, "NTFS Security Manager", StringComparison.InvariantCultureIgnoreCase)) Then
                    strMaxRows = NTFSSecurityManagementSuiteCommon.mVariables.gstrManagerModuleTotalUnits
                    eoption = NTFSSecurityManagementSuiteCommon.mGlob.gstrManagerLicenseType
                End If
                ' "Unlimited" maps to -1 as the limit handed to the report engine; any other
                ' non-empty text is converted implicitly under Option Strict Off (for example,
                ' "500" gives 500); an empty value gives 10.
                If (strMaxRows = "Unlimited") Then
                    lngMaxRows = -1
                ElseIf Not ISEmpty(strMaxRows) Then
                    lngMaxRows = strMaxRows
                Else
                    lngMaxRows = 10
                End If
                ' The engine gets the grid's column count and the metadata dictionary; the next
                ' call gets the database name and strQuery rather than the grid's rows.
                Report_Main = New Pelvera.ReportServices.Main("NTFS Security Manager", "NTFS Security Manager", "3.1.0", CurrentPath("", True), CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), bln1EvaluationMode, "Change History", "", FileStruct, collection, lngMaxRows, "HTML", False, dgvReportViewer.ColumnCount, eoption, False)
                Report_Main.ExportReportsInteractivewithMDB(FileStruct, StartupModule.GObj_DataHandler.DbName("ViewReport"), strQuery, False, Nothing, "", Nothing, Nothing, Nothing, False, Nothing, "", Nothing)
                Report_Main.EndCustomExportprocess(FileStruct, "")
                FileStruct = Nothing
                Report_Main = Nothing
                collection = Nothing
            ' These buttons are routed to this handler but take no action.
            Case "preview", "print", "filter", "customize"
            Case "email"
                ReportHeaderName = "Change History"
                dt = New DataTable
                ' Copies the grid into dt; the email call below receives strQuery, the database
                ' name, both picker dates as short date strings, the combo text and ReportDate.
                ReportHelpers.SavePermissionDataInTableForReportViwer(dgvReportViewer, dt)
                EmailReportViewerDataEXForPermissionChangeData(Me, strQuery, StartupModule.GObj_DataHandler.DbName("ViewReport"), timefrom, Timeto, SelectComboBox.Text, m_ReportName, "Nothing", "Nothing", False, True, ReportDate)
        End Select
' Common exit point: restores SQL Server as the backend if it was set on entry.
L1:
        If BlnSessionDecrypted Then
            NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
        End If
        Exit Sub
' Logs the error under "frmEvents", then resumes at L1 so the backend setting is still restored.
ErrHandler:
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmEvents", "tbrTools_ButtonClick")
        Resume L1
    End Sub
    Private Sub tbrTools_ButtonClick11(sender As Object, e As EventArgs) Handles find.Click

        SearchData(txtFind.Text.Trim, dgvReportViewer)

    End Sub

    ''' <summary>
    ''' Runs for every cell the grid paints. It merges column 0, then column 1 when the global
    ''' gblnSortColumn2 is set, then each index from 1 up to ColumnCount. It also makes the last
    ''' column fill the remaining width, at a minimum of 200 pixels.
    ''' </summary>
    Private Sub cls_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles dgvReportViewer.CellPainting

        App.GridViews.GridViewEnhancer.MergeSelectedRow(sender, 0, e)
        If gblnSortColumn2 Then
            App.GridViews.GridViewEnhancer.MergeSelectedRow(sender, 1, e)
        End If
        Dim index As Integer
        For index = 1 To dgvReportViewer.ColumnCount
            App.GridViews.GridViewEnhancer.MergeSelectedRow(sender, index, e)
        Next
        dgvReportViewer.Columns(dgvReportViewer.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dgvReportViewer.Columns(dgvReportViewer.Columns.Count - 1).MinimumWidth = 200
    End Sub

    Private Sub dgvReportViewer_MouseDown(sender As Object, e As MouseEventArgs) Handles dgvReportViewer.MouseDown
        'Check if the right button was pressed.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            dgvReportViewer.Focus()
            ' The menu is MainForm's shared context menu, set up for "Grid" before it is attached
            ' to the grid and opened at the click point.
            SetMenuFor("Grid", 0, 0)
            dgvReportViewer.ContextMenuStrip = MainForm.mnuContextMenu
            dgvReportViewer.ContextMenuStrip.Show(dgvReportViewer, New Point(e.X, e.Y))
            dgvReportViewer.ContextMenuStrip.Close()
        End If
    End Sub
    ''' <summary>
    ''' Stores the refresh flag and shows a fresh progress dialog modally, with this form as its
    ''' data collector; the collection itself runs in Prepare, which reads isReferesh.
    ''' </summary>
    Public Sub Collect(Optional ByVal blnRefresh As Boolean = False)
        isReferesh = blnRefresh
        Dim objProgress As Object = New NtfsSecurityReports.ProgressDialog
        objProcessingDlg = New NtfsSecurityReports.ProgressDialogController
        objProcessingDlg.ProgressDialog = objProgress
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowDialog()
    End Sub
    ''' <summary>
    ''' Enable=True places the status panel over the grid's position and clears the progress texts.
    ''' It also turns off grid virtual mode and repaints at once, so the panel is drawn before the
    ''' long query. If MainForm's warning label is showing, it clears MainForm's cancelled state.
    ''' Enable=False hides the panel behind the other controls.
    ''' </summary>
    Private Sub StatusGraph(ByVal Enable As Boolean)
        If Enable = True Then
            StatusPanel.Visible = True
            txtStatusTitle.Text = "  Generating Permissions change history.. " & vbCrLf & _
                         "This may take several minutes to complete. Please wait..."
            StatusPanel.BringToFront()
            StatusPanel.Location = dgvReportViewer.Location
            txtStatus.Text = ""
            txtCurrentlyProcessedFolderName.Text = ""
            FraDescription.Visible = False

            dgvReportViewer.VirtualMode = False
            Refresh()
            StatusPanel.BringToFront()
            If MainForm.WarningLabel.Visible = True Then
                MainForm.SetCancelled(False)
            End If
        Else
            StatusPanel.Visible = False
            StatusPanel.SendToBack()
        End If
    End Sub
    Public Sub CollectReport(ByVal Optional blnRefresh As Boolean = False)

        ' On Error Resume Next covers the whole method: a failing statement is skipped and the
        ' next one runs, so a bad field or query leaves a partial or empty table instead of
        ' raising an exception.
        On Error Resume Next

        strQuery = ""
        StatusGraph(True)
        Dim fromdate As DateTime = FromPicker.Value
        ' Dates use the invariant "G" pattern (MM/dd/yyyy HH:mm:ss) inside # delimiters, the form
        ' Access date literals take. The upper bound is midnight after the To day, so a To of day
        ' D gives "D+1 00:00:00" and every record stamped on day D passes the <= test.
        Dim strFromdate As String = fromdate.Date.ToString("G", System.Globalization.CultureInfo.InvariantCulture)
        Dim todate As DateTime = ToPicker.Value
        Dim strTodate As String = todate.Date.AddDays(1).ToString("G", System.Globalization.CultureInfo.InvariantCulture)
        Fromdate = FromPicker.Value.Date.ToString("G", System.Globalization.CultureInfo.InvariantCulture)
        Todate = ToPicker.Value.Date.ToString("G", System.Globalization.CultureInfo.InvariantCulture)
        Viewmode = SelectComboBox.Text
        On Error Resume Next

        Dim cnADODB As Object
        Dim rsADODB As Object
        Dim blnConnected As Boolean
        Dim blnSuccess As Boolean
        Dim colReportColumn As DataColumn
        Dim rowReportRow As DataRow
        Dim dtReport As DataTable
        Dim strOPMsg As String = String.Empty
        ' The grid and the old table are reset before the first cancel check, so a cancel always
        ' shows the empty-report state.
        InitializeDataGridView(dgvReportViewer, True)
        ReportDS.Tables.Clear()
        ' The text "C" in the dialog's hidden box is treated as cancel; it is checked before the
        ' table is built, after connecting, once per record and once after binding.
        strOPMsg = objProcessingDlg.GetHiddenTextBoxText
        If strOPMsg = "C" Then
            StatusLabel.Text = "Status: Canceled"
            txtStatus.Text = "Canceling..."
            Reportnotavailable()
            Exit Sub
        End If
        ' Columns are added in the order the grid shows them; Date and Time is typed DateTime and
        ' all the others are strings.
        dtReport = New DataTable("Report")
        colReportColumn = New DataColumn
        colReportColumn.ColumnName = "Task Name"
        colReportColumn.DataType = System.Type.GetType("System.String")
        dtReport.Columns.Add(colReportColumn)

        colReportColumn = New DataColumn
        colReportColumn.ColumnName = "Date and Time"
        colReportColumn.DataType = System.Type.GetType("System.DateTime")
        dtReport.Columns.Add(colReportColumn)

        colReportColumn = New DataColumn
        colReportColumn.ColumnName = "Account Name"
        colReportColumn.DataType = System.Type.GetType("System.String")
        dtReport.Columns.Add(colReportColumn)

        colReportColumn = New DataColumn
        colReportColumn.ColumnName = "Share Path"
        colReportColumn.DataType = System.Type.GetType("System.String")
        dtReport.Columns.Add(colReportColumn)

        colReportColumn = New DataColumn
        colReportColumn.ColumnName = "Permissions"
        colReportColumn.DataType = System.Type.GetType("System.String")
        dtReport.Columns.Add(colReportColumn)

        colReportColumn = New DataColumn
        colReportColumn.ColumnName = "Access Type"
        colReportColumn.DataType = System.Type.GetType("System.String")
        dtReport.Columns.Add(colReportColumn)

        colReportColumn = New DataColumn
        colReportColumn.ColumnName = "Apply To"
        colReportColumn.DataType = System.Type.GetType("System.String")
        dtReport.Columns.Add(colReportColumn)

        colReportColumn = New DataColumn
        colReportColumn.ColumnName = "Selected Options"
        colReportColumn.DataType = System.Type.GetType("System.String")
        dtReport.Columns.Add(colReportColumn)

        colReportColumn = New DataColumn
        colReportColumn.ColumnName = "Task Status"
        colReportColumn.DataType = System.Type.GetType("System.String")
        dtReport.Columns.Add(colReportColumn)


        cnADODB = CreateObject("ADODB.Connection")
        ' ADO is late-bound through CreateObject; OpenConnection reports whether the connection
        ' opened, and everything below depends on that result.
        blnConnected = OpenConnection(cnADODB, StartupModule.GObj_DataHandler.DbName("ViewReport"))
        strOPMsg = objProcessingDlg.GetHiddenTextBoxText
        If strOPMsg = "C" Then
            StatusLabel.Text = "Status: Canceled"
            txtStatus.Text = "Canceling..."
            Reportnotavailable()
            ' Closes the connection, but only if it opened, before leaving on cancel.
            If blnConnected Then CloseConnection(cnADODB)
            Exit Sub
        End If
        If blnConnected Then
            'open record set
            rsADODB = CreateObject("ADODB.Recordset")
            ' The combo text picks a TaskName prefix: each task type keeps only the rows whose
            ' TaskName starts with that type in angle brackets, so "Grant Permissions" keeps
            ' '<Grant Permissions>...' rows. "Show All" and any text not listed add no prefix.
            ' Every branch keeps the date range and the newest-first order. Comparisons use the
            ' exact text, including the trailing space in "Copy Permissions ".
            If SelectComboBox.Text = "Show All" Then
                strQuery = "Select * from [tblViewReport] Where Date >=#" & strFromdate & "# And Date <=#" & strTodate & "# ORDER BY Date DESC"
                ' A forward-only, read-only cursor gives the single pass that the loop below
                ' makes.
                blnSuccess = OpenRecordSet(rsADODB, strQuery, cnADODB, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)


            ElseIf SelectComboBox.Text = "Grant Permissions" Then
                strQuery = "Select * from [tblViewReport] Where Date >=#" & strFromdate & "# And Date <=#" & strTodate & "# And TaskName like '<Grant Permissions>%' ORDER BY Date DESC"
                blnSuccess = OpenRecordSet(rsADODB, strQuery, cnADODB, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)


            ElseIf SelectComboBox.Text = "Revoke Permissions" Then
                strQuery = "Select * from [tblViewReport] Where Date >=#" & strFromdate & "# And Date <=#" & strTodate & "# And TaskName like '<Revoke Permissions>%' ORDER BY Date DESC"
                blnSuccess = OpenRecordSet(rsADODB, strQuery, cnADODB, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)

            ElseIf SelectComboBox.Text = "Copy Permissions " Then
                strQuery = "Select * from [tblViewReport] Where Date >=#" & strFromdate & "# And Date <=#" & strTodate & "# And TaskName like '<Copy Permissions>%' ORDER BY Date DESC"
                blnSuccess = OpenRecordSet(rsADODB, strQuery, cnADODB, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)

            ElseIf SelectComboBox.Text = "Modify Permissions" Then
                strQuery = "Select * from [tblViewReport] Where Date >=#" & strFromdate & "# And Date <=#" & strTodate & "# And TaskName like '<Modify Permissions>%' ORDER BY Date DESC"
                blnSuccess = OpenRecordSet(rsADODB, strQuery, cnADODB, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)

            ElseIf SelectComboBox.Text = "Copy Account Permissions" Then
                strQuery = "Select * from [tblViewReport] Where Date >=#" & strFromdate & "# And Date <=#" & strTodate & "# And TaskName like '<Copy Account Permissions>%' ORDER BY Date DESC"
                blnSuccess = OpenRecordSet(rsADODB, strQuery, cnADODB, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
            Else
                strQuery = "Select * from [tblViewReport] Where Date >=#" & strFromdate & "# And Date <=#" & strTodate & "# ORDER BY Date DESC"
                blnSuccess = OpenRecordSet(rsADODB, strQuery, cnADODB, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
            End If
            If blnSuccess Then
                ' Each record becomes one table row. Fields map to grid columns by name, with
                ' renames such as ApplyOnTo to Apply To and Action Performed to Selected Options.
                ' On cancel the loop exits, but the rows copied so far are still added and shown.
                While Not rsADODB.EOF()
                    strOPMsg = objProcessingDlg.GetHiddenTextBoxText()
                    If strOPMsg = "C" Then
                        StatusLabel.Text = "Status: Canceled"
                        txtStatus.Text = "Canceling..."
                        Exit While
                    End If
                    rowReportRow = dtReport.NewRow
                    rowReportRow.Item("Task Name") = rsADODB.Fields("TaskName").Value
                    rowReportRow.Item("Date and Time") = rsADODB.Fields("Date").Value
                    ' Sends each record's timestamp to the dialog as progress text.
                    objProcessingDlg.CurrentlyProcessingForChangeReport(rsADODB.Fields("Date").Value.ToString)
                    rowReportRow.Item("Account Name") = rsADODB.Fields("Account Name").Value
                    rowReportRow.Item("Share Path") = rsADODB.Fields("Share Path").Value
                    rowReportRow.Item("Permissions") = rsADODB.Fields("Permissions").Value
                    rowReportRow.Item("Access Type") = rsADODB.Fields("AccessType").Value
                    rowReportRow.Item("Apply To") = rsADODB.Fields("ApplyOnTo").value
                    rowReportRow.Item("Selected Options") = rsADODB.Fields("Action Performed").Value
                    rowReportRow.Item("Task Status") = rsADODB.Fields("Task Status").Value
                    dtReport.Rows.Add(rowReportRow)
                    rsADODB.MoveNext()
                End While
                ' The table is added to ReportDS only after the loop, so Tables.Item(0) below is
                ' this table.
                ReportDS.Tables.Add(dtReport)
                objProcessingDlg.LoadChangeHistory()
                txtStatus.Text = "Loading Data..."
                ' The cancel button is hidden once binding starts; only the loop and the check
                ' after binding can still see a cancel.
                objProcessingDlg.ShowCancelButton(False)

                ' Binding follows the same combo texts as the query; a text that none of these
                ' branches lists leaves the grid's DataSource unchanged here.
                If SelectComboBox.Text = "Show All" Then

                    dgvReportViewer.DataSource = ReportDS.Tables.Item(0).DefaultView
                    ReportDS.Tables.Item(0).DefaultView.RowFilter = "Date and Time >=#" & strFromdate & "# And Date and Time <=#" & strTodate & "# ORDER BY Date and Time DESC"
                ElseIf SelectComboBox.Text = "Grant Permissions" Then
                    dgvReportViewer.DataSource = ReportDS.Tables.Item(0).DefaultView
                    ReportDS.Tables.Item(0).DefaultView.RowFilter = "Date and Time >=#" & strFromdate & "# And Date and Time <=#" & strTodate & "# And Task Name like '<Grant Permissions>%' ORDER BY Date and Time DESC"
                ElseIf SelectComboBox.Text = "Revoke Permissions" Then
                    dgvReportViewer.DataSource = ReportDS.Tables.Item(0).DefaultView
                    ReportDS.Tables.Item(0).DefaultView.RowFilter = "Date and Time >=#" & strFromdate & "# And Date and Time <=#" & strTodate & "# And Task Name like '<Revoke Permissions>%' ORDER BY Date and Time DESC"

                ElseIf SelectComboBox.Text = "Copy Permissions " Then
                    dgvReportViewer.DataSource = ReportDS.Tables.Item(0).DefaultView
                    ReportDS.Tables.Item(0).DefaultView.RowFilter = "Date and Time >=#" & strFromdate & "# And Date and Time <=#" & strTodate & "# And Task Name like '<Copy Permissions>%' ORDER BY Date and Time DESC"

                ElseIf SelectComboBox.Text = "Modify Permissions" Then
                    dgvReportViewer.DataSource = ReportDS.Tables.Item(0).DefaultView
                    ReportDS.Tables.Item(0).DefaultView.RowFilter = "Date and Time >=#" & strFromdate & "# And Date and Time <=#" & strTodate & "# And Task Name like '<Modify Permissions>%' ORDER BY Date and Time DESC"
                ElseIf SelectComboBox.Text = "Copy Account Permissions" Then
                    dgvReportViewer.DataSource = ReportDS.Tables.Item(0).DefaultView
                    ReportDS.Tables.Item(0).DefaultView.RowFilter = "Date and Time >=#" & strFromdate & "# And Date and Time <=#" & strTodate & "# And Task Name like '<Copy Account Permissions>%' ORDER BY Date and Time DESC"
                End If

                ' Twelve-hour timestamp with AM/PM, shown in GeneratedLabel and given to export
                ' and email.
                ReportDate = DateTime.Now.ToString("dd MMM, yyyy hh:mm:ss tt")
                strOPMsg = objProcessingDlg.GetHiddenTextBoxText
                ' A cancel during the loop still reaches this point with the partial rows; only
                ' the status label differs.
                If strOPMsg = "C" Then
                    StatusLabel.Text = "Status: Canceled"

                Else
                    StatusLabel.Text = "Status: Success"
                End If
                GeneratedLabel.Text = "Generated on: " & ReportDate
                ' With rows, the grid and the export and email buttons are enabled; with none, the
                ' description frame takes the grid's place and those buttons are disabled.
                If dgvReportViewer.RowCount >= 1 Then
                    MainForm.SetDataAvailable(False)
                End If

                If dgvReportViewer.RowCount >= 1 Then
                    dgvReportViewer.Visible = True
                    FraDescription.Visible = False
                    Me.StatusPanel.Visible = False


                    MenuPermissionChangeHistoryOptions(True)
                Else
                    dgvReportViewer.Visible = False
                    FraDescription.Visible = True
                    Me.StatusPanel.Visible = False
                    FraDescription.Location = dgvReportViewer.Location
                    MenuPermissionChangeHistoryOptions(False)
                End If
                ' With no rows the columns are cleared, so the empty grid shows no headers.
                If dgvReportViewer.Rows.Count = 0 Then

                    txtStatusTitle.Text = " "
                    dgvReportViewer.Columns.Clear()
                    txtCurrentlyProcessedFolderName.Text = ""
                    txtStatus.Text = "No Data Found"
                End If
                Dim AllowReuse As Boolean : AllowReuse = True
                CloseRecordset(rsADODB, AllowReuse)
            End If
            CloseConnection(cnADODB)
        End If
        ' Also reached when the connection or the query failed, because no rows were bound in that
        ' case.
        If dgvReportViewer.Rows.Count = 0 Then
            Reportnotavailable()
        End If
        dgvReportViewer.Focus()
    End Sub
    ''' <summary>
    ''' Empty-report state: hides the grid, shows the description frame in its place, disables
    ''' export and email, and clears the columns and status texts; used for cancel and for no data.
    ''' </summary>
    Private Sub Reportnotavailable()
        dgvReportViewer.Visible = False
        FraDescription.Visible = True
        Me.StatusPanel.Visible = False
        FraDescription.Location = dgvReportViewer.Location
        MenuPermissionChangeHistoryOptions(False)
        txtStatusTitle.Text = " "
        dgvReportViewer.Columns.Clear()
        txtCurrentlyProcessedFolderName.Text = ""
        txtStatus.Text = "No Data Found"
    End Sub
    ''' <summary>
    ''' Needs the controller that Collect creates, since every call here goes through
    ''' objProcessingDlg. It hides the progress bar, shows the cancel button, runs CollectReport
    ''' with the flag Collect stored, then closes the dialog and repaints the grid.
    ''' </summary>
    Public Sub Prepare()
        objProcessingDlg.ShowProgressBar(False)
        objProcessingDlg.ShowCancelButton(True)
        objProcessingDlg.SetTitle("Generating permissions change history...")
        objProcessingDlg.StatusForPermissionChangeReport()
        CollectReport(isReferesh)
        objProcessingDlg.CloseDialog()
        dgvReportViewer.Refresh()
    End Sub
    ''' <summary>
    ''' Export and email are the only toolbar items this toggles; all other buttons keep their
    ''' state.
    ''' </summary>
    Private Sub MenuPermissionChangeHistoryOptions(ByVal bEnable As Boolean)
        If bEnable = True Then
            export.Enabled = True
            email.Enabled = True
        Else
            export.Enabled = False
            email.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Repainting and then calling DoEvents lets the new status text appear while CollectReport is
    ''' still running on the UI thread.
    ''' </summary>
    Private Sub txtStatus_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtStatus.TextChanged
        txtStatus.Refresh()
        System.Windows.Forms.Application.DoEvents()

    End Sub

    Private Sub txtStatus_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtStatus.Enter
        txtStatus.Refresh()
    End Sub

    ''' <summary>
    ''' Same immediate repaint as for txtStatus, for the folder-name text.
    ''' </summary>
    Private Sub txtCurrentlyProcessedFolderName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCurrentlyProcessedFolderName.TextChanged
        txtCurrentlyProcessedFolderName.Refresh()
        System.Windows.Forms.Application.DoEvents()

    End Sub

    Private Sub txtCurrentlyProcessedFolderName_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCurrentlyProcessedFolderName.Enter
        txtCurrentlyProcessedFolderName.Refresh()
    End Sub



    ''' <summary>
    ''' Builds a comma-separated list of the grid's header texts, each in square brackets unless
    ''' WithDelimeter is True. For example, headers Task Name and Permissions give "[Task
    ''' Name],[Permissions]" or "Task Name,Permissions"; a grid with no columns gives Nothing.
    ''' </summary>
    Private Function GetColumnsList(ByRef dgvReportViewer As DataGridView, Optional ByVal WithDelimeter As Boolean = False) As String
        Dim index As Int16
        Dim strReturn As String = Nothing
        Dim strColumnsList As String = Nothing
        If dgvReportViewer.ColumnCount > 0 Then
            If WithDelimeter = False Then
                strColumnsList = strColumnsList & "[" & dgvReportViewer.Columns(0).HeaderText & "]"
                For index = 1 To dgvReportViewer.ColumnCount - 1
                    strColumnsList = strColumnsList & ",[" & dgvReportViewer.Columns(index).HeaderText & "]"
                Next
            Else
                strColumnsList = strColumnsList & dgvReportViewer.Columns(0).HeaderText
                For index = 1 To dgvReportViewer.ColumnCount - 1
                    strColumnsList = strColumnsList & "," & dgvReportViewer.Columns(index).HeaderText
                Next
            End If
        End If
        strReturn = strColumnsList
        GetColumnsList = strReturn
    End Function
    ''' <summary>
    ''' Presets the pickers from the stored history. To becomes the newest Date in tblViewReport,
    ''' and From the later of the oldest date and 30 days before the newest. With dates spanning 45
    ''' days, From is the newest minus 30; with a 10-day span, From is the oldest. If the query
    ''' fails, both pickers become now.
    ''' </summary>
    Public Sub initializedate()
        ' Errors move on to the next statement; for example, the row lookups on an empty table
        ' raise errors that are skipped rather than stopping Load.
        On Error Resume Next
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing
        Dim blnConnected As Boolean
        Dim blnSuccess As Boolean
        Dim SQL As String
        Dim col As DataColumn
        Dim row As DataRow
        Dim dt As DataTable
        ReportDS.Tables.Clear()

        dt = New DataTable("Report")

        col = New DataColumn
        col.ColumnName = "Date and Time"
        col.DataType = System.Type.GetType("System.Date ")
        dt.Columns.Add(col)

        cn = CreateObject("ADODB.Connection")
        blnConnected = OpenConnection(cn, StartupModule.GObj_DataHandler.DbName("ViewReport"))
        If blnConnected Then
            'open record set
            rs = CreateObject("ADODB.Recordset")
            ' Ascending order puts the oldest date in row 0 and the newest in the last row, which
            ' the lookups below rely on.
            SQL = "Select Date from [tblViewReport]" & " ORDER BY Date"
            blnSuccess = OpenRecordSet(rs, SQL, cn, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
            If blnSuccess Then
                While Not rs.EOF()
                    row = dt.NewRow
                    row.Item("Date and Time") = rs.Fields("Date").Value
                    dt.Rows.Add(row)
                    rs.MoveNext()
                End While
                ReportDS.Tables.Add(dt)
                ReportDS.Tables.Item(0).DefaultView.RowFilter = "ORDER BY Date and Time"
                Dim rowCount As Integer = ReportDS.Tables.Item(0).Rows.Count
                ' Each value is turned into text and then back into a Date.
                Dim todaydate As Date = CType(ReportDS.Tables.Item(0).Rows.Item(rowCount - 1).Item(0).ToString, Date)
                Dim date30 As Date
                Dim fromdate1 As Date = CType(ReportDS.Tables.Item(0).Rows.Item(0).Item(0).ToString, Date)
                If Not ISEmpty(fromdate1) Then
                    date30 = todaydate.AddDays(-30)
                    ' All three branches give the later of the two dates: when 30 days back is
                    ' equal to or before the oldest stored date, the oldest date is used.
                    If date30 > fromdate1 Then
                        date30 = todaydate.AddDays(-30)
                    ElseIf date30 = fromdate1 Then
                        date30 = CType(ReportDS.Tables.Item(0).Rows.Item(0).Item(0).ToString, Date)
                    ElseIf date30 < fromdate1 Then
                        date30 = CType(ReportDS.Tables.Item(0).Rows.Item(0).Item(0).ToString, Date)
                    End If
                    FromPicker.Value = date30
                Else
                    ' The invariant "G" text is converted implicitly to the picker's Date under
                    ' Option Strict Off.
                    FromPicker.Value = DateTime.Now.ToString("G", System.Globalization.CultureInfo.InvariantCulture)
                End If
                If ISEmpty(todaydate) = False Then
                    ToPicker.Value = todaydate
                Else
                    ToPicker.Value = DateTime.Now.ToString("G", System.Globalization.CultureInfo.InvariantCulture)
                End If
                Dim AllowReuse As Boolean : AllowReuse = True
                CloseRecordset(rs, AllowReuse)
            Else
                FromPicker.Value = DateTime.Now.ToString("G", System.Globalization.CultureInfo.InvariantCulture)
                ToPicker.Value = DateTime.Now.ToString("G", System.Globalization.CultureInfo.InvariantCulture)
            End If
            CloseConnection(cn)
        End If
    End Sub
    ''' <summary>
    ''' Acts only once Load has set isload. If From is later than To, compared by date part only, a
    ''' message and the empty-report state are shown without querying. Otherwise the columns are
    ''' cleared and a refresh collection starts. Exceptions are logged under Me_ModuleName.
    ''' </summary>
    Private Sub btnShowHistory_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ShowHistoryButton.Click
        Try
            If isload = True Then
                If FromPicker.Value.Date > ToPicker.Value.Date Then
                    MsgBox("'From' date should be less than or equal to 'To' date.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
                    dgvReportViewer.Visible = False
                    FraDescription.Visible = True
                    Me.StatusPanel.Visible = False
                    FraDescription.Location = dgvReportViewer.Location
                    MenuPermissionChangeHistoryOptions(False)
                    txtStatusTitle.Text = " "
                    dgvReportViewer.Columns.Clear()
                    txtCurrentlyProcessedFolderName.Text = ""
                    txtStatus.Text = "No Data Found"
                Else
                    Me.dgvReportViewer.Columns.Clear()
                    Collect(blnRefresh:=True)
                End If
            End If

        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, Me_ModuleName, "Show History")

        End Try
    End Sub
    ''' <summary>
    ''' Whenever the form moves, it makes itself an MDI child of MainForm, turning MainForm into an
    ''' MDI container first if needed, and then repaints the parent.
    ''' </summary>
    Private Sub Form_LocationChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.LocationChanged
        If (IsNothing(Me.MdiParent)) Then
            MainForm.IsMdiContainer = True
            Me.MdiParent = MainForm
        End If
        If (Not Me.MdiParent.IsMdiContainer) Then
            Me.MdiParent.IsMdiContainer = True
        End If
        Me.MdiParent.Refresh()
    End Sub


End Class
End Namespace
