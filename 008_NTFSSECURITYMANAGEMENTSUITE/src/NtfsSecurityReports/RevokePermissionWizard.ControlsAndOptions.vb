' Declares the controls of a revoke-permission wizard form and a set of public properties that
' hold its settings. Each property is a plain pass-through: the getter returns a private field and
' the setter assigns it, with no validation, defaults or change events. Most property names differ
' from their backing field names, so any code that uses a field directly reads and changes the
' same value the property exposes. Option Strict Off allows late binding and implicit narrowing
' conversions throughout this file.
Option Strict Off
Option Explicit On
Namespace NtfsSecurityReports
Partial Friend Class RevokePermissionWizard
	Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
	''' <summary>
	''' WithEvents lets Handles clauses in the class bind to these controls' events. Assigning a new
	''' instance to one of these fields moves those handlers onto the new control.
	''' </summary>
	Public WithEvents FrmScheduleInfo1 As System.Windows.Forms.GroupBox
	Public WithEvents UDWeek As System.Windows.Forms.NumericUpDown
    ''' <summary>
    ''' The seven checkboxes carry suffixes 0 to 6, but chkday0 is declared last, so identify each
    ''' box by its suffix, not by declaration order.
    ''' </summary>
    Public WithEvents chkday1 As System.Windows.Forms.CheckBox
    Public WithEvents chkday2 As System.Windows.Forms.CheckBox
    Public WithEvents chkday3 As System.Windows.Forms.CheckBox
    Public WithEvents chkday4 As System.Windows.Forms.CheckBox
    Public WithEvents chkday5 As System.Windows.Forms.CheckBox
    Public WithEvents chkday6 As System.Windows.Forms.CheckBox
    Public WithEvents chkday0 As System.Windows.Forms.CheckBox
    Public WithEvents Label20 As System.Windows.Forms.Label
    Public WithEvents Label21 As System.Windows.Forms.Label
    Public WithEvents FrmScheduleInfo4 As System.Windows.Forms.GroupBox
    Public WithEvents UDMin As System.Windows.Forms.NumericUpDown
    Public WithEvents Label16 As System.Windows.Forms.Label
    Public WithEvents Label19 As System.Windows.Forms.Label
    Public WithEvents FrmScheduleInfo2 As System.Windows.Forms.GroupBox
    Public WithEvents UDMonthDay As System.Windows.Forms.NumericUpDown
    Public WithEvents cmdMonths As System.Windows.Forms.Button
    Public WithEvents OptDay As System.Windows.Forms.RadioButton
    Public WithEvents OptThe As System.Windows.Forms.RadioButton
    Public WithEvents cboWeek As System.Windows.Forms.ComboBox
    Public WithEvents cboday As System.Windows.Forms.ComboBox
    Public WithEvents Label17 As System.Windows.Forms.Label
    Public WithEvents Label18 As System.Windows.Forms.Label
    Public WithEvents Frame10 As System.Windows.Forms.GroupBox
    Public WithEvents TxtTaskName As System.Windows.Forms.TextBox
    Public WithEvents Label14 As System.Windows.Forms.Label
    Public WithEvents dtpStartTime As System.Windows.Forms.DateTimePicker
	Public WithEvents cmdAdvanced As System.Windows.Forms.Button
    Public WithEvents cmdSetpassword As System.Windows.Forms.Button
    Public WithEvents txtRunas As System.Windows.Forms.TextBox
    Public WithEvents cboScheduleTask As System.Windows.Forms.ComboBox
    Public WithEvents lblStartTime As System.Windows.Forms.Label
    Public WithEvents Label12 As System.Windows.Forms.Label
    Public WithEvents lblScheduledTask As System.Windows.Forms.Label
    ''' <summary>
    ''' From here on many controls are Friend rather than Public, so only code in the same assembly
    ''' can reach them.
    ''' </summary>
    Friend WithEvents OptPrimary As System.Windows.Forms.RadioButton
    Friend WithEvents OptSecondary As System.Windows.Forms.RadioButton
    Public WithEvents lblSelected As System.Windows.Forms.Label
    Public WithEvents fraSummary As System.Windows.Forms.Panel
    Friend WithEvents RtbNotes As System.Windows.Forms.RichTextBox
    Public WithEvents txtSchedule As System.Windows.Forms.TextBox
    Public WithEvents lblcaption As System.Windows.Forms.Label
    Public WithEvents Label22 As System.Windows.Forms.Label
    Public WithEvents Label23 As System.Windows.Forms.Label
    Public WithEvents lblReportType As System.Windows.Forms.Label
    Public WithEvents Label24 As System.Windows.Forms.Label
    Public WithEvents Label25 As System.Windows.Forms.Label
    Public WithEvents lblTaskName As System.Windows.Forms.Label
    Public WithEvents lblRunAs As System.Windows.Forms.Label
    Friend WithEvents CmdRun As System.Windows.Forms.Button
    Friend WithEvents LblStatus As System.Windows.Forms.Label
    Friend WithEvents SourceGrid As System.Windows.Forms.DataGridView
    Friend WithEvents TargetGrid As System.Windows.Forms.DataGridView
    Friend WithEvents LblFolderPath As System.Windows.Forms.Label
    Friend WithEvents LblPermissionHint As System.Windows.Forms.Label
    Friend WithEvents LblOwner As System.Windows.Forms.Label
    Friend WithEvents LblInherit As System.Windows.Forms.Label
    Friend WithEvents OptInherit As System.Windows.Forms.RadioButton
    Friend WithEvents PnlOptions As System.Windows.Forms.Panel
    Friend WithEvents ChkInheritance As System.Windows.Forms.CheckBox
    Friend WithEvents LblDescription As System.Windows.Forms.Label
    Friend WithEvents CboScope As System.Windows.Forms.ComboBox
    Friend WithEvents GrpAdvanced As System.Windows.Forms.GroupBox
    Friend WithEvents OptAllowAccess As System.Windows.Forms.RadioButton
    Friend WithEvents OptDenyAccess As System.Windows.Forms.RadioButton
    Friend WithEvents GrpPermissions As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' FolderTree and ViewGroups use control types defined in the project's own namespace rather
    ''' than framework types. TreeFolderView is a standard TreeView.
    ''' </summary>
    Friend WithEvents FolderTree As NTFSSECURITYMANAGEMENTSUITE.Treeviewandcheckbox
    Friend WithEvents TreeFolderView As System.Windows.Forms.TreeView
    Friend WithEvents PnlTree As System.Windows.Forms.Panel
    Friend WithEvents ViewGroups As NTFSSECURITYMANAGEMENTSUITE.GroupView
    Friend WithEvents GridMembers As System.Windows.Forms.DataGridView
#End Region 

    ''' <summary>
    ''' Both fields are Nothing until assigned, so handlers bound to their events cannot run before
    ''' an instance is stored here.
    ''' </summary>
    Private WithEvents mobjProcessingDialog As ProgressDialogController
    Private WithEvents objStatusUpdater As Pelvera.Windows.Application.UI.ProcessStatusUpdater
#Region "Variable Declaration"
    ''''To Identify the Schedulling 
    Public Property IsblnSchedule() As Boolean
        Get
            ' IsblnSchedule is stored in _isRevokeMode, so any code that sets _isRevokeMode
            ' changes what this property returns.
            Return _isRevokeMode
        End Get
        Set(ByVal value As Boolean)
            _isRevokeMode = value
        End Set
    End Property
    ''''Check whether editing the Schedule
    Public Property blnEditSchedule() As Boolean
        Get
            ' blnEditSchedule is backed by _isValidated, so the two always hold the same value.
            Return _isValidated
        End Get
        Set(ByVal value As Boolean)
            _isValidated = value
        End Set
    End Property
    'Scheduler Task Name
    Public Property ScheduleTaskName() As String
        Get
            ' ScheduleTaskName is stored in _accountFilter exactly as given. There is no trimming
            ' and no check for Nothing or an empty string.
            Return _accountFilter
        End Get
        Set(ByVal value As String)
            _accountFilter = value
        End Set
    End Property
    'Report Name
    Public Property ReportName() As String
        Get
            ' ReportName lives in _errorMessage, so writing either one overwrites the other.
            Return _errorMessage
        End Get
        Set(ByVal value As String)
            _errorMessage = value
        End Set
    End Property
    'Report Description
    Public Property ReportDescription() As String
        Get
            ' ReportDescription lives in _warningMessage and shares its value the same way.
            Return _warningMessage
        End Get
        Set(ByVal value As String)
            _warningMessage = value
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the stored list itself, not a copy. A caller that adds to or clears the
    ''' returned list changes the form's OrphanedSID state, and a list passed to the setter stays
    ''' shared with the caller.
    ''' </summary>
    Public Property OrphanedSID() As List(Of String)
        Get
            Return _excludedAccounts
        End Get
        Set(ByVal value As List(Of String))
            _excludedAccounts = value
        End Set
    End Property
    'Selected Orphaned SID
    Public Property SelectedOrphanedSID() As List(Of String)
        Get
            ' SelectedOrphanedSID has its own field, separate from OrphanedSID, so selecting
            ' entries does not alter the full list unless the same list object is assigned to
            ' both.
            Return _SelectedOrphanedSID
        End Get
        Set(ByVal value As List(Of String))
            _SelectedOrphanedSID = value
        End Set
    End Property
    
    'variable to store the subfolder level
    Public Property Subfolderlevel() As Integer
        Get
            ' Subfolderlevel is kept in _scheduleRepeatCount with no range check, so zero or
            ' negative values are stored unchanged.
            Return _scheduleRepeatCount
        End Get
        Set(ByVal value As Integer)
            _scheduleRepeatCount = value
        End Set
    End Property
    ''' <summary>
    ''' RevokeSuffix is stored in _scheduleRepeatUnit.
    ''' </summary>
    Public Property RevokeSuffix() As String
        Get
            Return _scheduleRepeatUnit
        End Get
        Set(ByVal value As String)
            _scheduleRepeatUnit = value
        End Set
    End Property
    'IncludeSubFolder  folder level variables
    Public Property IncludeLevels() As Boolean
        Get
            ' IncludeLevels, ApplyonNlevel, ApplyUptoNlevel, ApplyafterNlevel and ApplyLeafNodes
            ' each write a separate field (_isRevokeAll, _isRevokeSelected, _isScheduled,
            ' _isRunNow, _isAdvancedMode). Nothing here keeps them mutually exclusive, so setting
            ' one True leaves the others as they were.
            Return _isRevokeAll
        End Get
        Set(ByVal value As Boolean)
            _isRevokeAll = value
        End Set
    End Property
    Public Property ApplyonNlevel() As Boolean
        Get
            Return _isRevokeSelected
        End Get
        Set(ByVal value As Boolean)
            _isRevokeSelected = value
        End Set
    End Property
    Public Property ApplyUptoNlevel() As Boolean
        Get
            Return _isScheduled
        End Get
        Set(ByVal value As Boolean)
            _isScheduled = value
        End Set
    End Property
    Public Property ApplyafterNlevel() As Boolean
        Get
            Return _isRunNow
        End Get
        Set(ByVal value As Boolean)
            _isRunNow = value
        End Set
    End Property
    Public Property ApplyLeafNodes() As Boolean
        Get
            Return _isAdvancedMode
        End Get
        Set(ByVal value As Boolean)
            _isAdvancedMode = value
        End Set
    End Property
    'Settings for revoke mode
    Public Property RevokeMode() As Integer
        Get
            ' RevokeMode is held in _processedItems as a raw Integer. Any value is accepted, and
            ' its meaning is left to the code that reads it.
            Return _processedItems
        End Get
        Set(ByVal value As Integer)
            _processedItems = value
        End Set
    End Property
    'Setting for Domain & Computer
    Public Property DCOption() As Integer
        Get
            ' DCOption is held in _totalItems, so code that updates _totalItems also changes the
            ' option this property returns.
            Return _totalItems
        End Get
        Set(ByVal value As Integer)
            _totalItems = value
        End Set
    End Property
    ' to store the Selected Domain
    Public Property SelectedDC() As Dictionary(Of String, String)
        Get
            ' SelectedDC returns the stored dictionary reference. Entries added or removed through
            ' the returned object change the form's state directly, and Nothing can be stored.
            Return _accountSidMap
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _accountSidMap = value
        End Set
    End Property
    'to store the Selected WorkgorupS
    Public Property SelectedWk() As Dictionary(Of String, String)
        Get
            ' SelectedWk is backed by _sidNameMap and shares the same reference semantics as
            ' SelectedDC.
            Return _sidNameMap
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _sidNameMap = value
        End Set
    End Property

    Public Property SelectedServerUserEnumMode() As Dictionary(Of Integer, String)
        Get
            ' SelectedServerUserEnumMode maps Integer keys to strings through _permissionNameMap.
            ' Assigning the same dictionary here and to SelectedUserEnumMode would make both
            ' properties share one object.
            Return _permissionNameMap
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            _permissionNameMap = value
        End Set
    End Property
    Public Property SelectedUserEnumMode() As Dictionary(Of Integer, String)
        Get
            ' SelectedUserEnumMode is backed by _folderNamesById.
            Return _folderNamesById
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            _folderNamesById = value
        End Set
    End Property
    'for Principal type analysis
    Public Property IsUser() As Boolean
        Get
            ' IsUser, IsLocalGroup and IsGlobalGroup are three independent flags stored in
            ' _isEditMode, _isReportSaved and _isTemplateLoaded. More than one, or none, may be
            ' True at once.
            Return _isEditMode
        End Get
        Set(ByVal value As Boolean)
            _isEditMode = value
        End Set
    End Property
    Public Property IsLocalGroup() As Boolean
        Get
            Return _isReportSaved
        End Get
        Set(ByVal value As Boolean)
            _isReportSaved = value
        End Set
    End Property
    Public Property IsGlobalGroup() As Boolean
        Get
            Return _isTemplateLoaded
        End Get
        Set(ByVal value As Boolean)
            _isTemplateLoaded = value
        End Set
    End Property
    Public Property ApplyPermissionList() As List(Of String)
        Get
            ' ApplyPermissionList stores the caller's list in _serverList. Later changes the
            ' caller makes to that list show through this property.
            Return _serverList
        End Get
        Set(ByVal value As List(Of String))
            _serverList = value
        End Set
    End Property

    Public Property BasicPermissions() As List(Of String)
        Get
            ' BasicPermissions, AdvancedPermissions and CommonPermissions each keep a separate
            ' list field (_folderList, _accountList, _selectedFolders). Passing the same list to
            ' two of them makes those properties change together.
            Return _folderList
        End Get
        Set(ByVal value As List(Of String))
            _folderList = value
        End Set
    End Property
    Public Property AdvancedPermissions() As List(Of String)
        Get
            ' AdvancedPermissions returns _accountList directly, with no copy and no check for
            ' Nothing.
            Return _accountList
        End Get
        Set(ByVal value As List(Of String))
            _accountList = value
        End Set
    End Property
    Public Property CommonPermissions() As List(Of String)
        Get
            ' CommonPermissions is the last setting property. Like the others, it only forwards to
            ' its field, _selectedFolders.
            Return _selectedFolders
        End Get
        Set(ByVal value As List(Of String))
            _selectedFolders = value
        End Set
    End Property
#End Region
End Class
End Namespace
