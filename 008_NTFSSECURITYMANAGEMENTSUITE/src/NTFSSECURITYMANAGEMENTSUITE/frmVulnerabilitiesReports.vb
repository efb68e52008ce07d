' Shows a security-vulnerabilities report in a grid and lets the user refresh, export or email it.
' Collect opens a modal progress dialog and hands it this form as its data collector. Prepare,
' which needs the dialog that Collect creates, runs CollectReport and then closes the dialog.
' CollectReport has a NTFSAuditorManager.Reports object gather data for each enumerated shared
' folder, fills the grid once per folder, and records the last query and database name. Export and
' email later walk the same enumerated folder list to rebuild query lists, so CollectReport must
' have run before either button is used.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports
Imports Shell

Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmVulnerabilitiesReports
    ''' <summary>
    ''' Passed to mGlob.WriteToLog as the module name for every error this form logs.
    ''' </summary>
    Private Const MODULE_NAME As String = "NTFSSecurityManagementSuite-Main-frmSecurityVulnerabilitiesReport"
    ''' <summary>
    ''' These three fields are overwritten by CollectReport on each non-blank folder, so after a run
    ''' they hold the values for the last folder it processed; export and email read them through
    ''' the public properties.
    ''' </summary>
    Private strReportHeaderName As String
    Private strReportViewerSQLQuery As String
    ''' <summary>
    ''' Created anew by every Collect call; Prepare and CollectReport use it, so they only work
    ''' after Collect has assigned it.
    ''' </summary>
    Private WithEvents objProcessingDlg As ProgressDialogController
    Private strReportDBName As String

    '/// New Variables..........
    Private _sVSelectionInfoObject As BuiltinReportSelectionInfo
    Private StrFieldDisplayName As String
    Private strAllSharedFolderList As String = String.Empty
    Private _strReportDate As String = String.Empty
    Private _blnIsReferesh As Boolean = False
    Private _strLoadingTimeStamp As String = String.Empty
    Private _strOutput As String

#Region "Public_Properties..................."
    ''' <summary>
    ''' Used only by the email path as the generated date; the export path stamps Date.Now instead.
    ''' </summary>
    Public Property ReportDate As String
        Get
            Return _strReportDate
        End Get
        Set(value As String)
            _strReportDate = value
        End Set
    End Property
    ''' <summary>
    ''' Set by Collect and read by Prepare, which passes it on to CollectReport as the refresh flag.
    ''' </summary>
    Public Property isReferesh As Boolean
        Get
            Return _blnIsReferesh
        End Get
        Set(value As Boolean)
            _blnIsReferesh = value
        End Set
    End Property

    Public Property SVSelectionInfoObject() As BuiltinReportSelectionInfo
        Get
            Return _sVSelectionInfoObject
        End Get
        Set(ByVal value As BuiltinReportSelectionInfo)
            _sVSelectionInfoObject = value
        End Set
    End Property

    Public Property ReportHeaderName() As String
        Get
            Return strReportHeaderName
        End Get
        Set(ByVal value As String)
            strReportHeaderName = value
        End Set
    End Property

    Public Property ReportDBName() As String
        Get
            Return strReportDBName
        End Get
        Set(ByVal value As String)
            strReportDBName = value
        End Set
    End Property

    Public Property FieldDisplayName() As String
        Get
            Return StrFieldDisplayName
        End Get

        Set(ByVal value As String)
            StrFieldDisplayName = value
        End Set
    End Property

    Public Property ReportViewerSQLQuery() As String
        Get
            Return strReportViewerSQLQuery
        End Get
        Set(ByVal value As String)
            strReportViewerSQLQuery = value
        End Set
    End Property

#End Region
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Repeats the data-handler setup from load every time the form gains focus, and clears the
    ''' main form's data-available flag.
    ''' </summary>
    Private Sub Form_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ReportHelpers.SetDataHandler(Me, "Vulnerabilities")


        My.Forms.MainForm.SetDataAvailable(False)

    End Sub

    ''' <summary>
    ''' Needs SVSelectionInfoObject and a parent control; both are dereferenced directly.
    ''' </summary>
    Private Sub ctl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Sets up the grid and the data handler before any other step touches either of them.
        ReportHelpers.InitializeDataGridView(Grd1, True)

        ReportHelpers.SetDataHandler(Me, "Vulnerabilities")

        Me.Text = "Security Vulnerabilities Reports - " & _sVSelectionInfoObject.reportName
        ReportHelpers.SetToolBarButtonsImage(tbrTools, My.Forms.MainForm.img16by16)

        ReportNameBox.Text = _sVSelectionInfoObject.reportName
        If _sVSelectionInfoObject.isVulnerabilitiesReport Then
            lblStatus.Visible = True
        End If
        StatusPanel.Visible = False
        ' Starts with no columns; the fill routines build the columns when data arrives.
        Grd1.ColumnCount = 0

        ' The counter goes up by one for each loaded form.
        ReportHelpers.GI_ActiveWindows += 1
        Form_Resize(Me, New EventArgs())

        If (My.Forms.MainForm.tmrAction.Enabled) Then
            ' Width is the parent width minus a sixth: a 1000-pixel parent gives 1000 - 166.67 =
            ' 833.33, which is converted to 833 on assignment.
            Me.Width = (Me.Parent.DisplayRectangle.Width) - (Me.Parent.DisplayRectangle.Width / 6)
        Else
            Me.Width = (Me.Parent.DisplayRectangle.Width) - (Me.Parent.DisplayRectangle.Width / 6)
        End If
        ' Height is the parent height minus a third; for example, 900 gives 600.
        Me.Height = (Me.Parent.DisplayRectangle.Height) - (Me.Parent.DisplayRectangle.Height / 3)
    End Sub

    Private Sub Form_Resize(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
    End Sub

    ''' <summary>
    ''' ShowDialog is modal, so this call does not return until the dialog has closed.
    ''' </summary>
    Public Sub Collect(Optional ByVal blnRefresh As Boolean = False)
        isReferesh = blnRefresh

        ' The dialog and its controller are paired here, and the controller is given this form as
        ' its DataCollectorObject.
        Dim objProgressBar As Object = New ProgressDialog
        objProcessingDlg = New ProgressDialogController
        objProcessingDlg.ProgressDialog = objProgressBar
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowDialog()
    End Sub

    ''' <summary>
    ''' Shows an indeterminate, cancellable dialog, runs the whole collection synchronously, then
    ''' closes the dialog and repaints the grid.
    ''' </summary>
    Public Sub Prepare()

        objProcessingDlg.ShowProgressBar(False)
        objProcessingDlg.ShowCancelButton(True)
        objProcessingDlg.SetTitle("Collecting data...")

        Dim strConType As String = String.Empty
        strConType = _sVSelectionInfoObject.ReportKey

        CollectReport(isReferesh)
        objProcessingDlg.CloseDialog()
        Grd1.Refresh()

    End Sub
    ''' <summary>
    ''' True shows the status panel over the grid's position with a fresh message and cleared
    ''' progress text; False hides it and sends it behind the other controls.
    ''' </summary>
    Private Sub ControlFocus(ByVal Flag As Boolean)
        If Flag = True Then
            StatusPanel.Visible = True
            txtStatusTitle.Text = "Generating report '" & _sVSelectionInfoObject.reportName & "'." & vbNewLine & "This may take several minutes to complete. Please wait..."
            StatusPanel.BringToFront()
            StatusPanel.Location = Grd1.Location
            txtStatus.Text = ""
            txtCurrentlyProcessedFolderName.Text = ""
            FraDescription.Visible = False
            ' Virtual mode is switched off, so the grid holds its own rows while they are filled.
            Grd1.VirtualMode = False
            Refresh()
            StatusPanel.BringToFront()

            ' Resets the main form's cancelled state only while its warning label is showing.
            If My.Forms.MainForm.WarningLabel.Visible Then
                My.Forms.MainForm.SetCancelled(False)
            End If
        Else
            StatusPanel.Visible = False
            StatusPanel.SendToBack()
        End If
    End Sub
    ''' <summary>
    ''' Collects and displays the report. Only vulnerability reports run the collection and fill;
    ''' otherwise only the row-count status block below applies. Any exception is logged and leaves
    ''' the form in the Failed state.
    ''' </summary>
    Public Sub CollectReport(Optional ByVal blnRefresh As Boolean = False)

        Try

            Dim objReport As New NTFSAuditorManager.Reports
            Dim Rowvalue As Integer
            Dim FirstItem As Boolean
            Dim strExportSQLQuery As String = String.Empty
            Dim StrSQLExpQuery As String
            Dim strSharedFolderINGUI As String = String.Empty
            Dim _strCancel As String = String.Empty
            ' The "SV" timestamp tag is applied only for a SQL Server backend;
            ' CollectSQLExportQuery sets the same tag before it rebuilds the queries.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                GObj_DataHandler.Gstr_TableTimeStamp = "SV"
            End If
            objReport.GObj_DataHandler = GObj_DataHandler
            ' The tab name is "Reports-" plus the report key, for example "Reports-Report231".
            GObj_DataHandler.GStr_Tab = "Reports-" + _sVSelectionInfoObject.ReportKey


            ControlFocus(True)
            If _sVSelectionInfoObject.isVulnerabilitiesReport Then
                ' Before Collect runs, objReport gets handles to the progress dialog's
                ' report-name, item and hidden text controls, and to this form.
                objReport.PermissionsReportStatusWindowHandle = objProcessingDlg.GetReportNameIndicatorHWND
                objReport.PermissionsReportFolderNameWindowHandle = objProcessingDlg.GetReportItemIndicatorHWND
                objReport.PermissionsReportCancelWindowHandle = objProcessingDlg.GetHiddenTextBoxHWND
                objReport.CurrentWindowHandle = Handle.ToString()

                txtStatus.Visible = True
                txtStatus.Refresh()

                txtCurrentlyProcessedFolderName.Visible = True
                txtCurrentlyProcessedFolderName.Refresh()

                objProcessingDlg.GetReportNameIndicatorTextControl().Refresh()
                objProcessingDlg.GetReportItemIndicatorTextControl.Refresh()
                If txtStatus.Visible = True Then
                    objReport.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl
                End If


                Dim strSelectedReport As String = String.Empty
                strSelectedReport = _sVSelectionInfoObject.ReportKey

                ' Ten keys, Report231 through Report240, also get the dialog's text controls
                ' themselves, not just their handles.
                If String.Equals(strSelectedReport, "Report231") Or String.Equals(strSelectedReport, "Report232") Or String.Equals(strSelectedReport, "Report233") Or String.Equals(strSelectedReport, "Report234") Or String.Equals(strSelectedReport, "Report235") Or String.Equals(strSelectedReport, "Report236") Or String.Equals(strSelectedReport, "Report237") Or String.Equals(strSelectedReport, "Report238") Or String.Equals(strSelectedReport, "Report239") Or String.Equals(strSelectedReport, "Report240") Then
                    If txtStatus.Visible Then
                        objReport.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
                        objReport.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl
                    End If


                    If txtCurrentlyProcessedFolderName.Visible = True Then
                        objReport.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
                    End If
                End If

                ' Collects for the selected shared folders with the refresh flag. The folder list
                ' the engine actually enumerated is then copied back into the selection object,
                ' where the export methods iterate it.
                objReport.Collect(_sVSelectionInfoObject.ReportKey, objProcessingDlg.GetCancelDialogHWND, blnRefresh, Nothing,
                                  Nothing, Nothing, _sVSelectionInfoObject.SharedFolderList, strSharedFolderINGUI, Nothing, False, Nothing)
                _sVSelectionInfoObject.EnumeratedSharedFolderList = objReport.varEnumeratedSharedFoldersList

                txtCurrentlyProcessedFolderName.Visible = False

                txtStatus.Text = "Loading data..."
                ' Paired with LockWindowUpdate(0) after the loop, so the per-folder grid fills
                ' happen between the two calls.
                ReportHelpers.LockWindowUpdate(Me.Handle.ToInt32)
                ' The database name depends on the backend; any other backend leaves it empty.
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    strExportSQLQuery = GObj_DataHandler.DbName("Vulnerabilities")
                ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    strExportSQLQuery = GObj_DataHandler.SingleSQLDbName("Vulnerabilities")
                End If

                If Not IsNothing(_sVSelectionInfoObject.EnumeratedSharedFolderList) Then
                    ' FirstItem follows index 0, not the first non-blank entry. If entry 0 is
                    ' blank, no fill call receives True.
                    For Rowvalue = 0 To UBound(_sVSelectionInfoObject.EnumeratedSharedFolderList)
                        FirstItem = (Rowvalue = 0)
                        ' Blank or whitespace-only folder entries are skipped entirely; they add
                        ' no rows and do not change the stored query.
                        If (Not ISEmpty(Trim(_sVSelectionInfoObject.EnumeratedSharedFolderList(Rowvalue)))) Then
                            objReport.PutUNCFolderPathName(_sVSelectionInfoObject.EnumeratedSharedFolderList(Rowvalue))
                            ' The folder is set first because QueryWithoutOrder is read from
                            ' objReport after PutUNCFolderPathName, so it reflects that folder.
                            StrSQLExpQuery = objReport.QueryWithoutOrder
                            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                ' Both fill routines target the data handler's grid, and FirstItem
                                ' tells them whether this is the first folder.
                                FillDGrid(GObj_DataHandler.GGrid, StrSQLExpQuery, strExportSQLQuery, objReport.GetGridHeader, False, FirstItem)
                            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                                FillDGridSQL(GObj_DataHandler.GGrid, StrSQLExpQuery, strExportSQLQuery, objReport.GetGridHeader, False, FirstItem)
                            End If
                            ReportViewerSQLQuery = StrSQLExpQuery
                            ReportDBName = strExportSQLQuery
                            ReportHeaderName = _sVSelectionInfoObject.reportName
                            strAllSharedFolderList = objReport.GetGridHeader
                        End If
                    Next
                End If

                ReportHelpers.LockWindowUpdate(0)
                txtStatus.Visible = False

                txtCurrentlyProcessedFolderName.Visible = False
            End If
            ' Decides the outcome from Grd1's row count once all folders have been processed.
            If (Grd1.RowCount >= 1) Then
                My.Forms.MainForm.SetDataAvailable(False)
            End If

            ' Success or Failed depends only on the row count, so an empty result shows Failed. An
            ' exception skips this block, and the Catch below shows Failed instead.
            If (Grd1.RowCount >= 1) Then
                Grd1.Visible = True
                FraDescription.Visible = False
                StatusPanel.Visible = False
                ExportMenuVisibile(True)
                lblGeneratedDate.Text = "Generated On:" + Date.Now.ToString
                lblStatus.Text = "Status: Success"
            Else
                Grd1.Visible = False
                FraDescription.Visible = True
                StatusPanel.Visible = False
                FraDescription.Location = Grd1.Location
                ExportMenuVisibile(False)
                lblGeneratedDate.Text = "Generated On :" + Date.Now.ToString
                lblStatus.Text = "Status: Failed"
            End If

        Catch ex As Exception
            ' Err.Number is still set inside a Catch in VB, so the log gets both the number and
            ' the exception message.
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "CollectReport")
            ControlFocus(False)
            ExportMenuVisibile(False)
            lblStatus.Text = "Status: Failed"
        End Try

    End Sub

    ''' <summary>
    ''' Export and email are always enabled or disabled together.
    ''' </summary>
    Private Sub ExportMenuVisibile(ByVal blnEnabled As Boolean)
        If (blnEnabled = True) Then

            ExportButton.Enabled = True
            EmailButton.Enabled = True

        Else

            ExportButton.Enabled = False
            EmailButton.Enabled = False

        End If
    End Sub

    ''' <summary>
    ''' Runs for every painted cell: it applies row merging column by column, then makes the last
    ''' column fill the remaining width with a 200-pixel floor. Errors are logged rather than
    ''' raised, so one bad cell does not stop painting.
    ''' </summary>
    Private Sub Grd_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles Grd1.CellPainting
        Try
            For i As Integer = 0 To Grd1.ColumnCount - 1
                App.GridViews.GridViewEnhancer.MergeSelectedRow(sender, i, e)
            Next

            Grd1.Columns(Grd1.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            Grd1.Columns(Grd1.Columns.Count - 1).MinimumWidth = 200


        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "Grd_CellPainting")
        End Try

    End Sub

    ''' <summary>
    ''' Only the right button reacts: the main form's shared context menu is set up for "Grid" and
    ''' shown at the click point relative to the grid.
    ''' </summary>
    Private Sub Grid_MouseDown(sender As Object, e As MouseEventArgs) Handles Grd1.MouseDown
        If (e.Button = Windows.Forms.MouseButtons.Right) Then

            Grd1.Focus()
            ReportHelpers.SetMenuFor("Grid", 0, 0)
            Grd1.ContextMenuStrip = My.Forms.MainForm.mnuContextMenu
            Grd1.ContextMenuStrip.Show(Grd1, New Point(e.X, e.Y))
            Grd1.ContextMenuStrip.Close()

        End If

    End Sub

    Private Sub txtStatus_Enter(sender As Object, e As EventArgs) Handles txtStatus.Enter
        txtStatus.Refresh()
    End Sub

    ''' <summary>
    ''' DoEvents processes pending messages, so new status text appears even while collection is
    ''' blocking the UI thread.
    ''' </summary>
    Private Sub txtStatus_TextChanged(sender As Object, e As EventArgs) Handles txtStatus.TextChanged
        txtStatus.Refresh()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The three buttons share this handler and are told apart by the sender's Name. An item whose
    ''' name is not "refreshex", "export" or "email" does nothing.
    ''' </summary>
    Private Sub export_email(sender As Object, e As EventArgs) Handles RefreshButton.Click, ExportButton.Click, EmailButton.Click
        Dim ToolStripMenuItem As ToolStripItem = CType(sender, ToolStripItem)
        Dim objExportSettings As New NTFSSecurityManagementSuiteCommon.ExportSettingsInfo
        ' These globals are set on every click, before any branch runs.
        gstrCurrentModuleName = "NTFS Security Auditor"
        gstrCurrentModuleShortName = "NTFSSecurityAuditor"
        gstrCurrentModuleVersion = "4.1.0"

        Dim _strOutput As String = String.Empty
        Select Case ToolStripMenuItem.Name

            Case "refreshex"
                Collect()
            Case "export"
                objExportSettings.ReportName = ReportHeaderName
                objExportSettings.Grd = Grd1
                objExportSettings.ParentForm = Me
                ' Export stamps the current time, while email uses the ReportDate property.
                objExportSettings.ReportGenerateDate = Date.Now.ToString()
                objExportSettings.ApplicationDirectoryPath = CurrentPath("", True)
                ' The backend decides which query builder fills the settings object; both builders
                ' fill it through a ByRef parameter.
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    CollectSQLExportQuery(objExportSettings)
                Else
                    CollectExportQuery(objExportSettings)
                End If
                ' Export passes the database name and query kept by the last CollectReport, plus
                ' the grid's column count.
                ExportReportUsingReportServices(objExportSettings, ReportDBName, ReportViewerSQLQuery, False, False, Grd1.ColumnCount)
            Case "email"

                objExportSettings.Grd = Grd1
                objExportSettings.ParentForm = Me
                objExportSettings.ReportGenerateDate = ReportDate
                objExportSettings.ApplicationDirectoryPath = CurrentPath("", True)
                objExportSettings.ReportName = ReportHeaderName
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    CollectSQLExportQuery(objExportSettings)
                Else
                    CollectExportQuery(objExportSettings)
                End If

                ' Email uses the query list that the builder above produced, not
                ' ReportViewerSQLQuery.
                EmailReportViewerDataEXForPermissionDataUpdated(objExportSettings.SQLQueryListExpEmail, Me, ReportDBName, "NTFS Security Auditor", "NTFSSecurityAuditor", "4.1.0", "", "Nothing", "Nothing", True, False, ReportDate)

                objExportSettings = Nothing
        End Select
    End Sub

    ''' <summary>
    ''' For a vulnerability report, builds a single UNION ALL query over the folders' queries, adds
    ''' the GroupBy text, and appends it to SQLQueryListExpEmail without clearing that list first;
    ''' each click builds a fresh settings object. Other reports get objReport.Query added to
    ''' SQLQueryList.
    ''' </summary>
    Public Sub CollectSQLExportQuery(ByRef InputExportSettings As NTFSSecurityManagementSuiteCommon.ExportSettingsInfo, Optional ByVal blnRefresh As Boolean = False)

        Dim objReport As New NTFSAuditorManager.Reports
        Dim FirstItem As Boolean
        Dim Rowvalue As Integer
        Dim strFolderItem As String = String.Empty
        Dim strSQLExpQuery As String
        Dim strExportSQLQuery As String = String.Empty
        Dim _strCancel As String = String.Empty


        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            GObj_DataHandler.Gstr_TableTimeStamp = "SV"
        End If
        objReport.GObj_DataHandler = GObj_DataHandler
        GObj_DataHandler.GStr_Tab = "Reports-" + _sVSelectionInfoObject.ReportKey


        ' EnumeratedSharedFolderList must be non-Nothing here, since UBound is applied to it
        ' without a check.
        If _sVSelectionInfoObject.isVulnerabilitiesReport Then
            Dim strSelectedReport As String = String.Empty
            strSelectedReport = _sVSelectionInfoObject.ReportKey


            ' This six-key list (231-235 and 240) is narrower than CollectReport's ten.
            If String.Equals(strSelectedReport, "Report231") Or String.Equals(strSelectedReport, "Report232") Or String.Equals(strSelectedReport, "Report233") Or String.Equals(strSelectedReport, "Report234") Or String.Equals(strSelectedReport, "Report235") Or String.Equals(strSelectedReport, "Report240") Then
                objReport.ConnectionMGRObject = gobjConnectionMGR
                objReport.IncludeMember = _sVSelectionInfoObject.IncludeMember
                objReport.IsSQLExport = True
            End If

            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                strExportSQLQuery = GObj_DataHandler.SingleSQLDbName("Vulnerabilities")
            End If


            For Rowvalue = 0 To UBound(_sVSelectionInfoObject.EnumeratedSharedFolderList)
                FirstItem = (Rowvalue = 0)
                If (Not ISEmpty(Trim(_sVSelectionInfoObject.EnumeratedSharedFolderList(Rowvalue)))) Then
                    objReport.PutUNCFolderPathName(_sVSelectionInfoObject.EnumeratedSharedFolderList(Rowvalue))
                    ' A query is skipped only when it equals the whole string built so far.
                    ' Folders A, A give "QA"; A, B gives "QA UNION ALL QB"; A, B, A appends QA
                    ' again, because the string no longer equals QA.
                    If Not String.Equals(strSQLExpQuery, objReport.QueryWithoutOrder, System.StringComparison.InvariantCultureIgnoreCase) Then

                        ' strSQLExpQuery starts as Nothing, which counts as blank here, so the
                        ' first query gets no UNION ALL in front.
                        If Not String.IsNullOrWhiteSpace(strSQLExpQuery) Then
                            strSQLExpQuery = strSQLExpQuery & Space(1) & "UNION ALL" & Space(1)
                        End If
                        strSQLExpQuery = strSQLExpQuery & objReport.QueryWithoutOrder
                    End If
                End If

            Next

            ' GroupBy is appended once, after all the unioned parts, separated by a single space.
            strSQLExpQuery = strSQLExpQuery & Space(1) & objReport.GroupBy
            InputExportSettings.SQLQueryListExpEmail.Add(strSQLExpQuery)

        Else
            ReportHelpers.LockWindowUpdate(Me.Handle.ToInt32)
            objReport.EnumMode = NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' SQLQueryList receives the query only if it is not already there.
                If Not InputExportSettings.SQLQueryList.Contains(objReport.Query) Then
                    InputExportSettings.SQLQueryList.Add(objReport.Query)
                End If
                InputExportSettings.SQLQueryList = InputExportSettings.SQLQueryList.Distinct().ToList()
            End If
            ReportHelpers.LockWindowUpdate(0)
        End If


    End Sub

    ''' <summary>
    ''' Clears SQLQueryListExpEmail, adds each folder's full query (the ordered Query, checked
    ''' through QueryWithoutOrder), then adds a GroupBy entry. Distinct then drops duplicates, such
    ''' as folders that produced the same text. Like the SQL builder, it needs
    ''' EnumeratedSharedFolderList to be filled.
    ''' </summary>
    Public Sub CollectExportQuery(ByRef InputExportSettings As NTFSSecurityManagementSuiteCommon.ExportSettingsInfo)

        InputExportSettings.SQLQueryListExpEmail.Clear()
        Dim objReport As New NTFSAuditorManager.Reports
        Dim FirstItem As Boolean
        Dim Rowvalue As Integer
        Dim strFolderItem As String = String.Empty
        Dim strExportSQLQuery As String
        Dim _strCancel As String = String.Empty


        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' The "BR" tag here differs from the "SV" tag that CollectReport and the SQL builder
            ' use.
            GObj_DataHandler.Gstr_TableTimeStamp = "BR"
        End If
        objReport.GObj_DataHandler = GObj_DataHandler
        GObj_DataHandler.GStr_Tab = "Reports-" + _sVSelectionInfoObject.ReportKey


        If _sVSelectionInfoObject.isVulnerabilitiesReport Then
            Dim strSelectedReport As String = String.Empty
            strSelectedReport = _sVSelectionInfoObject.ReportKey

            If String.Equals(strSelectedReport, "Report231") Or String.Equals(strSelectedReport, "Report232") Or String.Equals(strSelectedReport, "Report233") Or String.Equals(strSelectedReport, "Report234") Or String.Equals(strSelectedReport, "Report235") Or String.Equals(strSelectedReport, "Report240") Then
                objReport.ConnectionMGRObject = gobjConnectionMGR
                objReport.IncludeMember = _sVSelectionInfoObject.IncludeMember
            End If


            For Rowvalue = 0 To UBound(_sVSelectionInfoObject.EnumeratedSharedFolderList)
                FirstItem = (Rowvalue = 0)
                If (Not ISEmpty(Trim(_sVSelectionInfoObject.EnumeratedSharedFolderList(Rowvalue)))) Then
                    objReport.PutUNCFolderPathName(_sVSelectionInfoObject.EnumeratedSharedFolderList(Rowvalue))
                    ' Folders whose unordered query comes back blank add nothing to the list.
                    If Not String.IsNullOrWhiteSpace(objReport.QueryWithoutOrder) Then
                        InputExportSettings.SQLQueryListExpEmail.Add(objReport.Query)
                    End If
                End If

            Next
            ' strExportSQLQuery starts as Nothing, so this entry is a space followed by the
            ' GroupBy text.
            strExportSQLQuery = strExportSQLQuery & Space(1) & objReport.GroupBy
            InputExportSettings.SQLQueryListExpEmail.Add(strExportSQLQuery)

            InputExportSettings.SQLQueryListExpEmail = InputExportSettings.SQLQueryListExpEmail.Distinct().ToList()


        End If


    End Sub

    ''' <summary>
    ''' Searches the grid for the trimmed text from the search box.
    ''' </summary>
    Private Sub search_Click(sender As Object, e As EventArgs) Handles SearchButton.Click
        'Code to Enable "Grey out unmatched text"
        ReportHelpers.SearchData(txtSearch.Text.Trim, Grd1)
    End Sub
End Class
End Namespace
