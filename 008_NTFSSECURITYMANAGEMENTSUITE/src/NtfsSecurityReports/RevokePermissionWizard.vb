' Declares the state of a Windows Forms dialog that works with NTFS access rules: its controls,
' its help and identifier constants, and private fields for selections, counters, access-rule
' settings and schedule choices. The controls are Friend WithEvents fields, so methods of this
' class can bind to their events with Handles clauses. The calling window passes its selection in
' through the write-only ManagerSelectionInfoObject property, which only stores it in a private
' field. Outside code can also set and read the public properties and the public fields
' gTaskSettings, lstOfEntries and blnLoadEntries directly. Dispose releases the component
' container before handing off to the base Form.
#Region "Imports"
Imports System.Security.AccessControl
#End Region

Namespace NtfsSecurityReports

    <Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
    Friend Partial Class RevokePermissionWizard
        Inherits System.Windows.Forms.Form

#Region "Declarations"

        'Required by the Windows Form Designer
        Private _components As System.ComponentModel.IContainer

        ''' <summary>
        ''' Friend WithEvents lets any code in the assembly reach each control, and lets methods of
        ''' this class handle its events with Handles clauses. Assigning a different control to one
        ''' of these fields detaches those handlers from the old instance and attaches them to the
        ''' new one, so replacing a control at run time keeps its event wiring.
        ''' </summary>
        Friend WithEvents _pictureBox1 As System.Windows.Forms.PictureBox
        Friend WithEvents _closeButton As System.Windows.Forms.Button
        Friend WithEvents _okButton As System.Windows.Forms.Button
        Friend WithEvents _cancelButton As System.Windows.Forms.Button
        Friend WithEvents _separatorLayoutPanel As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents _foldersPanel As System.Windows.Forms.Panel
        Friend WithEvents _importUncPathButton As System.Windows.Forms.Button
        Friend WithEvents _folderPathTextBox As System.Windows.Forms.TextBox
        Friend WithEvents _addFolderButton As System.Windows.Forms.Button
        Friend WithEvents _foldersListView As System.Windows.Forms.ListView
        Friend WithEvents _bannerLabel As System.Windows.Forms.Label
        Friend WithEvents _toolTip1 As System.Windows.Forms.ToolTip
        Friend WithEvents _toolTip2 As System.Windows.Forms.ToolTip
        Friend WithEvents _tableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents _selectAccountPanel As System.Windows.Forms.Panel
        Friend WithEvents _savedUserProfilesComboBox As System.Windows.Forms.ComboBox
        Friend WithEvents _loadDomainAccountsButton As System.Windows.Forms.Button
        Friend WithEvents _userAccountInfoButton As System.Windows.Forms.Button
        Friend WithEvents _adUserAccountsButton As System.Windows.Forms.Button
        Friend WithEvents _specifyAccountNameTextBox As System.Windows.Forms.TextBox
        Friend WithEvents _selectedAccountsListView As System.Windows.Forms.ListView
        Friend WithEvents _loadLocalAccountsButton As System.Windows.Forms.Button
        Friend WithEvents _removeAccountsButton As System.Windows.Forms.Button
        Friend WithEvents _label5 As System.Windows.Forms.Label
        Friend WithEvents _label7 As System.Windows.Forms.Label
        Friend WithEvents _specifyAccountNameLabel As System.Windows.Forms.Label
        Friend WithEvents _infoToolTip As System.Windows.Forms.ToolTip
        Friend WithEvents _revokeAccountRulesPanel As System.Windows.Forms.Panel
        Friend WithEvents _resetFolderRadioButton As System.Windows.Forms.RadioButton
        Friend WithEvents _resetAccountRadioButton As System.Windows.Forms.RadioButton
        Friend WithEvents _showReportPanel As System.Windows.Forms.Panel
        Friend WithEvents _label3 As System.Windows.Forms.Label
        Friend WithEvents _summaryRichTextBox As System.Windows.Forms.RichTextBox
        Friend WithEvents _viewPermissionButton As System.Windows.Forms.Button
        Friend WithEvents _permissionsTreeView As System.Windows.Forms.TreeView
        Friend WithEvents _aceTypeGroupBox As System.Windows.Forms.GroupBox
        Friend WithEvents _allowCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents _permissionsPanel As System.Windows.Forms.Panel
        Friend WithEvents _exactPermsCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents _allPermissionRadioButton As System.Windows.Forms.RadioButton
        Friend WithEvents _selectedPermissionRadioButton As System.Windows.Forms.RadioButton
        Friend WithEvents _permissionSelectionPanel As System.Windows.Forms.Panel
        Friend WithEvents _accountsSelectionPanel As System.Windows.Forms.Panel
        Friend WithEvents _removeSelectedAccountsRadioButton As System.Windows.Forms.RadioButton
        Friend WithEvents _removeAllAccountsRadioButton As System.Windows.Forms.RadioButton
        Friend WithEvents _accountSelectionGroupBox As System.Windows.Forms.GroupBox
        Friend WithEvents _shareProfileInfoButton As System.Windows.Forms.Button
        Friend WithEvents _savedShareProfilesComboBox As System.Windows.Forms.ComboBox
        Friend WithEvents _importInfoButton As System.Windows.Forms.Button
        Friend WithEvents _addFolderInfoButton As System.Windows.Forms.Button
        Friend WithEvents _viewSelectedPermissionsButton As System.Windows.Forms.Button
        ''' <summary>
        ''' Treeviewandcheckbox is a project type rather than a Windows Forms control, so the events
        ''' and members available here come from that type; WithEvents wiring works the same way as
        ''' for the standard controls.
        ''' </summary>
        Friend WithEvents _checkPermissionsTree As NTFSSECURITYMANAGEMENTSUITE.Treeviewandcheckbox
        Friend WithEvents _denyCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents _revokeSelectedButton As System.Windows.Forms.Button
        Friend WithEvents _revokeAllButton As System.Windows.Forms.Button
        Friend WithEvents _applySubdirsCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents _filesCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents _editFolderLevelsButton As System.Windows.Forms.Button
        Friend WithEvents _searchPatternButton As System.Windows.Forms.Button
        Friend WithEvents _selectButton As System.Windows.Forms.Button
        Friend WithEvents _orphanedSidsRadioButton As System.Windows.Forms.RadioButton
        Friend WithEvents _reportNamePanel As System.Windows.Forms.Panel
        Friend WithEvents _scheduleInfoButton As System.Windows.Forms.Button
        Friend WithEvents _runNowInfoButton As System.Windows.Forms.Button
        Friend WithEvents _scheduleLaterGroupBox As System.Windows.Forms.GroupBox
        Friend WithEvents _scheduleInfo3GroupBox As System.Windows.Forms.GroupBox
        Friend WithEvents _onceDatePicker As System.Windows.Forms.DateTimePicker
        Friend WithEvents _scheduleInfo0GroupBox As System.Windows.Forms.GroupBox
        Friend WithEvents _dayNumericUpDown As System.Windows.Forms.NumericUpDown
        Friend WithEvents _everyLabel As System.Windows.Forms.Label
        Friend WithEvents _daysLabel As System.Windows.Forms.Label
        Friend WithEvents _scheduleInfo1GroupBox As System.Windows.Forms.GroupBox
        Friend WithEvents _weekNumericUpDown As System.Windows.Forms.NumericUpDown
        Friend WithEvents _day1CheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents _day2CheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents _day3CheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents _day4CheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents _day5CheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents _day6CheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents _day0CheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents _scheduleInfo4GroupBox As System.Windows.Forms.GroupBox
        Friend WithEvents _minuteNumericUpDown As System.Windows.Forms.NumericUpDown
        Friend WithEvents _scheduleInfo2GroupBox As System.Windows.Forms.GroupBox
        Friend WithEvents _monthDayNumericUpDown As System.Windows.Forms.NumericUpDown
        Friend WithEvents _monthsButton As System.Windows.Forms.Button
        Friend WithEvents _dayOptionRadioButton As System.Windows.Forms.RadioButton
        Friend WithEvents _theOptionRadioButton As System.Windows.Forms.RadioButton
        Friend WithEvents _weekComboBox As System.Windows.Forms.ComboBox
        Friend WithEvents _dayComboBox As System.Windows.Forms.ComboBox
        Friend WithEvents _frame10GroupBox As System.Windows.Forms.GroupBox
        Friend WithEvents _taskNameTextBox As System.Windows.Forms.TextBox
        Friend WithEvents _startTimePicker As System.Windows.Forms.DateTimePicker
        Friend WithEvents _advancedButton As System.Windows.Forms.Button
        Friend WithEvents _setPasswordButton As System.Windows.Forms.Button
        Friend WithEvents _runAsTextBox As System.Windows.Forms.TextBox
        Friend WithEvents _scheduleTaskComboBox As System.Windows.Forms.ComboBox
        Friend WithEvents _startTimeLabel As System.Windows.Forms.Label
        Friend WithEvents _scheduledTaskLabel As System.Windows.Forms.Label
        Friend WithEvents _scheduleLaterRadioButton As System.Windows.Forms.RadioButton
        Friend WithEvents _revokeNowRadioButton As System.Windows.Forms.RadioButton
        Friend WithEvents _selectedLabel As System.Windows.Forms.Label
        Friend WithEvents _summaryTextBox As System.Windows.Forms.RichTextBox
        Friend WithEvents _scheduleTextBox As System.Windows.Forms.TextBox
        Friend WithEvents _captionLabel As System.Windows.Forms.Label
        Friend WithEvents _reportTypeLabel As System.Windows.Forms.Label
        Friend WithEvents _taskNameLabel As System.Windows.Forms.Label
        Friend WithEvents _runAsLabel As System.Windows.Forms.Label
        Friend WithEvents _saveTemplateButton As System.Windows.Forms.Button
        Friend WithEvents _exampleLabel As System.Windows.Forms.Label
        Friend WithEvents _foldersDataGridView As System.Windows.Forms.DataGridView
        Friend WithEvents _selectedAccountsDataGridView As System.Windows.Forms.DataGridView
        Friend WithEvents _exampleAccountsLabel As System.Windows.Forms.Label
        Friend WithEvents _selectedAccountsDescLabel As System.Windows.Forms.Label
        Friend WithEvents _allAccountsDescLabel As System.Windows.Forms.Label
        Friend WithEvents _replacePermissionsDescLabel As System.Windows.Forms.Label
        Friend WithEvents _resetPermissionsRadioButton As System.Windows.Forms.RadioButton
        Friend WithEvents _entryPermissionsPanel As System.Windows.Forms.Panel
        Friend WithEvents _immediateDirCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents _label6 As System.Windows.Forms.Label
        Friend WithEvents _rightsOptionComboBox As System.Windows.Forms.ComboBox
        Friend WithEvents _groupBox3 As System.Windows.Forms.GroupBox
        Friend WithEvents _denyRadioButton As System.Windows.Forms.RadioButton
        Friend WithEvents _allowRadioButton As System.Windows.Forms.RadioButton
        Friend WithEvents _groupBox4 As System.Windows.Forms.GroupBox
        Friend WithEvents _replacePermissionsTree As NTFSSECURITYMANAGEMENTSUITE.Treeviewandcheckbox
        Friend WithEvents _treeView1 As System.Windows.Forms.TreeView
        Friend WithEvents _selectPermissionsPanel As System.Windows.Forms.Panel
        Friend WithEvents _entriesGroupView As NTFSSECURITYMANAGEMENTSUITE.GroupView
        Friend WithEvents _selectedPermissionsDataGridView As System.Windows.Forms.DataGridView

#Region "Help "
        ''' <summary>
        ''' Private constants are fixed at compile time and visible only inside this class, so
        ''' changing one of these texts affects only what this class shows or looks up.
        ''' </summary>
        Private Const FormId As String = "NTFSMANAGER-Main-frmRevokePermissionWizard"
        Private Const GenerateReportHelpText As String = "You can either generate the report across domains by selecting All Domains or for a specific domain"
        Private Const RevokeSelectionHelpText As String = "Select any one of the options to revoke permission entries from the shared folder(s)/file(s)."

        ''' <summary>
        ''' As a Public Const, REPORT_ID can be read as RevokePermissionWizard.REPORT_ID without
        ''' creating the form; because the class itself is Friend, only code in this assembly can
        ''' reach it.
        ''' </summary>
        Public Const REPORT_ID As String = "Report255"
#End Region

        ''' <summary>
        ''' These counters are Short, so they hold at most 32767. Under Visual Basic's default
        ''' integer overflow checking, adding 1 to 32767 throws OverflowException instead of
        ''' wrapping to a negative number.
        ''' </summary>
        Private _finalFrame As Short
        Private _currentFrame As Short
        ''' <summary>
        ''' Because these two fields are typed Object, any member access on them is late-bound. That
        ''' compiles only with Option Strict Off, and it fails at run time, not at compile time, if
        ''' the stored object lacks the member.
        ''' </summary>
        Private _pageState As Object
        Private _selectedItemData As Object
        Private _isLoading As Boolean
        Private _isRefreshing As Boolean
        Private _accountCount As Short
        Private _folderCount As Short
        Private _permissionCount As Short
        Private _entryCount As Short
        Private _serverCount As Short
        Private _domainCount As Short
        Private _shareCount As Short
        Private _isDomainEnumerated As Boolean
        Private _useAllDomains As Boolean
        Private _isSearching As Boolean
        Private _isSelectionValid As Boolean
        'to define all server option
        Private Const SharesKey As String = "shares"
        'to define all domain option
        Private Const DomainControllerKey As String = "dc"
        Private Const InitialServerIndex As Short = 1
        'to define browse server option
        Private Const SelectServerHelpText As String = "Select one or more server(s) to enumerate the shared folders and a server to view all the user/group accounts available."
        ''' <summary>
        ''' A Visual Basic Collection is indexed from 1, not 0. With three items, Item(1) through
        ''' Item(3) are valid, and Item(0) throws.
        ''' </summary>
        Private _accountCollection As Collection
        Private _currentServerName As String
        Private _scanState As NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum
        Private _isReportRunning As Boolean
        Private _reportName As String
        Private _folderPath As String
        Private _userName As String
        Private _domainName As String
        Private _searchPattern As String
        Private _scheduleTime As String
        Private _taskName As String
        ''' <summary>
        ''' FileSystemRights is a flags enumeration, so several rights combine into one value with
        ''' Or. Some members are composites: ReadAndExecute contains every bit of Read plus
        ''' ExecuteFile. To test for a whole right, use (value And FileSystemRights.Read) =
        ''' FileSystemRights.Read, because a nonzero And result can also come from a partial
        ''' overlap.
        ''' </summary>
        Private _rightsToRevoke As FileSystemRights
        ''' <summary>
        ''' DirectorySecurity and FileSecurity hold an in-memory copy of a security descriptor.
        ''' Adding or removing rules on them changes nothing on disk until the object is applied
        ''' back to the folder or file.
        ''' </summary>
        Private _directorySecurity As DirectorySecurity
        ''' <summary>
        ''' The properties of a FileSystemAccessRule are read-only after construction, so changing
        ''' the rights, type or inheritance of a rule means building a new rule.
        ''' </summary>
        Private _folderAccessRule As FileSystemAccessRule
        Private _fileSecurity As FileSecurity
        Private _fileAccessRule As FileSystemAccessRule
        ''' <summary>
        ''' Until it is assigned, this field holds the enumeration's zero value,
        ''' AccessControlType.Allow; Deny is 1.
        ''' </summary>
        Private _accessControlType As AccessControlType
        Private _propagationDepth As Integer
        ''' <summary>
        ''' Both flag fields start at None, which makes a rule apply only to the object it is set
        ''' on. ContainerInherit Or ObjectInherit with PropagationFlags.None covers the folder, its
        ''' subfolders and its files. Adding PropagationFlags.InheritOnly leaves the folder itself
        ''' out.
        ''' </summary>
        Private _inheritanceFlags As InheritanceFlags
        Private _propagationFlags As PropagationFlags

        ''' <summary>
        ''' This field starts as Nothing. Handlers declared with Handles for the controller's events
        ''' stay unattached until an instance is assigned here, and they move to the new instance
        ''' whenever the field is reassigned.
        ''' </summary>
        Friend WithEvents _activeProcessingDialog As ProgressDialogController

        Private _serverName As String
        Private _shareName As String
        Private _sharePath As String
        Private _isCancelled As Boolean
        Private _isCompleted As Boolean
        Private _permissionManagerInfo As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo
        ''' <summary>The selection the main window hands in and reads back once the dialog closes.</summary>
        Public WriteOnly Property ManagerSelectionInfoObject() As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo
            Set(ByVal value As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo)
                ' Storing the value is the setter's only step. With no getter, outside code cannot
                ' read the value back through this property, and this class reaches it only
                ' through _permissionManagerInfo.
                _permissionManagerInfo = value
            End Set
        End Property
        ''' <summary>
        ''' Auto-implemented Boolean properties start as False, so a caller that never sets these
        ''' flags gets False.
        ''' </summary>
        Public Property IsInputFromActionPane As Boolean
        Public Property IsSearchLoaded As Boolean
        ''' <summary>
        ''' These two strings start as String.Empty rather than Nothing, so calls such as Length on
        ''' them do not throw before the first assignment. They can still become Nothing if a caller
        ''' assigns it.
        ''' </summary>
        Public Property SearchReportName As String = String.Empty
        Public Property TempReportName As String = String.Empty
        Public Property IsInputFromProgram As Boolean
        Private _searchInfo As NTFSSecurityManagementSuiteCommon.SearchInfo
        Private _isDirty As Boolean
        Private _statusText As String
        ''' <summary>
        ''' As with the progress controller above, handlers bound with Handles take effect only once
        ''' an instance is assigned to this field.
        ''' </summary>
        Friend WithEvents _statusUpdater As Pelvera.Windows.Application.UI.ProcessStatusUpdater
        Private _cancelRequested As Boolean
        ''' <summary>
        ''' These dictionaries use the default string comparer, which is case-sensitive and ordinal.
        ''' Calling Add with a key that is already present throws ArgumentException, while assigning
        ''' through the indexer replaces the existing value.
        ''' </summary>
        Private _folderServerMap As Dictionary(Of String, List(Of String))
        Private _shareTreeView As TreeView
        Private Const AddSharedFolderHelpText As String = "Use the link 'Click here to add shared folder' to add the name of the specific share folders. This will bring up a dialog to input shares in several different ways. After selection, your list of shared folders will be displayed here."
        Private _isSharesLoaded As Boolean
        Private _isAccountsLoaded As Boolean
        Private _isEvaluationEdition As Boolean
        Private _folderPathChanged As Boolean
        Private _serverList As List(Of String)
        Private _folderList As List(Of String)
        Private _accountList As List(Of String)
        Private _selectedFolders As List(Of String)
        ''' <summary>
        ''' The Integer keys here are compared by value, so a key 3 that is added twice with Add
        ''' throws, but the indexer overwrites it.
        ''' </summary>
        Private _folderNamesById As Dictionary(Of Integer, String)
        Private _isEditMode As Boolean
        Private _isReportSaved As Boolean
        Private _isTemplateLoaded As Boolean
        Private _templateName As String
        Private _selectedDomain As String
        Private _accountSidMap As Dictionary(Of String, String)
        Private _sidNameMap As Dictionary(Of String, String)
        Private _permissionNameMap As Dictionary(Of Integer, String)
        Private _totalItems As Integer
        Private _processedItems As Integer
        Private _scheduleSummary As String
        Private _reportFilePath As String
        Private _currentUser As String
        Private _selectedAccounts As List(Of String)
        Private _selectedPermissions As List(Of String)
        Private _isRevokeAll As Boolean
        Private _isRevokeSelected As Boolean
        Private _isScheduled As Boolean
        Private _isRunNow As Boolean
        Private _isAdvancedMode As Boolean
        Private _scheduleRepeatCount As Integer
        Private _scheduleRepeatUnit As String
        Private _shareDomains As List(Of NTFSSecurityManagementSuiteCommon.ShareDomainWrapper)
        Private _excludedAccounts As List(Of String)
        Private _groupSids As List(Of String)
        ''' <summary>
        ''' This is a public field, not a property, so any code holding the form can replace it or
        ''' set it to Nothing without the form being notified.
        ''' </summary>
        Public gTaskSettings As ScheduledTaskInfo2
        Private _credentials As ReportSettings
        Private _entryCollection As Collection
        Private _sourcePermissions As ExportSettings
        Private _targetPermissions As ExportSettings
        Private _isFolderMode As Boolean
        Private _isShareMode As Boolean
        Private _isReportMode As Boolean
        Private _isScheduleMode As Boolean
        Private _isRevokeMode As Boolean
        Private _accountFilter As String
        Private _domainFilter As String
        Private _isClosing As Boolean
        Private _isPreviewShown As Boolean
        Private _isValidated As Boolean
        Private _errorMessage As String
        Private _warningMessage As String
        ''' <summary>
        ''' List(Of String) keeps the reference equality it inherits from Object, so keys in this
        ''' dictionary are matched by instance, not by content. Two different lists with the same
        ''' strings are two separate keys, and a lookup finds an entry only when it is given the
        ''' very list object that was used as the key.
        ''' </summary>
        Public lstOfEntries As Dictionary(Of List(Of String), List(Of String))
        ''--holds the revoke entries grid view status
        Public blnLoadEntries As Boolean
        Private _isClosing2 As Boolean

#End Region

        ''' <summary>
        ''' DebuggerNonUserCode tells the debugger to treat this method as non-user code, so
        ''' stepping with Just My Code passes over it.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' The Finally block makes the base class dispose the form even if disposing the
            ' component container throws.
            Try
                ' When disposing is False, the call comes from finalization, and managed objects
                ' such as the container may already be finalized, so only the base cleanup runs on
                ' that path.
                If disposing Then
                    ' The container is checked for Nothing before use, so a form whose container
                    ' was never created disposes without a NullReferenceException.
                    If Not (_components Is Nothing) Then
                        ' Disposing the container disposes each component that was added to it.
                        _components.Dispose()
                    End If
                End If
            Finally
                ' MyBase.Dispose releases the form's window handle and its child controls, so it
                ' has to run on both the disposing and the finalizing path.
                MyBase.Dispose(disposing)
            End Try
        End Sub

    End Class
End Namespace
