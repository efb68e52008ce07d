Option Strict Off
Option Explicit On
Imports NTFSSECURITYMANAGEMENTSUITE
Imports NTFSAuditorManager
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports
Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPowerSearchReports
    ''' <summary>
    ''' Module label passed to WriteToLog when CreateMDB fails; other methods log with their own
    ''' literal labels.
    ''' </summary>
    Private Const C_Module = "NTFSSecurityManagementSuite-Main-frmPowerSearchReports"
    ''' <summary>
    ''' The next four fields back the matching public properties; ReportDBName and
    ''' ReportViewerSQLQuery are passed straight into the export and email helpers.
    ''' </summary>
    Dim gStr_ReportHeaderName As String
    Dim gStr_ReportViewerSQLQuery As String
    Dim gStr_ReportDBName As String
    Dim gStr_FieldDisplayName As String

    ''' <summary>
    ''' The three module-name fields are copied into NTFSSecurityManagementSuiteCommon globals at
    ''' the start of every toolbar click and passed to the permission email call.
    ''' </summary>
    Private gStr_CurrentModuleLongName As String  'Current Module Longname
    Private gStr_CurrentModuleShortName As String  'current module short name
    Private gStr_CurrentModuleVersion As String  'Current module version
    ''' <summary>
    ''' The search definition (report key, name, permission options, shared folder lists, custom
    ''' fields). Every collect, query and export path dereferences it, so it must be set through
    ''' BRSelectionInfoObject before Load runs.
    ''' </summary>
    Dim gobjBuiltinReportSelectionInfo As BuiltinReportSelectionInfo
    ''' <summary>
    ''' Created anew by each Collect call; CollectReport reads its cancel window handle, and the
    ''' export query builders read its text controls, so both expect Collect to have run first.
    ''' </summary>
    Private WithEvents objProcessingDlg As ProgressDialogController
    ''' <summary>
    ''' Exposed as isReferesh; Collect writes it before opening the progress dialog so the dialog's
    ''' collector can see whether this is a refresh.
    ''' </summary>
    Dim gchk_Refresh As Boolean = False 'Refresh=True or Preview=False Status Flag
    Private ReportDateString As String = String.Empty
    ''' <summary>
    ''' Audit selection used when the search is an audit search (Report256); passed to Reports and
    ''' to the settings summary form.
    ''' </summary>
    Dim gASACLInfo As NTFSSecurityManagementSuiteCommon.AuditInfoSelection

    ''' <summary>
    ''' Comma-separated column list from the customize dialog; also copied into the selection info,
    ''' where the query builders read it.
    ''' </summary>
    Private gstrCustomFields As String = String.Empty
    Private gstrQueryWithoutFilter As String

    ''' <summary>
    ''' Report generation date text, passed as the date argument to export and both email paths.
    ''' </summary>
    Public Property ReportDate() As String
        Get
            ' Return the value stored in the private variable.
            Return ReportDateString
        End Get

        Set(ByVal Value As String)
            ' Set the private variable to the value assigned to the Property.
            ReportDateString = Value
            'end set
        End Set
    End Property
    ''' <summary>
    ''' True when the current collection was started as a refresh (toolbar refresh or F5), False for
    ''' a first preview.
    ''' </summary>
    Public Property isReferesh() As Boolean
        Get
            ' Return the value stored in the private variable.
            Return gchk_Refresh
        End Get

        Set(ByVal Value As Boolean)
            ' Set the private variable to the value assigned to the Property.
            gchk_Refresh = Value
            'end set
        End Set
    End Property
    ''' <summary>
    ''' Assign this before showing the form; see the field it wraps for who reads it.
    ''' </summary>
    Public Property BRSelectionInfoObject() As BuiltinReportSelectionInfo
        Get
            ' Return the value stored in the private variable.
            Return gobjBuiltinReportSelectionInfo
        End Get

        Set(ByVal Value As BuiltinReportSelectionInfo)
            ' Set the private variable to the value assigned to the Property.
            gobjBuiltinReportSelectionInfo = Value
            'end set
        End Set
    End Property
    Public Property ASACLInfo() As NTFSSecurityManagementSuiteCommon.AuditInfoSelection
        Get
            ' Return the value stored in the private variable.
            Return gASACLInfo
        End Get

        Set(ByVal Value As NTFSSecurityManagementSuiteCommon.AuditInfoSelection)
            ' Set the private variable to the value assigned to the Property.
            gASACLInfo = Value
            'end set
        End Set
    End Property

    ''' <summary>
    ''' Overwritten by export, email and both export-query builders from the search name, so a value
    ''' set from outside does not survive those calls.
    ''' </summary>
    Public Property ReportHeaderName() As String
        Get
            ' Return the value stored in the private variable.
            Return gStr_ReportHeaderName
        End Get

        Set(ByVal Value As String)
            ' Set the private variable to the value assigned to the Property.
            gStr_ReportHeaderName = Value
            'end set
        End Set
    End Property
    Public Property ReportViewerSQLQuery() As String
        Get
            ' Return the value stored in the private variable.
            Return gStr_ReportViewerSQLQuery
        End Get

        Set(ByVal Value As String)
            ' Set the private variable to the value assigned to the Property.
            gStr_ReportViewerSQLQuery = Value
            'end set
        End Set
    End Property
    Public Property ReportDBName() As String
        Get
            ' Return the value stored in the private variable.
            Return gStr_ReportDBName
        End Get

        Set(ByVal Value As String)
            ' Set the private variable to the value assigned to the Property.
            gStr_ReportDBName = Value
            'end set
        End Set
    End Property
    ''' <summary>
    ''' Only the non-permission email path reads this value.
    ''' </summary>
    Public Property FieldDisplayName() As String
        Get
            ' Return the value stored in the private variable.
            Return gStr_FieldDisplayName
        End Get

        Set(ByVal Value As String)
            ' Set the private variable to the value assigned to the Property.
            gStr_FieldDisplayName = Value
            'end set
        End Set
    End Property


    Public Property CurrentModuleLongName() As String
        Get
            ' Return the value stored in the private variable.
            Return gStr_CurrentModuleLongName
        End Get

        Set(ByVal Value As String)
            ' Set the private variable to the value assigned to the Property.
            gStr_CurrentModuleLongName = Value
            'end set
        End Set
    End Property

    Public Property CurrentModuleShortName() As String
        Get
            ' Return the value stored in the private variable.
            Return gStr_CurrentModuleShortName
        End Get

        Set(ByVal Value As String)
            ' Set the private variable to the value assigned to the Property.
            gStr_CurrentModuleShortName = Value
            'end set
        End Set
    End Property

    Public Property CurrentModuleVersion() As String
        Get
            ' Return the value stored in the private variable.
            Return gStr_CurrentModuleVersion
        End Get

        Set(ByVal Value As String)
            ' Set the private variable to the value assigned to the Property.
            gStr_CurrentModuleVersion = Value
            'end set
        End Set
    End Property
    Public Property CustomFields() As String
        Get
            ' Return the value stored in the private variable.
            Return gstrCustomFields
        End Get

        Set(ByVal Value As String)
            ' Set the private variable to the value assigned to the Property.
            gstrCustomFields = Value
            'end set
        End Set
    End Property
    Public Property QueryWithoutFilter() As String
        Get
            ' Return the value stored in the private variable.
            Return gstrQueryWithoutFilter
        End Get

        Set(ByVal Value As String)
            ' Set the private variable to the value assigned to the Property.
            gstrQueryWithoutFilter = Value
            'end set
        End Set
    End Property
    ''' <summary>
    ''' Registers this form with the shared data handler under "Power Search" each time it is
    ''' activated, so the global GObj_DataHandler follows whichever Power Search window has focus,
    ''' then clears the main form's data-available flag.
    ''' </summary>
    Private Sub frmBuiltinReports_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Activated
        'Purpose   : Form Activated events
        'Arguments : eventSender and eventArgs.
        'Returns   : None

        Call SetDataHandler(Me, "Power Search")
        MainForm.SetDataAvailable(False)
    End Sub
	''' <summary>
	''' FormUnLoad runs first, then the global StopMerge flag is reset so other grids can merge
	''' cells again.
	''' </summary>
	Private Sub frmBuiltinReports_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
		'Purpose   : Form close event place the clean up code here
		'Arguments : eventSender and eventArgs.
		'Returns   : None

		Call FormUnLoad()
		mGlob.StopMerge = False
    End Sub
    Private Sub frmBuiltinReports_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        'Procedure :   frmBuiltinReports_KeyDown
        'Purpose   :   To Capture F5 key and refresh the data grid.
        'Arguments :   eventSender and eventArgs.
        '             Eventsender - Source of the Event.
        '             Eventargs   - Information the source passed for this particular event.
        'Returns   :   None

        Dim KeyCode As Short = eventArgs.KeyCode
        ' Modifier flags sit above the low 16 bits of KeyData (Shift &H10000, Control &H20000, Alt
        ' &H40000), so integer division by &H10000 leaves a small bit mask; for Ctrl+Shift+A,
        ' KeyData &H30041 gives 3.
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        ' F5 starts a full re-collection in refresh mode through the modal progress dialog, the
        ' same path as the refresh toolbar button except that the grid columns are not cleared
        ' first.
        If KeyCode = System.Windows.Forms.Keys.F5 Then
            Call Collect(True)
        End If

        ' VB's And evaluates both operands; the search runs only when Enter is pressed while the
        ' find box has focus, with surrounding spaces trimmed.
        If KeyCode = System.Windows.Forms.Keys.Enter And Me.txtFind.Focused = True Then
            SearchData(Me.txtFind.Text.Trim(), Grd1)
        End If

    End Sub
    Private Sub frmBuiltinReports_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Leave
        'Purpose     :   Form Leave events
        'Arguments   :   eventSender and eventArgs.
        
    End Sub
    ''' <summary>
    ''' Precondition: gobjBuiltinReportSelectionInfo is already set, because the title and report
    ''' name box read SearchReportName.
    ''' </summary>
    Private Sub frmBuiltinReports_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        'Purpose   : Form Load events
        'Arguments : eventSender and eventArgs.
        'Returns   : None


        InitializeDataGridView(Grd1, True)

        ' Registers with the data handler on load as well as on activation, so the handler is set
        ' before the first Activated event.
        Call SetDataHandler(Me, "Power Search")

        Me.Text = "Power Search Reports - " & gobjBuiltinReportSelectionInfo.SearchReportName

        Call mGlob.SetToolBarButtonsImage(tbrTools, MainForm.img16by16)
        Me.ReportNameTextBox.Text = gobjBuiltinReportSelectionInfo.SearchReportName
        Me.StatusPanel.Visible = False
        ' Zero columns lets the first grid fill build the column set from the query result instead
        ' of reusing stale columns.
        Me.Grd1.ColumnCount = 0
        ' Counts open report windows in the shared ReportHelpers counter.
        ReportHelpers.GI_ActiveWindows = ReportHelpers.GI_ActiveWindows + 1

        ' Runs the resize logic once at load so the main form's cancelled indicator matches this
        ' window's stored status from the start.
        Call frmBuiltinReport_Resize(Me, New System.EventArgs())

        ' Either timer state gives a width of five-sixths of the parent's display area; a
        ' 1200-pixel-wide area gives 1200 - 200 = 1000, and CInt rounds any fraction.
        If MainForm.tmrAction.Enabled = True Then
            Me.Width = CInt(Me.Parent.DisplayRectangle.Width - (Me.Parent.DisplayRectangle.Width / 6))
        Else
            Me.Width = CInt(Me.Parent.DisplayRectangle.Width - (Me.Parent.DisplayRectangle.Width / 6))
        End If
        ' Height is two-thirds of the parent's display height; 900 pixels gives 900 - 300 = 600.
        Me.Height = CInt(Me.Parent.DisplayRectangle.Height - (Me.Parent.DisplayRectangle.Height / 3))


    End Sub
    ''' <summary>
    ''' Only acts when the IsLocationChanged flag is set: it re-attaches the form as an MDI child of
    ''' MainForm if needed, makes sure the parent is an MDI container, and repaints the parent.
    ''' </summary>
    Private Sub frmBuiltinReports_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
        'Purpose   : Location Changed events
        'Arguments : eventSender and eventArgs.
        'Returns   : None

        If IsLocationChanged = True Then ' Checks whether the location changed property is enabled.
            If IsNothing(Me.MdiParent) Then ' Try to set the MDI parent form if it is not set
                MainForm.IsMdiContainer = True
                Me.MdiParent = MainForm  'Set MDI Parent for Child Form
            End If
            If Me.MdiParent.IsMdiContainer = False Then ' Setting the MDI Container Property for MDI Parent Form
                Me.MdiParent.IsMdiContainer = True
            End If
            Me.MdiParent.Refresh()  'Refreshing the MDI Parent Form
        End If
    End Sub
    ''' <summary>
    ''' Each resize (including grid resizes and the call from Load) reads this window's collection
    ''' status from the database; "C" turns on the main form's cancelled indicator, any other value
    ''' turns it off, and a minimized window always turns it off.
    ''' </summary>
    Private Sub frmBuiltinReport_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        'Purpose   : Used for controls moment while resizing.
        'Arguments : eventSender and eventArgs.
        'Returns   : None

        Dim strcancelStatus As String

        If (Me.WindowState = FormWindowState.Maximized) Or (Me.WindowState = FormWindowState.Normal) Then
            strcancelStatus = String.Empty
            ' The handle string is the same key CollectReport gives the Reports object as
            ' CurrentWindowHandle, so the lookup finds only this window's row.
            Me.GetPowerSearchDataCollectionStatus(CStr(Me.Handle.ToString), strcancelStatus)

            If strcancelStatus = "C" Then
                MainForm.SetCancelled(True)
            Else
                MainForm.SetCancelled(False)
            End If
        Else
            MainForm.SetCancelled(False)
        End If
    End Sub
    ''' <summary>
    ''' True shows the status panel over the grid and resets its text; False hides it and sends it
    ''' behind the grid.
    ''' </summary>
    Private Sub FraStatusVisible(ByVal Visible As Boolean)
        'Purpose   : Shows the Status Frame Panel
        'Arguments : Boolean
        'Returns   : None

        If Visible = True Then
            Me.StatusPanel.Visible = True
            ' The wording uses the search name, so the selection info must already be set when the
            ' panel is shown.
            Me.txtStatusTitle.Text = "Generating search report '" & gobjBuiltinReportSelectionInfo.SearchReportName & "'." & vbNewLine & "This may take several minutes to complete. Please wait..."
            Me.StatusPanel.BringToFront()
            ' Putting the panel at the grid's location makes it cover the grid while collection
            ' runs.
            Me.StatusPanel.Location = Grd1.Location
            Me.txtStatus.Text = ""
            Me.txtCurrentlyProcessedFolderName.Text = ""
            Me.FraDescription.Visible = False
            ' Leaves virtual mode so the later fill loads rows directly.
            Me.Grd1.VirtualMode = False
            ' Forces a repaint before the long collection runs; without it the panel may not
            ' appear until collection ends.
            Me.Refresh()
            Me.StatusPanel.BringToFront()
            ' When the main form's warning label is showing, the cancelled indicator is cleared as
            ' a new collection starts.
            If MainForm.WarningLabel.Visible = True Then
                MainForm.SetCancelled(False)
            End If
        Else
            Me.StatusPanel.Visible = False
            Me.StatusPanel.SendToBack()
        End If
    End Sub

    ''' <summary>
    ''' An Async Sub cannot be awaited, so the caller continues as soon as
    ''' CollectAndDisplayReportAsync reaches its first unfinished await.
    ''' </summary>
    Public Async Sub Prepare()
        'Purpose   : Collects Data
        'Arguments : Refresh
        'Returns   : None
        Await CollectAndDisplayReportAsync()
    End Sub


    ''' <summary>
    ''' Stores the refresh flag, then blocks in ShowDialog until the progress dialog closes; the
    ''' controller gets this form as its DataCollectorObject and drives collection from there.
    ''' </summary>
    Public Sub Collect(Optional ByVal blnRefresh As Boolean = False)
        'Purpose   : Collects Data
        'Arguments : Refresh
        'Returns   : None
        isReferesh = blnRefresh
        Dim objProgressDialog As Object = New ProgressDialog()
        objProcessingDlg = New ProgressDialogController()
        objProcessingDlg.ProgressDialog = objProgressDialog
        objProcessingDlg.DataCollectorObject = Me
        objProcessingDlg.ShowDialog()
    End Sub

    ''' <summary>
    ''' Contains no Await, so it runs to the end on the caller's thread and returns an
    ''' already-completed Task. The blnRefresh argument is passed to Reports.Collect, while the
    ''' field set by Collect is not read here.
    ''' </summary>
    Public Async Function CollectReport(Optional ByVal blnRefresh As Boolean = False) As Task
        'Purpose   : Collects Data
        'Arguments : Refresh
        'Returns   : None
        ' The search's shared folders are collected by the auditor's Reports (015, through 004),
        ' with the permissions chosen in the wizard; the grid then shows what it stored.
        Dim objReports As New NTFSAuditorManager.Reports
        ' Shares the global data handler with the Reports object and tags it with the report key,
        ' for example "Reports-Report255".
        objReports.GObj_DataHandler = GObj_DataHandler
        GObj_DataHandler.GStr_Tab = "Reports-" & gobjBuiltinReportSelectionInfo.ReportKey
        ' Shows the status panel before the long collection starts so the user sees progress text.
        Call FraStatusVisible(True)
        ' Rows written during collection carry this handle string, which is how the resize handler
        ' later finds this window's status.
        objReports.CurrentWindowHandle = Me.Handle.ToString()
        objReports.ConnectionMGRObject = mVariables.gobjConnectionMGR
        objReports.IsSearchReport = True
        objReports.ReportName = gobjBuiltinReportSelectionInfo.SearchReportName
        objReports.SelectedAceTypes = gobjBuiltinReportSelectionInfo.SelectedAceTypes
        objReports.BasicPermissions = gobjBuiltinReportSelectionInfo.BasicPermissions
        objReports.AdvancedPermissions = gobjBuiltinReportSelectionInfo.AdvancedPermissions
        objReports.CommonPermissions = gobjBuiltinReportSelectionInfo.CommonPermissions
        objReports.IncludeFiles = gobjBuiltinReportSelectionInfo.IncludeFiles
        objReports.ExactPermissions = gobjBuiltinReportSelectionInfo.ExactPermissions
        objReports.InheritanceMode = gobjBuiltinReportSelectionInfo.InheritanceMode
        objReports.IsAuditReport = gobjBuiltinReportSelectionInfo.IsAuditReport
        objReports.AuditReportInfoSelection = ASACLInfo
        ' Passes the report key, the progress dialog's cancel window handle, the refresh flag and
        ' the shared folder list; objProcessingDlg must already exist, so this depends on being
        ' reached through Collect.
        objReports.Collect(gobjBuiltinReportSelectionInfo.ReportKey, objProcessingDlg.GetCancelDialogHWND, blnRefresh, , , , gobjBuiltinReportSelectionInfo.SharedFolderList, , , True)
        ' Reloads the grid from what the collection stored; False means no filter was applied.
        Call RefreshGridWithoutCollection(False)
    End Function

    ''' <summary>
    ''' The same handler serves every toolbar button and dispatches on the clicked item's Name.
    ''' </summary>
    Private Sub tbrTools_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles refreshex.Click, preview.Click, print.Click, export.Click, filter.Click, customize.Click, exportplus.Click, printplus.Click, favorites.Click, email.Click
        'Purpose   : Handles ToolBar Button selection
        'Arguments : Cancel and Source
        'Returns   : None

        Dim eventSource As String
        ' The cast runs before On Error is set, so a sender that is not a ToolStripItem raises to
        ' the caller instead of being logged.
        eventSource = CType(eventSender, System.Windows.Forms.ToolStripItem).Name

        On Error GoTo PROC_ERR

        'Button on the toolbar was selected, figure out which one and act

        Dim expsetting As New NTFSSecurityManagementSuiteCommon.ExportSettingsInfo
        Dim ObjNtfsAuditorReports As New NTFSAuditorManager.Reports
        ' Publishes this window's module names to the common library before any export or email
        ' call needs them.
        NTFSSecurityManagementSuiteCommon.gstrCurrentModuleName = gStr_CurrentModuleLongName
        NTFSSecurityManagementSuiteCommon.gstrCurrentModuleShortName = gStr_CurrentModuleShortName
        NTFSSecurityManagementSuiteCommon.gstrCurrentModuleVersion = gStr_CurrentModuleVersion
        Select Case eventSource
            Case "refreshex"
                ' Clearing the columns makes the reloaded grid rebuild its columns after the
                ' refresh.
                Grd1.ColumnCount = 0
                Call Collect(True)
            Case "export"
                ' The unsaved placeholder name is shown without its angle brackets in the exported
                ' header; the compare ignores case.
                If (String.Equals(gobjBuiltinReportSelectionInfo.SearchReportName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase)) Then
                    Me.ReportHeaderName = "New search(unsaved)"
                Else
                    Me.ReportHeaderName = gobjBuiltinReportSelectionInfo.SearchReportName
                End If
                ' Export only runs for reports that are both permission and search reports; any
                ' other report makes the button do nothing.
                If gobjBuiltinReportSelectionInfo.IspermissionReport And gobjBuiltinReportSelectionInfo.IsSearchReport Then

                    expsetting.ReportName = Me.ReportHeaderName
                    expsetting.Grd = Grd1
                    expsetting.ParentForm = Me
                    expsetting.ReportGenerateDate = Me.ReportDate
                    expsetting.ApplicationDirectoryPath = CurrentPath("", True)
                    expsetting.IsSQLExportSupported = True
                    ' Access gets one query per shared folder and SQL Server gets one combined
                    ' UNION ALL query; either way the list goes into
                    ' expsetting.SQLQueryListExpEmail.
                    If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                        CollectExportQueryforPowerSearch(expsetting)
                    Else
                        CollectSQLExportQueryforPowerSearch(expsetting)
                    End If

                    ' The grid's column count is passed so the export can size its output to the
                    ' visible columns.
                    Call ExportReportUsingReportServices(expsetting, Me.ReportDBName, Me.ReportViewerSQLQuery, False, False, Grd1.ColumnCount)
                End If
            ' These buttons have no action in this window.
            Case "preview", "print", "filter"
            Case "customize"
                ' Customize: the current grid headers are sent to the wizard as a bracketed list,
                ' the wizard's SetCustomFields returns the field list, and the user edits it in
                ' FieldSelectionForm.
                Dim objFieldSelectionForm As FieldSelectionForm = Nothing
                Dim gstrFilter As String = String.Empty

                Dim dlgResult As DialogResult = New DialogResult()
                objFieldSelectionForm = New FieldSelectionForm()
                ' For headers Folder and Account this yields "[Folder],[Account]"; with no columns
                ' it yields Nothing.
                gstrFilter = FilterCondition(Grd1)
                frmPowerSearchWizard.CustomFields = gstrFilter
                gstrCustomFields = frmPowerSearchWizard.SetCustomFields(gobjBuiltinReportSelectionInfo.ReportKey)
                objFieldSelectionForm.Field = frmPowerSearchWizard.Fields
                objFieldSelectionForm.CustomFields = gstrCustomFields
                dlgResult = objFieldSelectionForm.ShowDialog()

                ' On OK the chosen fields go into both the local field and the selection info,
                ' because CollectFilterQuery reads them from the selection info.
                If (dlgResult = System.Windows.Forms.DialogResult.OK) Then
                    gstrCustomFields = objFieldSelectionForm.CustomFields
                    gobjBuiltinReportSelectionInfo.CustomFields = gstrCustomFields
                    ' If the field form reports FormClose as True, RefreshGridWithoutCollection
                    ' does nothing and the grid keeps its old columns.
                    RefreshGridWithoutCollection(False, "", objFieldSelectionForm.FormClose)
                    objFieldSelectionForm = Nothing
                Else
                    ' Exit Sub leaves without passing PROC_EXIT.
                    Exit Sub
                End If

            Case "email"
                If (String.Equals(gobjBuiltinReportSelectionInfo.SearchReportName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase)) Then
                    Me.ReportHeaderName = "New search(unsaved)"
                Else
                    Me.ReportHeaderName = gobjBuiltinReportSelectionInfo.SearchReportName
                End If
                ' Permission reports email the list of back-end queries; other reports email the
                ' grid with the viewer query.
                If gobjBuiltinReportSelectionInfo.IspermissionReport Then
                    expsetting.Grd = Grd1
                    expsetting.ParentForm = Me
                    expsetting.ReportGenerateDate = Me.ReportDate
                    expsetting.ApplicationDirectoryPath = CurrentPath("", True)
                    expsetting.ReportName = Me.ReportHeaderName
                    If (NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                        CollectExportQueryforPowerSearch(expsetting)
                    Else
                        CollectSQLExportQueryforPowerSearch(expsetting)
                    End If
                    ' The literal strings "Nothing" are passed as text, not as null references.
                    Call EmailReportViewerDataEXForPermissionDataUpdated(expsetting.SQLQueryListExpEmail, Me, Me.ReportDBName, Me.CurrentModuleLongName, Me.CurrentModuleShortName, Me.CurrentModuleVersion, "", "Nothing", "Nothing", True, False, Me.ReportDate)
                    expsetting = Nothing
                Else
                    Call EmailReportViewerDataEXUpdated(Grd1, Me, Me.ReportViewerSQLQuery, Me.ReportDBName, Me.FieldDisplayName, "Nothing", "Nothing", False, False, Me.ReportDate)
                End If
        End Select

' Shared exit for the normal and the error path.
PROC_EXIT:
        ObjNtfsAuditorReports = Nothing
        Exit Sub
' Any error after On Error is logged under the "frmEvents" label, then Resume jumps to the exit.
PROC_ERR:
        Call WriteToLog(Err.Number, Err.Description, "frmEvents", "tbrTools_ButtonClick")
        Resume PROC_EXIT
    End Sub

    ''' <summary>
    ''' Toggles only preview, export, customize and email; refresh and filter keep their state.
    ''' </summary>
    Private Sub EnableDisableReportOptions(ByVal isEnable As Boolean)

        If isEnable = True Then
            preview.Enabled = True
            export.Enabled = True
            customize.Enabled = True
            email.Enabled = True

        Else
            preview.Enabled = False
            export.Enabled = False
            customize.Enabled = False
            email.Enabled = False

        End If


    End Sub
    ''' <summary>
    ''' Runs for every painted cell: column 0 is always merged, column 1 only when the global
    ''' gblnSortColumn2 is set, and search reports also pass indexes 1 through ColumnCount to the
    ''' merger.
    ''' </summary>
    Private Sub Grd1_CellPainting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs) Handles Grd1.CellPainting
        App.GridViews.GridViewEnhancer.MergeSelectedRow(CType(sender, DataGridView), 0, e)
        If gblnSortColumn2 = True Then
            App.GridViews.GridViewEnhancer.MergeSelectedRow(CType(sender, DataGridView), 1, e)
        End If
        If gobjBuiltinReportSelectionInfo.IsSearchReport = True Then
            For index = 1 To Grd1.ColumnCount
                App.GridViews.GridViewEnhancer.MergeSelectedRow(CType(sender, DataGridView), index, e)
            Next
        End If
        ' Makes the last column fill the remaining width with at least 200 pixels; this needs at
        ' least one column, since Columns.Count - 1 is -1 on an empty grid.
        Grd1.Columns(Grd1.Columns.Count - 1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Grd1.Columns(Grd1.Columns.Count - 1).MinimumWidth = 200
    End Sub
    ''' <summary>
    ''' Any grid resize re-runs the form's resize logic, which reads the status table again.
    ''' </summary>
    Private Sub Grd1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grd1.Resize
        frmBuiltinReport_Resize(Me, New System.EventArgs())
    End Sub
    Private Sub txtStatus_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtStatus.Enter
        Me.txtStatus.Refresh()
    End Sub

    ''' <summary>
    ''' Repaints and pumps messages so status text written during collection shows at once instead
    ''' of waiting for the UI thread to become idle.
    ''' </summary>
    Private Sub txtStatus_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtStatus.TextChanged
        Me.txtStatus.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Private Sub txtCurrentlyProcessedFolderName_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCurrentlyProcessedFolderName.Enter
        Me.txtCurrentlyProcessedFolderName.Refresh()
    End Sub

    ''' <summary>
    ''' Same immediate repaint as the status box, for the folder currently being processed.
    ''' </summary>
    Private Sub txtCurrentlyProcessedFolderName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtCurrentlyProcessedFolderName.TextChanged
        Me.txtCurrentlyProcessedFolderName.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Right-click focuses the grid, sets up the main form's shared context menu for "Grid", and
    ''' shows it at the click point.
    ''' </summary>
    Private Sub Grd1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Grd1.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Me.Grd1.Focus()
            Call SetMenuFor("Grid", 0, 0)
            Grd1.ContextMenuStrip = MainForm.mnuContextMenu
            Grd1.ContextMenuStrip.Show(Grd1, New Point(e.X, e.Y))
            Grd1.ContextMenuStrip.Close()
        End If
    End Sub

    ''' <summary>
    ''' Joins all column headers with commas in column order; by default each is wrapped in brackets
    ''' ("[A],[B]"), and with excludeOrder True they are bare ("A,B"). A grid with no columns
    ''' returns Nothing.
    ''' </summary>
    Private Function FilterCondition(ByRef objGrid As DataGridView, Optional ByVal excludeOrder As Boolean = False) As String

        Dim col_prof As Short
        Dim lst_Prof As String = Nothing

        FilterCondition = Nothing

        If objGrid.ColumnCount > 0 Then

            If excludeOrder = False Then
                lst_Prof = lst_Prof & "[" & objGrid.Columns(0).HeaderText & "]"

                For col_prof = 1 To objGrid.ColumnCount - 1
                    lst_Prof = lst_Prof & "," & "[" & objGrid.Columns.Item(col_prof).HeaderText & "]"
                Next
            Else
                lst_Prof = lst_Prof & objGrid.Columns(0).HeaderText
                For col_prof = 1 To objGrid.ColumnCount - 1
                    lst_Prof = lst_Prof & "," & objGrid.Columns.Item(col_prof).HeaderText

                Next
            End If
        End If
        FilterCondition = lst_Prof
    End Function
    ''' <summary>
    ''' Builds ResultTable from the grid: one table column per bare header, then one row per grid
    ''' row copied cell by cell by index. A header containing a comma splits into extra table
    ''' columns, so the table then has more columns than the grid.
    ''' </summary>
    Public Function SavePermissionDataInTableForReportViwer(ByVal objGrid As DataGridView, ByRef ResultTable As DataTable) As Boolean
        Dim Row As DataRow
        Dim Col, rows As Integer
        rows = 0
        Col = 0
        Dim objFld As Object = Nothing
        Dim objIterateFld As String
        Dim strFilter As String = String.Empty
        SavePermissionDataInTableForReportViwer = False
        Try
            strFilter = FilterCondition(objGrid, True)
            objFld = strFilter.Split(",")
            For Each objIterateFld In objFld
                ResultTable.Columns.Add(objIterateFld)
            Next
            For rows = 0 To objGrid.RowCount - 1
                ' Err is cleared for each row so the check below only sees errors from that row's
                ' copy; a non-zero number is logged and ends the loop.
                Err.Clear()
                Row = ResultTable.NewRow()
                For Col = 0 To objGrid.ColumnCount - 1
                    Row(Col) = objGrid.Rows(rows).Cells(Col).Value
                Next
                ResultTable.Rows.Add(Row)


                If Err.Number <> 0 Then
                    SavePermissionDataInTableForReportViwer = False
                    Call WriteToLog(Err.Number, Err.Description, "frmPowerSearchReport", "SaveInsightDataInTableForReportViwer")
                    Exit For
                End If

            Next
            ' Reaching this point returns True.
            SavePermissionDataInTableForReportViwer = True
            Exit Function
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "frmPowerSearchReports", "SavePermissionDataInTableForReportViewer")
            SavePermissionDataInTableForReportViwer = False
        End Try
    End Function
    ''' <summary>
    ''' Creates an empty Jet 4.0 database file at strPath through a late-bound ADOX catalog; on any
    ''' error it logs under C_Module and returns False.
    ''' </summary>
    Public Function CreateMDB(ByVal strPath As String) As Boolean
        'Purpose   : function to create new MDB Database
        'Arguments : Path
        'Returns   : Boolean

        On Error GoTo l_err
        CreateMDB = True
        Dim objADOXCatolog As Object = CreateObject("ADOX.Catalog")
        'Without the above line, we get error while creating new DB

        'The below line will create an MDB database at specified path
        With objADOXCatolog
            .Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strPath & "")
        End With
        objADOXCatolog = Nothing
        Exit Function
l_err:
        Call WriteToLog(Err.Number, Err.Description, C_Module, "CreateMDB")
        CreateMDB = False
    End Function
    ''' <summary>
    ''' Same search as pressing Enter in the find box.
    ''' </summary>
    Private Sub find_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles find.Click
        'Purpose   : Finds the contents in the grid.
        'Arguments : eventSender , eventArgs
        'returs    : None
        SearchData(Me.txtFind.Text.Trim(), Grd1)
    End Sub
    ''' <summary>
    ''' Looks up the ReportStatus value stored for the given window handle, in PowerSearch.dat on
    ''' Access or in the prefixed PowerSearchtblStatus table on SQL Server. If no row matches,
    ''' strStatus is empty; if the back end is neither of these, strStatus is left as passed in.
    ''' </summary>
    Sub GetPowerSearchDataCollectionStatus(ByRef windowhandle As String, ByRef strStatus As String)
        'Purpose   : Reads the Report status from DB on the basis of currentwindowhandle and sets it to Flag
        'Inputs   : CurrentWindowhanle
        'OutPuts   :  Report[cancel/Progress] Status Flag

        On Error GoTo L_ERR


        Dim SQLStmt As String
        Dim cn As Object = Nothing
        Dim rs As Object = Nothing

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strStatus = ""

            ' Quotes wraps the handle text for the SQL literal, since the handle is stored as a
            ' string.
            SQLStmt = "Select [ReportStatus] from tblStatus where [CurrentWindowHandle]=" & Quotes(windowhandle)

            cn = CreateObject("ADODB.Connection")
            rs = CreateObject("ADODB.Recordset")
            If mGlob.OpenConnection(cn, CurrentPath("PowerSearch.dat", True)) Then
                If mGlob.OpenRecordSet(rs, SQLStmt, cn, CursorTypes.adOpenForwardOnly, LockTypes.adLockBatchOptimistic) Then
                    If Not rs.Eof Then
                        strStatus = rs("ReportStatus").value
                    End If
                End If
                Call mGlob.CloseRecordset(rs, True)
            End If
            Call mGlob.CloseConnection(cn)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' On SQL Server, strStatus is reset only after the connection opens, so a failed open
            ' leaves the caller's value in place.
            If mGlob.OpenDBConnectionEx(cn, ADConnectionManager.GetSQLDBName()) Then
                strStatus = String.Empty
                SQLStmt = "Select [ReportStatus] from [" & ADConnectionManager.GetSQLTablesName() & "PowerSearchtblStatus] where [CurrentWindowHandle]=" & Quotes(windowhandle)
                If mGlob.OpenRecordsetEx(cn, rs, SQLStmt) Then
                    If Not rs.Eof Then
                        strStatus = rs("ReportStatus").value
                    End If
                End If
                Call mGlob.CloseRecordsetEx(rs)
            End If
            Call mGlob.CloseDBConnectionEx(cn)
        End If
' On the Access path this closes any connection or recordset that is still set; after a normal run
' they were already closed above, and after an error this is the only cleanup.
L_EXIT:

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If Not (cn Is Nothing) Then Call mGlob.CloseConnection(cn)
            If Not (rs Is Nothing) Then Call mGlob.CloseRecordset(rs, True)
        End If

        Exit Sub
L_ERR:
        ' Errors are logged under the "modglob" label and never reach the caller.
        Call WriteToLog(Err.Number, Err.Description, "modglob", "GetPowerSearchReportDataCollectionStatus")
        Resume L_EXIT
    End Sub

    ''' <summary>
    ''' Opens a modal summary of the current search definition and audit selection; any error is
    ''' logged and swallowed.
    ''' </summary>
    Private Sub cmdShowSummary_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SearchSettingsButton.Click
        'Purpose   : Handles the search settings button click events
        'Arguments : eventSender and eventArgs.
        Dim objfrmPowerSearchSummary As SearchSettingsForm = New SearchSettingsForm
        Try
            objfrmPowerSearchSummary.LoadNewSearchSummary(gobjBuiltinReportSelectionInfo, ASACLInfo)
            objfrmPowerSearchSummary.ShowDialog()
            objfrmPowerSearchSummary = Nothing
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchReports", "cmdShowSummary_Click")
        End Try


    End Sub

    ''' <summary>
    ''' Access export builder: clears the query list, sets the report header, configures one Reports
    ''' object for the permission search (Report255) or the audit search (Report256), then adds one
    ''' query for each non-blank entry in EnumeratedSharedFolderList. With three entries where one
    ''' is blank, two queries are added.
    ''' </summary>
    Public Sub CollectExportQueryforPowerSearch(ByRef InputExportSettings As NTFSSecurityManagementSuiteCommon.ExportSettingsInfo)

        Dim Index As Integer
        Dim SharedFolderQuery As String = String.Empty
        Dim strFolderName As String = String.Empty
        Dim strItemName As String = String.Empty
        Dim blnFirst As Boolean
        Dim ObjNTFSAuditorManager As New NTFSAuditorManager.Reports

        InputExportSettings.SQLQueryListExpEmail.Clear()

        ' On SQL Server the shared data handler is tagged with the "PowerSearch" timestamp before
        ' the Reports object builds any query from it.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            GObj_DataHandler.Gstr_TableTimeStamp = "PowerSearch"
        End If

        ' Same placeholder-name mapping as the toolbar handler, so the header is right even when
        ' this method is called directly.
        If (String.Equals(gobjBuiltinReportSelectionInfo.SearchReportName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase)) Then
            Me.ReportHeaderName = "New search(unsaved)"
        Else
            Me.ReportHeaderName = gobjBuiltinReportSelectionInfo.SearchReportName
        End If

        InputExportSettings.ReportName = Me.ReportHeaderName
        ObjNTFSAuditorManager.GObj_DataHandler = GObj_DataHandler
        GObj_DataHandler.GStr_Tab = "Reports-" & gobjBuiltinReportSelectionInfo.ReportKey
        ' Non-permission reports leave the query list empty.
        If gobjBuiltinReportSelectionInfo.IspermissionReport Then

            Dim ReportOptionsReadmode As String = String.Empty

            ReportOptionsReadmode = gobjBuiltinReportSelectionInfo.ReportKey

            If (gobjBuiltinReportSelectionInfo.IsSearchReport = True) Then

                If (gobjBuiltinReportSelectionInfo.IsAuditReport = False) Then

                    ' String.Equals without a comparison argument is ordinal and case-sensitive,
                    ' so only the exact key "Report255" matches.
                    If (String.Equals(ReportOptionsReadmode, "Report255")) Then

                        ObjNTFSAuditorManager.ConnectionMGRObject = gobjconnectionMGR
                        ObjNTFSAuditorManager.SelectedAceTypes = gobjBuiltinReportSelectionInfo.SelectedAceTypes
                        ObjNTFSAuditorManager.BasicPermissions = gobjBuiltinReportSelectionInfo.BasicPermissions
                        ObjNTFSAuditorManager.AdvancedPermissions = gobjBuiltinReportSelectionInfo.AdvancedPermissions
                        ObjNTFSAuditorManager.CommonPermissions = gobjBuiltinReportSelectionInfo.CommonPermissions
                        ObjNTFSAuditorManager.ReportName = gobjBuiltinReportSelectionInfo.SearchReportName
                        ObjNTFSAuditorManager.IsSearchReport = True
                        ObjNTFSAuditorManager.IncludeFiles = gobjBuiltinReportSelectionInfo.IncludeFiles
                        ObjNTFSAuditorManager.ExactPermissions = gobjBuiltinReportSelectionInfo.ExactPermissions
                        ObjNTFSAuditorManager.InheritanceMode = gobjBuiltinReportSelectionInfo.InheritanceMode
                        ObjNTFSAuditorManager.IsBasic = gobjBuiltinReportSelectionInfo.IsBasic
                        ObjNTFSAuditorManager.CustomFields = gobjBuiltinReportSelectionInfo.CustomFields
                        ' Progress text controls come from the progress dialog and are wired only
                        ' when the matching status box on this form is visible.
                        If Me.txtStatus.Visible = True Then
                            ObjNTFSAuditorManager.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
                            ObjNTFSAuditorManager.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl
                        End If
                        If Me.txtCurrentlyProcessedFolderName.Visible = True Then
                            ObjNTFSAuditorManager.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
                        End If

                    End If


                ElseIf (gobjBuiltinReportSelectionInfo.IsAuditReport = True) Then

                    ' Audit searches take their permissions and exact-match flag from ASACLInfo
                    ' instead of from the selection info.
                    If (String.Equals(ReportOptionsReadmode, "Report256")) Then

                        ObjNTFSAuditorManager.ConnectionMGRObject = gobjconnectionMGR
                        ObjNTFSAuditorManager.ReportName = gobjBuiltinReportSelectionInfo.SearchReportName
                        ObjNTFSAuditorManager.CustomFields = gobjBuiltinReportSelectionInfo.CustomFields
                        ObjNTFSAuditorManager.IsSearchReport = True
                        ObjNTFSAuditorManager.IsAuditReport = True
                        ObjNTFSAuditorManager.ExactPermissions = Me.ASACLInfo.IsExactPermissions
                        ObjNTFSAuditorManager.AdvancedPermissions = Me.ASACLInfo.Permissions
                        ObjNTFSAuditorManager.AuditReportInfoSelection = Me.ASACLInfo
                        If Me.txtStatus.Visible = True Then
                            ObjNTFSAuditorManager.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
                            ObjNTFSAuditorManager.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl
                        End If
                        If Me.txtCurrentlyProcessedFolderName.Visible = True Then
                            ObjNTFSAuditorManager.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
                        End If

                    End If

                End If

            End If

            ' UBound needs the enumerated folder array to exist; entries that are empty after Trim
            ' are skipped.
            For index = 0 To UBound(gobjBuiltinReportSelectionInfo.EnumeratedSharedFolderList)
                blnFirst = index = 0
                If Not ISEmpty(Trim(gobjBuiltinReportSelectionInfo.EnumeratedSharedFolderList(index))) Then

                    ' Setting the UNC path first makes the Query read below apply to this folder;
                    ' blank queries are not added.
                    ObjNTFSAuditorManager.PutUNCFolderPathName(gobjBuiltinReportSelectionInfo.EnumeratedSharedFolderList(index))

                    'Create the NTFSAuditor query for the scan conditions

                    If Not String.IsNullOrWhiteSpace(ObjNTFSAuditorManager.Query) Then
                        InputExportSettings.SQLQueryListExpEmail.Add(ObjNTFSAuditorManager.Query)
                    End If
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' SQL Server export builder: it configures the Reports object the same way, but joins each
    ''' folder's QueryWithoutOrder with UNION ALL and appends GroupBy and OrderBy once, so the list
    ''' gets exactly one query. For folders A and B the result is "qA UNION ALL qB
    ''' &lt;GroupBy&gt;&lt;OrderBy&gt;".
    ''' </summary>
    Public Sub CollectSQLExportQueryforPowerSearch(ByRef InputExportSettings As NTFSSecurityManagementSuiteCommon.ExportSettingsInfo)

        Dim Index As Integer
        Dim SharedFolderQuery As String = String.Empty
        Dim strFolderName As String = String.Empty
        Dim strItemName As String = String.Empty
        Dim blnFirst As Boolean
        Dim ObjNTFSAuditorManager As New NTFSAuditorManager.Reports

        InputExportSettings.SQLQueryListExpEmail.Clear()

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            GObj_DataHandler.Gstr_TableTimeStamp = "PowerSearch"
        End If

        If (String.Equals(gobjBuiltinReportSelectionInfo.SearchReportName, "<New search(unsaved)>", StringComparison.InvariantCultureIgnoreCase)) Then
            Me.ReportHeaderName = "New search(unsaved)"
        Else
            Me.ReportHeaderName = gobjBuiltinReportSelectionInfo.SearchReportName
        End If

        InputExportSettings.ReportName = Me.ReportHeaderName
        ObjNTFSAuditorManager.GObj_DataHandler = GObj_DataHandler
        GObj_DataHandler.GStr_Tab = "Reports-" & gobjBuiltinReportSelectionInfo.ReportKey
        If gobjBuiltinReportSelectionInfo.IspermissionReport Then

            Dim ReportOptionsReadmode As String = String.Empty

            ReportOptionsReadmode = gobjBuiltinReportSelectionInfo.ReportKey

            If (gobjBuiltinReportSelectionInfo.IsSearchReport = True) Then

                If (gobjBuiltinReportSelectionInfo.IsAuditReport = False) Then

                    If (String.Equals(ReportOptionsReadmode, "Report255")) Then

                        ObjNTFSAuditorManager.ConnectionMGRObject = gobjconnectionMGR
                        ObjNTFSAuditorManager.SelectedAceTypes = gobjBuiltinReportSelectionInfo.SelectedAceTypes
                        ObjNTFSAuditorManager.BasicPermissions = gobjBuiltinReportSelectionInfo.BasicPermissions
                        ObjNTFSAuditorManager.AdvancedPermissions = gobjBuiltinReportSelectionInfo.AdvancedPermissions
                        ObjNTFSAuditorManager.CommonPermissions = gobjBuiltinReportSelectionInfo.CommonPermissions
                        ObjNTFSAuditorManager.ReportName = gobjBuiltinReportSelectionInfo.SearchReportName
                        ObjNTFSAuditorManager.IsSearchReport = True
                        ObjNTFSAuditorManager.IncludeFiles = gobjBuiltinReportSelectionInfo.IncludeFiles
                        ObjNTFSAuditorManager.ExactPermissions = gobjBuiltinReportSelectionInfo.ExactPermissions
                        ObjNTFSAuditorManager.InheritanceMode = gobjBuiltinReportSelectionInfo.InheritanceMode
                        ObjNTFSAuditorManager.IsBasic = gobjBuiltinReportSelectionInfo.IsBasic
                        ObjNTFSAuditorManager.CustomFields = gobjBuiltinReportSelectionInfo.CustomFields
                        If Me.txtStatus.Visible = True Then
                            ObjNTFSAuditorManager.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
                            ObjNTFSAuditorManager.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl
                        End If
                        If Me.txtCurrentlyProcessedFolderName.Visible = True Then
                            ObjNTFSAuditorManager.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
                        End If

                    End If


                ElseIf (gobjBuiltinReportSelectionInfo.IsAuditReport = True) Then
                    If (String.Equals(ReportOptionsReadmode, "Report256")) Then

                        ObjNTFSAuditorManager.ConnectionMGRObject = gobjconnectionMGR
                        ObjNTFSAuditorManager.ReportName = gobjBuiltinReportSelectionInfo.SearchReportName
                        ObjNTFSAuditorManager.CustomFields = gobjBuiltinReportSelectionInfo.CustomFields
                        ObjNTFSAuditorManager.IsSearchReport = True
                        ObjNTFSAuditorManager.IsAuditReport = True
                        ObjNTFSAuditorManager.ExactPermissions = Me.ASACLInfo.IsExactPermissions
                        ObjNTFSAuditorManager.AdvancedPermissions = Me.ASACLInfo.Permissions
                        ObjNTFSAuditorManager.AuditReportInfoSelection = Me.ASACLInfo
                        If Me.txtStatus.Visible = True Then
                            ObjNTFSAuditorManager.PermissionReportFolderTexbox = objProcessingDlg.GetReportNameIndicatorTextControl
                            ObjNTFSAuditorManager.PermissionReportCancel = objProcessingDlg.GetHiddenItemrTextControl
                        End If
                        If Me.txtCurrentlyProcessedFolderName.Visible = True Then
                            ObjNTFSAuditorManager.PermissionReportFolderProcessingTexbox = objProcessingDlg.GetReportItemIndicatorTextControl
                        End If

                    End If

                End If

            End If

            For index = 0 To UBound(gobjBuiltinReportSelectionInfo.EnumeratedSharedFolderList)
                blnFirst = index = 0
                If Not ISEmpty(Trim(gobjBuiltinReportSelectionInfo.EnumeratedSharedFolderList(index))) Then
                    ObjNTFSAuditorManager.PutUNCFolderPathName(gobjBuiltinReportSelectionInfo.EnumeratedSharedFolderList(index))

                    'Create the NTFSAuditor query for the scan conditions
                    If Not String.IsNullOrWhiteSpace(SharedFolderQuery) Then
                        ' A separator is added only once a query is already present, so the text
                        ' never begins with UNION ALL.
                        SharedFolderQuery = SharedFolderQuery & Space(1) & "UNION ALL" & Space(1)
                    End If

                    SharedFolderQuery = SharedFolderQuery & ObjNTFSAuditorManager.QueryWithoutOrder


                End If
            Next
            ' GroupBy and OrderBy are read after the loop, from the Reports object set to the last
            ' folder. If every folder entry is blank, the added text is only a space followed by
            ' these two clauses.
            SharedFolderQuery = SharedFolderQuery & Space(1) & ObjNTFSAuditorManager.GroupBy & ObjNTFSAuditorManager.OrderBy
            InputExportSettings.SQLQueryListExpEmail.Add(SharedFolderQuery)

        End If



    End Sub

    ''' <summary>
    ''' When FormClose is False, loads the grid from stored results without collecting again: it
    ''' picks the database name for the back end, shows "Loading data...", gets the queries from
    ''' CollectFilterQuery, fills the grid, then shows either the grid or the description panel.
    ''' When FormClose is True nothing happens.
    ''' </summary>
    Sub RefreshGridWithoutCollection(ByVal blnFilterApplied As Boolean, Optional ByVal strFilterString As String = "", Optional ByVal FormClose As Boolean = False)
        'Purpose        :   Refresh the Grid Without Collecting the Data
        'Inputs         :   Filter Condition Flag, FilterSting, Form ClosedFlag
        'OutPuts        :   Datagrid UI
        Dim DBName As String = String.Empty
        Dim strQueries As List(Of String)
        Dim strFilterQuery As String = String.Empty
        Dim Query As String = String.Empty
        Dim blnAppend As Boolean
        strQueries = New List(Of String)
        Dim objNtfsAuditorManager As New NTFSAuditorManager.Reports

        If FormClose = False Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                DBName = GObj_DataHandler.DbName("Power Search")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                DBName = GObj_DataHandler.SingleSQLDbName("Power Search")
            End If
            'Visible all controls for Status Frame
            Me.txtCurrentlyProcessedFolderName.Visible = False
            Me.txtStatus.Visible = True
            txtStatus.Text = "Loading data..."
            ' The query list starts empty, so it holds only the single query CollectFilterQuery
            ' adds.
            CollectFilterQuery(strQueries, True)
            ' The first query is filled with True as the append argument and any later query with
            ' False.
            blnAppend = True
            For Each Query In strQueries
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call FillDGrid(Grd1, Query, DBName, "", False, blnAppend)
                    blnAppend = False
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    Call FillDGridSQL(Grd1, Query, DBName, "", False, blnAppend)
                    blnAppend = False
                End If
            Next
            ' Whenever rows are loaded, the main form's data-available flag is cleared, the same
            ' as on activation.
            If Grd1.RowCount >= 1 Then
                MainForm.SetDataAvailable(False)
            End If

            ' With rows, the grid is shown and report options are enabled; with none, the
            ' description panel takes the grid's place and the options are disabled.
            If Grd1.RowCount >= 1 Then
                Grd1.Visible = True
                Me.FraDescription.Visible = False
                'Visible false  all controls for Status Frame
                Me.StatusPanel.Visible = False
                Call EnableDisableReportOptions(True)
            Else
                Grd1.Visible = False
                Me.FraDescription.Visible = True
                'Visible false  all controls for Status Frame
                Me.StatusPanel.Visible = False
                Me.FraDescription.Location = Grd1.Location
                Call EnableDisableReportOptions(False)

                ' After an empty filtered result the filter button is turned back on so the user
                ' can change the filter.
                If blnFilterApplied = True Then
                    filter.Enabled = True
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds the grid's display query from the saved results: a Reports object gets the search
    ''' name, custom fields, audit and basic flags and audit selection (no folder or permission
    ''' settings), and its Query is appended to the caller's list.
    ''' </summary>
    Sub CollectFilterQuery(ByRef strFilterQuery As List(Of String), Optional ByVal IncludeOrderBy As Boolean = True)
        Dim strQuery As String = String.Empty
        Dim ItemForFilter As String
        Dim FilterCondition As String = String.Empty
        Dim ObjNTFSAuditorManager As New NTFSAuditorManager.Reports

        ' The "PowerSearch" timestamp and the report tab are set on the shared handler before
        ' Query is read, so the query is built from them.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            GObj_DataHandler.Gstr_TableTimeStamp = "PowerSearch"
        End If

        ObjNTFSAuditorManager.GObj_DataHandler = GObj_DataHandler
        GObj_DataHandler.GStr_Tab = "Reports-" & gobjBuiltinReportSelectionInfo.ReportKey
        ItemForFilter = String.Empty

        ItemForFilter = gobjBuiltinReportSelectionInfo.ReportKey

        ObjNTFSAuditorManager.IsSearchReport = True
        ' Custom fields chosen in the customize dialog reach the query through the selection info,
        ' which is why that dialog writes them there.
        ObjNTFSAuditorManager.CustomFields = gobjBuiltinReportSelectionInfo.CustomFields
        ObjNTFSAuditorManager.ReportName = gobjBuiltinReportSelectionInfo.SearchReportName
        ObjNTFSAuditorManager.IsAuditReport = gobjBuiltinReportSelectionInfo.IsAuditReport
        ObjNTFSAuditorManager.IsBasic = gobjBuiltinReportSelectionInfo.IsBasic
        ObjNTFSAuditorManager.AuditReportInfoSelection = ASACLInfo
        strFilterQuery.Add(ObjNTFSAuditorManager.Query)
    End Sub

End Class
End Namespace
