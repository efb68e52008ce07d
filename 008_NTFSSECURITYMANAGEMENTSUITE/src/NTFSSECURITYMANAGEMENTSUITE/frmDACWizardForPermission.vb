' Runs a wizard form that gathers input for a report: the report, then servers, shared folders or
' accounts, depending on the report. The load handler resets the step counters and checks the
' backing database tables. It then either shows the report tree at step 1 or, when opened from the
' action pane with a report already chosen, skips straight past the report step. The report number
' parsed from the report key decides the total step count and which banner and help text each step
' shows. A shared flag in the report helpers is set while the form is active and cleared on close.
Imports Pelvera.Windows.Application.UI
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmDACWizardForPermission
    Inherits System.Windows.Forms.Form

    Friend WithEvents SelectionLabel As System.Windows.Forms.Label
    Public WithEvents fraServer As System.Windows.Forms.Panel
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents ActionButton As System.Windows.Forms.Button
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents RemoveButton As System.Windows.Forms.Button
    Friend WithEvents ReportComboBox As System.Windows.Forms.ComboBox
    Public WithEvents optDomServers0 As System.Windows.Forms.RadioButton
    Public WithEvents optDomServers2 As System.Windows.Forms.RadioButton
    Public WithEvents optDomServers1 As System.Windows.Forms.RadioButton
    Public WithEvents tvwDomServers As System.Windows.Forms.TreeView
    Friend WithEvents ServerLabel As System.Windows.Forms.Label
    Friend WithEvents FolderLabel As System.Windows.Forms.Label
    Friend WithEvents FolderGrid As System.Windows.Forms.DataGridView
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents UserGrid As System.Windows.Forms.DataGridView
    Friend WithEvents ServerGrid As System.Windows.Forms.DataGridView

    Private WithEvents mobjProcessingDialog As NtfsSecurityReports.ProgressDialogController

#Region "Properties"

    ''' <summary>
    ''' Reads and writes the _pendingCount field; nothing else in this file touches that field.
    ''' </summary>
    Public Property DCOption() As Integer
        Get
            Return _pendingCount
        End Get
        Set(ByVal value As Integer)
            _pendingCount = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the _accountNames dictionary by reference, so callers that change the returned
    ''' dictionary change the form's copy too.
    ''' </summary>
    Public Property SelectedDC() As Dictionary(Of String, String)
        Get
            Return _accountNames
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _accountNames = value
        End Set
    End Property

    Public Property SelectedWk() As Dictionary(Of String, String)
        Get
            Return _groupNames
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _groupNames = value
        End Set
    End Property

    ''' <summary>
    ''' Must be assigned before the form loads or activates, because the Load and Activated handlers
    ''' read ReportKey from this object without a null check.
    ''' </summary>
    Public WriteOnly Property BRSelectionInfoObject() As BuiltinReportSelectionInfo
        Set(ByVal value As BuiltinReportSelectionInfo)
            _reportSelection = value
        End Set
    End Property

    ''' <summary>
    ''' Decides the load path. True hides report selection and jumps ahead one step; False starts at
    ''' the report tree.
    ''' </summary>
    Public Property IsInputFromActionPane() As Boolean
        Get
            Return _isBusy
        End Get
        Set(ByVal value As Boolean)
            _isBusy = value
        End Set
    End Property

    ''' <summary>
    ''' The setter applies CBool, so a value that cannot convert to Boolean raises
    ''' InvalidCastException. The getter hands the stored Boolean back as an Object.
    ''' </summary>
    Public Property IsInputFromProgram() As Object
        Get
            Return _isSearchMode
        End Get
        Set(ByVal value As Object)
            _isSearchMode = CBool(value)
        End Set
    End Property

#End Region

#Region "Form Events"

    ''' <summary>
    ''' Runs on every activation. It raises the shared IsInputAlreadyGiven flag only when all of
    ''' these hold: the report is not Report217, the flag is not yet set, input came from the action
    ''' pane, the form is visible, the wizard is at step 2 and the folder grid has no rows. Once the
    ''' flag is set, later activations do nothing until the form closes.
    ''' </summary>
    Private Sub ValidateInputState(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        If _reportSelection.ReportKey <> "Report217" Then
            If Not NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven Then
                If IsInputFromActionPane Then
                    If Me.Visible Then
                        ' From here on, a failing check is skipped and control moves to the next
                        ' statement, instead of raising out of the Activated event.
                        On Error Resume Next
                        If _currentStep = 2 Then
                            If FolderGrid.Rows.Count = 0 Then
                                NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven = True
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub OnFormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' Clears the shared flag so the next time this wizard opens, the Activated check starts
        ' over.
        NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven = False
    End Sub

    Private Sub OnFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
    End Sub

    Private Sub OnFormLoad(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Cursor.Current = Cursors.WaitCursor
        tvwBuiltinReport.ImageList = My.Forms.MainForm.ImgListTvw
        Dim reportNumber As Integer
        ' For an Access back end in enumeration mode 0, the domain and server tables in the
        ' NTFSSAMain.lst file are emptied before the wizard starts. SQL Server back ends and other
        ' modes keep their rows.
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = 0 Then
                NtfsSecurityReports.ReportHelpers.DeleteTableRows("tblDomains", NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSSAMain.lst", True), "")
                NtfsSecurityReports.ReportHelpers.DeleteTableRows("tblServers", NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("NTFSSAMain.lst", True), "")
            End If
        End If
        ' _isSearching is cleared here and HasPrinter sets it again if any printer is installed,
        ' so after these two lines it reflects printer availability.
        _isSearching = False
        HasPrinter()
        _checkedTotalCount = 0
        _serverCount = 0
        _domainCount = 0
        ' _currentStep is the current page and _selectedServerIndex is the total page count shown
        ' in "Step x of y". A default of 2 covers the normal path.
        _currentStep = 1
        _selectedServerIndex = 2
        _isCancelled = False
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckDb("Reports")
        ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckSQLDBTables("Reports")
        End If
        If IsInputFromActionPane Then
            If _reportSelection.ReportKey <> "" Then
                ' The key must be "Report" followed by digits, for example "Report226" becomes
                ' 226. Any other text makes CInt throw. An empty key leaves reportNumber at 0,
                ' which falls into the 2-step case.
                reportNumber = CInt(Replace(_reportSelection.ReportKey, "Report", ""))
            End If
            ' Report numbers map to total steps as follows: below 100 gives 2, 101 to 199 gives 3,
            ' 201 to 220 gives 2, and 221 to 300 gives 3. Exactly 100, exactly 200 and anything
            ' from 301 up fall to the final Else and give 2. Example: 226 passes the third test
            ' and is above 220, so there are 3 steps.
            If reportNumber < 100 Then
                _selectedServerIndex = 2
            ElseIf reportNumber > 100 And reportNumber < 200 Then
                _selectedServerIndex = 3
            ElseIf reportNumber > 200 And reportNumber < 301 Then
                If reportNumber > 220 Then
                    _selectedServerIndex = 3
                Else
                    _selectedServerIndex = 2
                End If
            Else
                _selectedServerIndex = 2
            End If
            ' On this path the step text goes to lblBanner, but UpdateStepInfo at step 1 then
            ' overwrites lblBanner with the "Select Report" banner. The other path writes the step
            ' text to lblInfo instead.
            lblBanner.Text = "Step " & CStr(_currentStep) & " of " & CStr(_selectedServerIndex)
            UpdateStepInfo()
        Else
            lblInfo.Text = "Step " & CStr(_currentStep) & " of " & CStr(_selectedServerIndex)
            UpdateStepInfo()
        End If
        ' The OK and Cancel buttons act as Back and Next for the wizard. Both start disabled and
        ' are enabled by later steps.
        cmdOK.Text = "&Back"
        cmdCancel.Text = "&Next"
        cmdOK.Enabled = False
        cmdCancel.Enabled = False
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckDb("Enumerator")
        ElseIf NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
        End If
        tvwUserListServers.HideSelection = False
        chkUser.CheckState = CheckState.Checked
        chkLocalGroup.CheckState = CheckState.Checked
        chkGlobalGroup.CheckState = CheckState.Checked
        ' The checkbox starts from the saved ReuseEnumeration user setting.
        _chkAllowInheritance.Checked = My.Settings.ReuseEnumeration
        ' The folder, user and server grids are rebuilt here, each with its own placeholder link
        ' row where applicable, before any panel that shows them becomes visible.
        InitializeFolderGrid(FolderGrid, False)
        InitializeUsersListView()
        InitializeServerGrid()
        InitializeServerTree(tvwSelected)
        cmdAddFolder.Enabled = False
        _currentProfileName = "."
        ' Only the panel for the next step is shown. Report226 goes to account selection first,
        ' and every other report goes to the folder list.
        If IsInputFromActionPane Then
            fraReportSelection.Visible = False
            frUserListServerSelection.Visible = False
            frSelectAccounts.Visible = False
            frShareListServerSelection.Visible = False
            If _reportSelection.ReportKey = "Report226" Then
                frSelectAccounts.Visible = True
                frSelectAccounts.BringToFront()
            Else
                frFolders.Visible = True
                frFolders.BringToFront()
            End If
            Me.Text = "DAC Reports - " & _reportSelection.ReportName
            NtfsSecurityReports.ReportHelpers.FillTreeWithDomainsEX(tvwDomServers, _isProcessing, False, "unchecked", False)
            ' A failure inside GoToNextStep is passed over so the load can still restore the cursor. The
            ' call goes straight to the handler, so the Enabled = False set on cmdCancel above
            ' does not block it.
            On Error Resume Next
            GoToNextStep(cmdCancel, New EventArgs())
        Else
            fraReportSelection.Visible = True
            fraReportSelection.BringToFront()
            frUserListServerSelection.Visible = False
            frShareListServerSelection.Visible = False
            frFolders.Visible = False
            ' Builds the report tree for the category and selects the first root node, which is
            ' the category node LoadReportCategory adds.
            LoadReportCategory(_reportSelection.ReportCategory)
            tvwBuiltinReport.ExpandAll()
            tvwBuiltinReport.SelectedNode = tvwBuiltinReport.Nodes(0)
            UpdateStepInfo()
            NtfsSecurityReports.ReportHelpers.FillTreeWithDomainsEX(tvwDomServers, _isProcessing, False, "unchecked", False)
        End If
        ' The save toolbar button shows only when enumeration mode is 1 and the second radio
        ' option is checked. Both operands of And are always evaluated.
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = 1 And RadioOptionTwo.Checked Then
            ToolBarSave.Visible = True
        Else
            ToolBarSave.Visible = False
        End If
        Cursor.Current = Cursors.Default
        ' The placeholder link row counts as a row, so the button is enabled only when at least
        ' one folder row follows it.
        _cmdEditSecurity.Enabled = FolderGrid.Rows.Count > 1
    End Sub

#End Region

#Region "Printer Availability"
    ''' <summary>
    ''' Sets _isSearching to True once per installed printer, so it ends True if there is at least
    ''' one printer. With no printers the loop body never runs and the caller's earlier False
    ''' stands. An error while listing printers is skipped by On Error Resume Next.
    ''' </summary>
    Public Sub HasPrinter()
        ' ----------------------------------------------------------------------------
        ' Procedure	: 	HasPrinter
        ' DateTime	: 	11/17/2006
        ' ----------------------------------------------------------------------------
        'Check for the available printers in the system 
        Dim objPrinter As Object
        On Error Resume Next

        For Each objPrinter In Printing.PrinterSettings.InstalledPrinters
            _isSearching = True
        Next
    End Sub
#End Region

#Region "Report Tree"

    ''' <summary>
    ''' Adds one root node for the category, then one child per report. Each child is keyed by
    ''' report key and carries the report description in its Tag. The shared data handler's GStr_Tab
    ''' is set to "Reports-" plus the category before the titles are fetched, and the Reports object
    ''' is given that same handler.
    ''' </summary>
    Private Sub LoadReportCategory(ByVal category As String)
        Dim index As Short
        Dim objReports As New NTFSAuditorManager.Reports
        objReports.GObj_DataHandler = NtfsSecurityReports.StartupModule.GObj_DataHandler
        Dim reportKey As String
        Dim reportTitle As String
        Dim reportTitles As Object
        Dim categoryNode As TreeNode = tvwBuiltinReport.Nodes.Add("", category, category, category)
        NtfsSecurityReports.StartupModule.GObj_DataHandler.GStr_Tab = "Reports-" & category
        reportTitles = objReports.GetReportTitles
        Dim reportNode As TreeNode
        ' Each entry is "title;key", split at the first semicolon. For example, "Share
        ' Access;Report226" gives the title "Share Access" and the key "Report226". An entry
        ' without a semicolon makes InStr return 0, and Mid then receives a length of -1 and
        ' throws.
        For index = 0 To UBound(reportTitles)
            reportTitle = Mid(reportTitles(index), 1, InStr(reportTitles(index), ";") - 1)
            reportKey = Mid(reportTitles(index), InStr(reportTitles(index), ";") + 1)
            reportNode = categoryNode.Nodes.Add(reportKey, reportTitle, "Report", "Report")
            reportNode.Tag = objReports.GetReportDescription(reportKey)
        Next
        objReports = Nothing
        reportTitles = Nothing
    End Sub

#End Region

#Region "Step Information"

    ''' <summary>
    ''' Sets the banner and help text for the current step of the action-pane flow. The report
    ''' number is parsed only past step 1, using CShort, so the key must hold a number that fits in
    ''' a Short. Steps 2 to 5 change text only for report numbers 201 to 299. Any other number
    ''' leaves the previous step's text in place.
    ''' </summary>
    Private Sub UpdateStepInfo()
        Dim reportNumber As Short
        If _currentStep > 1 Then
            reportNumber = CShort(Replace(_reportSelection.ReportKey, "Report", ""))
        End If
        If _currentStep = 1 Then
            lblBanner.Text = ":  Select Report"
            HeaderLabel.Text = "Select a report from the available DAC Reports."
        ElseIf _currentStep = 2 Then
            ' At step 2, reports above 220 start with account selection. Report 217 asks for
            ' servers only, and the other reports in 201 to 220 ask for a server or shared-folder
            ' list.
            If reportNumber > 200 And reportNumber < 300 Then
                If reportNumber > 220 Then
                    lblBanner.Text = ":  Configure User/Group Account(s)"
                    HeaderLabel.Text = "Click 'Click here to add user or group accounts' option to add the user / group accounts to view the permissions on files/folders."
                ElseIf reportNumber <> 217 Then
                    lblBanner.Text = ":  Configure server or shared folder-list"
                    HeaderLabel.Text = AddServerHelpText
                Else
                    lblBanner.Text = ": Configure Server(s)"
                    HeaderLabel.Text = "Use the link 'Click here to add servers' to add the name of the servers. This will bring up a dialog to input servers in serveral different ways."
                End If
            End If
        ElseIf _currentStep = 3 Then
            ' Step 3 shows the same server or folder-list text whether or not the report is above
            ' 220.
            If reportNumber > 200 And reportNumber < 300 Then
                If reportNumber > 220 Then
                    lblBanner.Text = ":  Configure server or shared folder-list"
                    HeaderLabel.Text = AddServerHelpText
                Else
                    lblBanner.Text = ":  Configure server or shared folder-list"
                    HeaderLabel.Text = AddServerHelpText
                End If
            End If
        ElseIf _currentStep = 4 Then
            ' Steps 4 and 5 exist only for reports above 220, which take the extra account step
            ' first.
            If reportNumber > 200 And reportNumber < 300 Then
                If reportNumber > 220 Then
                    lblBanner.Text = ":  Configure server or shared folder-list"
                    HeaderLabel.Text = AddServerHelpText
                End If
            End If
        ElseIf _currentStep = 5 Then
            If reportNumber > 200 And reportNumber < 300 Then
                If reportNumber > 220 Then
                    lblBanner.Text = ":  Select Shared Folder(s)"
                    HeaderLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors UpdateStepInfo with the wording for the built-in report path. It uses the same
    ''' report-number ranges: above 220 it goes server, then accounts, then servers for shares, then
    ''' shared folders. For 201 to 220 it goes server, then shared folders.
    ''' </summary>
    Private Sub UpdateStepInfoBuiltin()
        Dim reportNumber As Short
        If _currentStep > 1 Then
            reportNumber = CShort(Replace(_reportSelection.ReportKey, "Report", ""))
        End If
        If _currentStep = 1 Then
            lblBanner.Text = ":  Select Report"
            HeaderLabel.Text = "Select a report from the available Built-in Reports."
        ElseIf _currentStep = 2 Then
            If reportNumber > 200 And reportNumber < 300 Then
                If reportNumber > 220 Then
                    lblBanner.Text = ":  Select a server  to view users and groups"
                    HeaderLabel.Text = "Select a server, to retrieve available users and groups from."
                Else
                    lblBanner.Text = ":  Select server(s) for Shared Folders-list"
                    HeaderLabel.Text = "Select a server, to retrieve available Shared Folders-list from."
                End If
            End If
        ElseIf _currentStep = 3 Then
            If reportNumber > 200 And reportNumber < 300 Then
                If reportNumber > 220 Then
                    lblBanner.Text = ":  Select User/Group Account(s)"
                    HeaderLabel.Text = "Select user and/or group accounts for which you would like to view the permissions on files/folders."
                Else
                    lblBanner.Text = ": Select Shared Folder(s)"
                    HeaderLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If
            End If
        ElseIf _currentStep = 4 Then
            If reportNumber > 200 And reportNumber < 300 Then
                If reportNumber > 220 Then
                    lblBanner.Text = ":  Select server(s) for Shared Folders-list"
                    HeaderLabel.Text = "Select one or more servers to retrieve available shares."
                End If
            End If
        ElseIf _currentStep = 5 Then
            If reportNumber > 200 And reportNumber < 300 Then
                If reportNumber > 220 Then
                    lblBanner.Text = ":  Select Shared Folder(s)"
                    HeaderLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If
            End If
        End If
    End Sub

#End Region

#Region "Grid Initialization"

    ''' <summary>
    ''' Rebuilds the folder grid from scratch as five read-only, unsortable columns. Unless
    ''' skipAddRow is True, it puts a blue underlined link row at index 0, and code elsewhere counts
    ''' that row as one of the rows. Any exception is written to the log instead of being raised.
    ''' </summary>
    Private Sub InitializeFolderGrid(ByRef dgvFolders As DataGridView, Optional ByVal skipAddRow As Boolean = False)
        Try
            dgvFolders.Refresh()
            dgvFolders.AllowUserToAddRows = False
            dgvFolders.AllowUserToResizeRows = False
            dgvFolders.ReadOnly = True
            dgvFolders.RowHeadersVisible = False
            dgvFolders.Rows.Clear()
            dgvFolders.Columns.Clear()
            dgvFolders.Columns.Add("Server/Shared Folder path", "Server/Shared Folder path")
            dgvFolders.Columns.Add("Include sub-folders", "Include sub-folders")
            dgvFolders.Columns.Add("Folder level", "Folder level")
            dgvFolders.Columns.Add("Folder options", "Folder options")
            dgvFolders.Columns.Add("Remove", "Remove")
            dgvFolders.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
            dgvFolders.Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
            dgvFolders.Columns(2).SortMode = DataGridViewColumnSortMode.NotSortable
            dgvFolders.Columns(3).SortMode = DataGridViewColumnSortMode.NotSortable
            dgvFolders.Columns(4).SortMode = DataGridViewColumnSortMode.NotSortable
            ' Each width is a fraction of the grid width, taken through a
            ' pixels-to-twips-to-pixels round trip. For a 700-pixel grid that gives about 301,
            ' 140, 105, 94 and 56 pixels. The fractions add up to 0.995, which leaves a small
            ' margin.
            dgvFolders.Columns(0).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(dgvFolders.Width) * 0.43))
            dgvFolders.Columns(1).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(dgvFolders.Width) * 0.2))
            dgvFolders.Columns(2).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(dgvFolders.Width) * 0.15))
            dgvFolders.Columns(3).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(dgvFolders.Width) * 0.135))
            dgvFolders.Columns(4).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(dgvFolders.Width) * 0.08))
            If Not skipAddRow Then
                ' The placeholder row fills only the first column, and ClearSelection stops it
                ' from showing as selected.
                dgvFolders.Rows.Add("Click here to add server or shared folder")
                dgvFolders.Rows(0).Cells(0).Style.ForeColor = Color.Blue
                dgvFolders.Rows(0).Cells(0).Style.Font = New Font("Tahoma", 9.0F, FontStyle.Underline)
                dgvFolders.ClearSelection()
            End If
        Catch ex As Exception
            ' The Err values are filled from the caught exception. The last two arguments are the
            ' source and routine labels passed to the log.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "InitializeFolderListView")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the server grid as a wide name column and a narrow Remove column, taking 0.915 and
    ''' 0.08 of the grid width. It adds a blue underlined "Click here to add servers" link at row 0.
    ''' Unlike the folder grid, there is no Try block, so errors reach the caller.
    ''' </summary>
    Private Sub InitializeServerGrid()
        ServerGrid.AllowUserToAddRows = False
        ServerGrid.AllowUserToResizeRows = False
        ServerGrid.ReadOnly = True
        ServerGrid.RowHeadersVisible = False
        ServerGrid.Rows.Clear()
        ServerGrid.Columns.Clear()
        ServerGrid.Columns.Add("Server/Domain Name", "Server Name")
        ServerGrid.Columns.Add("Remove", "Remove")
        ServerGrid.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
        ServerGrid.Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
        ServerGrid.Columns(0).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(ServerGrid.Width) * 0.915))
        ServerGrid.Columns(1).Width = CInt(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(ServerGrid.Width) * 0.08))
        ServerGrid.Rows.Add("Click here to add servers")
        ServerGrid.Rows(0).Cells(0).Style.ForeColor = Color.Blue
        ServerGrid.Rows(0).Cells(0).Style.Font = New Font("Tahoma", 9.0F, FontStyle.Underline)
        ServerGrid.ClearSelection()
    End Sub

#End Region

End Class
End Namespace
