' Shows the result of comparing NTFS permissions of two shared folders, or of a share against an
' exported file when the report key is Report258, as a shaded grid with export, email and search.
' Collect records the refresh flag, creates a progress dialog controller and hands it this form as
' its data collector before showing the dialog modally. Prepare runs CollectReport with that flag
' and closes the dialog afterwards. CollectReport wires the report collector to the dialog's
' status controls, runs the collection, fills Grd1 from the collector's query and stores that
' query and database name for export and email. CRSelectionInfo must be set before the form loads,
' because Load and CollectReport read it directly.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports
Imports System.IO

Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' Class holds form events, which in turn calls Collect, Prepare etc.
''' </summary>
''' <remarks></remarks>
Public Class frmCompareReports
    ''' <summary>
    ''' Module identifier passed to WriteToLog by the two Catch blocks so that logged errors can be
    ''' traced to this form.
    ''' </summary>
    Const ModuleName As String = "NTFSSecurityManagementSuite-Main-frmCompareReport"
    Public Const PERM_SEPERATOR As String = "#"

#Region "Report_Input"
    ''' <summary>
    ''' Variables to track the user input selected in the Report Inputs tab
    ''' </summary>
    ''' <remarks></remarks>
    Private CRSelectionInfoVar As CompareReportInputs

#End Region

    ''' <summary>
    ''' Data Object used as Collector and Analyser Table
    ''' </summary>
    ''' <remarks></remarks>
    Dim gobjADO As DataTable

#Region "Properties"

    ''' <summary>
    ''' Variable to hold the Database Name, used as inputs for Report Viewer.
    ''' </summary>
    ''' <remarks></remarks>
    Private ReportDBNameVar As String
    ''' <summary>
    ''' Variable to hold the Header Name, used as inputs for Report Viewer.
    ''' </summary>
    ''' <remarks></remarks>
    Private ReportHeaderNameVar As String
    ''' <summary>
    ''' Variable to hold the Report Name, used as inputs for Report Viewer.
    ''' </summary>
    ''' <remarks></remarks>
    Private ReportNameVar As String
    ''' <summary>
    ''' Variable to set the Generated Date.
    ''' </summary>
    ''' <remarks></remarks>

    Private ReportDateVar As String
    ''' <summary>
    ''' Variable to set the SQL query, used as inputs for Report Viewer.
    ''' </summary>
    ''' <remarks></remarks>
    Private ReportViewerSQLQueryVar As String
    ''' <summary>
    ''' Variable to get base compare filename.
    ''' </summary>
    ''' <remarks></remarks>
    Private strBaseName As String
    ''' <summary>
    '''  Variable to get compare filename.
    ''' </summary>
    ''' <remarks></remarks>
    Private strCompareName As String
    ''' <summary>
    '''  Variable to get  Base folder Sharename.
    ''' </summary>
    ''' <remarks></remarks>
    Private strBaseShareName As String
    ''' <summary>
    '''  Variable to get compare shared folder name.
    ''' </summary>
    ''' <remarks></remarks>
    Private strCompareShareName As String
    ''' <summary>
    ''' Variable to set the Compare report file name. 
    ''' </summary>
    ''' <remarks></remarks>
    Private ComparedFilesVar As String
#End Region


#Region "Variable"

    ''' <summary>
    ''' Property to set the Report Name
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ReportName As String
        Set(value As String)
            ReportNameVar = value
        End Set

        Get

            Return (ReportNameVar)
        End Get
    End Property
    ''' <summary>
    '''Property to set the Report date
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ReportDate As String
        Set(value As String)
            ReportDateVar = value
        End Set

        Get

            Return (ReportDateVar)
        End Get
    End Property
    ''' <summary>
    ''' Variable to check whether its refresh or not.
    ''' </summary>
    ''' <remarks></remarks>
    Private isRefereshVar As Boolean = False
    ''' <summary>
    ''' Written by Collect and read back by Prepare, which passes it to CollectReport as the refresh
    ''' argument of the collector.
    ''' </summary>
    Public Property isReferesh As Boolean
        Set(value As Boolean)
            isRefereshVar = value
        End Set

        Get

            Return (isRefereshVar)
        End Get
    End Property


    ''' <summary>
    ''' Property to set Compare Reports Input.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property CRSelectionInfo() As CompareReportInputs
        Set(ByVal value As CompareReportInputs)
            ' Load and CollectReport dereference this without a null check, so it has to be
            ' assigned before the form is shown; its ReportKey decides which collection branch
            ' runs.
            CRSelectionInfoVar = value
        End Set

        Get

            Return (CRSelectionInfoVar)
        End Get
    End Property
    ''' <summary>
    ''' Property to set Report viewer SQL Query.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ReportViewerSQLQuery As String

        Set(value As String)
            ' Filled by CollectReport with the collector's query, then reused unchanged by the
            ' export and email branches so that they reproduce the same rows the grid shows.
            ReportViewerSQLQueryVar = value

        End Set

        Get
            Return ReportViewerSQLQueryVar
        End Get

    End Property
    ''' <summary>
    ''' Property to set Report DB Name
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ReportDBName As String

        Set(value As String)
            ' Holds the Access database name or the single SQL database name chosen in
            ' CollectReport; export and email use it only on the Access path, while SQL Server
            ' reads the name from the connection manager.
            ReportDBNameVar = value

        End Set

        Get
            Return ReportDBNameVar
        End Get

    End Property
    ''' <summary>
    ''' Property to set Report Header Name
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ReportHeaderName As String

        Set(value As String)
            ReportHeaderNameVar = value

        End Set

        Get
            Return ReportHeaderNameVar
        End Get

    End Property
    ''' <summary>
    ''' Property to get  and set Compare file Name.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ComparedFiles As String

        Set(value As String)
            ' Built in Load as "(base,compare)", for example "(ShareA,ShareB)", and passed as
            ' SourceName to both export and email.
            ComparedFilesVar = value

        End Set

        Get
            Return ComparedFilesVar
        End Get

    End Property
#End Region
    Dim objModName As New ListView
    Dim objModComparename As New ListView
    ''' <summary>
    ''' declare the variables to get the report name and Database Name
    ''' </summary>
    ''' <remarks></remarks>
    Dim strModule_Name As String
    Dim strModulereport_Name As String
    ''' <summary>
    ''' Increment the active window (report name) based on opened forms 
    ''' </summary>
    ''' <remarks></remarks>
    Dim intNoWindows As Integer

    ''' <summary>
    ''' Activated event to attach the data handler
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Private Sub frmCompareReports_Activated(eventSender As Object, eventArgs As EventArgs) Handles Me.Activated

        ' Re-registers this form as the "Comparison" data handler on every activation, so
        ' switching between open report windows points the shared handler back at this one, and
        ' marks the main form's data as unavailable.
        SetDataHandler(Me, "Comparison")
        My.Forms.MainForm.SetDataAvailable(False)

    End Sub


    ''' <summary>
    ''' Key down methods to call find action on hitting Enter key
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Private Sub frmCompareReports_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        '== ENTER KEY? Fire search action manually ==
        If KeyCode = Keys.Enter And txtSearch.Focused Then
            ' Enter in the search box runs the same trimmed search as the search button, so both
            ' paths behave alike.
            SearchData(txtSearch.Text.Trim(), Grd1)
        End If
    End Sub

    ''' <summary>
    ''' Form Load method to Initialize the data
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>

    Private Sub frmCompareReports_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        txtBaseShare.HideSelection = True

        '  Set the Grid Property
        InitializeDataGridView(Grd1, True)
        SetDataHandler(Me, "Comparison")
        ' Report258 compares a share against an exported file rather than a second share, so the
        ' second field's label is changed to match.
        If CRSelectionInfo.ReportKey = "Report258" Then
            lblCompare.Text = "Exported File to compare:"
        End If
        txtBaseShare.Text = CRSelectionInfo.BaseShareName
        txtCompareShare.Text = CRSelectionInfo.CompareShareName

        strBaseShareName = CRSelectionInfo.BaseShareName
        strCompareShareName = CRSelectionInfo.CompareShareName
        ' ComparedFiles is derived from the two share names.
        ComparedFiles = "(" & strBaseShareName & "," & strCompareShareName & ")"
        ReportName = "Compare ACLs"
        ' Clears any columns before collection, so the grid only takes the columns supplied by the
        ' later fill.
        Grd1.ColumnCount = 0
        ''''' Increment the No of Windows
        NtfsSecurityReports.ReportHelpers.GI_ActiveWindows = NtfsSecurityReports.ReportHelpers.GI_ActiveWindows + 1

        If (My.Forms.MainForm.tmrAction.Enabled = True) Then
            ' Both branches set the same width: the parent's display width minus one sixth, e.g.
            ' 1200 gives 1000. This line and the height line assume the form already has a Parent.
            Me.Width = Me.Parent.DisplayRectangle.Width - (Me.Parent.DisplayRectangle.Width / 6)
        Else
            Me.Width = Me.Parent.DisplayRectangle.Width - (Me.Parent.DisplayRectangle.Width / 6)
        End If
        ' Height is the parent's display height minus one third, e.g. 900 gives 600.
        Me.Height = Me.Parent.DisplayRectangle.Height - (Me.Parent.DisplayRectangle.Height / 3)

    End Sub


    ''' <summary>
    ''' Method to collect Permission based Report
    ''' </summary>
    ''' <param name="blnRefresh"></param>
    ''' <remarks></remarks>
    Public Sub CollectReport(Optional ByVal blnRefresh As Boolean = False)


        Dim strDBName As String = String.Empty
        Dim blnOK As Boolean
        Dim strReportFilter As String
        Dim strFilterName As String
        Dim strObjectList As String = String.Empty
        Dim strSelectedText As String
        Dim rptCollector As New NTFSAuditorManager.Reports
        Dim strNewDataSourcePath As String = String.Empty

        strReportFilter = String.Empty
        strFilterName = String.Empty

        ' On SQL Server the shared data handler is tagged with the "CR" table timestamp before the
        ' collector is given that handler.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            GObj_DataHandler.Gstr_TableTimeStamp = "CR"
        End If
        rptCollector.GObj_DataHandler = GObj_DataHandler
        ' Tab name combines a fixed prefix with the report key, e.g. "Reports-Report257".
        GObj_DataHandler.GStr_Tab = "Reports" & "-" & CRSelectionInfo.ReportKey
        ' Puts the status panel over the grid before the long collection starts.
        ShowStausWindow(True)


        ' Passes the progress dialog's window handles so the collector can write the current
        ' report and folder names into the dialog and read its hidden cancel box.
        rptCollector.PermissionsReportStatusWindowHandle = objProcessingDlg.GetReportNameIndicatorHWND
        rptCollector.PermissionsReportFolderNameWindowHandle = objProcessingDlg.GetReportItemIndicatorHWND
        rptCollector.PermissionsReportCancelWindowHandle = objProcessingDlg.GetHiddenTextBoxHWND
        rptCollector.CurrentWindowHandle = Me.Handle.ToString

        ' The status boxes are made visible here, so the visibility checks below pass and the
        ' collector receives the dialog's text controls.
        txtStatus.Visible = True
        txtStatus.Refresh()
        txtCurrentlyProcessedFolderName.Visible = True
        txtCurrentlyProcessedFolderName.Refresh()
        objProcessingDlg.GetReportNameIndicatorTextControl().Refresh()
        objProcessingDlg.GetReportItemIndicatorTextControl().Refresh()

        If (txtStatus.Visible = True) Then
            rptCollector.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl()
        End If

        Dim strReportName As String = String.Empty

        strReportName = CRSelectionInfo.ReportKey

        ' Report257 compares two shares; Report258 differs only in passing CompareExportFile as
        ' the last argument of Collect and in showing the legend later.
        If String.Equals(strReportName, "Report257") Then
            rptCollector.ConnectionMGRObject = NTFSSecurityManagementSuiteCommon.mVariables.gobjConnectionMGR

            If (txtStatus.Visible = True) Then
                rptCollector.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl()
                rptCollector.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl()
            End If
            If (txtCurrentlyProcessedFolderName.Visible = True) Then
                rptCollector.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl()
            End If


            ' Collects with the selected shared folder list and an empty object list; the
            ' collector builds the query that is read back from rptCollector.Query afterwards.
            rptCollector.Collect(CRSelectionInfo.ReportKey, objProcessingDlg.GetCancelDialogHWND, blnRefresh, Nothing, Nothing, Nothing, CRSelectionInfo.SharedFolderList, strObjectList, Nothing, False, Nothing)


            txtCurrentlyProcessedFolderName.Visible = False
            txtStatus.Text = "Loading data..."
            ' Suspends repainting of this form while the grid is filled; LockWindowUpdate(0) below
            ' releases it.
            NtfsSecurityReports.ReportHelpers.LockWindowUpdate(Me.Handle.ToInt32())

            ' Chooses the database name by backend; with neither backend strDBName stays empty.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                strDBName = GObj_DataHandler.DbName("Comparison")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                strDBName = GObj_DataHandler.SingleSQLDbName("Comparison")
            End If

            blnOK = True
            ' The query comes from the collector only after Collect has returned, so this read has
            ' to follow the collection.
            strSelectedText = rptCollector.Query

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' Access and SQL Server need different fill routines, both given the collector's
                ' grid header.
                FillDGrid(GObj_DataHandler.GGrid, strSelectedText, strDBName, rptCollector.GetGridHeader, False, blnOK)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                FillDGridSQL(GObj_DataHandler.GGrid, strSelectedText, strDBName, rptCollector.GetGridHeader, False, blnOK)
            End If

            ReportHelpers.LockWindowUpdate(0)
            ' Saves the query and database name so that later export and email work without
            ' collecting again.
            ReportViewerSQLQuery = strSelectedText
            ReportDBName = strDBName
            txtStatus.Visible = False
            txtCurrentlyProcessedFolderName.Visible = False

        ElseIf String.Equals(strReportName, "Report258") Then
            rptCollector.ConnectionMGRObject = NTFSSecurityManagementSuiteCommon.mVariables.gobjConnectionMGR

            If (txtStatus.Visible = True) Then
                rptCollector.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl()
                rptCollector.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl()
            End If
            If (txtCurrentlyProcessedFolderName.Visible = True) Then
                rptCollector.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl()
            End If

            ' Same steps as the Report257 branch, but the export file to compare is handed to the
            ' collector.
            rptCollector.Collect(CRSelectionInfo.ReportKey, objProcessingDlg.GetCancelDialogHWND, blnRefresh, Nothing, Nothing, Nothing, CRSelectionInfo.SharedFolderList, strObjectList, Nothing, False, CRSelectionInfo.CompareExportFile)
            txtCurrentlyProcessedFolderName.Visible = False
            txtStatus.Text = "Loading data..."
            NtfsSecurityReports.ReportHelpers.LockWindowUpdate(Me.Handle.ToInt32())


            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                strDBName = GObj_DataHandler.DbName("Comparison")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                strDBName = GObj_DataHandler.SingleSQLDbName("Comparison")
            End If

            blnOK = True
            strSelectedText = rptCollector.Query

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                FillDGrid(GObj_DataHandler.GGrid, strSelectedText, strDBName, rptCollector.GetGridHeader, False, blnOK)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                FillDGridSQL(GObj_DataHandler.GGrid, strSelectedText, strDBName, rptCollector.GetGridHeader, False, blnOK)
            End If

            ReportHelpers.LockWindowUpdate(0)
            ReportViewerSQLQuery = strSelectedText
            ReportDBName = strDBName
            txtStatus.Visible = False
            txtCurrentlyProcessedFolderName.Visible = False

        End If

        ' Shading and separator rows are applied only when the fill produced at least one row.
        If Grd1.RowCount >= 1 Then
            My.Forms.MainForm.SetDataAvailable(False)
            ColorDataGridView()

        End If

        ' Any row count of one or more counts as success; zero rows is reported as failed, the
        ' grid is hidden, the description frame takes its place and export, email and search are
        ' disabled.
        If Grd1.RowCount >= 1 Then

            DescriptionLabel.Text = "Generated on:" + DateTime.Now.ToString
            StatusLabel.Text = "Status: Success"
            If CRSelectionInfo.ReportKey = "Report258" Then
                ' The legend is only shown for the export file comparison.
                LegendLabel.Visible = True
            End If

            Grd1.Visible = True
            FraDescription.Visible = False
            StatusPanel.Visible = False
            EnableOptions(True)
        Else
            Grd1.Visible = False
            DescriptionLabel.Text = "Generated on:" + DateTime.Now.ToString
            StatusLabel.Text = "Status: Failed"
            FraDescription.Visible = True
            StatusPanel.Visible = False
            FraDescription.Location = Grd1.Location
            EnableOptions(False)
        End If

    End Sub


    ''' <summary>
    ''' Methods to color the datagrid view using diff color 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ColorDataGridView()
        Dim t As Integer
        Dim r As Integer
        Dim row As DataGridViewRow
        Dim rows As DataGridViewRow
        Dim gridRow As DataGridViewRow
        Dim strperm As String = String.Empty
        Dim perm() As String = Nothing
        Dim c As Integer
        Dim g1 As Integer
        Dim j As Integer
        Dim lastkey As Integer
        Dim i As Integer
        Dim wa As String
        Try
            'Disable the sorting

            For t = 0 To Grd1.Columns.Count - 1
                ' Sorting is turned off so the user cannot reorder the grid and move the separator
                ' rows inserted below away from their groups.
                Grd1.Columns(t).SortMode = DataGridViewColumnSortMode.NotSortable
            Next
            For t = 0 To Grd1.Columns.Count - 1
                ' Rows whose "Color Type" cell is "Yes" get a light gray background. A null cell
                ' throws on ToString; the Catch then logs it and the remaining coloring steps are
                ' skipped.
                If (Grd1.Columns(t).HeaderText = "Color Type") Then
                    For Each row In Grd1.Rows
                        If row.Cells(t).Value.ToString() = "Yes" Then
                            row.DefaultCellStyle.BackColor = Color.LightGray
                        End If
                    Next
                End If
            Next

            For t = 0 To Grd1.Columns.Count - 1
                ' For each "Change Type" value other than "MATCHED" or empty, e.g. "Modified
                ' [Read, Write]", the word and brackets are removed, leaving " Read, Write", which
                ' is split on commas and trimmed to "Read" and "Write".
                If (Grd1.Columns(t).HeaderText = "Change Type") Then

                    For Each rows In Grd1.Rows
                        If rows.Cells(t).Value.ToString() = "MATCHED" Then

                        ElseIf rows.Cells(t).Value.ToString() = "" Then

                        Else
                            strperm = rows.Cells(t).Value.ToString()
                            strperm = strperm.Replace("Modified", "")
                            strperm = strperm.Replace("[", "")
                            strperm = strperm.Replace("]", "")
                            perm = strperm.Split(",")

                            For Each wa In perm
                                wa = wa.Trim()
                                For g1 = 0 To Grd1.Columns.Count - 1
                                    ' When a listed name equals a column header, cells from column
                                    ' 2 to the last column of that row are tinted Linen, so the
                                    ' whole row is marked and not only the matching column.
                                    If (wa = Grd1.Columns(g1).HeaderText) Then
                                        For Each gridRow In Grd1.Rows
                                            For c = 2 To Grd1.Columns.Count - 1
                                                rows.Cells(c).Style.BackColor = Color.Linen
                                            Next
                                        Next
                                    End If

                                Next
                            Next

                        End If

                    Next


                End If

            Next
            ' Inserts a thin black separator wherever column 8 switches between "Yes" and "No".
            ' lastkey marks where the inner scan resumes, and i is advanced inside the scan past
            ' rows that have already been checked.
            lastkey = 0
            For i = 0 To Grd1.Rows.Count - 1
                ' Trace for rows Yes, Yes, No: the scan from 0 moves i and lastkey to 2 over the
                ' two Yes rows, then inserts a separator at index 2, copying columns 0 and 1 from
                ' row 1, giving Yes, Yes, separator, No.
                If Grd1.Rows(i).Cells(8).Value = "Yes" Then
                    For j = lastkey To Grd1.Rows.Count - 1
                        If Grd1.Rows(j).Cells(8).Value = ("No") Then
                            ' The separator copies the first two columns of the row above, so the
                            ' merged cell painting treats it as part of the preceding group. Its
                            ' height of 2 and black fill make it a line.
                            Grd1.Rows.Insert(j, New Object() {})
                            Grd1.Rows(j).Cells(0).Value = Grd1.Rows(j - 1).Cells(0).Value
                            Grd1.Rows(j).Cells(1).Value = Grd1.Rows(j - 1).Cells(1).Value
                            Grd1.Rows(j).Height = 2
                            Grd1.Rows(j).DefaultCellStyle.BackColor = Color.Black
                            Exit For
                        Else
                            i = i + 1
                            lastkey = i
                        End If
                    Next
                ElseIf Grd1.Rows(i).Cells(8).Value = "No" Then
                    ' Mirror case starting from a "No" row: the scan moves forward until the first
                    ' "Yes" and inserts the separator before it.
                    For r = lastkey To Grd1.Rows.Count - 1
                        If Grd1.Rows(r).Cells(8).Value = "Yes" Then
                            Grd1.Rows.Insert(r, New Object() {})
                            Grd1.Rows(r).Cells(0).Value = Grd1.Rows(r - 1).Cells(0).Value
                            Grd1.Rows(r).Cells(1).Value = Grd1.Rows(r - 1).Cells(1).Value
                            Grd1.Rows(r).Height = 2
                            Grd1.Rows(r).DefaultCellStyle.BackColor = Color.Black
                            Exit For
                        Else
                            i = i + 1
                            lastkey = i
                        End If
                    Next
                End If
            Next
            ' The "Color Type" column is hidden only after it has served both the shading and the
            ' separator passes.
            For t = 0 To Grd1.Columns.Count - 1
                If (Grd1.Columns(t).HeaderText = "Color Type") Then
                    Grd1.Columns(t).Visible = False
                End If
            Next

        Catch exp As Exception
            ' Any failure in the coloring passes is logged with this method's name and does not
            ' reach CollectReport.
            WriteToLog(Err.Number, exp.Message, ModuleName, "ColorDataGridView")
        End Try
    End Sub
    ''' <summary>
    ''' Method to prepare the report data
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Prepare()

        ' No progress bar is shown because the collection reports by text; the cancel button stays
        ' available.
        objProcessingDlg.ShowProgressBar(False)
        objProcessingDlg.ShowCancelButton(True)
        objProcessingDlg.SetTitle("Collecting data...")

        Dim strReportName As String = String.Empty

        strReportName = CRSelectionInfo.ReportKey

        ' Runs the whole collection and grid fill with the refresh flag that Collect stored.
        CollectReport(isReferesh)
        ' The dialog is closed only after CollectReport returns, so it stays up for the whole
        ' collection and fill.
        objProcessingDlg.CloseDialog()
        Grd1.Refresh()

    End Sub
    ''' <summary>
    ''' Method to Show Status window
    ''' </summary>
    ''' <param name="blnShow"></param>
    ''' <remarks></remarks>
    Private Sub ShowStausWindow(ByVal blnShow As Boolean)

        If (blnShow = True) Then

            StatusPanel.Visible = True
            ' Shows the report name set in Load, e.g. "Generating report 'Compare ACLs'." followed
            ' by a wait notice on a new line.
            txtStatusTitle.Text = "Generating report '" & ReportName & "'." & vbCrLf & "This may take several minutes to complete. Please wait..."
            StatusPanel.BringToFront()
            ' The panel is moved onto the grid's position so that it covers the grid while data is
            ' collected.
            StatusPanel.Location = Grd1.Location
            txtStatus.Text = ""
            txtCurrentlyProcessedFolderName.Text = ""
            ' The grid is taken out of virtual mode before it is filled.
            Grd1.VirtualMode = False

            ' Forces a paint so that the panel appears before the blocking collection starts.
            Me.Refresh()
            StatusPanel.BringToFront()
            ' Clears the main form's cancelled state when its warning label is showing, so that an
            ' earlier cancel does not affect the new run.
            If My.Forms.MainForm.WarningLabel.Visible = True Then
                My.Forms.MainForm.SetCancelled(False)
            End If

        Else
            ' Hides the panel and sends it behind the grid.
            StatusPanel.Visible = False
            StatusPanel.SendToBack()
        End If

    End Sub
    ''' <summary>
    ''' Holds a object variable to the progress dialog used to show progress of Collect and Display actions.
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents objProcessingDlg As ProgressDialogController

    ''' <summary>
    ''' Method to initiate the report generation process
    ''' </summary>
    ''' <param name="blnRefresh"></param>
    ''' <remarks></remarks>
    Public Sub Collect(Optional ByVal blnRefresh As Boolean = False)
        ' Stored for Prepare, which reads it while the dialog is running.
        isReferesh = blnRefresh
        Dim objDialog As Object
        objDialog = New ProgressDialog
        objProcessingDlg = New ProgressDialogController
        ' The dialog and the collector must be attached to the controller before ShowDialog. Each
        ' call builds a new controller, replacing the previous one.
        objProcessingDlg.ProgressDialog = objDialog
        objProcessingDlg.DataCollectorObject = Me
        ' Shows the progress dialog modally, so Collect does not return until that dialog closes.
        objProcessingDlg.ShowDialog()
    End Sub
    ''' <summary>
    ''' Methods to enable/disbale search anf filter search
    ''' </summary>
    ''' <param name="blEnabled"></param>
    ''' <remarks></remarks>
    Private Sub EnableOptions(ByVal blEnabled As Boolean)
        ' The refresh button is not toggled here, so a new collection can still be started after a
        ' failed run.
        If blEnabled = True Then
            ExportButton.Enabled = True
            EmailButton.Enabled = True

            txtSearch.Enabled = True
            SearchButton.Enabled = True
            FindLabel.Enabled = True

        Else
            ExportButton.Enabled = False
            EmailButton.Enabled = False

            txtSearch.Enabled = False
            SearchButton.Enabled = False
            FindLabel.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Method to call find action on clicking search icon 
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Private Sub search_Click(eventSender As Object, eventArgs As EventArgs) Handles SearchButton.Click

        ' Searches the grid for the trimmed text, the same as pressing Enter in the search box.
        SearchData(txtSearch.Text.Trim(), Grd1)
    End Sub


    ''' <summary>
    ''' Methods to perform common tool stripbuttons click events
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Private Sub tbrTools_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles EmailButton.Click, ExportButton.Click, RefreshButton.Click

        ' All three handled buttons are ToolStripItems; their Name property selects the action
        ' below.
        Dim ClickedItem As ToolStripItem = CType(eventSender, ToolStripItem)

        Dim expinputs As ExportSettingsInfo
        expinputs = New ExportSettingsInfo

        ' These module globals are read by the SQL Server email calls; the Access email calls pass
        ' the same values as literals.
        gstrCurrentModuleName = "NTFS Security Auditor"
        gstrCurrentModuleShortName = "NTFSSecurityAuditor"
        gstrCurrentModuleVersion = "4.1.0"
        Dim strDefaultFileName As String = String.Empty

        ' Keeps only the last path segment of each share, e.g. "C:\Data\Finance" gives "Finance".
        strBaseName = Path.GetFileName(txtBaseShare.Text)
        strCompareName = Path.GetFileName(txtCompareShare.Text)

        ' A clicked item whose Name is none of "refreshex", "export" or "email" does nothing.
        Select Case ClickedItem.Name
            Case "refreshex"

                ' Reopens the progress dialog and reruns the full collection with the refresh flag
                ' False.
                Call Collect(False)

            Case "export"

                ' The header name is only set when exporting.
                ReportHeaderName = ReportName

                expinputs.ReportName = ReportName
                expinputs.Grd = Grd1
                expinputs.ParentForm = Me
                ' Export stamps the current time; email uses the ReportDate property instead.
                expinputs.ReportGenerateDate = Date.Now.ToString()
                expinputs.ApplicationDirectoryPath = CurrentPath("", True)
                expinputs.SourceName = Me.ComparedFiles
                expinputs.IsSQLExportSupported = True

                ' SQL Server exports read from the connection manager's database, while Access
                ' uses ReportDBName saved by CollectReport. The fifth argument is True only for
                ' Report258.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    If CRSelectionInfo.ReportKey = "Report258" Then
                        ExportReportUsingReportServices(expinputs, ADConnectionManager.GetSQLDBName, ReportViewerSQLQuery, True, True, Grd1.ColumnCount)
                    Else
                        ExportReportUsingReportServices(expinputs, ADConnectionManager.GetSQLDBName, ReportViewerSQLQuery, True, False, Grd1.ColumnCount)
                    End If
                Else
                    If CRSelectionInfo.ReportKey = "Report258" Then
                        ExportReportUsingReportServices(expinputs, ReportDBName, ReportViewerSQLQuery, True, True, Grd1.ColumnCount)
                    Else

                        ExportReportUsingReportServices(expinputs, ReportDBName, ReportViewerSQLQuery, True, False, Grd1.ColumnCount)
                    End If
                End If


            Case "email"

                expinputs.ReportName = ReportName
                expinputs.Grd = Grd1
                expinputs.ParentForm = Me
                expinputs.ReportGenerateDate = Me.ReportDate
                expinputs.ApplicationDirectoryPath = CurrentPath("", True)
                expinputs.SourceName = Me.ComparedFiles
                ' The saved grid query is the only entry added to the email query list.
                expinputs.SQLQueryListExpEmail.Add(ReportViewerSQLQuery)
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    If CRSelectionInfo.ReportKey = "Report258" Then
                        ' Email branches mirror export: database by backend, and a final argument
                        ' of True only for Report258.
                        EmailReportViewerDataExForComparedData(expinputs.SQLQueryListExpEmail, expinputs, Me, ADConnectionManager.GetSQLDBName, gstrCurrentModuleName, gstrCurrentModuleShortName, gstrCurrentModuleVersion, "", "Nothing", "Nothing", False, False, expinputs.ReportGenerateDate, True, True)
                    Else
                        EmailReportViewerDataExForComparedData(expinputs.SQLQueryListExpEmail, expinputs, Me, ADConnectionManager.GetSQLDBName, gstrCurrentModuleName, gstrCurrentModuleShortName, gstrCurrentModuleVersion, "", "Nothing", "Nothing", False, False, expinputs.ReportGenerateDate, True, False)
                    End If
                Else
                    If CRSelectionInfo.ReportKey = "Report258" Then
                        EmailReportViewerDataExForComparedData(expinputs.SQLQueryListExpEmail, expinputs, Me, ReportDBName, "NTFS Security Auditor", "NTFSSecurityAuditor", "4.1.0", "", "Nothing", "Nothing", False, False, expinputs.ReportGenerateDate, True, True)
                    Else
                        EmailReportViewerDataExForComparedData(expinputs.SQLQueryListExpEmail, expinputs, Me, ReportDBName, "NTFS Security Auditor", "NTFSSecurityAuditor", "4.1.0", "", "Nothing", "Nothing", False, False, expinputs.ReportGenerateDate, True, False)
                    End If
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Method to merge the grid cells on cell painting
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Private Sub Grd_CellPainting(ByVal eventSender As Object, ByVal eventArgs As DataGridViewCellPaintingEventArgs) Handles Grd1.CellPainting
        Try
            Dim iCols As Integer
            For iCols = 0 To Grd1.ColumnCount - 1
                ' On each paint event, MergeSelectedRow is called once for every column index with
                ' the same event arguments.
                App.GridViews.GridViewEnhancer.MergeSelectedRow(eventSender, iCols, eventArgs)

            Next
            ' The last column is set to fill the remaining width, with at least 200 pixels, on
            ' every paint; a failure is logged instead of interrupting painting.
            Grd1.Columns(Grd1.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Grd1.Columns(Grd1.Columns.Count - 1).MinimumWidth = 200
        Catch exp As Exception
            WriteToLog(Err.Number, exp.Message, ModuleName, "Grd_CellPainting")
        End Try
    End Sub

    ''' <summary>
    ''' Handles completion of data binding on the grid.
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Private Sub Grd1_DataBindingComplete(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.DataGridViewBindingCompleteEventArgs) Handles Grd1.DataBindingComplete
    End Sub
    ''' <summary>
    ''' Method to set status shortcutmenu
    ''' </summary>
    ''' <param name="eventSender"></param>
    ''' <param name="eventArgs"></param>
    ''' <remarks></remarks>
    Private Sub Grd1_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Grd1.MouseDown

        ' On a right click the grid takes focus, the main form's shared context menu is set up for
        ' the grid, attached and shown at the click point.
        If eventArgs.Button = Windows.Forms.MouseButtons.Right Then
            Grd1.Focus()
            SetMenuFor("Grid", 0.0!, 0.0!)
            Grd1.ContextMenuStrip = My.Forms.MainForm.mnuContextMenu
            Grd1.ContextMenuStrip.Show(Grd1, New Drawing.Point(eventArgs.X, eventArgs.Y))
            Grd1.ContextMenuStrip.Close()

        End If
    End Sub
End Class
End Namespace
