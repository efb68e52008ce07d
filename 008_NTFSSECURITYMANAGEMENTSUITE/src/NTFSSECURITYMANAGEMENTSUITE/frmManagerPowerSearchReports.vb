' Runs a saved or new power search over NTFS permissions or audit settings inside an MDI window,
' shows the result in the Grd1 grid and lets the user refresh, export or email it. A caller sets
' BRSelectionInfoObject (and ASACLInfo for audit searches) before the form loads. Collect then
' opens a progress dialog held in objProcessingDlg, and Prepare runs CollectReport, which
' configures an NTFSManagerAnalyser.Reports object, lets it collect, and fills the grid from the
' Access file or SQL Server database chosen by ADConnectionManager.BackEndDatabase. CollectReport
' leaves the last query, database name and header in the Report* properties, which the toolbar
' handler reads for export and email, together with the per-share query list built by
' CollectExportQueryforPowerSearch. Cancellation is read back from a status row keyed by this
' form's window handle and drives the main form's cancelled indicator.
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmManagerPowerSearchReports
    ''' <summary>
    ''' Section name written to the log by CollectReport's error handler; the other handlers pass
    ''' their own literal section names.
    ''' </summary>
    Const SECTIONNAME As String = "NTFSMANAGER-Main-frmPowerSearchReports"
    Private mstrReportHeaderName As String
    Private mstrReportViewerSQLQuery As String
    Private mstrReportDBName As String
    Private mstrFieldDisplayName As String
    ''' <summary>
    ''' Selection that drives the whole form: Load, CollectReport, the paint handler and the export
    ''' and email paths dereference it, so BRSelectionInfoObject must be assigned before the form is
    ''' shown.
    ''' </summary>
    Private mobjBRSelectionInfo As BuiltinReportSelectionInfo
    ''' <summary>
    ''' A new controller is created by every Collect call. CollectReport, and
    ''' CollectExportQueryforPowerSearch when the status text boxes are visible, read progress and
    ''' cancel controls from it, so they depend on Collect having run first.
    ''' </summary>
    Private WithEvents objProcessingDlg As ProgressDialogController
    ''' <summary>
    ''' Refresh flag stored by Collect and passed by Prepare to CollectReport, which forwards it to
    ''' the analyser's Collect.
    ''' </summary>
    Private mblnIsReferesh As Boolean = False
    ''' <summary>
    ''' Generation timestamp text; CollectReport hands it to GetBuiltinReportStatus and then
    ''' overwrites it with the current time, and export and email read it through ReportDate.
    ''' </summary>
    Private mstrReportDate As String = String.Empty
    Private mCurrentModuleLongName As String
    Private mCurrentModuleShortName As String
    Private mCurrentModuleVersion As String
    ''' <summary>
    ''' Audit selection used for audit searches (report key Report256); its ShareWrapper collection
    ''' supplies the shares and its flags replace the permission filters.
    ''' </summary>
    Private m_objASACL As NTFSSecurityManagementSuiteCommon.AuditInfoSelection

    ''' <summary>
    ''' Each time the window becomes active it re-registers its data handler under the "Manager
    ''' Power Search" name and clears the main form's data-available flag.
    ''' </summary>
    Private Sub frmManagerPowerSearchReports_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        SetDataHandlerForManager(Me, "Manager Power Search")
        My.Forms.MainForm.SetDataAvailable(False)
    End Sub
    Private Sub frmManagerPowerSearchReports_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        FormUnLoad()
        ' The global StopMerge flag is cleared after the shared unload routine runs.
        StopMerge = False
    End Sub
    Private Sub frmEvents_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' F5 triggers a refresh collection; Enter runs a grid search only while the find box has
        ' focus.
        Dim codenumber As Short = e.KeyCode
        Dim shift As Short = e.KeyData \ &H10000
        If codenumber = Keys.F5 Then
            ' Same path as the refresh toolbar button, except that button also clears the grid
            ' columns first.
            Call Collect(True)
        End If
        If codenumber = Keys.Enter And txtFind.Focused Then
            SearchData(txtFind.Text.Trim(), Grd1)

        End If
    End Sub
    Private Sub frmEvents_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
    End Sub
    Private Sub frmEvents_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The grid is initialised and its columns cleared before any collection;
        ' mobjBRSelectionInfo must already be set because the title and report name box read
        ' SearchReportName.
        InitializeDataGridView(Grd1, True)
        SetDataHandlerForManager(Me, "Manager Power Search")
        Me.Text = "Power Search Reports" & " - " & mobjBRSelectionInfo.SearchReportName
        SetToolBarButtonsImage(tbrTools, My.Forms.MainForm.img16by16)
        ReportNameBox.Text = mobjBRSelectionInfo.SearchReportName
        StatusPanel.Visible = False
        Grd1.ColumnCount = 0
        ' Global count of open report windows, incremented when this form loads.
        GI_ActiveWindows = GI_ActiveWindows + 1
        ' Runs the resize logic once so the cancelled indicator matches the stored status before
        ' the user resizes anything.
        Call frmEvents_Resize(Me, New System.EventArgs())
        ' Sizes the form to five sixths of the parent's client width and two thirds of its height;
        ' for a 1200 by 900 display rectangle that gives 1000 by 600. Me.Parent has to be set at
        ' this point, since both dimensions are read from it.
        If My.Forms.MainForm.tmrAction.Enabled Then
            Me.Width = Me.Parent.DisplayRectangle.Width - Me.Parent.DisplayRectangle.Width / 6
        Else
            Me.Width = Me.Parent.DisplayRectangle.Width - Me.Parent.DisplayRectangle.Width / 6
        End If
        Me.Height = Me.Parent.DisplayRectangle.Height - Me.Parent.DisplayRectangle.Height / 3

    End Sub
    Private Sub frmEvents_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
        ' When the global IsLocationChanged flag is set, re-attaches the form to MainForm as an
        ' MDI child, turning MainForm into an MDI container first when needed, then repaints the
        ' parent.
        If IsLocationChanged Then
            If IsNothing(Me.MdiParent) Then
                My.Forms.MainForm.IsMdiContainer = True
                Me.MdiParent = My.Forms.MainForm
            End If
            If Me.MdiParent.IsMdiContainer = False Then
                Me.MdiParent.IsMdiContainer = True
            End If
            Me.MdiParent.Refresh()
        End If
    End Sub
    Private Sub frmEvents_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Dim strDataStatus As String
        ' Only a maximized or normal window consults the stored collection status; a minimized one
        ' clears the cancelled indicator. The handle string passed here matches the
        ' CurrentWindowHandle that CollectReport gives the analyser, so a status "C" recorded for
        ' this window turns the indicator on.
        If Me.WindowState = FormWindowState.Maximized Or Me.WindowState = System.Windows.Forms.FormWindowState.Normal Then
            strDataStatus = String.Empty
            Me.GetPowerSearchDataCollectionStatus(Me.Handle.ToString(), strDataStatus)
            If strDataStatus = "C" Then
                My.Forms.MainForm.SetCancelled(True)
            Else
                My.Forms.MainForm.SetCancelled(False)
            End If
        Else
            My.Forms.MainForm.SetCancelled(False)
        End If

    End Sub
    ''' <summary>
    ''' True shows the progress panel over the grid with the search name and empties both status
    ''' text boxes, hides the empty-result frame and switches off virtual mode before the grid is
    ''' refilled; False hides and sends the panel back.
    ''' </summary>
    Private Sub ShowStatus(ByVal blnValue As Boolean)
        If blnValue Then
            StatusPanel.Visible = True
            txtStatusTitle.Text = "Generating search report '" & mobjBRSelectionInfo.SearchReportName & "'." & vbCrLf & "This may take several minutes to complete. Please wait..."
            StatusPanel.BringToFront()
            StatusPanel.Location = Grd1.Location
            txtStatus.Text = ""
            txtCurrentlyProcessedFolderName.Text = ""
            FraDescription.Visible = False
            Grd1.VirtualMode = False
            Me.Refresh()
            StatusPanel.BringToFront()
            ' When the main form's warning label is showing, the cancelled state is reset at the
            ' start of a new run.
            If My.Forms.MainForm.WarningLabel.Visible = True Then
                My.Forms.MainForm.SetCancelled(False)
            End If
        Else
            StatusPanel.Visible = False
            StatusPanel.SendToBack()
        End If
    End Sub
    ''' <summary>
    ''' Generation date text shown under the grid and passed to export and email; CollectReport
    ''' replaces it after each run.
    ''' </summary>
    Public Property ReportDate As String
        Set(ByVal value As String)
            mstrReportDate = value
        End Set
        Get
            Return mstrReportDate
        End Get
    End Property
    ''' <summary>
    ''' Same flag that Collect sets; Prepare reads it when it starts CollectReport.
    ''' </summary>
    Public Property isReferesh As Boolean
        Set(ByVal value As Boolean)
            mblnIsReferesh = value
        End Set
        Get
            Return mblnIsReferesh
        End Get
    End Property
    ''' <summary>
    ''' Must be set before the form loads; see mobjBRSelectionInfo.
    ''' </summary>
    Public Property BRSelectionInfoObject As BuiltinReportSelectionInfo
        Set(ByVal value As BuiltinReportSelectionInfo)
            mobjBRSelectionInfo = value
        End Set
        Get
            Return mobjBRSelectionInfo
        End Get
    End Property
    ''' <summary>
    ''' Needed whenever the selection is an audit search: CollectReport,
    ''' CollectExportQueryforPowerSearch and the summary dialog all read it.
    ''' </summary>
    Public Property ASACLInfo As NTFSSecurityManagementSuiteCommon.AuditInfoSelection
        Set(ByVal value As NTFSSecurityManagementSuiteCommon.AuditInfoSelection)
            m_objASACL = value
        End Set
        Get
            Return m_objASACL
        End Get
    End Property
    ''' <summary>
    ''' Header, SQL query and database name are written by CollectReport and read back by the export
    ''' and email toolbar actions, so those actions work from the most recent collection.
    ''' </summary>
    Public Property ReportHeaderName As String
        Set(ByVal value As String)
            mstrReportHeaderName = value
        End Set
        Get
            Return mstrReportHeaderName
        End Get
    End Property
    ''' <summary>
    ''' For permission searches over several shares this holds the query of the last non-blank
    ''' share, because CollectReport assigns it once per share.
    ''' </summary>
    Public Property ReportViewerSQLQuery As String
        Set(ByVal value As String)
            mstrReportViewerSQLQuery = value
        End Set
        Get
            Return mstrReportViewerSQLQuery
        End Get
    End Property
    Public Property ReportDBName As String
        Set(ByVal value As String)
            mstrReportDBName = value
        End Set
        Get
            Return mstrReportDBName
        End Get
    End Property
    ''' <summary>
    ''' Set by the non-search branch of CollectReport; the non-permission email path passes it as
    ''' the field list.
    ''' </summary>
    Public Property FieldDisplayName As String
        Set(ByVal value As String)
            mstrFieldDisplayName = value
        End Set
        Get
            Return mstrFieldDisplayName
        End Get
    End Property

    ''' <summary>
    ''' Module long name, short name and version are passed to the permission email routine; nothing
    ''' in this form assigns these three properties.
    ''' </summary>
    Public Property CurrentModuleLongName As String
        Set(ByVal value As String)
            mCurrentModuleLongName = value
        End Set
        Get
            Return mCurrentModuleLongName
        End Get
    End Property

    Public Property CurrentModuleShortName As String
        Set(ByVal value As String)
            mCurrentModuleShortName = value
        End Set
        Get
            Return mCurrentModuleShortName
        End Get
    End Property

    Public Property CurrentModuleVersion As String
        Set(ByVal value As String)
            mCurrentModuleVersion = value
        End Set
        Get
            Return mCurrentModuleVersion
        End Get
    End Property
    ''' <summary>
    ''' Configures the dialog for a run without a progress bar but with a cancel button, performs
    ''' the whole collection through CollectReport with the stored refresh flag, then closes the
    ''' dialog and repaints the grid. It uses objProcessingDlg, so Collect must have created it
    ''' first.
    ''' </summary>
    Public Sub Prepare()
        'now do the collection
        objProcessingDlg.ShowProgressBar(False)
        objProcessingDlg.ShowCancelButton(True)
        objProcessingDlg.SetTitle("Collecting data...")
        Dim strIOList As String = String.Empty
        strIOList = Me.mobjBRSelectionInfo.ReportKey
        CollectReport(mblnIsReferesh)
        objProcessingDlg.CloseDialog()
        Grd1.Refresh()
    End Sub
    ''' <summary>
    ''' Entry point for generating or refreshing: stores the refresh flag, builds a new progress
    ''' dialog and controller with this form as the data collector, and shows the dialog.
    ''' </summary>
    Public Sub Collect(Optional ByVal blnRefresh As Boolean = False)
        ' Gets called when reports needs to generate/refresh a report
        mblnIsReferesh = blnRefresh
        Dim objCollector As Object = New ProgressDialog()
        objProcessingDlg = New ProgressDialogController()
        objProcessingDlg.ProgressDialog = objCollector
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowDialog()
    End Sub

    ''' <summary>
    ''' Permission search reports take the first branch: the analyser collects across the selected
    ''' shares, then each non-blank share's query fills the grid from the backend. Other reports
    ''' take the second branch, collecting by domain, server and group lists into the Reports
    ''' database. Afterwards the grid or the empty-result frame is shown, the saved run status of
    ''' the first share is read, and the generation time is stamped. Errors are logged and screen
    ''' painting is unlocked.
    ''' </summary>
    Public Sub CollectReport(Optional ByVal blnRefresh As Boolean = False)
        Try
            Dim strServerName As String = String.Empty
            Dim blnServerLvel As Boolean
            Dim SqlQuery As String
            Dim returnCode As String = String.Empty
            Dim objReports As New NTFSManagerAnalyser.Reports()
            Dim strInfo As String = String.Empty
            Dim strServerList As String = String.Empty
            Dim strGroupsList As String = String.Empty
            Dim DBName As String
            ' Under SQL Server the data handler's timestamp table name is set before the analyser
            ' receives the handler.
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                Gobj_Manager_DataHandler.GStr_TableTimeStamp = "ManagerPowerSearch"
            End If
            objReports.GObj_DataHandler = Gobj_Manager_DataHandler
            ' Tab key is "Reports-" followed by the report key, for example "Reports-Report255";
            ' CollectExportQueryforPowerSearch sets the same value.
            Gobj_Manager_DataHandler.GStr_Tab = "Reports" & "-" & mobjBRSelectionInfo.ReportKey

            ' The progress panel is shown before any branch runs, for permission searches and
            ' other reports alike.
            Call ShowStatus(True)
            ' And (not AndAlso) evaluates both flags; this branch needs a report that is both a
            ' permission report and a search report.
            If mobjBRSelectionInfo.IspermissionReport = True And mobjBRSelectionInfo.IsSearchReport = True Then
                objReports.SearchStartStringlist = mobjBRSelectionInfo.SearchStartStringlist
                objReports.SearchEndStringlist = mobjBRSelectionInfo.SearchEndStringlist
                ' The analyser receives the progress dialog's report-name indicator, item
                ' indicator and hidden cancel text box handles, plus this form's handle as text,
                ' the same string frmEvents_Resize uses to look up the status row.
                objReports.PermissionsReportStatusWindowHandle = objProcessingDlg.GetReportNameIndicatorHWND()
                objReports.PermissionsReportFolderNameWindowHandle = objProcessingDlg.GetReportItemIndicatorHWND()
                objReports.PermissionsReportCancelWindowHandle = objProcessingDlg.GetHiddenTextBoxHWND()
                objReports.CurrentWindowHandle = Me.Handle.ToString

                ' The status text boxes are made visible here, so the visibility checks that
                ' follow are true during collection and the progress controls get attached. They
                ' are hidden again after loading, which is why CollectExportQueryforPowerSearch
                ' later skips attaching them.
                txtStatus.Visible = True
                txtStatus.Refresh()
                txtCurrentlyProcessedFolderName.Visible = True
                txtCurrentlyProcessedFolderName.Refresh()
                objProcessingDlg.GetReportNameIndicatorTextControl().Refresh()
                objProcessingDlg.GetReportItemIndicatorTextControl().Refresh()

                If txtStatus.Visible = True Then
                    objReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl()
                End If


                Dim strReportkey As String = String.Empty
                strReportkey = mobjBRSelectionInfo.ReportKey
                ' Two search kinds are configured: Report255, a non-audit search, takes its
                ' filters from the selection; Report256, an audit search, takes them from
                ' ASACLInfo. Any other key goes to Collect with only the search strings and window
                ' handles set.
                If mobjBRSelectionInfo.IsSearchReport = True AndAlso mobjBRSelectionInfo.IsAuditReport = False AndAlso String.Equals(strReportkey, "Report255") Then
                    objReports.ConnectionMGRObject = gobjConnectionMGR
                    objReports.SelectedAceTypes = mobjBRSelectionInfo.SelectedAceTypes
                    objReports.BasicPermissions = mobjBRSelectionInfo.BasicPermissions
                    objReports.AdvancedPermissions = mobjBRSelectionInfo.AdvancedPermissions
                    objReports.CommonPermissions = mobjBRSelectionInfo.CommonPermissions
                    objReports.ReportName = mobjBRSelectionInfo.SearchReportName
                    objReports.IsSearchReport = True
                    objReports.IncludeFiles = mobjBRSelectionInfo.IncludeFiles
                    objReports.ExactPermissions = mobjBRSelectionInfo.ExactPermissions
                    objReports.InheritanceMode = mobjBRSelectionInfo.InheritanceMode
                    objReports.IsBasic = mobjBRSelectionInfo.IsBasic

                    If txtStatus.Visible = True Then
                        objReports.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl()
                        objReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl()
                    End If

                    If txtCurrentlyProcessedFolderName.Visible = True Then
                        objReports.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl()
                    End If

                ElseIf mobjBRSelectionInfo.IsSearchReport = True AndAlso mobjBRSelectionInfo.IsAuditReport = True AndAlso String.Equals(strReportkey, "Report256") Then
                    objReports.ConnectionMGRObject = gobjConnectionMGR
                    objReports.ReportName = mobjBRSelectionInfo.SearchReportName
                    objReports.IsSearchReport = True
                    objReports.IsAuditReport = True
                    ' For audit searches the exact-match flag and permission set come from the
                    ' audit selection, not from mobjBRSelectionInfo.
                    objReports.ExactPermissions = ASACLInfo.IsExactPermissions
                    objReports.AdvancedPermissions = ASACLInfo.Permissions
                    objReports.AuditReportInfoSelection = ASACLInfo

                    If txtStatus.Visible = True Then
                        objReports.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl()
                        objReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl()
                    End If

                    If txtCurrentlyProcessedFolderName.Visible = True Then
                        objReports.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl()
                    End If

                End If

                ' One collection call covers the whole share list; omitted positional arguments
                ' take the analyser's defaults, the empty server list is passed explicitly, and
                ' the refresh flag comes from Collect.
                objReports.Collect(strReportkey, objProcessingDlg.GetCancelDialogHWND(), blnRefresh, , , , mobjBRSelectionInfo.SharedFolderList, strServerList, , mobjBRSelectionInfo.IsSearchReport)
                txtCurrentlyProcessedFolderName.Visible = False
                txtStatus.Text = "Loading data..."
                ' Painting of the form is suspended while the grid loads and stays suspended until
                ' LockWindowUpdate(0) at the end or in the error handler.
                LockWindowUpdate(Me.Handle.ToInt32)
                Dim strReportDBName As String = String.Empty
                ' Database name depends on the backend: the ManagerPowerSearch.dat file under the
                ' application path for Access, or the auditor database name suffixed with this
                ' computer's name for SQL Server.
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    strReportDBName = NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("ManagerPowerSearch.dat", True)
                ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    strReportDBName = NTFSSecurityManagementSuiteCommon.mGlob.NTFS_AUDITOR & "-" & My.Computer.Name
                End If

                Dim i As Integer
                ' Each non-blank share sets the analyser's UNC path so Query returns that share's
                ' SQL, and the grid is filled from it. blnServerLvel is True only for index 0, so
                ' with shares A and B the first fill call gets True and the second False; if index
                ' 0 is blank no call receives True. The Report* properties end up holding the last
                ' filled share's values.
                If mobjBRSelectionInfo.IsSearchReport = True AndAlso mobjBRSelectionInfo.IsAuditReport = False Then
                    For i = 0 To UBound(mobjBRSelectionInfo.SharedFolderList)
                        blnServerLvel = (i = 0)
                        If Not ISEmpty(Trim(mobjBRSelectionInfo.SharedFolderList(i))) Then
                            objReports.PutUNCFolderPathName(mobjBRSelectionInfo.SharedFolderList(i))
                            SqlQuery = objReports.Query

                            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                FillDGrid(Grd1, SqlQuery, strReportDBName, objReports.GetGridHeader, False, blnServerLvel)
                            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                                FillDGridSQL(Grd1, SqlQuery, strReportDBName, objReports.GetGridHeader, False, blnServerLvel)
                            End If

                            Me.ReportViewerSQLQuery = SqlQuery
                            Me.ReportDBName = strReportDBName
                            Me.ReportHeaderName = mobjBRSelectionInfo.ReportName
                        End If

                    Next

                ElseIf mobjBRSelectionInfo.IsSearchReport = True AndAlso mobjBRSelectionInfo.IsAuditReport = True Then

                    ' The counter i is still 0 here because the For loop above belongs to the
                    ' other branch, so the first share gets blnServerLvel True, and setting i to 1
                    ' makes every later share False.
                    For Each objsharedFolder As NTFSSecurityManagementSuiteCommon.ShareFolderWrapper In ASACLInfo.ShareWrapper
                        blnServerLvel = (i = 0)
                        i = 1
                        If Not ISEmpty(Trim(objsharedFolder.ShareName)) Then
                            objReports.PutUNCFolderPathName(objsharedFolder.ShareName)
                            SqlQuery = objReports.Query
                            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                FillDGrid(Grd1, SqlQuery, strReportDBName, objReports.GetGridHeader, False, blnServerLvel)
                            ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                                FillDGridSQL(Grd1, SqlQuery, strReportDBName, objReports.GetGridHeader, False, blnServerLvel)
                            End If
                            Me.ReportViewerSQLQuery = SqlQuery
                            Me.ReportDBName = strReportDBName
                            Me.ReportHeaderName = ASACLInfo.ReportName
                        End If

                    Next
                End If

                txtStatus.Visible = False
                txtCurrentlyProcessedFolderName.Visible = False
            Else
                ' Painting is suspended, then the analyser collects using the global enumeration
                ' mode and whichever of the domain and server lists have entries, adding the
                ' groups list when GroupsRequired is set. For example ServerCounter 3,
                ' DomainCounter 0 and GroupsRequired True collects servers with groups. With both
                ' counters at zero no collection runs, but the grid is still filled from the
                ' analyser's Query.
                LockWindowUpdate(Me.Handle.ToInt32)
                objReports.EnumMode = NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode
                If mobjBRSelectionInfo.ServerCounter > 0 And mobjBRSelectionInfo.DomainCounter > 0 Then
                    If mobjBRSelectionInfo.GroupsRequired = False Then
                        objReports.Collect(mobjBRSelectionInfo.ReportKey, Me.Handle.ToInt32, blnRefresh, mobjBRSelectionInfo.DomainList, mobjBRSelectionInfo.ServerList, , , , , False)
                    Else
                        objReports.Collect(mobjBRSelectionInfo.ReportKey, Me.Handle.ToInt32, blnRefresh, mobjBRSelectionInfo.DomainList, mobjBRSelectionInfo.ServerList, mobjBRSelectionInfo.GroupsList, , , , False)
                    End If
                ElseIf mobjBRSelectionInfo.DomainCounter > 0 Then
                    If mobjBRSelectionInfo.GroupsRequired = False Then
                        objReports.Collect(mobjBRSelectionInfo.ReportKey, Me.Handle.ToInt32, blnRefresh, mobjBRSelectionInfo.DomainList, , , , , , False)
                    Else
                        objReports.Collect(mobjBRSelectionInfo.ReportKey, Me.Handle.ToInt32, blnRefresh, mobjBRSelectionInfo.DomainList, , mobjBRSelectionInfo.GroupsList, , , , False)
                    End If
                ElseIf mobjBRSelectionInfo.ServerCounter > 0 Then
                    If mobjBRSelectionInfo.GroupsRequired = False Then
                        objReports.Collect(mobjBRSelectionInfo.ReportKey, Me.Handle.ToInt32, blnRefresh, , mobjBRSelectionInfo.ServerList, , , , , False)
                    Else
                        objReports.Collect(mobjBRSelectionInfo.ReportKey, Me.Handle.ToInt32, blnRefresh, , mobjBRSelectionInfo.ServerList, mobjBRSelectionInfo.GroupsList, , , , False)
                    End If
                End If
                ' The grid is filled from the Reports database with the global second-column sort
                ' flag and server level True; the database name stored for export and email is
                ' taken from the Power Search entry.
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    FillDGrid(Grd1, objReports.Query(), Gobj_Manager_DataHandler.DbName("Reports"), objReports.GetGridHeader, gblnSortColumn2, True)
                ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    FillDGridSQL(Grd1, objReports.Query, Gobj_Manager_DataHandler.SingleSQLDbName("Reports"), objReports.GetGridHeader, gblnSortColumn2, True)
                End If
                Me.ReportViewerSQLQuery = objReports.Query
                Me.ReportDBName = Gobj_Manager_DataHandler.DbName("Power Search")
                Me.ReportHeaderName = mobjBRSelectionInfo.ReportName
                ' The grid header string is kept for the non-permission email path.
                Me.FieldDisplayName = objReports.GetGridHeader()
            End If


            ' Any rows make the grid visible and enable preview, export and email; an empty result
            ' shows the description frame in the grid's place and disables them.
            If Grd1.RowCount >= 1 Then
                My.Forms.MainForm.SetDataAvailable(False)
            End If
            If Grd1.RowCount >= 1 Then
                Grd1.Visible = True
                FraDescription.Visible = False
                StatusPanel.Visible = False
                Call EnableDisableToolStripButtons(True)
            Else
                Grd1.Visible = False
                FraDescription.Visible = True
                StatusPanel.Visible = False
                FraDescription.Location = Grd1.Location
                Call EnableDisableToolStripButtons(False)
            End If
            ' For searches, the saved folder options of the first share (subfolder inclusion,
            ' depth, hidden items) are read and joined into a key such as "<share>|True|2|False",
            ' since Boolean and Int16 values concatenate as their text; GetBuiltinReportStatus
            ' uses that key and the search name to fetch the run's return code.
            If mobjBRSelectionInfo.IsSearchReport = True AndAlso mobjBRSelectionInfo.IsAuditReport = False Then
                If Not mobjBRSelectionInfo Is Nothing Then
                    If Not ISEmpty(Trim(mobjBRSelectionInfo.SharedFolderList(0))) Then
                        Dim blnIncludeSubFolders As Boolean = False
                        Dim intsubfolderLevel As Int16 = 0
                        Dim blnIncludehiddenitems As Boolean = False
                        Dim strFolderSettingsName As String = ""
                        Dim strFolderPermBasicOrAdvOptn As String = String.Empty

                        ' Each lookup picks the Power Search database by backend: DbName for
                        ' Access or SingleSQLDbName for SQL Server, with the matching result table
                        ' name.
                        GetFolderPermReportLevelOptions(IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, Gobj_Manager_DataHandler.DbName("Power Search"), Gobj_Manager_DataHandler.SingleSQLDbName("Power Search")), mobjBRSelectionInfo.ReportKey, blnIncludehiddenitems, Gobj_Manager_DataHandler.GetTableResName("Power Search"))

                        Dim mobjfolderoption As Object = mobjBRSelectionInfo.SharedFolderList
                        GetFolderOptionsForSharedFolder(mobjfolderoption(0), IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, Gobj_Manager_DataHandler.DbName("Power Search"), Gobj_Manager_DataHandler.SingleSQLDbName("Power Search")), mobjBRSelectionInfo.ReportKey, blnIncludeSubFolders, intsubfolderLevel, Gobj_Manager_DataHandler.GetTableResName("Power Search"))

                        strFolderSettingsName = mobjBRSelectionInfo.SharedFolderList(0) & "|" & blnIncludeSubFolders & "|" & intsubfolderLevel & "|" & blnIncludehiddenitems

                        GetBuiltinReportStatus(strFolderSettingsName, mobjBRSelectionInfo.SearchReportName, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, Gobj_Manager_DataHandler.DbName("Power Search"), Gobj_Manager_DataHandler.SingleSQLDbName("Power Search")), returnCode, Gobj_Manager_DataHandler.GetTableResName("Power Search"), mstrReportDate)
                    End If
                End If

            ElseIf mobjBRSelectionInfo.IsSearchReport = True AndAlso mobjBRSelectionInfo.IsAuditReport = True Then
                ' Audit searches use the first ShareWrapper entry and skip the lookup when the
                ' collection is empty, which leaves returnCode empty and the status reported as
                ' success.
                If ASACLInfo.ShareWrapper.Count > 0 Then
                    If Not ISEmpty(Trim(ASACLInfo.ShareWrapper(0).ShareName)) Then
                        Dim blnIncludeSubFolders As Boolean = False
                        Dim intsubfolderLevel As Int16 = 0
                        Dim blnIncludehiddenitems As Boolean = False
                        Dim strFolderSettingsName As String = ""
                        Dim strFolderPermBasicOrAdvOptn As String = String.Empty

                        GetFolderPermReportLevelOptions(IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, Gobj_Manager_DataHandler.DbName("Power Search"), Gobj_Manager_DataHandler.SingleSQLDbName("Power Search")), mobjBRSelectionInfo.ReportKey, blnIncludehiddenitems, Gobj_Manager_DataHandler.GetTableResName("Power Search"))

                        GetFolderOptionsForSharedFolder(ASACLInfo.ShareWrapper(0).ShareName, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, Gobj_Manager_DataHandler.DbName("Power Search"), Gobj_Manager_DataHandler.SingleSQLDbName("Power Search")), mobjBRSelectionInfo.ReportKey, blnIncludeSubFolders, intsubfolderLevel, Gobj_Manager_DataHandler.GetTableResName("Power Search"))


                        strFolderSettingsName = ASACLInfo.ShareWrapper(0).ShareName & "|" & blnIncludeSubFolders & "|" & intsubfolderLevel & "|" & blnIncludehiddenitems

                        GetBuiltinReportStatus(strFolderSettingsName, mobjBRSelectionInfo.SearchReportName, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, Gobj_Manager_DataHandler.DbName("Power Search"), Gobj_Manager_DataHandler.SingleSQLDbName("Power Search")), returnCode, Gobj_Manager_DataHandler.GetTableResName("Power Search"), mstrReportDate)
                    End If
                End If
            End If
            ' A return code of "C" marks the run cancelled on the main form and in the status
            ' label; any other value, including an empty one, reports success.
            If returnCode = "C" Then
                My.Forms.MainForm.SetCancelled(True)
                StatusLabel.Text = "Status: Canceled"
            Else
                My.Forms.MainForm.SetCancelled(False)
                StatusLabel.Text = "Status: Success"
            End If
            ' Replaces the date read above with the current time, formatted as day, abbreviated
            ' month, four-digit year and a 12-hour clock with AM/PM.
            mstrReportDate = Now.ToString("dd MMM, yyyy hh:mm:ss tt")
            GeneratedLabel.Text = "Generated on: " & Me.ReportDate
            ' Unlocks the painting suspended before loading.
            LockWindowUpdate(0)
            objReports = Nothing
            ' Non-search permission reports have their scan profile and server settings for this
            ' report key reset after the run.
            If mobjBRSelectionInfo.IspermissionReport = True And mobjBRSelectionInfo.IsSearchReport = False Then
                ResetPermissionreportScanprofileSettings(mobjBRSelectionInfo.ReportKey)
                ResetPermissionreportServerSettings(mobjBRSelectionInfo.ReportKey)

            End If
        Catch ex As Exception
            ' Errors are logged under SECTIONNAME and painting is unlocked so the window is not
            ' left frozen; the grid and panels keep whatever state they had reached.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, SECTIONNAME, "CollectReport")
            LockWindowUpdate(0)
        End Try
    End Sub

    ''' <summary>
    ''' Shared click handler for ten toolbar items, dispatched on the item's Name; refresh, export
    ''' and email act, while preview, print, filter and customize do nothing. While it runs, the
    ''' global backend setting is forced to Access and the global module name, short name and
    ''' version are set. If the backend was SQL Server it is restored afterwards, on the normal path
    ''' and on the error path through Cleanup.
    ''' </summary>
    Private Sub tbrTools_ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles refreshex.Click, export.Click, filter.Click, exportplus.Click, printplus.Click, print.Click, customize.Click, preview.Click, email.Click, favorites.Click
        Dim b As System.Windows.Forms.ToolStripItem
        b = sender
        On Error GoTo ErrHandle
        Dim strRepDBName As String
        Dim SqlQuery As String
        Dim objexportsettingsinfo As NTFSSecurityManagementSuiteCommon.ExportSettingsInfo = New NTFSSecurityManagementSuiteCommon.ExportSettingsInfo()
        Dim bool_Temp As Boolean
        Dim varRange As Object
        ' bool_Temp records whether the backend was SQL Server, so the switch to Access can be
        ' undone at the end.
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            bool_Temp = True
        End If
        NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
        NTFSSecurityManagementSuiteCommon.mVariables.gstrCurrentModuleName = "NTFS Security Manager"
        NTFSSecurityManagementSuiteCommon.mVariables.gstrCurrentModuleShortName = "NTFSSecurityManager"
        NTFSSecurityManagementSuiteCommon.mVariables.gstrCurrentModuleVersion = "3.1.0"
        Select Case b.Name
            Case "refreshex"
                ' Columns are cleared so the refreshed collection starts from an empty grid.
                Grd1.ColumnCount = 0
                Call Collect(True)
            Case "export"
                ' The placeholder name "<New search(unsaved)>" is shown without its angle
                ' brackets; otherwise the saved search name becomes the header. The comparison
                ' ignores case.
                If (String.Equals(mobjBRSelectionInfo.SearchReportName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase)) Then
                    Me.ReportHeaderName = "New search(unsaved)"
                Else
                    Me.ReportHeaderName = mobjBRSelectionInfo.SearchReportName
                End If
                ' Export applies only to permission search reports: the settings carry the grid,
                ' this form, the date and the application path, CollectExportQueryforPowerSearch
                ' fills the per-share query list, and the export uses the stored database name and
                ' query.
                If mobjBRSelectionInfo.IspermissionReport = True And mobjBRSelectionInfo.IsSearchReport = True Then
                    objexportsettingsinfo.ReportName = Me.ReportHeaderName
                    objexportsettingsinfo.Grd = Grd1
                    objexportsettingsinfo.ParentForm = Me
                    objexportsettingsinfo.ReportGenerateDate = ReportDate
                    objexportsettingsinfo.ApplicationDirectoryPath = NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("", True)
                    objexportsettingsinfo.IsSQLExportSupported = True
                    Me.CollectExportQueryforPowerSearch(objexportsettingsinfo)
                    ExportReportUsingReportServices(objexportsettingsinfo, ReportDBName, ReportViewerSQLQuery, False, False, Grd1.ColumnCount)
                End If
            Case "preview"
            Case "print"
            Case "filter"
            Case "customize"
            Case "email"
                If (String.Equals(mobjBRSelectionInfo.SearchReportName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase)) Then
                    Me.ReportHeaderName = "New search(unsaved)"
                Else
                    Me.ReportHeaderName = mobjBRSelectionInfo.SearchReportName
                End If
                ' Permission reports are emailed from the per-share query list; other reports are
                ' emailed from the grid with the stored query, database name and field list.
                If mobjBRSelectionInfo.IspermissionReport = True Then
                    objexportsettingsinfo.Grd = Grd1
                    objexportsettingsinfo.ParentForm = Me
                    objexportsettingsinfo.ReportGenerateDate = ReportDate
                    objexportsettingsinfo.ApplicationDirectoryPath = NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("", True)
                    objexportsettingsinfo.ReportName = Me.ReportHeaderName
                    Me.CollectExportQueryforPowerSearch(objexportsettingsinfo)

                    Call EmailReportViewerDataEXForPermissionDataUpdated(objexportsettingsinfo.SQLQueryListExpEmail, Me, Me.ReportDBName, Me.CurrentModuleLongName, Me.CurrentModuleShortName, Me.CurrentModuleVersion, "", "Nothing", "Nothing", True, False, ReportDate)
                    objexportsettingsinfo = Nothing
                Else
                    Call EmailReportViewerDataEXUpdated(Grd1, Me, Me.ReportViewerSQLQuery, Me.ReportDBName, Me.FieldDisplayName, "Nothing", "Nothing", False, False, ReportDate)
                End If

        End Select
        If bool_Temp Then
            NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
        End If
' Reached after a normal Select and, through Resume, from the error handler.
Cleanup:
        varRange = Nothing
        If bool_Temp Then
            NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer
        End If
        Exit Sub
ErrHandle:
        ' Errors are logged under the "frmEvents" section, then execution resumes at Cleanup so
        ' the backend setting is restored.
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmEvents", "tbrTools_ButtonClick")
        Resume Cleanup
    End Sub
    ''' <summary>
    ''' Preview, export and email are switched together; CollectReport enables them when the grid
    ''' has rows and disables them when it is empty.
    ''' </summary>
    Private Sub EnableDisableToolStripButtons(ByVal enable As Boolean)
        If (enable) Then
            preview.Enabled = True
            export.Enabled = True
            email.Enabled = True
        Else
            preview.Enabled = False
            export.Enabled = False
            email.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Runs for each painted cell: column 0 goes to the merge routine, column 1 too when the global
    ''' sort-second-column flag is set, and search reports pass every index from 1 to ColumnCount.
    ''' The last column is then set to fill the remaining width with a 200 pixel minimum.
    ''' </summary>
    Private Sub Grd1_CellPainting(ByVal sender As Object, ByVal e As DataGridViewCellPaintingEventArgs) Handles Grd1.CellPainting
        App.GridViews.GridViewEnhancer.MergeSelectedRow(sender, 0, e)
        If (gblnSortColumn2 = True) Then
            App.GridViews.GridViewEnhancer.MergeSelectedRow(sender, 1, e)
        End If
        If (mobjBRSelectionInfo.IsSearchReport = True) Then
            For i As Integer = 1 To Grd1.ColumnCount Step 1
                App.GridViews.GridViewEnhancer.MergeSelectedRow(sender, i, e)
            Next
        End If

        Grd1.Columns(Grd1.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Grd1.Columns(Grd1.Columns.Count - 1).MinimumWidth = 200


    End Sub
    ''' <summary>
    ''' Grid resizes also re-check the stored collection status through the form's resize logic.
    ''' </summary>
    Private Sub Grd1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grd1.Resize
        frmEvents_Resize(Me, New System.EventArgs())

    End Sub
    ''' <summary>
    ''' Refresh plus DoEvents lets status text changes appear while a long collection is running.
    ''' </summary>
    Private Sub txtStatus_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStatus.TextChanged
        txtStatus.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Private Sub txtStatus_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStatus.Enter
        txtStatus.Refresh()
    End Sub
    ''' <summary>
    ''' Same immediate repaint for the name of the folder currently being processed.
    ''' </summary>
    Private Sub txtCurrentlyProcessedFolderName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCurrentlyProcessedFolderName.TextChanged
        txtCurrentlyProcessedFolderName.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Private Sub txtCurrentlyProcessedFolderName_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCurrentlyProcessedFolderName.Enter
        txtCurrentlyProcessedFolderName.Refresh()
    End Sub
    ''' <summary>
    ''' A right-click focuses the grid, prepares the main form's menu for the grid context, attaches
    ''' it to the grid and shows it at the pointer position.
    ''' </summary>
    Private Sub Grd1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Grd1.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Grd1.Focus()
            SetMenuFor("Grid", 0, 0)
            Grd1.ContextMenuStrip = My.Forms.MainForm.mnuContextMenu
            Grd1.ContextMenuStrip.Show(Grd1, New System.Drawing.Point(e.X, e.Y))
            Grd1.ContextMenuStrip.Close()
        End If
    End Sub
    ''' <summary>
    ''' Writes the grid into a fresh Access file under the application path, in a table whose schema
    ''' is chosen from the numeric part of the report key. Report types without a schema return
    ''' False and no file is created. Values are matched to columns by trimmed header text, so grid
    ''' headers must equal the table's column names.
    ''' </summary>
    Public Function SavePermissionDataInMDBForReportViwer(ByVal objGrid As DataGridView) As Boolean
        '' Save the data in .mdb file
        Dim objConnection As Object = Nothing
        Dim ObjRec As Object = Nothing
        Dim strClmnHeader As String
        Dim blnRetVal As Boolean
        Dim i, j As Integer
        Dim strHeader As Object
        Dim strCreateTables As String
        Dim lngReportType As Integer
        Dim strPath As String
        Dim strTempFilPath As String = "TempPermissionForPrint.ark"
        ' The .ark file is rebuilt on every call; an existing copy is deleted first.
        strPath = NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath(strTempFilPath, True)


        blnRetVal = False
        Try

            ' Dir returns an empty string when the file is absent, so Kill runs only for an
            ' existing file.
            If Len(Dir(strPath)) Then
                Kill(strPath)
            End If

            'Get the Name of the Columns
            strClmnHeader = ExtractColumnNamesFromDataGridView(objGrid, True)
            ' Header texts must not contain commas, because the joined list is split on commas
            ' here.
            strHeader = strClmnHeader.Split(",")
            If mobjBRSelectionInfo.ReportKey <> "" Then
                ' Strips "Report" from the key and converts the rest, so "Report212" gives 212; an
                ' empty key leaves 0, which falls to the final Else.
                lngReportType = Replace(mobjBRSelectionInfo.ReportKey, "Report", "")
            End If

            ' Decide the table struture according to the permiison type and result type
            If lngReportType = 222 Then                  'ResultType(User Name),PermissionType(Permission),LevelType(File and Fodler)
                strCreateTables = "Create table [tblPermissions] ([User Name] Text(255), [Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf lngReportType = 211 Then  'ResultType(Folder Path),PermissionType(Permission),LevelType(Folder Level)
                strCreateTables = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User Name] TEXT(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf lngReportType = 223 Then   'ResultType(User Name),PermissionType(Permission),LevelType(File Level)
                strCreateTables = "Create table [tblPermissions] ([User name] Text(255), [Folder/File Path] Text(255), [Folder/File Name] Text(255), [Folder/File Type]  Text(35), [Owner] Text(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255))"
            ElseIf lngReportType = 212 Then   'ResultType(Folder Path),PermissionType(Permission),LevelType(File Level)
                strCreateTables = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User Name] Text(255), [Security] TEXT(255), [Inherited] Text(6), [Apply To] Text(255))"

                ' When permission type = Effective Permission
            ElseIf lngReportType = 214 Then  'ResultType(User Name),PermissionType(Effective Permission),LevelType(Folder Level)
                strCreateTables = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User/Group Name] TEXT(255), [Type (Inherited & Explicit)]memo,[Effective Permissions] memo)"
            ElseIf lngReportType = 224 Then   'ResultType(Folder Path),PermissionType(Effective Permission),LevelType(Folder Level)
                strCreateTables = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User/Group Name] TEXT(255), [Type (Inherited & Explicit)]memo,[Effective Permissions] memo)"
            ElseIf lngReportType = 215 Then  'ResultType(User Name),PermissionType(Effective Permission),LevelType(File Level)
                strCreateTables = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User/Group Name] Text(255), [Type (Inherited & Explicit)] memo,[Effective Permissions] memo)"
            ElseIf lngReportType = 225 Then  'ResultType(Folder Path),PermissionType(Effective Permission),LevelType(File Level)
                strCreateTables = "Create table [tblPermissions] ([Folder/File Path] Text(255), [Folder/File Name] Text(255),[Folder/File Type] Text(255), [Owner] Text(255), [User/Group Name] Text(255), [Type (Inherited & Explicit)] memo,[Effective Permissions] memo)"
            ElseIf lngReportType = 213 Then  'ResultType(User Name),PermissionType(Permission),LevelType(File Level)
                strCreateTables = "Create table [tblPermissions] ([Folder Path] Text(255), [Sub-Folders] Text(255), [Owner] Text(255), [User Name] TEXT(255), [Security] Text(255), [Inherited] Text(6), [Apply To] Text(255),[Type(Inherited & Explicit)] memo)"
            Else
                ' Leaving the Try this way still runs Finally, which returns False.
                GoTo Cleanup
            End If


            ' Now start with MDB and add data to it
            If CreateMDB(strPath) Then
                ' CreateMDB has built the empty database; the table is now created through an ADO
                ' connection and rows are added through a recordset.
                objConnection = CreateObject("ADODB.Connection")
                ObjRec = CreateObject("ADODB.RecordSet")
                If OpenConnection(objConnection, strPath) Then
                    objConnection.execute(strCreateTables, , adExecuteNoRecords)
                    ' The condition 1=2 matches no rows, so the recordset opens empty but exposes
                    ' the table's columns for AddNew.
                    If OpenRecordSet(ObjRec, "SELECT * FROM [tblPermissions] WHERE 1=2", objConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockOptimistic) Then
                        ' For each grid row a new record is added, each cell is assigned to the
                        ' column with the same header name, and the record is saved; an error
                        ' recorded in Err is logged and stops the loop.
                        For j = 0 To objGrid.RowCount - 1
                            Err.Clear()
                            ObjRec.AddNew()
                            For i = 0 To objGrid.ColumnCount - 1
                                ObjRec(Trim(strHeader(i))) = objGrid.Rows(j).Cells(i).Value
                            Next
                            ObjRec.Update()
                            If Err.Number Then
                                blnRetVal = False
                                NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmBuiltinReport", "SaveInsightDataInMDBForReportViwer")
                                Exit For
                            End If
                        Next j

                        blnRetVal = True
                    End If
                End If
            End If
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmPowerSearchReport", "SavePermissionDataInMDBForReportViewer")
            blnRetVal = False
        Finally
            ' Return the value and exit out of the function
            Call CloseConnection(objConnection)

            ' Connection and recordset are closed in Finally whether or not the writes succeeded,
            ' and the return value is set last.
            Call CloseRecordset(ObjRec)
            SavePermissionDataInMDBForReportViwer = blnRetVal
        End Try
Cleanup:

    End Function
    ''' <summary>
    ''' Joins the grid's header texts with commas, bracketing each name unless blnOnlyHeaderText is
    ''' True; headers A and B give "[A],[B]" or "A,B". A grid with no columns returns Nothing.
    ''' </summary>
    Private Function ExtractColumnNamesFromDataGridView(ByRef objGrid As DataGridView, Optional ByVal blnOnlyHeaderText As Boolean = False) As String
        '' Purpose: This function returns a comma, separated list of Column header
        '' of the given DataGridView Object

        '//Local variables
        Dim intColumn As Int16
        Dim strColumnNames As String = Nothing
        Dim strTempColumnNames As String = Nothing
        If objGrid.ColumnCount > 0 Then
            If blnOnlyHeaderText = False Then
                strTempColumnNames = strTempColumnNames & "[" & objGrid.Columns(0).HeaderText & "]"
                For intColumn = 1 To objGrid.ColumnCount - 1
                    strTempColumnNames = strTempColumnNames & ",[" & objGrid.Columns(intColumn).HeaderText & "]"
                Next
            Else
                strTempColumnNames = strTempColumnNames & objGrid.Columns(0).HeaderText
                For intColumn = 1 To objGrid.ColumnCount - 1
                    strTempColumnNames = strTempColumnNames & "," & objGrid.Columns(intColumn).HeaderText
                Next
            End If
        End If
        'Return the values
        strColumnNames = strTempColumnNames
        ExtractColumnNamesFromDataGridView = strColumnNames

    End Function
    ''' <summary>
    ''' Copies the grid into ResultTable, adding one string column per header text and one row per
    ''' grid row, filled by column position. Duplicate header texts make Columns.Add throw, which
    ''' the Catch logs and turns into False; a grid with no columns also ends in the Catch, because
    ''' the header list is Nothing.
    ''' </summary>
    Public Function SavePermissionDataInTableForReportViwer(ByVal objGrid As DataGridView, ByRef ResultTable As DataTable) As Boolean
        '' Save the data in ArrayList 
        Dim j As Integer = 0
        Dim i As Integer = 0
        Dim objRec As Object = Nothing
        Dim objConnection As Object = Nothing
        Dim strHeader As Object
        Dim blnRetVal As Boolean
        Dim strClmnHeader As String
        Dim NewRow As DataRow
        Dim ColName As String
        Dim intCounter As Integer = 0
        Dim lngReportType As Integer
        Dim strReportKey As String = String.Empty


        blnRetVal = False
        Try
            ' Get the Name of the Columns
            strClmnHeader = ExtractColumnNamesFromDataGridView(objGrid, True)
            strHeader = strClmnHeader.Split(",")
            For Each ColName In strHeader
                ResultTable.Columns.Add(ColName)
            Next

            For j = 0 To objGrid.RowCount - 1
                Err.Clear()
                NewRow = ResultTable.NewRow()


                For i = 0 To objGrid.ColumnCount - 1
                    NewRow(i) = objGrid.Rows(j).Cells(i).Value
                Next

                ResultTable.Rows.Add(NewRow)
                If Err.Number Then
                    blnRetVal = False
                    NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmPowerSearchReport", "SaveInsightDataInTableForReportViwer")
                    Exit For
                End If
            Next j

            blnRetVal = True
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "frmPowerSearchReports", "SavePermissionDataInTableForReportViewer")
            blnRetVal = False
        Finally
            ' Return the value and exit out of the function
            SavePermissionDataInTableForReportViwer = blnRetVal
        End Try
    End Function
    ''' <summary>
    ''' Creates an empty Access database at strPath through ADOX with the Jet 4.0 provider; the
    ''' result starts as True and becomes False only when an error jumps to the handler, which logs
    ''' it.
    ''' </summary>
    Public Function CreateMDB(ByVal strPath As String) As Boolean
        ' Returns True if successful,
        '         False if not!
        On Error GoTo createerr
        CreateMDB = True
        ' Microsoft recommends early binding but late binding works just as well
        Dim oCat As Object
        oCat = CreateObject("ADOX.Catalog")
        oCat.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strPath)

        ' Clean up
        oCat = Nothing
        Exit Function

createerr:
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchReports", "CreateMDB")
        Return False
    End Function
    ''' <summary>
    ''' The find button runs the same grid search as Enter in the find box.
    ''' </summary>
    Private Sub find_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles find.Click
        SearchData(txtFind.Text.Trim(), Grd1)

    End Sub
    ''' <summary>
    ''' Reads the ReportStatus stored for a window handle from the current backend: tblStatus in
    ''' ManagerPowerSearch.dat for Access, or ManagerPowerSearchtblStatus in the auditor database
    ''' named after this computer for SQL Server. strStatus comes back empty when no row matches;
    ''' frmEvents_Resize treats "C" as cancelled.
    ''' </summary>
    Public Sub GetPowerSearchDataCollectionStatus(ByRef windowhandle As String, ByRef strStatus As String)
        On Error GoTo GetStatusErr
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim strSqlstring As String
        Dim strDBName As String
        If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            strStatus = ""
            strSqlstring = "Select [ReportStatus] from tblStatus where [CurrentWindowHandle]=" & Quotes(windowhandle)
            objConnection = CreateObject("ADODB.Connection")
            objRecordset = CreateObject("ADODB.Recordset")
            strDBName = "ManagerPowerSearch.dat"
            If OpenConnection(objConnection, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath(strDBName, True)) Then
                If OpenRecordSet(objRecordset, strSqlstring, objConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockBatchOptimistic) Then
                    If Not objRecordset.Eof Then
                        strStatus = objRecordset("ReportStatus").value
                    End If
                End If
                CloseRecordset(objRecordset)
            End If
            CloseConnection(objConnection)
        ElseIf (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer) Then
            If OpenDBConnectionEx(objConnection, NTFSSecurityManagementSuiteCommon.mGlob.NTFS_AUDITOR & "-" & My.Computer.Name) Then
                strStatus = String.Empty

                strSqlstring = "Select [ReportStatus] from [ManagerPowerSearchtblStatus] where [CurrentWindowHandle]=" & Quotes(windowhandle)
                If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(objConnection, objRecordset, strSqlstring) Then
                    If Not objRecordset.Eof Then
                        strStatus = objRecordset("ReportStatus").value
                    End If
                End If
                CloseRecordsetEx(objRecordset)
            End If
            CloseDBConnectionEx(objConnection)
        End If

' The error path resumes here; for Access the connection and recordset are closed again if they
' are still set.
End_GetStatus:
        If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            If Not (objConnection Is Nothing) Then
                CloseConnection(objConnection)
            End If

            If Not (objRecordset Is Nothing) Then
                CloseRecordset(objRecordset)
            End If
        End If
        Exit Sub
GetStatusErr:
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "modglob", "GetPowerSearchReportDataCollectionStatus")
        Resume End_GetStatus
    End Sub
    ''' <summary>
    ''' Opens the search settings form as a dialog summarising the current selection and audit
    ''' selection; errors are logged.
    ''' </summary>
    Private Sub cmdShowSummary_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowSummaryButton.Click
        Dim objPowerSearchSummary As SearchSettingsForm
        objPowerSearchSummary = New SearchSettingsForm()
        Try
            objPowerSearchSummary.LoadNewSearchSummary(mobjBRSelectionInfo, ASACLInfo)
            objPowerSearchSummary.ShowDialog()
            objPowerSearchSummary = Nothing
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchReports", "cmdShowSummary_Click")
        End Try
    End Sub
#Region "Export Report Export Query Functions"
    ''' <summary>
    ''' Builds the SQL query list used by export and email. A new analyser is configured the same
    ''' way CollectReport configures one for Report255 or Report256, then for each non-blank entry
    ''' of SharedFolderList the UNC path is set and a non-blank Query is added. No collection runs
    ''' here; only queries are produced.
    ''' </summary>
    Public Sub CollectExportQueryforPowerSearch(ByRef InputExportSettings As NTFSSecurityManagementSuiteCommon.ExportSettingsInfo)
        Dim y As Integer
        Dim blnServerLevel As Boolean
        Dim strInfo As String = String.Empty
        Dim strServerList As String = String.Empty
        Dim strGroupsList As String = String.Empty

        Dim objReports As New NTFSManagerAnalyser.Reports()
        ' Clearing first means repeated exports or emails do not accumulate queries.
        InputExportSettings.SQLQueryListExpEmail.Clear() 'Clear the List
        ' Also sets ReportHeaderName and the settings' report name, so export and email show the
        ' same header.
        If (String.Equals(mobjBRSelectionInfo.SearchReportName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase)) Then
            Me.ReportHeaderName = "New search(unsaved)"
        Else
            Me.ReportHeaderName = mobjBRSelectionInfo.SearchReportName
        End If
        InputExportSettings.ReportName = Me.ReportHeaderName
        objReports.GObj_DataHandler = Gobj_Manager_DataHandler
        Gobj_Manager_DataHandler.GStr_Tab = "Reports" & "-" & mobjBRSelectionInfo.ReportKey

        ' Non-permission reports add no queries, which leaves the list empty.
        If mobjBRSelectionInfo.IspermissionReport = True Then
            Dim strReportKey As String = String.Empty
            strReportKey = mobjBRSelectionInfo.ReportKey
            If mobjBRSelectionInfo.IsSearchReport = True AndAlso mobjBRSelectionInfo.IsAuditReport = False AndAlso String.Equals(strReportKey, "Report255") Then
                objReports.ConnectionMGRObject = gobjConnectionMGR
                objReports.SelectedAceTypes = mobjBRSelectionInfo.SelectedAceTypes
                objReports.BasicPermissions = mobjBRSelectionInfo.BasicPermissions
                objReports.AdvancedPermissions = mobjBRSelectionInfo.AdvancedPermissions
                objReports.CommonPermissions = mobjBRSelectionInfo.CommonPermissions
                objReports.ReportName = mobjBRSelectionInfo.SearchReportName
                objReports.IsSearchReport = True
                objReports.IncludeFiles = mobjBRSelectionInfo.IncludeFiles
                objReports.ExactPermissions = mobjBRSelectionInfo.ExactPermissions
                objReports.InheritanceMode = mobjBRSelectionInfo.InheritanceMode
                objReports.IsBasic = mobjBRSelectionInfo.IsBasic
                objReports.SearchStartStringlist = mobjBRSelectionInfo.SearchStartStringlist
                objReports.SearchEndStringlist = mobjBRSelectionInfo.SearchEndStringlist


                ' These text boxes are hidden once CollectReport finishes, so after a completed
                ' run the progress controls are not attached here.
                If txtStatus.Visible = True Then
                    objReports.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl()
                    objReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl()
                End If

                If txtCurrentlyProcessedFolderName.Visible = True Then
                    objReports.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl()
                End If

            ElseIf mobjBRSelectionInfo.IsSearchReport = True AndAlso mobjBRSelectionInfo.IsAuditReport = True AndAlso String.Equals(strReportKey, "Report256") Then
                objReports.ConnectionMGRObject = gobjConnectionMGR
                objReports.ReportName = mobjBRSelectionInfo.SearchReportName
                objReports.IsSearchReport = True
                objReports.IsAuditReport = True
                objReports.ExactPermissions = ASACLInfo.IsExactPermissions
                objReports.AdvancedPermissions = ASACLInfo.Permissions
                objReports.AuditReportInfoSelection = ASACLInfo

                If txtStatus.Visible = True Then
                    objReports.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl()
                    objReports.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl()
                End If

                If txtCurrentlyProcessedFolderName.Visible = True Then
                    objReports.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl()
                End If

            End If
            ' Shares come from SharedFolderList for both search kinds; the query for each share is
            ' read right after its UNC path is set.
            For y = 0 To UBound(mobjBRSelectionInfo.SharedFolderList)
                blnServerLevel = (y = 0)
                If Not ISEmpty(Trim(mobjBRSelectionInfo.SharedFolderList(y))) Then
                    objReports.PutUNCFolderPathName(mobjBRSelectionInfo.SharedFolderList(y))
                    If String.IsNullOrWhiteSpace(objReports.Query) = False Then
                        InputExportSettings.SQLQueryListExpEmail.Add(objReports.Query())
                    End If
                End If
            Next
        End If
    End Sub
#End Region
End Class
End Namespace
