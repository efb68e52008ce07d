' Backs the Power Search Wizard form: its public properties read and write private fields that the
' form's other partial code also uses, and its event handlers run its load, activation and
' closing. On Load, ACEOption picks the report key, window title and front panel, the backend
' tables are checked, the lists and profile combos are filled and the wizard is placed on step 1
' of 4. IsSearchLoaded and SearchReportName choose between fresh defaults and reloading a saved
' search. A load error sets _loadFailed, which makes FormClosing skip its confirmation prompt.
' Activated and FormClosed set and clear the shared ReportHelpers.IsInputAlreadyGiven flag.
Imports System.Security.Permissions
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Pelvera.Windows.Application.UI
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    Public WithEvents pnlACLAccountsSelection As System.Windows.Forms.Panel
    Friend WithEvents PnlPermissionOptions As System.Windows.Forms.Panel
    Public WithEvents ListView2 As System.Windows.Forms.ListView
    Friend WithEvents RadioAllPermissions As System.Windows.Forms.RadioButton
    Friend WithEvents RadioOtherPermissions As System.Windows.Forms.RadioButton
    Friend WithEvents RadioSpecificPermissions As System.Windows.Forms.RadioButton
    Friend WithEvents GroupAccountFilter As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonAddAccount As System.Windows.Forms.Button
    Public WithEvents lvwACLSelectedAccounts As System.Windows.Forms.ListView
    Public WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents ButtonRemoveAccount As System.Windows.Forms.Button
    Friend WithEvents ButtonClearAccounts As System.Windows.Forms.Button
    Friend WithEvents ButtonBrowseFolder As System.Windows.Forms.Button
    Friend WithEvents LabelFolderPath As System.Windows.Forms.Label
    Friend WithEvents LabelSearchPath As System.Windows.Forms.Label
    Friend WithEvents LabelSelectedCount As System.Windows.Forms.Label
    Friend WithEvents ButtonRemoveFolder As System.Windows.Forms.Button
    Friend WithEvents ComboAccountProfiles As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonSaveProfile As System.Windows.Forms.Button
    Friend WithEvents ButtonLoadProfile As System.Windows.Forms.Button
    Friend WithEvents TextSearchFilter As System.Windows.Forms.TextBox
    Friend WithEvents PnlSearchOptions As System.Windows.Forms.Panel
    Friend WithEvents GroupPermissionType As System.Windows.Forms.GroupBox
    Friend WithEvents GroupSearchScope As System.Windows.Forms.GroupBox
    Friend WithEvents RadioApplyToFolders As System.Windows.Forms.RadioButton
    Friend WithEvents RadioApplyToFiles As System.Windows.Forms.RadioButton
    Friend WithEvents ButtonNextStep As System.Windows.Forms.Button
    Friend WithEvents RtbSearchSummary As System.Windows.Forms.RichTextBox
    Friend WithEvents CheckIncludeInherited As System.Windows.Forms.CheckBox
    Friend WithEvents RtbSearchCriteria As System.Windows.Forms.RichTextBox
    Friend WithEvents CheckDenyPermissions As System.Windows.Forms.CheckBox
    Friend WithEvents CheckAuditPermissions As System.Windows.Forms.CheckBox
    Friend WithEvents RtbSearchDetails As System.Windows.Forms.RichTextBox
    Friend WithEvents LabelSearchStatus As System.Windows.Forms.Label
    Friend WithEvents GridFolderList As System.Windows.Forms.DataGridView
    Friend WithEvents LabelRecordCount As System.Windows.Forms.Label
    Friend WithEvents GridSearchResults As System.Windows.Forms.DataGridView
    Friend WithEvents LabelFolderCount As System.Windows.Forms.Label
    Friend WithEvents GridAccountList As System.Windows.Forms.DataGridView

    ''' <summary>
    ''' Declared WithEvents so that handlers elsewhere in the class can subscribe to the
    ''' controller's events with Handles clauses.
    ''' </summary>
    Private WithEvents mobjProcessingDialog As NtfsSecurityReports.ProgressDialogController
    ''' <summary>
    ''' Set only in the Load handler's Catch block, before it calls Close. OnFormClosingConfirm
    ''' reads it, so a failed load closes the form without asking the user to confirm.
    ''' </summary>
    Private _loadFailed As Boolean

    ''' <summary>
    ''' Each property here only reads or writes its backing field, with no checks or copying, so
    ''' callers share the same list and dictionary instances the form holds. ACEOption is read by
    ''' InitializeWizard: "DACL", "SACL" and "ACL" each pick a layout, and any other value leaves
    ''' _reportKey and the title as they were.
    ''' </summary>
    Public Property ACEOption() As String
        Get
            Return _selectedDomain
        End Get
        Set(ByVal value As String)
            _selectedDomain = value
        End Set
    End Property

    Public Property DCOption() As Integer
        Get
            Return _importCount
        End Get
        Set(ByVal value As Integer)
            _importCount = value
        End Set
    End Property

    Public Property SelectedDC() As Dictionary(Of String, String)
        Get
            Return _domainByComputer
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _domainByComputer = value
        End Set
    End Property

    Public Property SelectedWk() As Dictionary(Of String, String)
        Get
            Return _domainByPath
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _domainByPath = value
        End Set
    End Property

    Public Property SelectedServerUserEnumMode() As Dictionary(Of Integer, String)
        Get
            Return _errorMessagesByIndex
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            _errorMessagesByIndex = value
        End Set
    End Property

    Public Property SelectedUserEnumMode() As Dictionary(Of Integer, String)
        Get
            Return _levelNames
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            _levelNames = value
        End Set
    End Property

    Public Property IsUser() As Boolean
        Get
            Return _isDomainResolved
        End Get
        Set(ByVal value As Boolean)
            _isDomainResolved = value
        End Set
    End Property

    Public Property IsLocalGroup() As Boolean
        Get
            Return _isAuditEnabled
        End Get
        Set(ByVal value As Boolean)
            _isAuditEnabled = value
        End Set
    End Property

    Public Property IsGlobalGroup() As Boolean
        Get
            Return _isListSorted
        End Get
        Set(ByVal value As Boolean)
            _isListSorted = value
        End Set
    End Property

    Public Property BasicPermissions() As List(Of String)
        Get
            Return _hostNameList
        End Get
        Set(ByVal value As List(Of String))
            _hostNameList = value
        End Set
    End Property

    Public Property CommonPermissions() As List(Of String)
        Get
            Return _accountNames
        End Get
        Set(ByVal value As List(Of String))
            _accountNames = value
        End Set
    End Property

    Public Property AdvancedPermissions() As List(Of String)
        Get
            Return _computerNameList
        End Get
        Set(ByVal value As List(Of String))
            _computerNameList = value
        End Set
    End Property

    Public Property SearchReportName() As String
        Get
            Return _exportFilePath
        End Get
        Set(ByVal value As String)
            _exportFilePath = value
        End Set
    End Property

    ''' <summary>
    ''' When True before Load, InitializeWizard skips the default checkbox states, puts
    ''' SearchReportName in the title and passes it to LoadExistingSearch.
    ''' </summary>
    Public Property IsSearchLoaded() As Boolean
        Get
            Return _hasServers
        End Get
        Set(ByVal value As Boolean)
            _hasServers = value
        End Set
    End Property

    ''' <summary>
    ''' Set by InitializeWizard on every load to the current date and time, so a value assigned
    ''' before Show is replaced.
    ''' </summary>
    Public Property TempReportName() As String
        Get
            Return _lastSearchTerm
        End Get
        Set(ByVal value As String)
            _lastSearchTerm = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only. The form reads _reportSelection directly in Load, Activated and FormClosing, so
    ''' it must be assigned before the form is shown.
    ''' </summary>
    Public WriteOnly Property BRSelectionInfoObject() As BuiltinReportSelectionInfo
        Set(ByVal value As BuiltinReportSelectionInfo)
            _reportSelection = value
        End Set
    End Property

    Public Property ASACLInfo() As AuditInfoSelection
        Get
            Return _auditSelection
        End Get
        Set(ByVal value As AuditInfoSelection)
            _auditSelection = value
        End Set
    End Property

    Public Property IsInputFromActionPane() As Boolean
        Get
            Return _isExporting
        End Get
        Set(ByVal value As Boolean)
            _isExporting = value
        End Set
    End Property

    ''' <summary>
    ''' Typed Object but stored as Boolean. CBool turns Nothing into False and throws
    ''' InvalidCastException for values it cannot convert. The getter returns the Boolean boxed as
    ''' Object.
    ''' </summary>
    Public Property IsInputFromProgram() As Object
        Get
            Return _isSearchRunning
        End Get
        Set(ByVal value As Object)
            _isSearchRunning = CBool(value)
        End Set
    End Property

    Public Property SearchStartStringlist() As List(Of String)
        Get
            Return _domainList
        End Get
        Set(ByVal value As List(Of String))
            _domainList = value
        End Set
    End Property

    Public Property SearchEndStringlist() As List(Of String)
        Get
            Return _skippedPathList
        End Get
        Set(ByVal value As List(Of String))
            _skippedPathList = value
        End Set
    End Property

    ''' <summary>
    ''' An empty or Nothing value at load makes InitializeWizard call ApplyReportCustomFields for
    ''' the chosen report key.
    ''' </summary>
    Public Property CustomFields() As String
        Get
            Return _lastTaskName
        End Get
        Set(ByVal value As String)
            _lastTaskName = value
        End Set
    End Property

    Public Property Fields() As List(Of String)
        Get
            Return _excludedFolders
        End Get
        Set(ByVal value As List(Of String))
            _excludedFolders = value
        End Set
    End Property

    ''' <summary>
    ''' Each of the six handlers calls HideCaret with its box's handle after a key release, mouse
    ''' press or selection change. This keeps the caret of the two summary boxes hidden while they
    ''' are clicked, typed in or selected. This one runs on KeyUp.
    ''' </summary>
    Private Sub OnSearchCriteriaKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RtbSearchCriteria.KeyUp
        HideCaret(RtbSearchCriteria.Handle)
    End Sub

    Private Sub OnSearchCriteriaMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RtbSearchCriteria.MouseDown
        HideCaret(RtbSearchCriteria.Handle)
    End Sub

    Private Sub OnSearchCriteriaSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RtbSearchCriteria.SelectionChanged
        HideCaret(RtbSearchCriteria.Handle)
    End Sub

    Private Sub OnSearchDetailsKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RtbSearchDetails.KeyUp
        HideCaret(RtbSearchDetails.Handle)
    End Sub

    Private Sub OnSearchDetailsMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RtbSearchDetails.MouseDown
        HideCaret(RtbSearchDetails.Handle)
    End Sub

    Private Sub OnSearchDetailsSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RtbSearchDetails.SelectionChanged
        HideCaret(RtbSearchDetails.Handle)
    End Sub

    ''' <summary>
    ''' Sets the shared IsInputAlreadyGiven flag the first time the form is activated while all of
    ''' these hold: report key "Report255", no saved search loaded, the flag still False, the form
    ''' visible, the wizard on step 1 and the folder grid empty. Example: a new DACL search opened
    ''' with no folders added sets the flag. Once any folder row exists, or the wizard has moved
    ''' past step 1, activation leaves the flag alone.
    ''' </summary>
    Private Sub ReleaseInputWhenEmpty(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If _reportSelection.ReportKey = "Report255" And Not IsSearchLoaded Then
            If Not NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven Then
                If Me.Visible Then
                    ' Any error in the remaining checks is ignored. The handler then just leaves
                    ' the flag as it was.
                    On Error Resume Next
                    If _currentStep = 1 Then
                        If GridFolderList.Rows.Count = 0 Then
                            NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven = True
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the shared flag on every close, so the next wizard opened starts with it False.
    ''' </summary>
    Private Sub OnFormClosedResetInput(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        NtfsSecurityReports.ReportHelpers.IsInputAlreadyGiven = False
    End Sub

    ''' <summary>
    ''' Asks for confirmation only while _reportSelection.IsDialogCancelled is True and the load did
    ''' not fail. Answering No cancels the close, keeps IsDialogCancelled True and sets the form's
    ''' DialogResult to Cancel. Answering Yes lets the close go ahead.
    ''' </summary>
    Private Sub OnFormClosingConfirm(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If _reportSelection.IsDialogCancelled AndAlso Not _loadFailed Then
            Dim result As System.Windows.Forms.DialogResult = MessageBox.Show("Are you sure you want to close the Power Search Wizard?", mVariables.GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If result = System.Windows.Forms.DialogResult.No Then
                e.Cancel = True
                _reportSelection.IsDialogCancelled = True
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            End If
        End If
    End Sub

    Private Sub InitializeWizard(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim levelOptionFound As Boolean
        Dim levelOptionText As String = String.Empty
        Try
            ' "DACL" and "ACL" both use Report255 with SummaryPanel in front and differ only in
            ' the title. "SACL" uses Report256 with FilterPanel in front.
            If ACEOption = "DACL" Then
                FilterPanel.SendToBack()
                SummaryPanel.BringToFront()
                _reportKey = "Report255"
                Text = "Power Search Wizard - Permissions (DACL)"
            ElseIf ACEOption = "SACL" Then
                SummaryPanel.SendToBack()
                FilterPanel.BringToFront()
                _reportKey = "Report256"
                Text = "Power Search Wizard - Permissions (SACL)"
            ElseIf ACEOption = "ACL" Then
                FilterPanel.SendToBack()
                SummaryPanel.BringToFront()
                _reportKey = "Report255"
                Text = "Power Search Wizard - Search for Exceptions (DACL)"
            End If
            cmdAddFolder.Enabled = False
            ' The backend decides which check runs: CheckDb for Access, CheckSQLDBTables for SQL
            ' Server. With any other backend neither runs. The "Enumerator" tables are checked
            ' before the report key is stored on _reportSelection, and the "Power Search" tables
            ' after it.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            _reportSelection.ReportKey = _reportKey
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckDb("Power Search")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckSQLDBTables("Power Search")
            End If
            ' The folder grid and account lists are set up before the saved profiles are loaded
            ' into the two combos.
            Me.InitializeFolderListView(GridFolderList, False)
            InitializeAccountListViews()
            NtfsSecurityReports.ReportHelpers.LoadSavedAccountProfiles(AccountComboBox)
            NtfsSecurityReports.ReportHelpers.LoadSavedAccountProfiles(ComboAccountProfiles)
            chkHideIdenticalPermissions.CheckState = CheckState.Checked
            ' IIf evaluates both of its branches, so DbName and SingleSQLDbName are both called
            ' whichever backend is in use. Only the Access name or the SQL name is then passed on.
            GetFolderPermBuiltinReportLevelOptions(CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, NtfsSecurityReports.StartupModule.GObj_DataHandler.DbName("Power Search"), NtfsSecurityReports.StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))), levelOptionText, levelOptionFound, NtfsSecurityReports.StartupModule.GObj_DataHandler.GetTableResName("Power Search"), "")
            ' Builds a default name from the date as yyyy-MM-dd, a space, and the time of day with
            ' colons replaced by dots, keeping colons out of the name. For example, a time text of
            ' "10:15:30" becomes "10.15.30". The time part follows the current culture's time
            ' format.
            TempReportName = Microsoft.VisualBasic.Format(Today, "yyyy-MM-dd") & " " & Replace(CStr(TimeOfDay), ":", ".")
            ' cmdOK and cmdCancel act as the wizard's Back and Next buttons. Both start disabled
            ' on step 1.
            cmdOK.Text = "&Back"
            cmdCancel.Text = "&Next"
            cmdOK.Enabled = False
            cmdCancel.Enabled = False
            ' The step counters must be set before UpdateSearchStepText runs, so the step text
            ' shows step 1 of 4.
            _lastStep = 4
            _currentStep = 1
            UpdateSearchStepText()
            ' Step 1 shows the folders panel and hides the accounts panel. The radio buttons below
            ' are the defaults for every ACE option.
            pnlFolders.BringToFront()
            pnlFolders.Visible = True
            pnlAccountsSelection.Visible = False
            SelectedFoldersRadioButton.Checked = True
            FoldersRadioButton.Checked = True
            BetweenRadioButton.Checked = True
            ' In exception (ACL) mode the wizard fixes parent, allow, explicit and folders-only
            ' settings and selects all permissions. It then disables the permission and search
            ' option panels so these choices cannot be changed.
            If ACEOption = "ACL" Then
                NtfsSecurityReports.ReportHelpers.LoadSavedAccountProfiles(ComboAccountProfiles)
                ParentRadioButton.Checked = True
                AllowRadioButton.Checked = True
                ExplicitRadioButton.Checked = True
                RadioApplyToFolders.Checked = True
                ShowInheritedCheckBox.Checked = False
                CheckAuditPermissions.Checked = False
                CheckDenyPermissions.Checked = False
                RadioAllPermissions.Checked = True
                RadioOtherPermissions.Checked = False
                PnlPermissionOptions.Enabled = False
                PnlSearchOptions.Enabled = False
            End If
            ' In DACL mode both permission-scope radio buttons are cleared and the two option
            ' panels are disabled as well. In SACL mode none of these are touched.
            If ACEOption = "DACL" Then
                NtfsSecurityReports.ReportHelpers.LoadSavedAccountProfiles(ComboAccountProfiles)
                CheckAuditPermissions.Checked = False
                CheckDenyPermissions.Checked = False
                RadioOtherPermissions.Checked = False
                RadioAllPermissions.Checked = False
                PnlPermissionOptions.Enabled = False
                PnlSearchOptions.Enabled = False
            End If
            If String.IsNullOrEmpty(CustomFields) Then
                ApplyReportCustomFields(_reportKey)
            End If
            ' A new search starts with the subfolder, file, group, owner, system and audit boxes
            ' checked. A loaded search leaves them as they are, for LoadExistingSearch to set.
            If Not IsSearchLoaded Then
                IncludeSubfoldersCheckBox.Checked = True
                IncludeFilesCheckBox.Checked = True
                GroupCheckBox.Checked = True
                OwnerCheckBox.Checked = True
                SystemCheckBox.Checked = True
                AuditCheckBox.Checked = True
            End If
            If IsSearchLoaded Then
                Text = "Power Search Wizard - Edit [" & SearchReportName & "]"
                LoadExistingSearch(SearchReportName)
            End If
            ' Save is only possible once the folder grid has at least one row. For a new search
            ' this is normally False at this point.
            SaveButton.Enabled = GridFolderList.Rows.Count > 0
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "frmPowerSearch_Load")
            ' Must be set before Me.Close, because Close raises FormClosing, which reads this flag
            ' to skip the confirmation prompt.
            _loadFailed = True
            MessageBox.Show("The Power Search Wizard could not be opened." & vbCrLf & ex.Message, mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End Try
    End Sub
End Class
End Namespace
