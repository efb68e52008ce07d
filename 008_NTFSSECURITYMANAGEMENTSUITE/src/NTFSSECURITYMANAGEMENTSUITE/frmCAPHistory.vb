' Shows the history of central access policy apply and revoke tasks stored in the tblCAPHistory
' table of the ViewReport database, in a grid limited by a From/To date range and a task-type
' choice. On load, the date pickers are set from the oldest and newest stored dates. Show History
' and Refresh call Collect, which opens a progress dialog controller that holds this form. Prepare
' then calls CollectReport, which reads rows through ADODB into dsreport and binds them to the
' grid. CollectReport keeps the SQL it ran in strQuery for export and email to reuse, and it
' checks the dialog's hidden text for a cancel marker throughout.
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.DirectoryServices
Imports NTFSSecurityManagementSuiteCommon
Imports System.Security
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports Microsoft.Win32
Imports System.IO
Imports System.Globalization
Imports System.ServiceModel
Imports System.Data.SqlClient
Imports System.Windows.Forms.DataGridView
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmCAPHistory
    Private Const ConstProductName As String = "NTFSMANAGER-Main-ChangeHistory-CAP"
    Dim objPath As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo
    ''' <summary>
    ''' Shared by initializedate and CollectReport. Each of them clears all its tables first, so
    ''' Tables(0) always holds the table from whichever of the two ran last.
    ''' </summary>
    Dim dsreport As New System.Data.DataSet("Report")
    Dim m_newreport As String
    Dim m_viewreportname As String
    Dim m_viewreportdb As String
    Dim m_viewreportheadername As String
    Dim m_fromdate As String
    Dim m_todate As String
    Dim m_viewmode As String
    ''' <summary>
    ''' Filled only after a successful load in CollectReport. Export adds a "Generated on" entry
    ''' only when this is non-empty.
    ''' </summary>
    Dim m_reportdate As String = String.Empty
    ''' <summary>
    ''' Created by Collect. Prepare and CollectReport call it without a check, so Collect must run
    ''' before either of them.
    ''' </summary>
    Private WithEvents objProcessingDlg As ProgressDialogController
    Private WithEvents objProgressDlg As ProgressDialog
    Private mIsReferesh As Boolean = False
    Private misload As Boolean
    ''' <summary>
    ''' The last query CollectReport built. Export and email reuse it instead of rebuilding it from
    ''' the current picker values.
    ''' </summary>
    Public strQuery As String

    Public Property ReportHeaderName() As String
        Get
            ReportHeaderName = m_viewreportheadername
        End Get
        Set(ByVal value As String)
            m_viewreportheadername = value
        End Set
    End Property

    Public Property isReferesh() As Boolean
        Get
            Return mIsReferesh
        End Get
        Set(ByVal value As Boolean)
            mIsReferesh = value
        End Set
    End Property

    Public Property isload() As Boolean
        Get
            Return misload
        End Get
        Set(ByVal value As Boolean)
            misload = value
        End Set
    End Property

    Public Property ReportDate() As String
        Get
            Return m_reportdate
        End Get
        Set(ByVal value As String)
            m_reportdate = value
        End Set
    End Property

    Public Property ReportDBName() As String
        Get
            ReportDBName = m_viewreportdb
        End Get
        Set(ByVal value As String)
            m_viewreportdb = value
        End Set
    End Property

    Public Property Fromdate() As String
        Get
            Fromdate = m_fromdate
        End Get
        Set(ByVal value As String)
            m_fromdate = value
        End Set
    End Property

    Public Property Todate() As String
        Get
            Todate = m_todate
        End Get
        Set(ByVal value As String)
            m_todate = value
        End Set
    End Property

    Public Property Viewmode() As String
        Get
            Viewmode = m_viewmode
        End Get
        Set(ByVal value As String)
            m_viewmode = value
        End Set
    End Property

    Private Sub frmCAPHistory_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ''
        '' Sending reference of this viewReporter form to the DataHandler class
        ''
        Dim Obj As Object
        Obj = Me
        ' Registers this form with the shared data handler under the "ViewReport" key each time it
        ' gains focus, then tells the main form that no data is available.
        Call SetDataHandlerforViewReport(Obj, "ViewReport")
        'Below code will help,setDataAvailable to false
        My.Forms.MainForm.SetDataAvailable(False)
    End Sub
    Private Sub frmReportViewer_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ''
        '' Setting reference of this viewReporter form to nothing, when the form is unloaded
        ''
        FormUnLoadforViewReport()
        ' Clears the global merge stop flag on close, as well as dropping the data handler's
        ' reference to this form.
        mGlob.StopMerge = False
    End Sub
    ''
    '' find data from grid
    ''
    Private Sub frmReportViewer_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim intkey As Short
        Dim intshift As Short
        Dim strSearchKey As String

        intkey = CShort(e.KeyCode)
        ' Integer division by &H10000 shifts the modifier bits (Shift, Ctrl, Alt) of KeyData down
        ' into a small number.
        intshift = CShort(e.KeyData \ &H10000)
        ' Key code 13 is Enter. The search runs only when the find box has focus, so Enter
        ' elsewhere in the form does nothing here.
        If intkey = 13 And txtFind.Focused Then
            strSearchKey = txtFind.Text.Trim
            SearchData(strSearchKey, dgvReportViewer)
        End If
    End Sub
    Private Sub frmReportViewer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GObj_DataHandler.CheckDb("ViewReport")
        Me.SelectComboBox.SelectedItem = "Show All"
        InitializeDataGridView(dgvReportViewer, True)
        Me.FromDatePicker.Value = Date.Now.ToShortDateString
        Me.ToDatePicker.Value = Date.Now.ToShortDateString
        ' Runs after the pickers are set to today, so whenever the history table has rows, its
        ' dates replace today's.
        initializedate()
        mGlob.SetToolBarButtonsImage(tbrTools, My.Forms.MainForm.img16by16)
        isload = True
        Me.txtStatus.Text = "Loading data..."
        Me.StatusPanel.Visible = False
        dgvReportViewer.Columns.Clear()
        ' Counts one more open report window in the shared helper counter.
        ReportHelpers.GI_ActiveWindows = ReportHelpers.GI_ActiveWindows + 1

        'To Manage the Size of the Form according to the Screen Resolution
        If My.Forms.MainForm.tmrAction.Enabled = True Then
            ' The form takes five sixths of the main form's client width. For example, 1200 pixels
            ' wide gives 1200 - 200 = 1000.
            Me.Width = (My.Forms.MainForm.DisplayRectangle.Width - (My.Forms.MainForm.DisplayRectangle.Width / 6))
        Else
            Me.Width = (My.Forms.MainForm.DisplayRectangle.Width - (My.Forms.MainForm.DisplayRectangle.Width / 6))
        End If
        ' The height is two thirds of the main form's client height. For example, 900 pixels gives
        ' 900 - 300 = 600.
        Me.Height = My.Forms.MainForm.DisplayRectangle.Height - (My.Forms.MainForm.DisplayRectangle.Height / 3)

        dgvReportViewer.Focus()
    End Sub

    ''
    '' Toolbar event
    ''
    Private Sub tbrTools_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles refreshex.Click, favorites.Click, exportplus.Click, printplus.Click, preview.Click, print.Click, export.Click, customize.Click, filter.Click, email.Click
        Dim data As ToolStripItem
        Dim dbflag As Boolean
        data = CType(sender, ToolStripItem)

        ' Any runtime error jumps to Err_Handler, which logs it and resumes at Cleanup, so the
        ' backend setting is still restored.
        On Error GoTo Err_Handler
        Dim Isvssevaluationmode As Boolean = False
        Dim ReportFromDate As String = String.Empty
        Dim ReportToDate As String = String.Empty
        Dim ExportFromDate As DateTime
        Dim ExportToDate As DateTime
        Dim rowcount As Integer = 0
        rowcount = dgvReportViewer.RowCount

        ExportFromDate = FromDatePicker.Value
        ReportFromDate = ExportFromDate.ToShortDateString
        ExportToDate = ToDatePicker.Value
        ReportToDate = ExportToDate.ToShortDateString

        ' Remembers whether the shared backend was SQL Server before it is forced to MSAccess
        ' below. The flag lets the original setting be put back afterwards.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            dbflag = True
        End If

        ' Every toolbar action runs with the shared backend set to MSAccess, because the history
        ' lives in the ViewReport database opened by name.
        ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
        If mGlob.gFennodexEvalType = mGlob.FENNODEXEvalType.Evaluation Then Isvssevaluationmode = True Else Isvssevaluationmode = False

        Select Case data.Name
            Case "refreshex"
                dgvReportViewer.Columns.Clear()
                ' Refresh clears the columns and reruns the full collection through the progress
                ' dialog, the same as Show History.
                Collect(True)

            Case "export"
                m_viewreportheadername = "Change History"

                Dim objReport As Pelvera.ReportServices.Main = Nothing
                Dim objExportSession As Object = Nothing
                Dim dictionarval As Dictionary(Of String, String) = Nothing
                Dim Totalunitsleft As Long

                dictionarval = New Dictionary(Of String, String)()
                dictionarval.Add("Report Name", m_viewreportheadername)
                If Not String.IsNullOrEmpty(ReportDate) Then
                    dictionarval.Add("Generated on", ReportDate)
                End If

                Dim LicenseType As String = ""
                If (String.Equals(NTFSSecurityManagementSuiteCommon.mVariables.gstrManagerModuleTotalUnits, "Unlimited", StringComparison.InvariantCultureIgnoreCase) = True) Then
                    ' A units value of "Unlimited" (in any letter case) is passed on as -1. Any
                    ' other value is converted implicitly from the string to Long.
                    Totalunitsleft = -1
                    LicenseType = NTFSSecurityManagementSuiteCommon.mGlob.gstrManagerLicenseType
                Else
                    Totalunitsleft = NTFSSecurityManagementSuiteCommon.mVariables.gstrManagerModuleTotalUnits
                    LicenseType = NTFSSecurityManagementSuiteCommon.mGlob.gstrManagerLicenseType

                End If

                objReport = New Pelvera.ReportServices.Main("NTFS Security Manager", "NTFS Security Manager", "3.1.0", NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("", True), NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True), Isvssevaluationmode, "Change History", "", objExportSession, dictionarval, Totalunitsleft, "HTML", False, 0, LicenseType, False)

                ' Exports the result of the stored strQuery against the ViewReport database. If no
                ' collection has run yet, strQuery is still unset.
                objReport.ExportReportsInteractivewithMDB(objExportSession, GObj_DataHandler.DbName("ViewReport"), strQuery, False, Nothing, "", Nothing, Nothing, Nothing, False, Nothing, "", Nothing)
                objReport.EndCustomExportprocess(objExportSession, "")
                objExportSession = Nothing
                objReport = Nothing
                dictionarval = Nothing

            ' These toolbar items are wired to this handler but do nothing for this window.
            Case "preview", "print", "filter", "customize", "exportplus", "printplus", "favorites"

            Case "email"
                m_viewreportheadername = "Change History"
                Dim myds As New System.Data.DataTable

                ' Email uses the stored query, the picker dates as short date strings, the chosen
                ' task filter and the generation time of the last load.
                EmailReportViewerDataEXForPermissionChangeData(Me, strQuery, GObj_DataHandler.DbName("ViewReport"), ReportFromDate, ReportToDate, SelectComboBox.Text, Me.m_viewmode, "Nothing", "Nothing", False, True, ReportDate)

        End Select

        If dbflag Then ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
Cleanup:
        data = Nothing
        ' Reached after a normal finish and after an error, so the SQL Server setting is put back
        ' on both paths.
        If dbflag Then ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
        Exit Sub
Err_Handler:
        Call WriteToLog(Err.Number, Err.Description, "frmEvents", "tbrTools_ButtonClick")
        Resume Cleanup
    End Sub


    Private Sub find_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles find.Click
        Dim strSearchKey As String
        strSearchKey = txtFind.Text.Trim
        SearchData(strSearchKey, dgvReportViewer)
    End Sub
    Private Sub dgvReportViewer_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles dgvReportViewer.CellPainting
        ' Column 0 is always passed to the grid enhancer's merge routine. Column 1 is passed
        ' separately only while the global second-sort flag is set, and then all columns from 1
        ' upward are passed.
        App.GridViews.GridViewEnhancer.MergeSelectedRow(sender, 0, e)
        If (gblnSortColumn2 = True) Then
            App.GridViews.GridViewEnhancer.MergeSelectedRow(sender, 1, e)
        End If
        For iIndex As Integer = 1 To dgvReportViewer.ColumnCount
            App.GridViews.GridViewEnhancer.MergeSelectedRow(sender, iIndex, e)
        Next
        ' Runs on every cell paint. It makes the last column fill the remaining width, but never
        ' narrower than 200 pixels.
        dgvReportViewer.Columns(dgvReportViewer.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        dgvReportViewer.Columns(dgvReportViewer.Columns.Count - 1).MinimumWidth = 200
    End Sub
    Private Sub dgvReportViewer_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgvReportViewer.MouseDown
        If e.Button = MouseButtons.Right Then
            dgvReportViewer.Focus()
            ' A right-click sets up the main form's shared context menu for a grid and shows it at
            ' the mouse position inside the grid.
            SetMenuFor("Grid", 0, 0)
            dgvReportViewer.ContextMenuStrip = My.Forms.MainForm.mnuContextMenu
            dgvReportViewer.ContextMenuStrip.Show(dgvReportViewer, New Point(e.X, e.Y))
            dgvReportViewer.ContextMenuStrip.Close()
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Starts a collection run. It stores the refresh flag, then shows a modal progress dialog
    ''' controller that gets this form as its data collector object. ShowDialog blocks until that
    ''' dialog closes.
    ''' </summary>
    Public Sub Collect(Optional ByVal blnRefresh As Boolean = False)
        isReferesh = blnRefresh
        Dim progressDialogObject As Object = New ProgressDialog
        objProcessingDlg = New ProgressDialogController
        objProcessingDlg.ProgressDialog = progressDialogObject
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowDialog()

    End Sub
    ''' <summary>
    ''' When passed True, puts the status panel over the grid at the grid's position and clears the
    ''' status texts. It also clears the main form's cancelled state if its warning label is
    ''' showing. When passed False, it hides the panel.
    ''' </summary>
    Private Sub showFrame(ByVal result As Boolean)
        If result Then
            StatusPanel.Visible = True
            txtStatusTitle.Text = " Generating central access policies change history.. " & vbNewLine & "This may take several minutes to complete. Please wait..."
            Me.StatusPanel.BringToFront()
            Me.StatusPanel.Location = dgvReportViewer.Location
            txtStatus.Text = ""
            txtCurrentlyProcessedFolderName.Text = ""
            FraDescription.Visible = False
            ' Virtual mode is turned off because the grid is bound to a DataView below rather than
            ' supplied with rows on demand.
            dgvReportViewer.VirtualMode = False

            Me.Refresh()
            Me.StatusPanel.BringToFront()
            If My.Forms.MainForm.WarningLabel.Visible = True Then
                My.Forms.MainForm.SetCancelled(False)
            End If
        Else
            Me.StatusPanel.Visible = False
            Me.StatusPanel.SendToBack()
        End If
    End Sub
    Public Sub CollectReport(Optional ByVal blnRefresh As Boolean = False)
        ' With Resume Next, any failing step, including ADODB calls and field reads, simply
        ' continues with the next statement instead of ending the run.
        On Error Resume Next
        Dim objEndDate As Date
        Dim strStartDate As String
        Dim strEndDate As String
        showFrame(True)
        strQuery = ""
        strEndDate = ToDatePicker.Value.Date.ToString("G", CultureInfo.InvariantCulture)
        ' The upper bound is midnight at the start of the day after the To date, so every entry on
        ' the To date is included. For example, a To date with any time of day becomes the
        ' following day at 00:00:00.
        objEndDate = ToDatePicker.Value.Date.AddDays(1)
        ' The invariant "G" format gives month/day/year with 24-hour time, which is the order the
        ' #...# date literals in the Access queries are read in.
        strEndDate = objEndDate.ToString("G", CultureInfo.InvariantCulture)

        strStartDate = FromDatePicker.Value.Date.ToString("G", CultureInfo.InvariantCulture)

        Me.Fromdate = FromDatePicker.Value.Date.ToString("G", CultureInfo.InvariantCulture)
        Me.Todate = ToDatePicker.Value.Date.ToString("G", CultureInfo.InvariantCulture)
        Viewmode = SelectComboBox.Text
        On Error Resume Next
        Dim oConnection3 As Object
        Dim blnConnection3 As Boolean
        Dim rs_Object As Object
        Dim rs_Result As Boolean
        Dim strTemp As String = String.Empty
        Dim con As DataColumn
        Dim row As DataRow
        blnConnection3 = False
        InitializeDataGridView(dgvReportViewer, True)
        dsreport.Tables.Clear()
        strTemp = objProcessingDlg.GetHiddenTextBoxText
        ' The progress dialog marks a cancel by putting text that starts with "C" in a hidden text
        ' box. This is checked before work starts, after connecting, on each row and after
        ' loading.
        If VB.Left(strTemp, 1) = "C" Then
            StatusLabel.Text = "Status: Canceled"
            txtStatus.Text = "Canceling..."
            DataNotFound()
            Exit Sub
        End If
        ' Builds a six-column table whose names are the grid headers. The "Selected Options"
        ' column is filled from the recordset's "Action Performed" field.
        Dim reporttable As New DataTable("Report")
        con = New DataColumn
        con.ColumnName = "Task Name"
        con.DataType = System.Type.GetType("System.String")
        reporttable.Columns.Add(con)

        con = New DataColumn
        con.ColumnName = "Date and Time"
        con.DataType = System.Type.GetType("System.DateTime")
        reporttable.Columns.Add(con)

        con = New DataColumn
        con.ColumnName = "Share Path"
        con.DataType = System.Type.GetType("System.String")
        reporttable.Columns.Add(con)

        con = New DataColumn
        con.ColumnName = "Policy Name"
        con.DataType = System.Type.GetType("System.String")
        reporttable.Columns.Add(con)

        con = New DataColumn
        con.ColumnName = "Selected Options"
        con.DataType = System.Type.GetType("System.String")
        reporttable.Columns.Add(con)

        con = New DataColumn
        con.ColumnName = "Task Status"
        con.DataType = System.Type.GetType("System.String")
        reporttable.Columns.Add(con)
        oConnection3 = CreateObject("ADODB.Connection")
        blnConnection3 = mGlob.OpenConnection(oConnection3, GObj_DataHandler.DbName("ViewReport"))
        strTemp = objProcessingDlg.GetHiddenTextBoxText

        If VB.Left(strTemp, 1) = "C" Then
            StatusLabel.Text = "Status: Canceled"
            txtStatus.Text = "Canceling..."
            DataNotFound()
            ' A cancel after the connection opened closes the connection before leaving.
            If blnConnection3 Then mGlob.CloseConnection(oConnection3)
            Exit Sub
        End If

        If blnConnection3 Then
            rs_Object = CreateObject("ADODB.Recordset")
            ' "Show All" and any unrecognised combo text both query the whole date range. "Apply
            ' CAP" and "Revoke CAP" also require TaskName to start with the matching bracketed
            ' prefix, since % is the wildcard. Rows are returned newest first.
            If (SelectComboBox.Text = "Show All") Then
                strQuery = "Select * from [tblCAPHistory] Where Date >=#" & strStartDate & "# And Date <=#" & strEndDate & "# ORDER BY Date DESC"

                rs_Result = mGlob.OpenRecordSet(rs_Object, strQuery, oConnection3, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
            ElseIf (SelectComboBox.Text = "Apply CAP") Then
                strQuery = "Select * from [tblCAPHistory] Where Date >=#" & strStartDate & "# And Date <=#" & strEndDate & "# And TaskName like '<Apply Central Access Policy>%' ORDER BY Date DESC"
                rs_Result = mGlob.OpenRecordSet(rs_Object, strQuery, oConnection3, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
            ElseIf (SelectComboBox.Text = "Revoke CAP") Then
                strQuery = "Select * from [tblCAPHistory] Where Date >=#" & strStartDate & "# And Date <=#" & strEndDate & "# And TaskName like '<Revoke Central Access Policy>%' ORDER BY Date DESC"
                rs_Result = mGlob.OpenRecordSet(rs_Object, strQuery, oConnection3, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
            Else
                strQuery = "Select * from [tblCAPHistory] Where Date >=#" & strStartDate & "# And Date <=#" & strEndDate & "# ORDER BY Date DESC"
                rs_Result = mGlob.OpenRecordSet(rs_Object, strQuery, oConnection3, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
            End If

            If rs_Result Then
                ' Copies each record into the table. A cancel stops the loop, but the rows read so
                ' far are still added and shown.
                While Not rs_Object.EOF
                    strTemp = objProcessingDlg.GetHiddenTextBoxText
                    If VB.Left(strTemp, 1) = "C" Then
                        StatusLabel.Text = "Status: Canceled"
                        txtStatus.Text = "Canceling..."
                        Exit While
                    End If
                    row = reporttable.NewRow()
                    row("Task Name") = rs_Object("TaskName").Value
                    row("Date and Time") = rs_Object("Date").Value
                    ' Shows the date of the record being copied in the progress dialog as progress
                    ' feedback.
                    objProcessingDlg.CurrentlyProcessingForChangeReport(rs_Object("Date").Value.ToString)

                    row("Share Path") = rs_Object("Share Path").Value
                    row("Policy Name") = rs_Object("Policy Name").Value
                    row("Selected Options") = rs_Object("Action Performed").Value
                    row("Task Status") = rs_Object("Task Status").Value

                    reporttable.Rows.Add(row)
                    rs_Object.MoveNext()
                End While
                dsreport.Tables.Add(reporttable)

                objProcessingDlg.LoadChangeHistory()

                txtStatus.Text = "Loading Data..."
                objProcessingDlg.ShowCancelButton(False)
                If SelectComboBox.Text = "Show All" Then
                    ' The grid is bound to the table's default view, so filters set on that view
                    ' change what the grid shows without a requery.
                    dgvReportViewer.DataSource = dsreport.Tables(0).DefaultView
                    dsreport.Tables(0).DefaultView.RowFilter = "Date and Time >=#" & strStartDate & "# And Date and Time <=#" & strEndDate & "# ORDER BY Date and Time DESC"
                ElseIf SelectComboBox.Text = "Apply CAP" Then
                    dgvReportViewer.DataSource = dsreport.Tables(0).DefaultView
                    dsreport.Tables(0).DefaultView.RowFilter = "Date and Time >=#" & strStartDate & "# And Date and Time <=#" & strEndDate & "# And Task Name like '<Apply Central Access Policy>%' ORDER BY Date and Time DESC"
                ElseIf SelectComboBox.Text = "Revoke CAP" Then
                    dgvReportViewer.DataSource = dsreport.Tables(0).DefaultView
                    dsreport.Tables(0).DefaultView.RowFilter = "Date and Time >=#" & strStartDate & "# And Date and Time <=#" & strEndDate & "# And Task Name like '<Revoke Central Access Policy>%' ORDER BY Date and Time DESC"
                End If
                ' Captured after the data is bound. The format is day, abbreviated month and year,
                ' followed by 12-hour time with AM/PM. Export, email and the Generated label all
                ' use this value.
                m_reportdate = Date.Now.ToString("dd MMM, yyyy hh:mm:ss tt")

                strTemp = objProcessingDlg.GetHiddenTextBoxText
                If VB.Left(strTemp, 1) = "C" Then
                    StatusLabel.Text = "Status: Canceled"
                Else
                    StatusLabel.Text = "Status: Success"
                End If

                GeneratedLabel.Text = "Generated on: " & ReportDate

                If dgvReportViewer.RowCount >= 1 Then
                    My.Forms.MainForm.SetDataAvailable(False)
                End If

                ' With at least one row, the grid is shown and export and email are enabled. With
                ' none, the description frame takes the grid's place and both are disabled.
                If (dgvReportViewer.RowCount >= 1) Then
                    dgvReportViewer.Visible = True
                    FraDescription.Visible = False
                    StatusPanel.Visible = False
                    MenuEnabled(True)
                Else
                    dgvReportViewer.Visible = False
                    FraDescription.Visible = True
                    StatusPanel.Visible = False
                    FraDescription.Location = dgvReportViewer.Location
                    MenuEnabled(False)
                End If

                If dgvReportViewer.Rows.Count = 0 Then
                    txtStatusTitle.Text = " "
                    dgvReportViewer.Columns.Clear()
                    txtCurrentlyProcessedFolderName.Text = ""
                    txtStatus.Text = "No Data Found"
                End If

                mGlob.CloseRecordset(rs_Object, True)
            End If

            mGlob.CloseConnection(oConnection3)
        End If
        ' Also covers a failed connection or recordset, when nothing was bound, so the window
        ' always ends showing either data or the no-data frame.
        If dgvReportViewer.Rows.Count = 0 Then
            DataNotFound()
        End If
        dgvReportViewer.Focus()
    End Sub
    ''' <summary>
    ''' Shows the empty-result state: hides the grid, puts the description frame where the grid was,
    ''' disables export and email, and sets the status to "No Data Found".
    ''' </summary>
    Private Sub DataNotFound()
        dgvReportViewer.Visible = False
        FraDescription.Visible = True
        StatusPanel.Visible = False
        FraDescription.Location = dgvReportViewer.Location
        MenuEnabled(False)
        txtStatusTitle.Text = " "
        dgvReportViewer.Columns.Clear()
        txtCurrentlyProcessedFolderName.Text = ""
        txtStatus.Text = "No Data Found"
    End Sub

    ''' <summary>
    ''' Sets up the progress dialog (no progress bar, cancel enabled, title and status text), runs
    ''' CollectReport with the stored refresh flag, then closes the dialog and repaints the grid.
    ''' </summary>
    Public Sub Prepare()
        objProcessingDlg.ShowProgressBar(False)
        objProcessingDlg.ShowCancelButton(True)
        'To Set the Report Title for the object Being Collected.
        objProcessingDlg.SetTitle("Generating central access policies change history...")
        objProcessingDlg.StatusForPermissionChangeReport()
        CollectReport(isReferesh)

        objProcessingDlg.CloseDialog()
        dgvReportViewer.Refresh()
    End Sub
    ''' <summary>
    ''' Only export and email depend on having data; the other toolbar items are left unchanged.
    ''' </summary>
    Private Sub MenuEnabled(ByVal result As Boolean)
        If result Then
            export.Enabled = True
            email.Enabled = True
        Else
            export.Enabled = False
            email.Enabled = False
        End If


    End Sub
    Private Sub txtStatus_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStatus.TextChanged
        txtStatus.Refresh()
        ' Repaints the status box and lets pending window messages run, so each new status text
        ' appears while collection is still in progress.
        Application.DoEvents()
    End Sub
    Private Sub txtStatus_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStatus.Enter
        txtStatus.Refresh()
    End Sub
    Private Sub txtCurrentlyProcessedFolderName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCurrentlyProcessedFolderName.TextChanged
        txtCurrentlyProcessedFolderName.Refresh()
        Application.DoEvents()
    End Sub
    Private Sub txtCurrentlyProcessedFolderName_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCurrentlyProcessedFolderName.Enter
        txtCurrentlyProcessedFolderName.Refresh()
    End Sub

    ''' <summary>
    ''' Joins the grid's header texts with commas. Each header is wrapped in square brackets unless
    ''' blnExportToExcel is set. For example, headers "Task Name" and "Date and Time" give "[Task
    ''' Name],[Date and Time]", or "Task Name,Date and Time" for Excel. A grid with no columns
    ''' returns Nothing.
    ''' </summary>
    Private Function GetHeaderColumn(ByRef objsourcegrid As DataGridView, Optional ByVal blnExportToExcel As Boolean = False) As String
        Dim columnposition As Int16
        Dim retvalue As String = Nothing
        Dim headerColumn As String = Nothing

        If objsourcegrid.ColumnCount > 0 Then
            If blnExportToExcel = False Then
                headerColumn += "[" & objsourcegrid.Columns(0).HeaderText & "]"
                For columnposition = 1 To objsourcegrid.ColumnCount - 1
                    headerColumn = headerColumn & ",[" & objsourcegrid.Columns(columnposition).HeaderText & "]"
                Next
            Else
                headerColumn += objsourcegrid.Columns(0).HeaderText
                For columnposition = 1 To objsourcegrid.ColumnCount - 1
                    headerColumn = headerColumn & "," & objsourcegrid.Columns(columnposition).HeaderText
                Next
            End If

        End If
        retvalue = headerColumn
        Return retvalue
    End Function
    ''' <summary>
    ''' Sets the pickers from the stored history. To becomes the newest entry's date. From becomes
    ''' 30 days before that, unless that day is on or before the oldest entry, in which case From
    ''' becomes the oldest entry's date. If the dates could not be read, both pickers are set to
    ''' now.
    ''' </summary>
    Public Sub initializedate()
        On Error Resume Next
        Dim oConnection2 As Object
        Dim oDbRs As Object
        Dim comboitem As String = String.Empty
        Dim reporttable As DataTable
        Dim con As DataColumn
        Dim row As DataRow
        Dim strTemp As String = String.Empty
        Dim blnConnection2 As Boolean = False
        Dim blnReturn As Boolean = False
        Dim startdate As Date
        Dim enddate As Date
        Dim todate As Date
        Dim strsql As String = String.Empty
        ' Clears dsreport so the date table is Tables(0) below, replacing any earlier report
        ' table.
        dsreport.Tables.Clear()
        reporttable = New DataTable("Report")

        con = New DataColumn
        con.ColumnName = "Date and Time"
        con.DataType = System.Type.GetType("System.Date ")
        reporttable.Columns.Add(con)
        oConnection2 = CreateObject("ADODB.Connection")
        blnConnection2 = mGlob.OpenConnection(oConnection2, GObj_DataHandler.DbName("ViewReport"))
        If blnConnection2 Then
            oDbRs = CreateObject("ADODB.Recordset")

            ' Sorting ascending by date puts the oldest entry in the first row and the newest in
            ' the last, which the reads below depend on.
            strsql = "Select Date from [tblCAPHistory] ORDER BY Date"
            blnReturn = mGlob.OpenRecordSet(oDbRs, strsql, oConnection2, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
            If blnReturn Then

                While Not oDbRs.EOF

                    row = reporttable.NewRow()
                    row("Date and Time") = oDbRs("Date").Value
                    reporttable.Rows.Add(row)

                    oDbRs.MoveNext()
                End While
                dsreport.Tables.Add(reporttable)

                dsreport.Tables(0).DefaultView.RowFilter = "ORDER BY Date and Time"

                Dim endcnt As Integer
                endcnt = dsreport.Tables(0).Rows.Count

                todate = CDate(dsreport.Tables(0).Rows.Item(endcnt - 1).Item(0).ToString)

                startdate = CDate(dsreport.Tables(0).Rows.Item(0).Item(0).ToString)
                If Not ISEmpty(startdate) Then
                    ' Example: if the newest entry is 45 days after the oldest, From is set 30
                    ' days before the newest. If the newest is only 20 days after, the 30-day
                    ' point falls before the oldest entry, so From is set to the oldest entry's
                    ' date.
                    enddate = todate.AddDays(-30)
                    If enddate > startdate Then
                        enddate = todate.AddDays(-30)
                    ElseIf enddate = startdate Then
                        enddate = CDate(dsreport.Tables(0).Rows.Item(0).Item(0).ToString)
                    ElseIf enddate < startdate Then
                        enddate = CDate(dsreport.Tables(0).Rows.Item(0).Item(0).ToString)
                    End If

                    Me.FromDatePicker.Value = enddate
                Else
                    Me.FromDatePicker.Value = Date.Now.ToString("G", CultureInfo.InvariantCulture)
                End If

                If Not ISEmpty(todate) Then
                    Me.ToDatePicker.Value = todate
                Else
                    Me.ToDatePicker.Value = Date.Now.ToString("G", CultureInfo.InvariantCulture)
                End If

                mGlob.CloseRecordset(oDbRs, True)
            Else
                Me.FromDatePicker.Value = Date.Now.ToString("G", CultureInfo.InvariantCulture)
                Me.ToDatePicker.Value = Date.Now.ToString("G", CultureInfo.InvariantCulture)

            End If
            mGlob.CloseConnection(oConnection2)

        End If

    End Sub

    ''' <summary>
    ''' Works only after Load has set isload. A From date later than the To date, compared by date
    ''' part only, shows a warning and the empty state. Otherwise it clears the columns and starts a
    ''' full collection.
    ''' </summary>
    Private Sub btnShowHistory_Click(sender As System.Object, e As System.EventArgs) Handles ShowHistoryButton.Click
        Try
            If isload = True Then
                If CDate(FromDatePicker.Value.Date) > CDate(ToDatePicker.Value.Date) Then
                    MsgBox("'From' date should be less than or equal to 'To' date.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                    Me.dgvReportViewer.Visible = False
                    Me.FraDescription.Visible = True
                    Me.StatusPanel.Visible = False
                    Me.FraDescription.Location = Me.dgvReportViewer.Location
                    MenuEnabled(False)
                    txtStatusTitle.Text = " "
                    dgvReportViewer.Columns.Clear()
                    txtCurrentlyProcessedFolderName.Text = ""
                    txtStatus.Text = "No Data Found"
                Else
                    dgvReportViewer.Columns.Clear()
                    Collect(True)
                End If
            Else
                Exit Sub
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, ConstProductName, "Show History")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Each time the window moves, it makes sure the window is an MDI child of the main form,
    ''' turning the main form into an MDI container first if needed, and then repaints the parent.
    ''' </summary>
    Private Sub frmReportViewer_LocationChanged(sender As Object, e As System.EventArgs) Handles Me.LocationChanged
        If IsNothing(Me.MdiParent) Then
            My.Forms.MainForm.IsMdiContainer = True
            Me.MdiParent = My.Forms.MainForm
        End If
        If Me.MdiParent.IsMdiContainer = False Then
            Me.MdiParent.IsMdiContainer = True
        End If
        Me.MdiParent.Refresh()
    End Sub


End Class
End Namespace
