' Declares the controls, settings and working state of a Windows Forms dialog whose fields cover
' folder paths, account selection, permission and inheritance rules, a summary view and task
' scheduling. The WithEvents control fields let Handles clauses bind to their events, and the
' private fields carry state from one handler to the next. A caller passes in a
' PermissionManagerinfo through a write-only property and may set the public flags and names
' before showing the form. Dispose releases the component container before the base form disposes
' its own resources.
Imports NTFSSecurityManagementSuiteCommon

Namespace NtfsSecurityReports
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class GrantPermissionWizard
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each WithEvents field can be the target of a Handles clause. Assigning a different control
    ''' to the field detaches the handlers from the old control and attaches them to the new one, so
    ''' replacing a control at run time keeps its event wiring.
    ''' </summary>
    Friend WithEvents _bannerImage As System.Windows.Forms.PictureBox
    Friend WithEvents _closeButton As System.Windows.Forms.Button
    Friend WithEvents _okButton As System.Windows.Forms.Button
    Friend WithEvents _cancelButton As System.Windows.Forms.Button
    Friend WithEvents _separatorLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _folderPanel As System.Windows.Forms.Panel
    Friend WithEvents _importUncPathButton As System.Windows.Forms.Button
    Friend WithEvents _folderPathBox As System.Windows.Forms.TextBox
    Friend WithEvents _addFolderButton As System.Windows.Forms.Button
    Friend WithEvents _folderListView As System.Windows.Forms.ListView
    Friend WithEvents _folderPathLabel As System.Windows.Forms.Label
    Friend WithEvents _bannerLabel As System.Windows.Forms.Label
    Friend WithEvents _mainLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents _savedUserProfilesBox As System.Windows.Forms.ComboBox
    Friend WithEvents _userAccountInfoButton As System.Windows.Forms.Button
    Friend WithEvents _adUserAccountsButton As System.Windows.Forms.Button
    Friend WithEvents _accountNameBox As System.Windows.Forms.TextBox
    Friend WithEvents _selectedAccountsView As System.Windows.Forms.ListView
    Friend WithEvents _selectionListView As System.Windows.Forms.ListView
    Friend WithEvents _selectionLabel As System.Windows.Forms.Label
    Friend WithEvents _loadLocalAccountsButton As System.Windows.Forms.Button
    Friend WithEvents _removeAccountsButton As System.Windows.Forms.Button
    Friend WithEvents _navigateButton As System.Windows.Forms.Button
    Friend WithEvents _accountsLabel As System.Windows.Forms.Label
    Friend WithEvents _rulesLabel As System.Windows.Forms.Label
    Friend WithEvents _accountNameLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' The form has two ToolTip components, this one and _permissionToolTip, so each group of
    ''' controls can use its own tooltip settings.
    ''' </summary>
    Friend WithEvents _infoToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents _applyRulesPanel As System.Windows.Forms.Panel
    Friend WithEvents _showChildPermissionsButton As System.Windows.Forms.Button
    Friend WithEvents _removeExplicitCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _permissionsPanel As System.Windows.Forms.Panel
    Friend WithEvents _permissionsLabel As System.Windows.Forms.Label
    Friend WithEvents _immediateDirCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _rightsOptionBox As System.Windows.Forms.ComboBox
    Friend WithEvents _rightsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _permissionsTree As System.Windows.Forms.TreeView
    ''' <summary>
    ''' WinForms makes RadioButtons with the same parent container mutually exclusive. Checking one
    ''' of these clears the others only when they share a container.
    ''' </summary>
    Friend WithEvents _removeAllAccountRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _denyInheritanceRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _allowInheritanceRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _applyRuleRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _denyRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _allowRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _replaceAllAccountButton As System.Windows.Forms.Button
    Friend WithEvents _viewChildExplicitButton As System.Windows.Forms.Button
    Friend WithEvents _removeChildExplicitButton As System.Windows.Forms.Button
    Friend WithEvents _allowInheritButton As System.Windows.Forms.Button
    Friend WithEvents _permissionToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents _addFolderInfoButton As System.Windows.Forms.Button
    Friend WithEvents _importInfoButton As System.Windows.Forms.Button
    Friend WithEvents _shareProfileInfoButton As System.Windows.Forms.Button
    Friend WithEvents _shareProfileLabel As System.Windows.Forms.Label
    Friend WithEvents _savedShareProfilesBox As System.Windows.Forms.ComboBox
    Friend WithEvents _inheritanceLabel As System.Windows.Forms.Label
    Friend WithEvents _existingRuleLabel As System.Windows.Forms.Label
    Friend WithEvents _existingAccountRulePanel As System.Windows.Forms.Panel
    Friend WithEvents _addPermissionButton As System.Windows.Forms.Button
    Friend WithEvents _replaceExistingAccountButton As System.Windows.Forms.Button
    Friend WithEvents _resetAccountRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _addAccountRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _denyInheritancePanel As System.Windows.Forms.Panel
    Friend WithEvents _removeInheritButton As System.Windows.Forms.Button
    Friend WithEvents _copyInheritButton As System.Windows.Forms.Button
    Friend WithEvents _removeInheritanceRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _copyInheritanceRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _reportPanel As System.Windows.Forms.Panel
    Friend WithEvents _reportLabel As System.Windows.Forms.Label
    Friend WithEvents _summaryRichTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents _inheritanceRuleCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _advancedRulePanel As System.Windows.Forms.Panel
    ''' <summary>
    ''' The permissions tree uses a tree control type from the NTFSSecurityManagementSuite namespace
    ''' rather than the standard TreeView used for _permissionsTree.
    ''' </summary>
    Friend WithEvents _permissionsCheckTree As NTFSSecurityManagementSuite.Treeviewandcheckbox
    Friend WithEvents _includeDescendantsInfoButton As System.Windows.Forms.Button
    Friend WithEvents _includeDescendantsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _summaryFrame As System.Windows.Forms.Panel
    Friend WithEvents _summaryTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents _scheduleBox As System.Windows.Forms.TextBox
    Friend WithEvents _captionLabel As System.Windows.Forms.Label
    Friend WithEvents _scheduleTimeLabel As System.Windows.Forms.Label
    Friend WithEvents _scheduleDayLabel As System.Windows.Forms.Label
    Friend WithEvents _reportTypeLabel As System.Windows.Forms.Label
    Friend WithEvents _taskNameHintLabel As System.Windows.Forms.Label
    Friend WithEvents _runAsHintLabel As System.Windows.Forms.Label
    Friend WithEvents _taskNameLabel As System.Windows.Forms.Label
    Friend WithEvents _runAsLabel As System.Windows.Forms.Label
    Friend WithEvents _reportNamePanel As System.Windows.Forms.Panel
    Friend WithEvents _scheduleInfoButton As System.Windows.Forms.Button
    Friend WithEvents _runNowInfoButton As System.Windows.Forms.Button
    Friend WithEvents _grantNowRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _scheduleLaterRadio As System.Windows.Forms.RadioButton
    Friend WithEvents _scheduleLaterGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _scheduleInfoGroupBox As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' DateTimePicker.Value is a DateTime, so the once-only date and the start time are kept as
    ''' separate pickers and must be combined before use.
    ''' </summary>
    Friend WithEvents _onceDatePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents _onceLabel As System.Windows.Forms.Label
    Friend WithEvents _dailyGroupBox As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' NumericUpDown.Value is a Decimal. Code reading the day, week, minute or month-day count must
    ''' convert it to an integer type, and the control's Minimum and Maximum bound what a user can
    ''' enter.
    ''' </summary>
    Friend WithEvents _dayUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _everyLabel As System.Windows.Forms.Label
    Friend WithEvents _daysLabel As System.Windows.Forms.Label
    Friend WithEvents _weeklyGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _weekUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _mondayCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _tuesdayCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _wednesdayCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _thursdayCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _fridayCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _saturdayCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _sundayCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _weekdaysLabel As System.Windows.Forms.Label
    Friend WithEvents _weekLabel As System.Windows.Forms.Label
    Friend WithEvents _monthlyGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _minuteUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _monthlyLabel As System.Windows.Forms.Label
    Friend WithEvents _monthWeekLabel As System.Windows.Forms.Label
    Friend WithEvents _monthlyDayGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _monthDayUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _monthsButton As System.Windows.Forms.Button
    Friend WithEvents _dayOption As System.Windows.Forms.RadioButton
    Friend WithEvents _theOption As System.Windows.Forms.RadioButton
    Friend WithEvents _weekBox As System.Windows.Forms.ComboBox
    Friend WithEvents _dayBox As System.Windows.Forms.ComboBox
    Friend WithEvents _dayOfWeekLabel As System.Windows.Forms.Label
    Friend WithEvents _weekOfMonthLabel As System.Windows.Forms.Label
    Friend WithEvents _scheduleFrame As System.Windows.Forms.GroupBox
    Friend WithEvents _taskNameBox As System.Windows.Forms.TextBox
    Friend WithEvents _scheduleNameLabel As System.Windows.Forms.Label
    Friend WithEvents _startTimePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents _advancedButton As System.Windows.Forms.Button
    Friend WithEvents _setPasswordButton As System.Windows.Forms.Button
    Friend WithEvents _runAsBox As System.Windows.Forms.TextBox
    Friend WithEvents _scheduleTaskBox As System.Windows.Forms.ComboBox
    Friend WithEvents _startTimeLabel As System.Windows.Forms.Label
    Friend WithEvents _passwordLabel As System.Windows.Forms.Label
    Friend WithEvents _scheduledTaskLabel As System.Windows.Forms.Label
    Friend WithEvents _selectedLabel As System.Windows.Forms.Label
    Friend WithEvents _saveTemplateButton As System.Windows.Forms.Button
    Friend WithEvents _exampleLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' The two DataGridViews hold folders and selected accounts as rows; their column layout
    ''' decides which cell index holds which value.
    ''' </summary>
    Friend WithEvents _foldersGrid As System.Windows.Forms.DataGridView
    Friend WithEvents _exampleAccountsLabel As System.Windows.Forms.Label
    Friend WithEvents _selectedAccountsGrid As System.Windows.Forms.DataGridView

#Region "Global constants, variables and class types"

    Private Const _wizardFormKey As String = "NTFSMANAGER-Main-frmGrantPermissionWizard"
    Private Const _domainReportHint As String = "You can either generate the report across domains by selecting All Domains or for a specific domain"
    ''' <summary>
    ''' Because this is Public Const, other code in the assembly can read it as
    ''' GrantPermissionWizard.REPORT_ID without creating the form. The class is Friend, so the
    ''' constant stays within the assembly.
    ''' </summary>
    Public Const REPORT_ID As String = "Report255"
    ''' <summary>
    ''' Boolean fields start as False and String fields start as Nothing until they are assigned, so
    ''' reads before assignment must allow for those defaults.
    ''' </summary>
    Private _isLoading As Boolean
    ''' <summary>
    ''' The Short fields hold values from -32,768 to 32,767. Narrowing a larger Integer into one of
    ''' them raises an OverflowException under VB's default overflow checking.
    ''' </summary>
    Private _sortColumn As Short
    Private _sortOrder As Short
    Private _sortAscending As Boolean
    Private _isRefreshing As Boolean
    Private _pageIndex As Short
    Private _pageSize As Short
    Private _selectedIndex As Short
    Private _previousIndex As Short
    Private _columnCount As Short
    Private _imageIndex As Short
    Private _focusedIndex As Short
    Private _isDirty As Boolean
    Private _isCancelled As Boolean
    Private _isValid As Boolean
    Private _isBusy As Boolean
    Private _selectionCount As Integer
    Private _currentFolder As String
    Private _hasChanges As Boolean

    Private Const SharesTypeName As String = "shares"
    Private Const DomainControllerType As String = "dc"
    ''' <summary>
    ''' A page size of 1 means one item per page if this value is used for paging.
    ''' </summary>
    Private Const DefaultPageSize As Short = 1
    Private Const SelectServersHint As String = "Select one or more server(s) to enumerate the shared folders and a server to view all the user/group accounts available."

    ''' <summary>
    ''' As a WithEvents field, the status updater's events can be handled with Handles clauses on
    ''' this form, and reassigning the field moves the handlers to the new instance.
    ''' </summary>
    Friend WithEvents _statusUpdater As Pelvera.Windows.Application.UI.ProcessStatusUpdater

    ''' <summary>
    ''' Collection is the Microsoft.VisualBasic type. Its items are indexed from 1, not 0, so loops
    ''' over _selectedItems or _pendingItems must start at 1.
    ''' </summary>
    Private _selectedItems As Collection
    Private _serverName As String
    ''' <summary>
    ''' An enum-typed field starts at the enum member whose value is zero until it is assigned.
    ''' </summary>
    Private _profileData As NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum
    Private _isModified As Boolean
    Private _sharePath As String

    ''' <summary>
    ''' The progress dialog controller is WithEvents, so its events can be handled on this form in
    ''' the same way as the status updater's.
    ''' </summary>
    Friend WithEvents _processingDialog As ProgressDialogController

    Private _userName As String
    Private _groupName As String
    Private _domainName As String
    Private _isAllDomains As Boolean
    Private _isSingleDomain As Boolean
    ''' <summary>
    ''' The private field is filled only through ManagerSelectionInfoObject. Because that property
    ''' has no getter, other classes cannot read the value back through it.
    ''' </summary>
    Private _permissionInfo As PermissionManagerinfo
    ''' <summary>The selection the main window hands in and reads back once the dialog closes.</summary>
    Public WriteOnly Property ManagerSelectionInfoObject() As PermissionManagerinfo
        Set(ByVal value As PermissionManagerinfo)
            _permissionInfo = value
        End Set
    End Property
    ''' <summary>
    ''' These auto-implemented properties start False. SearchReportName and ScheduleTaskName start
    ''' as String.Empty, so comparing them with an empty string works before any caller sets them.
    ''' </summary>
    Public Property IsInputFromActionPane As Boolean
    Public Property IsSearchLoaded As Boolean
    Public Property SearchReportName As String = String.Empty
    ''' <summary>The scheduled task the wizard edits (ScheduledTasksForm sets both).</summary>
    Public Property ScheduleTaskName As String = String.Empty
    ''' <summary>
    ''' blnEditSchedule defaults to False until a caller sets it before showing the form.
    ''' </summary>
    Public Property blnEditSchedule As Boolean
    Private _searchInfo As SearchInfo
    Private _isSearching As Boolean
    Private _searchText As String
    Private _isServerSelected As Boolean
    Private _isShareSelected As Boolean
    Private Const AddSharesHint As String = "Use the link 'Click here to add shared folder' to add the name of the specific share folders. This will bring up a dialog to input shares in several different ways. After selection, your list of shared folders will be displayed here."
    Private _isAccountsLoaded As Boolean
    Private _isSharesLoaded As Boolean

#End Region

#Region " Event Handlers "
    ''' <summary>
    ''' These lists and dictionaries have no New initializer, so each stays Nothing until code
    ''' assigns an instance. Calling Add or Count on one before that raises a
    ''' NullReferenceException.
    ''' </summary>
    Private _serverList As List(Of String)
    Private _shareList As List(Of String)
    Private _accountList As List(Of String)
    Private _userList As List(Of String)
    ''' <summary>
    ''' Dictionary.Add throws ArgumentException on a duplicate key, so filling these integer-keyed
    ''' maps twice with the same id fails unless the item setter or ContainsKey is used.
    ''' </summary>
    Private _sharePathsById As Dictionary(Of Integer, String)
    Private _isFolderAdded As Boolean
    Private _isRuleApplied As Boolean
    Private _isReportReady As Boolean
    Private _reportName As String
    Private _reportPath As String

    ''' <summary>
    ''' With the default comparer, these string-keyed dictionaries are case-sensitive, so keys that
    ''' differ only in letter case are stored as separate entries.
    ''' </summary>
    Private _accountSids As Dictionary(Of String, String)
    Private _accountDescriptions As Dictionary(Of String, String)
    Private _folderNamesById As Dictionary(Of Integer, String)
    Private _retryCount As Integer
    Private _domainWrappers As List(Of ShareDomainWrapper)
    ''' <summary>
    ''' Each server name maps to its own List(Of String). Every inner list must also be created
    ''' before shares can be added to it.
    ''' </summary>
    Private _serverShares As Dictionary(Of String, List(Of String))

#End Region

#Region "Public Interface"

    Private _shareTree As TreeView
    ''' <summary>
    ''' gTaskSettings is a public field rather than a property, so callers can assign or replace it
    ''' directly and no setter code runs when they do.
    ''' </summary>
    Public gTaskSettings As ScheduledTaskInfo2
    Private _scanner As ReportSettings
    Private _pendingItems As Collection
    Private _rootNode As ExportSettings
    Private _currentNode As ExportSettings
    Private _isNodeChecked As Boolean
    Private _isChecking As Boolean
    Private _isExpanded As Boolean
    Private _isReadOnly As Boolean
    Private _isFirstRun As Boolean
    Private _reportTitle As String
    Private _scheduleName As String
    Private _runAsUser As String
    Private _isAdvancedMode As Boolean
    Private _taskPassword As String
    Private _isRunNow As Boolean
    Private _isScheduled As Boolean
    Private _isTemplateSaved As Boolean
    Private _templateName As String
    Private _lastFolderPath As String
    ''' <summary>
    ''' _Modifysharename and _IsLoadfromModify keep their own casing; VB names are case-insensitive,
    ''' so no other member may reuse these names with different casing.
    ''' </summary>
    Private _Modifysharename As String
    Private _IsLoadfromModify As Boolean
    Private _isUpdating As Boolean

#End Region

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally ensures the base form is disposed even if disposing the component container
        ' throws.
        Try
            ' Managed components are released only when disposing is True, meaning Dispose was
            ' called explicitly. On the finalizer path the flag is False and these objects are
            ' left alone.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' MyBase.Dispose runs on both paths so the Form can release its window handle and
            ' child controls.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
End Namespace
