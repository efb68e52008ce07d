' Holds the state, public properties, start-up logic and step banners of a wizard form that copies
' permissions from one account to others across shared folders. Callers set the public properties
' before showing the form, and each property reads or writes one private field. On Load the form
' checks the database tables, builds the folder and account grids with a link row at index 0, and
' reads one report-level option. It also stamps a timestamp name, sets _currentStep to 1 and shows
' only the first panel. The banner methods turn _currentStep and the number inside a report key
' into step titles and hints. Activated and FormClosed share ReportHelpers.IsInputAlreadyGiven:
' Activated sets it once, and closing the form clears it.
#Region " Imports "

Imports Pelvera.Windows.Application
Imports Pelvera.Windows.Application.UI
Imports Microsoft.VisualBasic.Compatibility
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

#End Region

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmReplacePermissionsWizard
    Inherits System.Windows.Forms.Form

#Region "Controls"

    ''' <summary>
    ''' Grid of accounts built by ConfigureAccountGrid with Account Name, Account Type and Remove
    ''' columns, and a clickable link row at index 0.
    ''' </summary>
    Friend WithEvents AccountsGrid As System.Windows.Forms.DataGridView
    Friend WithEvents optApply As System.Windows.Forms.RadioButton
    Friend WithEvents optExportToAccount As System.Windows.Forms.RadioButton

#End Region

#Region "Variables"

    ''' <summary>
    ''' Declared WithEvents so that handlers in this class can subscribe to its events through
    ''' Handles clauses.
    ''' </summary>
    Private WithEvents mobjProcessingDialog As ProgressDialogController

    Private _searchInfo As New SearchInfo
    ''' <summary>
    ''' Backing field of SearchReportName; Load passes it to LoadExistingSearch when IsSearchLoaded
    ''' is True.
    ''' </summary>
    Private _statusText As String = String.Empty
    ''' <summary>
    ''' Created by the field initializer, so it exists before the constructor body runs; the False
    ''' argument is passed to the ProcessStatusUpdater constructor.
    ''' </summary>
    Private WithEvents objStatusUpdater As ProcessStatusUpdater = New ProcessStatusUpdater(False)
    Private _cancelRequested As Boolean = False
    ''' <summary>
    ''' Backing field of IsSearchLoaded. When True, Load reloads the named search, and the Activated
    ''' handler skips its input check.
    ''' </summary>
    Private _isFolderListChanged As Boolean = False
    Private _isReplaceMode As Boolean = False
    Private _evaluationLimitShown As Boolean = False
    Private _selectedShares As New List(Of String)
    Private _selectedAccounts As New List(Of String)
    Private _selectedPermissions As New List(Of String)
    Private _pendingAccounts As New List(Of String)
    ''' <summary>
    ''' Backing field of SelectedUserEnumMode; the property hands out and replaces this same
    ''' dictionary instance.
    ''' </summary>
    Private _folderLevels As New Dictionary(Of Integer, String)
    Private _isFolderLevelsLoaded As Boolean = False
    Private _isCopyMode As Boolean = False
    Private _isMultipleMode As Boolean = False
    ''' <summary>
    ''' Backing field of TempReportName; Load overwrites it with a timestamp, so a value set before
    ''' Load does not survive.
    ''' </summary>
    Private _copyFromAccount As String = String.Empty
    ''' <summary>
    ''' Backing field of SelectedDC; _permissionMap backs SelectedWk in the same way.
    ''' </summary>
    Private _accountMap As New Dictionary(Of String, String)
    Private _permissionMap As New Dictionary(Of String, String)
    ''' <summary>
    ''' Backing field of SelectedServerUserEnumMode.
    ''' </summary>
    Private _levelNames As New Dictionary(Of Integer, String)
    Private _folderCount As Integer = 0
    Private _domainFilter As String = String.Empty
    Private _serverFilter As String = String.Empty
    Private _reportFormat As String = String.Empty
    Private _exportPath As String = String.Empty
    Private _isExportEnabled As Boolean = False
    Private _domainList As New List(Of String)
    Private _serverList As New List(Of String)
    Private _isLoadingServers As Boolean = False
    Private _isLoadingDomains As Boolean = False
    Private _isRefreshing As Boolean = False
    Private _isFormClosing As Boolean = False
    Private _selectedCount As Integer = 0
    Private _enumerationPending As Boolean = False

#End Region

#Region "Properties"

    ''' <summary>
    ''' When True, Load leaves BrowseButton's enabled state untouched; otherwise Load enables it
    ''' from the folder grid's row count.
    ''' </summary>
    Public Property IsLoadfromModify As Boolean

    ''' <summary>
    ''' Set-only, so callers can supply the object but not read it back. Load later writes REPORT_ID
    ''' into its ReportKey, and the Activated handler compares that key, so a value must be in place
    ''' before the form is shown.
    ''' </summary>
    Public WriteOnly Property ManagerSelectionInfoObject() As PermissionManagerinfo
        Set(ByVal value As PermissionManagerinfo)
            _permissionManagerInfo = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes _statusText, which Load uses as the name of the search to reload.
    ''' </summary>
    Public Property SearchReportName() As String
        Get
            SearchReportName = _statusText
        End Get
        Set(ByVal value As String)
            _statusText = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes _isFolderListChanged; see that field for how Load and Activated use it.
    ''' </summary>
    Public Property IsSearchLoaded() As Boolean
        Get
            IsSearchLoaded = _isFolderListChanged
        End Get
        Set(ByVal value As Boolean)
            _isFolderListChanged = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes _isSharesLoaded.
    ''' </summary>
    Public Property IsInputFromActionPane() As Boolean
        Get
            IsInputFromActionPane = _isSharesLoaded
        End Get
        Set(ByVal value As Boolean)
            _isSharesLoaded = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the dictionary itself rather than a copy, so callers that change its entries change
    ''' the form's state directly.
    ''' </summary>
    Public Property SelectedServerUserEnumMode() As Dictionary(Of Integer, String)
        Get
            SelectedServerUserEnumMode = _levelNames
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            _levelNames = value
        End Set
    End Property

    ''' <summary>
    ''' Field initializers have already run by this point, and InitializeComponent creates the
    ''' designer controls before _isLoadingAccounts is raised.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        _isLoadingAccounts = True
    End Sub

    ''' <summary>
    ''' Typed as Object. The setter runs CBool, so values such as True, "True" or a number are
    ''' accepted, while a value that cannot convert throws InvalidCastException. The getter returns
    ''' the stored Boolean boxed.
    ''' </summary>
    Public Property IsInputFromProgram() As Object
        Get
            IsInputFromProgram = _isSearchActive
        End Get
        Set(ByVal value As Object)
            _isSearchActive = CBool(value)
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes _accountCount.
    ''' </summary>
    Public Property ReplaceMode() As Integer
        Get
            ReplaceMode = _accountCount
        End Get
        Set(ByVal value As Integer)
            _accountCount = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes _folderLevels as the same dictionary instance.
    ''' </summary>
    Public Property SelectedUserEnumMode() As Dictionary(Of Integer, String)
        Get
            SelectedUserEnumMode = _folderLevels
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            _folderLevels = value
        End Set
    End Property

    ''' <summary>
    ''' IsUser, IsLocalGroup and IsGlobalGroup store into _isFolderLevelsLoaded, _isCopyMode and
    ''' _isMultipleMode respectively.
    ''' </summary>
    Public Property IsUser() As Boolean
        Get
            IsUser = _isFolderLevelsLoaded
        End Get
        Set(ByVal value As Boolean)
            _isFolderLevelsLoaded = value
        End Set
    End Property

    Public Property IsLocalGroup() As Boolean
        Get
            IsLocalGroup = _isCopyMode
        End Get
        Set(ByVal value As Boolean)
            _isCopyMode = value
        End Set
    End Property

    Public Property IsGlobalGroup() As Boolean
        Get
            IsGlobalGroup = _isMultipleMode
        End Get
        Set(ByVal value As Boolean)
            _isMultipleMode = value
        End Set
    End Property

    ''' <summary>
    ''' SearchStartStringList and SearchEndStringList share _domainList and _serverList by
    ''' reference, so adding items through the returned list changes the form's own list.
    ''' </summary>
    Public Property SearchStartStringList() As List(Of String)
        Get
            SearchStartStringList = _domainList
        End Get
        Set(ByVal value As List(Of String))
            _domainList = value
        End Set
    End Property

    Public Property SearchEndStringList() As List(Of String)
        Get
            SearchEndStringList = _serverList
        End Get
        Set(ByVal value As List(Of String))
            _serverList = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes _selectedCount.
    ''' </summary>
    Public Property Subfolderlevel() As Integer
        Get
            Subfolderlevel = _selectedCount
        End Get
        Set(ByVal value As Integer)
            _selectedCount = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes _exportPath.
    ''' </summary>
    Public Property ReplaceSuffix() As String
        Get
            ReplaceSuffix = _exportPath
        End Get
        Set(ByVal value As String)
            _exportPath = value
        End Set
    End Property

    ''' <summary>
    ''' The four level flags ReplaceonNlevel, ReplaceUptoNlevel, ReplaceafterNlevel and
    ''' ReplaceLeafNodes are stored in _isLoadingDomains, _isRefreshing, _isFormClosing and
    ''' _isExportEnabled respectively.
    ''' </summary>
    Public Property ReplaceonNlevel() As Boolean
        Get
            ReplaceonNlevel = _isLoadingDomains
        End Get
        Set(ByVal value As Boolean)
            _isLoadingDomains = value
        End Set
    End Property

    Public Property ReplaceUptoNlevel() As Boolean
        Get
            ReplaceUptoNlevel = _isRefreshing
        End Get
        Set(ByVal value As Boolean)
            _isRefreshing = value
        End Set
    End Property

    Public Property ReplaceafterNlevel() As Boolean
        Get
            ReplaceafterNlevel = _isFormClosing
        End Get
        Set(ByVal value As Boolean)
            _isFormClosing = value
        End Set
    End Property

    Public Property ReplaceLeafNodes() As Boolean
        Get
            ReplaceLeafNodes = _isExportEnabled
        End Get
        Set(ByVal value As Boolean)
            _isExportEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' ApplyPermissionList, BasicPermissions, CommonPermissions and AdvancedPermissions map onto
    ''' _selectedShares, _selectedAccounts, _pendingAccounts and _selectedPermissions; each getter
    ''' returns the live list.
    ''' </summary>
    Public Property ApplyPermissionList() As List(Of String)
        Get
            ApplyPermissionList = _selectedShares
        End Get
        Set(ByVal value As List(Of String))
            _selectedShares = value
        End Set
    End Property

    Public Property BasicPermissions() As List(Of String)
        Get
            BasicPermissions = _selectedAccounts
        End Get
        Set(ByVal value As List(Of String))
            _selectedAccounts = value
        End Set
    End Property

    Public Property CommonPermissions() As List(Of String)
        Get
            CommonPermissions = _pendingAccounts
        End Get
        Set(ByVal value As List(Of String))
            _pendingAccounts = value
        End Set
    End Property

    Public Property AdvancedPermissions() As List(Of String)
        Get
            AdvancedPermissions = _selectedPermissions
        End Get
        Set(ByVal value As List(Of String))
            _selectedPermissions = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes _copyToAccount.
    ''' </summary>
    Public Property Statusbarmsg() As String
        Get
            Statusbarmsg = _copyToAccount
        End Get
        Set(ByVal value As String)
            _copyToAccount = value
        End Set
    End Property

    ''' <summary>
    ''' Load fills this with the current date in yyyy-mm-dd form, a space, and the culture-formatted
    ''' time with colons swapped for dots. A time shown as 14:05:09 becomes 14.05.09.
    ''' </summary>
    Public Property TempReportName() As String
        Get
            TempReportName = _copyFromAccount
        End Get
        Set(ByVal value As String)
            _copyFromAccount = value
        End Set
    End Property

    ''' <summary>
    ''' Returns and replaces _accountMap as a single dictionary instance.
    ''' </summary>
    Public Property SelectedDC() As Dictionary(Of String, String)
        Get
            SelectedDC = _accountMap
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _accountMap = value
        End Set
    End Property

    ''' <summary>
    ''' Returns and replaces _permissionMap as a single dictionary instance.
    ''' </summary>
    Public Property SelectedWk() As Dictionary(Of String, String)
        Get
            SelectedWk = _permissionMap
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _permissionMap = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes _folderCount.
    ''' </summary>
    Public Property DCOption() As Integer
        Get
            DCOption = _folderCount
        End Get
        Set(ByVal value As Integer)
            _folderCount = value
        End Set
    End Property

#End Region

#Region "Form Methods"

    ''' <summary>
    ''' Runs on every activation but acts only once per open wizard. It needs REPORT_ID as the
    ''' report key, no reloaded search, the flag not yet set, a visible form and step 1. It then
    ''' sets the shared flag when the folder grid holds no folders. Once the flag is set, later
    ''' activations skip everything until FormClosed clears it.
    ''' </summary>
    Private Sub OnFormActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Not binds looser than =, so the test reads Not (IsSearchLoaded = True). And does not
        ' short-circuit, so both sides are always evaluated.
        If _permissionManagerInfo.ReportKey = REPORT_ID And Not IsSearchLoaded = True Then
            If ReportHelpers.IsInputAlreadyGiven = False Then
                If Me.Visible = True Then
                    ' From here to the end of the method, a runtime error moves on to the next
                    ' statement instead of being raised.
                    On Error Resume Next
                    If _currentStep = 1 Then
                        Dim arrSelection As Object = New Object
                        ' ConfigureFolderGrid always adds the "Click here" link row, so a grid
                        ' holding only that row counts as empty.
                        If PermissionsGrid.Rows.Count <= 1 Then
                            ReportHelpers.IsInputAlreadyGiven = True
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub OnFormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Clears the shared flag so the next wizard instance runs its Activated check again.
        ReportHelpers.IsInputAlreadyGiven = False


    End Sub

    ''' <summary>
    ''' Order matters here. The tables are checked and the report key set first, then the grids are
    ''' built, then step 1 is set and the banner drawn. The saved search is reloaded only after the
    ''' empty grids exist, and BrowseButton is sized from the final grid content last.
    ''' </summary>
    Private Sub OnFormLoad(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim blnHideIdenticalPermissions As Boolean
        Dim strPath As String = String.Empty
        Try
            ' Back and Next both start disabled here, and the folder Add button starts disabled as
            ' well.
            cmdAddFolder.Enabled = False
            AdvancedButton.Visible = False
            HelpButton.Visible = False
            PrincipalComboBox.Text = "This folder, subfolders and files"
            ' The backend decides which check runs for the Enumerator and ViewReport tables. Any
            ' backend other than MS Access or SQL Server skips both checks.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                StartupModule.GObj_DataHandler.CheckDb("Enumerator")
                StartupModule.GObj_DataHandler.CheckDb("ViewReport")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
                StartupModule.GObj_DataHandler.CheckSQLDBTables("ViewReport")
            End If
            ' Set before the Activated handler can run, because that handler only acts when
            ' ReportKey equals REPORT_ID.
            _permissionManagerInfo.ReportKey = REPORT_ID
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                StartupModule.GObj_DataHandler.CheckDb("Permission Manager")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                StartupModule.GObj_DataHandler.CheckSQLDBTables("Permission Manager")
            End If
            ' Right after this call the folder grid holds only the link row, so its Rows.Count is
            ' 1.
            ConfigureFolderGrid(PermissionsGrid)
            ConfigureAccountGrid()
            ' Fills ModeComboBox with saved account profiles once the account grid exists.
            ReportHelpers.LoadSavedAccountProfiles(ModeComboBox)
            DisableSecondaryControls()
            Me.Text = "Copy Account Permissions Wizard"
            ' IIf evaluates both arguments, so both DbName and SingleSQLDbName are called before
            ' the one matching the backend is chosen. The result is an Object passed to a String
            ' parameter. The hide-identical flag comes back through the ByRef argument.
            GetFolderPermBuiltinReportLevelOptions(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Power Search"), StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search")), REPORT_ID, blnHideIdenticalPermissions, StartupModule.GObj_DataHandler.GetTableResName("Power Search"))
            ' Builds the default report name described on TempReportName from Today and TimeOfDay.
            TempReportName = VB6.Format(Today, "yyyy-mm-dd") & " " & Replace(TimeOfDay, ":", ".")
            ' SelectAllButton serves as Back and CancelButton as Next in this wizard, and both
            ' start disabled.
            SelectAllButton.Text = "&Back"
            CancelButton.Text = "&Next"
            SelectAllButton.Enabled = False
            CancelButton.Enabled = False
            ' _currentStep must be set before UpdateWizardBanner, which picks the banner text from
            ' it. Step 1 shows "Step 1 of 4" only when the report number is 221 to 299.
            _domainIndex = 4
            _currentStep = 1
            UpdateWizardBanner()
            ' Only the options panel is shown at start. BringToFront places it at the top of the
            ' z-order above the other step panels.
            OptionsPanel.Visible = True
            FolderPanel.Visible = False
            SummaryPanel.Visible = False
            AccountsPanel.Visible = False
            TargetPanel.Visible = False
            ListPanel.Visible = False
            OptionsPanel.BringToFront()
            ' Reloads the saved search named by SearchReportName into the freshly built grids.
            If IsSearchLoaded = True Then
                LoadExistingSearch(SearchReportName)
            End If
            ' The empty Then branch means modify mode keeps BrowseButton's current enabled state.
            If IsLoadfromModify = True Then
            Else
                BrowseButton.Enabled = (PermissionsGrid.Rows.Count > 0)
            End If
        Catch objException As Exception
            'To catch the exceptions throws that occurred in .Net library 
            WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmReplacePermissionWizard", "frmPowerSearch_Load")
        End Try
    End Sub

    ''' <summary>
    ''' Clears and rebuilds the grid as read-only with Folder Path and Remove columns, then adds the
    ''' link row. Column widths are 91.5% and 8% of the grid width after a twips round trip. A
    ''' 400-pixel grid gives columns of 366 and 32 pixels.
    ''' </summary>
    Private Sub ConfigureFolderGrid(ByRef dgrresults As DataGridView)
        dgrresults.Refresh()
        dgrresults.AllowUserToAddRows = False
        dgrresults.AllowUserToResizeRows = False
        dgrresults.ReadOnly = True
        dgrresults.RowHeadersVisible = False
        ' Rows are cleared before columns, leaving the grid empty before the new columns are
        ' added.
        dgrresults.Rows.Clear()
        dgrresults.Columns.Clear()
        dgrresults.Columns.Add("Folder Path", "Folder Path")
        dgrresults.Columns.Add("Remove", "Remove")
        dgrresults.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
        dgrresults.Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
        dgrresults.Columns(0).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(dgrresults.Width) * 0.915)
        dgrresults.Columns(1).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(dgrresults.Width) * 0.08)
        ' Adds the link text in column 0 of row 0 and leaves the Remove cell empty. Only that cell
        ' is styled as a blue, underlined, Tahoma 9 link.
        dgrresults.Rows.Add("Click here to add shared folder")
        dgrresults.Rows(0).Cells(0).Style.ForeColor = Color.Blue
        dgrresults.Rows(0).Cells(0).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
        ' Removes the default selection so no row appears highlighted after setup.
        dgrresults.ClearSelection()
    End Sub

    ''' <summary>
    ''' Builds the account grid the same way, with three unsortable columns at 60%, 31.5% and 8% of
    ''' the width. A 500-pixel grid gives about 300, 157 and 40 pixels. The link row sits at index
    ''' 0.
    ''' </summary>
    Private Sub ConfigureAccountGrid()
        ' An exception in any step is caught and ignored without logging, so the grid can be left
        ' partly configured.
        Try
            AccountsGrid.AllowUserToAddRows = False
            AccountsGrid.AllowUserToResizeRows = False
            AccountsGrid.ReadOnly = True
            AccountsGrid.RowHeadersVisible = False
            AccountsGrid.Rows.Clear()
            AccountsGrid.Columns.Clear()
            AccountsGrid.Columns.Add("Account Name", "Account Name")
            AccountsGrid.Columns.Add("Account Type", "Account Type")
            AccountsGrid.Columns.Add("Remove", "Remove")
            AccountsGrid.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
            AccountsGrid.Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
            AccountsGrid.Columns(2).SortMode = DataGridViewColumnSortMode.NotSortable
            AccountsGrid.Columns(0).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(AccountsGrid.Width) * 0.6)
            AccountsGrid.Columns(1).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(AccountsGrid.Width) * 0.315)
            AccountsGrid.Columns(2).Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(AccountsGrid.Width) * 0.08)
            AccountsGrid.Rows.Add("Click here to add user or group accounts")
            AccountsGrid.Rows(0).Cells(0).Style.ForeColor = Color.Blue
            AccountsGrid.Rows(0).Cells(0).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
            AccountsGrid.ClearSelection()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Disables the two group boxes and the scope and inherit controls on Load. PrincipalComboBox
    ''' keeps the default text set earlier.
    ''' </summary>
    Private Sub DisableSecondaryControls()
        GroupBox1.Enabled = False
        GroupBox2.Enabled = False
        PrincipalLabel.Enabled = False
        PrincipalComboBox.Enabled = False
        InheritCheckBox.Enabled = False
    End Sub

#End Region

#Region "Report Design"
    ''' <summary>
    ''' Reads tblFolderPermReportLevelOptions and sets the ByRef flag True only when the first
    ''' matching row has "Y" in Hide Identical Permissions. The flag is False on entry, and it stays
    ''' False if both filters are empty, nothing opens or no row matches. Access uses ADODB objects
    ''' and other backends use the Ex helpers.
    ''' </summary>
    Public Sub GetFolderPermBuiltinReportLevelOptions(ByVal strDBFullPath As String, ByVal strReportID As String, _
            ByRef blnHideIdenticalPermissions As Boolean, ByVal strResName As String, Optional ByVal strTaskName As String = "")
        'Purpose: To retrieve the Report Level Options for the Current Report     
        On Error GoTo Errhandler
        Dim objAdoConnection As Object = Nothing
        Dim objRecSet As Object = Nothing
        Dim blnOpenConnection As Boolean = False
        Dim blnOpenRecSet As Boolean = False
        Dim strConditionalExpression As String
        Dim strQuery As String
        blnHideIdenticalPermissions = False
        ' The query runs when either the report ID or the task name is non-empty, so one filter is
        ' enough.
        If ISEmpty(strReportID) = False Or ISEmpty(strTaskName) = False Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objAdoConnection = CreateObject("ADODB.Connection")
                blnOpenConnection = ReportHelpers.OpenConnection(objAdoConnection, strDBFullPath)
                ' Access tables carry no resource-name prefix, so the prefix is cleared. For SQL
                ' Server a prefix P gives the table name [PtblFolderPermReportLevelOptions].
                strResName = String.Empty
            Else
                blnOpenConnection = ReportHelpers.OpenDBConnectionEx(objAdoConnection, strDBFullPath)
            End If


            If blnOpenConnection = True Then
                strConditionalExpression = Nothing
                ' The trailing space after the bracket separates the table from a following WHERE.
                ' The task-only branch adds its own leading space.
                strQuery = "SELECT * FROM [" & strResName & "tblFolderPermReportLevelOptions] "
                ' With both filters given, the result is "... WHERE [ReportID] = <quoted id> AND
                ' [TaskName] = <quoted task>". With only a task name the clause starts at WHERE
                ' [TaskName].
                If ISEmpty(strReportID) = False Then
                    strConditionalExpression = "WHERE [ReportID] = " & Quotes(strReportID)
                End If
                If ISEmpty(strTaskName) = False Then
                    If ISEmpty(strConditionalExpression) = False Then
                        strConditionalExpression = strConditionalExpression & " AND [TaskName] = " & Quotes(strTaskName)
                    Else
                        strConditionalExpression = " WHERE [TaskName] = " & Quotes(strTaskName)
                    End If
                End If
                ' Concatenating Nothing adds no text, so the query has no filter only when no
                ' condition was built.
                strQuery = strQuery & strConditionalExpression
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objRecSet = CreateObject("ADODB.Recordset")
                    ' Opens a forward-only, read-only recordset, since only the first row is read.
                    blnOpenRecSet = ReportHelpers.OpenRecordSet(objRecSet, strQuery, objAdoConnection, CursorTypes.adOpenForwardOnly, LockTypes.adLockReadOnly)
                Else
                    blnOpenRecSet = OpenRecordsetEx(objAdoConnection, objRecSet, strQuery)
                End If
                If blnOpenRecSet = True Then
                    ' EOF right after opening means no matching row, and the flag keeps its
                    ' default False.
                    If Not objRecSet.EOF Then
                        blnHideIdenticalPermissions = IIf(objRecSet("Hide Identical Permissions").Value = "Y", True, False)
                    End If
                    ' The normal path closes the recordset and connection here, using the helpers
                    ' for the active backend.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(objRecSet, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(objRecSet)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objAdoConnection)
                Else
                    ReportHelpers.CloseDBConnectionEx(objAdoConnection)
                End If
            End If
        End If
' Reached on both the normal and the error path, and it closes any recordset or connection
' variable that is still not Nothing.
ExitHandler:
        If objRecSet Is Nothing = False Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseRecordset(objRecSet, True)
            Else
                ReportHelpers.CloseRecordsetEx(objRecSet)
            End If
        End If
        If objAdoConnection Is Nothing = False Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(objAdoConnection)
            Else
                ReportHelpers.CloseDBConnectionEx(objAdoConnection)
            End If
        End If
        Exit Sub
Errhandler:
        'Purpose: To Catch the exception that occurred in .Net library      
        WriteToLog(Err.Number, Err.Description, "mGlob", "GetFolderPermBuiltinReportLevelOptions")
        ' Resume clears the error state and moves to the cleanup block instead of leaving the
        ' method.
        Resume ExitHandler
    End Sub

    ''' <summary>
    ''' Turns _currentStep into the banner title and hint for this wizard's flow. The report number
    ''' is REPORT_ID with "Report" removed: "Report225" becomes 225. Most branches write text only
    ''' for numbers 221 to 299, and step 51 also covers 201 to 220. CShort throws if the remaining
    ''' text is not a number in Short range.
    ''' </summary>
    Private Sub UpdateWizardBanner()
        Dim lngReportNo As Short
        If _currentStep > 0 Then
            lngReportNo = CShort(Replace(REPORT_ID, "Report", ""))
        End If

        ' Steps 11, 41, 44, 51, 5 and 7 use "of 7" or "of 6" titles, while steps 1 to 4 use the
        ' four-step "of 4" titles.
        If _currentStep = 11 Then
            lblBanner.Text = "Step 1 of 7: Select Report"
            StatusLabel.Text = "This window shows the list of Built-in reports available for the selected Built-in report category. Select any Report to proceed."
        ElseIf _currentStep = 51 Then
            If lngReportNo > 200 And lngReportNo < 300 Then
                If lngReportNo > 220 Then
                    lblBanner.Text = "Step 1 of 7: Select a server to view users and groups"
                    StatusLabel.Text = "Select a server or a Scan Profile (Computers) or a Scan Profile (Users/Groups) to retrieve available users and groups from."
                Else
                    lblBanner.Text = "Step 1 of 7: Select server(s) for Shared Folders-list"
                    StatusLabel.Text = _sharedFoldersHint
                End If
            End If
        ElseIf _currentStep = 1 Then
            If lngReportNo > 200 And lngReportNo < 300 Then
                If lngReportNo > 220 Then
                    lblBanner.Text = "Step 1 of 4: Configure shared folder-list"
                    StatusLabel.Text = _sharedFoldersHint
                    ' The two replace labels change with the step. Step 1 hides both, step 2 shows
                    ' lblreplacewith with the source-account note, and steps 3 and 4 hide it
                    ' again. Step 3 also clears its text.
                    lblreplace.Visible = False
                    lblreplacewith.Visible = False
                End If
            End If

        ElseIf _currentStep = 2 Then
            If lngReportNo > 200 And lngReportNo < 300 Then
                If lngReportNo > 220 Then
                    lblreplace.Visible = False
                    lblreplacewith.Visible = True
                    lblBanner.Text = "Step 2 of 4: Configure User/Group Account(s)"
                    ' With REPORT_ID Report225 at step 2, the banner reads "Step 2 of 4: Configure
                    ' User/Group Account(s)" and the note label becomes visible.
                    StatusLabel.Text = "Use the link ‘Click here to add user or group accounts’ to add Users and Groups to view the permissions on files/folders."
                    lblreplacewith.Text = "Note: The source account to copy permissions From must be available in the ACLs of the selected shared folder(s)."
                End If
            End If
        ElseIf _currentStep = 44 Then
            If lngReportNo > 200 And lngReportNo < 300 Then
                If lngReportNo > 220 Then
                    lblBanner.Text = "Step 4 of 7: Select Shared Folder(s)/File(s)"
                    StatusLabel.Text = "Select the list of shared folder(s)/file(s), for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If
            End If
        ElseIf _currentStep = 41 Then
            If lngReportNo > 200 And lngReportNo < 300 Then
                If lngReportNo > 220 Then
                    lblBanner.Text = "Step 4 of 6: Select Permissions"
                    StatusLabel.Text = "Select the list of permissions, for which you want to search ACE list and reports to be generated. Click Advanced Permissions, to select advanced permissions for searching."
                End If
            End If
        ElseIf _currentStep = 4 Then
            If lngReportNo > 200 And lngReportNo < 300 Then
                If lngReportNo > 220 Then
                    lblreplacewith.Visible = False
                    lblBanner.Text = "Step 4 of 4: Selection Summary"
                    StatusLabel.Text = "Shows the details of all inputs provided in the wizard."
                End If
            Else
                ' Step 4 is the only step with text for report numbers outside 201 to 299; it
                ' shows the shared-folder selection title.
                lblBanner.Text = "Step 2 of 7: Select Shared Folder(s)"
                StatusLabel.Text = _sharedFoldersHint
            End If
        ElseIf _currentStep = 5 Then
            If lngReportNo > 200 And lngReportNo < 300 Then
                If lngReportNo > 220 Then
                    lblBanner.Text = "Step 5 of 6: Save as Template (Optional)"
                    StatusLabel.Text = "Enter a name and description to save the input settings as a template. You may reuse this template later."
                End If
            End If
        ElseIf _currentStep = 3 Then
            If lngReportNo > 200 And lngReportNo < 300 Then
                If lngReportNo > 220 Then
                    lblBanner.Text = "Step 3 of 4: Save as Template (Optional)"
                    StatusLabel.Text = "Enter a name and description to save the input settings as a template. You may reuse this template later."
                    lblreplacewith.Visible = False
                    lblreplacewith.Text = String.Empty
                End If
            End If
        ElseIf _currentStep = 7 Then
            If lngReportNo > 200 And lngReportNo < 300 Then
                If lngReportNo > 220 Then
                    lblBanner.Text = "Step 7 of 7: Selection Summary"
                    StatusLabel.Text = "Shows the details of the inputs selected for the report. Navigate through the tabs for changing the inputs."
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works like UpdateWizardBanner but for the search flow, with an access control type step at
    ''' 2, accounts at 3 and save at 4. The replace labels are never touched. At step 3, report
    ''' numbers 201 to 220 get the shared-folder text instead.
    ''' </summary>
    Private Sub UpdateSearchBanner()
        Dim lngReportNo As Short
        If _currentStep > 0 Then
            lngReportNo = CShort(Replace(REPORT_ID, "Report", ""))
        End If
        If _currentStep = 11 Then
            lblBanner.Text = "Step 1 of 7: Select Report"
            StatusLabel.Text = "This window shows the list of Built-in reports available for the selected Built-in report category. Select any Report to proceed."
        ElseIf _currentStep = 51 Then
            If lngReportNo > 200 And lngReportNo < 300 Then
                If lngReportNo > 220 Then
                    lblBanner.Text = "Step 1 of 7: Select a server to view users and groups"
                    StatusLabel.Text = "Select a server or a Scan Profile (Computers) or a Scan Profile (Users/Groups) to retrieve available users and groups from."
                Else
                    lblBanner.Text = "Step 1 of 7: Select server(s) for Shared Folders-list"
                    StatusLabel.Text = _sharedFoldersHint
                End If
            End If
        ElseIf _currentStep = 3 Then
            If lngReportNo > 200 And lngReportNo < 300 Then
                If lngReportNo > 220 Then
                    lblBanner.Text = "Step 3 of 4: Configure User/Group Account(s)"
                    StatusLabel.Text = "Use the link ‘Click here to add user or group accounts’ to add Users and Groups to view the permissions on files/folders."
                Else
                    lblBanner.Text = "Step 2 of 7: Select Shared Folder(s)"
                    StatusLabel.Text = _sharedFoldersHint
                End If
            End If
        ElseIf _currentStep = 1 Then
            If lngReportNo > 200 And lngReportNo < 300 Then
                If lngReportNo > 220 Then
                    lblBanner.Text = "Step 1 of 4: Select Shared Folder(s) / Files"
                    StatusLabel.Text = _sharedFoldersHint
                End If
            End If
        ElseIf _currentStep = 44 Then
            If lngReportNo > 200 And lngReportNo < 300 Then
                If lngReportNo > 220 Then
                    lblBanner.Text = "Step 4 of 7: Select Shared Folder(s)"
                    StatusLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If
            End If
        ElseIf _currentStep = 2 Then
            If lngReportNo > 200 And lngReportNo < 300 Then
                If lngReportNo > 220 Then
                    lblBanner.Text = "Step 2 of 4: Select Access Control Type and Permissions"
                    StatusLabel.Text = "Select the access control type and permissions to search in ACE of the selected folder(s). "
                End If
            End If
        ElseIf _currentStep = 41 Then
            If lngReportNo > 200 And lngReportNo < 300 Then
                If lngReportNo > 220 Then
                    lblBanner.Text = "Step 4 of 4: Select Permissions"
                    StatusLabel.Text = "Select the list of permissions, for which you want to search ACE list and reports to be generated. Click Advanced Permissions, to select advanced permissions for searching."
                End If
            End If
        ElseIf _currentStep = 4 Then
            If lngReportNo > 200 And lngReportNo < 300 Then
                If lngReportNo > 220 Then
                    lblBanner.Text = "Step 4 of 4: Save Search"
                    StatusLabel.Text = "Enter a name and description for the search."
                End If
            End If
        ElseIf _currentStep = 7 Then
            If lngReportNo > 200 And lngReportNo < 300 Then
                If lngReportNo > 220 Then
                    lblBanner.Text = "Step 7 of 7: Summary"
                    StatusLabel.Text = "Shows the details of the inputs selected for the report. Navigate through the tabs for changing the inputs."
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works like the other banners but takes the number from _permissionManagerInfo.ReportKey
    ''' instead of REPORT_ID, and parses it only past step 1. Step 1 needs no number, because its
    ''' text does not depend on the report.
    ''' </summary>
    Private Sub UpdateCopyBanner()
        Dim lngReportNo As Short
        If _currentStep > 1 Then
            lngReportNo = CShort(Replace(_permissionManagerInfo.ReportKey, "Report", ""))
        End If
        ' Both labels are blanked first, so a step or report number with no matching branch leaves
        ' them empty instead of showing the previous step's text.
        lblBanner.Text = String.Empty : StatusLabel.Text = String.Empty
        If _currentStep = 1 Then
            lblBanner.Text = ":  Select Report"
            StatusLabel.Text = "This window shows the list of Built-in reports available for the selected Built-in report category. Select any Report to proceed."
        ElseIf _currentStep = 2 Then
            If lngReportNo > 200 And lngReportNo < 300 Then
                If lngReportNo > 220 Then
                    lblBanner.Text = ":  Select a server  to view users and groups"
                    StatusLabel.Text = "Select a server, to retrieve available users and groups from."
                Else
                    lblBanner.Text = ":  Select server(s) for Shared Folders-list"
                    StatusLabel.Text = "Select a server, to retrieve available Shared Folders-list from."
                End If
            End If
        ElseIf _currentStep = 3 Then
            If lngReportNo > 200 And lngReportNo < 300 Then
                If lngReportNo > 220 Then
                    lblBanner.Text = ":  Select User/Group Account(s)"
                    StatusLabel.Text = "Select the user and/or group accounts for which you would like to view the permissions on files/folders."
                Else
                    lblBanner.Text = ": Select Shared Folder(s)"
                    StatusLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If
            End If
        ElseIf _currentStep = 4 Then
            ' Steps 4 and 5 carry text only for report numbers 221 to 299, for server and
            ' shared-folder selection.
            If lngReportNo > 200 And lngReportNo < 300 Then
                If lngReportNo > 220 Then
                    lblBanner.Text = ":  Select server(s) for Shared Folders-list"
                    StatusLabel.Text = "Select one or more servers to retrieve available shares."
                End If
            End If
        ElseIf _currentStep = 5 Then
            If lngReportNo > 200 And lngReportNo < 300 Then
                If lngReportNo > 220 Then
                    lblBanner.Text = ":  Select Shared Folder(s)"
                    StatusLabel.Text = "Select the list of shared folders, for which you want the report to be generated, from the enumerated list using the checkboxes. You may also type the UNC path of a folder that is not in the list, such as a folder that is not shared, and then click Add, to add it to the list."
                End If
            End If
        End If

    End Sub
#End Region

End Class
End Namespace
