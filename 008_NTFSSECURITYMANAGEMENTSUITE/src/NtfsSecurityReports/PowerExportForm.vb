' Declares the designer half of a wizard form that sets up report export and scheduling tasks: its
' controls, the title and prompt texts for each step, and the state fields the wizard keeps
' between steps. The title constants are suffixes that begin with ": ", and the prompts are
' complete instructions; all of them are fixed at compile time. When an instance is built, the
' field initializers run first, creating the two export settings objects, the two mail settings
' forms and the status updater. The constructor body then sets the eight validation and selection
' properties to String.Empty and calls InitializeComponent. Dispose releases the component
' container and then hands off to the base form.
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.Windows.Application.UI

Namespace NtfsSecurityReports
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class PowerExportForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Every control field is declared WithEvents, so methods that use Handles clauses attach to
    ''' whatever instance is currently assigned, and assigning a new control moves those handlers to
    ''' it.
    ''' </summary>
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents cmdInfotip As System.Windows.Forms.Button
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents cmdInfoHelp As System.Windows.Forms.Button
    Friend WithEvents btnCustomize As System.Windows.Forms.Button
    Friend WithEvents btnFilter As System.Windows.Forms.Button
    Friend WithEvents chkFilterUsers As System.Windows.Forms.CheckBox
    Friend WithEvents chkExcludeInheritedPermissions As System.Windows.Forms.CheckBox
    Friend WithEvents cmdShareProfileInfo As System.Windows.Forms.Button
    Friend WithEvents cboSavedShareProfiles As System.Windows.Forms.ComboBox
    Friend WithEvents cmdRemove As System.Windows.Forms.Button
    Friend WithEvents txtPermissionsReportTitle2 As System.Windows.Forms.TextBox
    Friend WithEvents cmdAddFolder As System.Windows.Forms.Button
    Friend WithEvents txtFolderPath As System.Windows.Forms.TextBox
    Friend WithEvents cmdEditFolderSettings As System.Windows.Forms.Button
    Friend WithEvents cmdDomainList As System.Windows.Forms.Button
    Friend WithEvents lblHideIdenticalPerm As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents lblExcelVersion As System.Windows.Forms.Label
    Friend WithEvents cmbExcelVersion As System.Windows.Forms.ComboBox
    Friend WithEvents lblEvalInfo As System.Windows.Forms.Label
    ''' <summary>
    ''' A RichTextBox, not a plain TextBox, holds the recipient addresses.
    ''' </summary>
    Friend WithEvents txttoaddress As System.Windows.Forms.RichTextBox
    Friend WithEvents cmdAdditionalSettings As System.Windows.Forms.Button
    Friend WithEvents cmdcheckname As System.Windows.Forms.Button
    Friend WithEvents chkcompress As System.Windows.Forms.CheckBox
    Friend WithEvents cbofileformat As System.Windows.Forms.ComboBox
    Friend WithEvents lblexportformat As System.Windows.Forms.Label
    Friend WithEvents lbltoaddress As System.Windows.Forms.Label
    Friend WithEvents chkemail As System.Windows.Forms.CheckBox
    Friend WithEvents ImgListTvw As System.Windows.Forms.ImageList
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents info As System.Windows.Forms.ToolTip
    Friend WithEvents FraBottomsep As System.Windows.Forms.GroupBox
    Friend WithEvents chkFiles As System.Windows.Forms.CheckBox
    Friend WithEvents grdSelectedAccounts As System.Windows.Forms.DataGridView
    Friend WithEvents grdFolders As System.Windows.Forms.DataGridView

#Region "Local constant declaration"
    ''' <summary>
    ''' LastStep is 5 and StepCount below is 6, so the two values differ by one and cannot replace
    ''' each other in step comparisons.
    ''' </summary>
    Private Const LastStep As Short = 5
    Private Const ExportHelpKey As String = "NTFSSecurityManagementSuite-Main-frmPowerExport"
    Private Const ReportTypePrompt As String = "Select the type of report you want to schedule."
    ''' <summary>
    ''' Each title suffix begins with ": " so it can be appended to a leading caption; for example,
    ''' "Task" &amp; ReportSelectionTitle gives "Task: Report Selection".
    ''' </summary>
    Private Const ReportSelectionTitle As String = ": Report Selection"
    Private Const DeliveryOptionsTitle As String = ": Delivery Options"
    Private Const ScheduleSettingsTitle As String = ": Schedule Settings"
    Private Const SummaryTitle As String = ": Summary"
    Private Const AccountsTitle As String = ": Configure User/Group Account(s)"
    Private Const ServerListTitle As String = ": Configure server or shared folder-list"
    Private Const CategoryPrompt As String = "Select report category"
    Private Const AdditionalSettingsTitle As String = ": Additional report settings"
    Private Const CategoryNote As String = "Note: The reports have been categorized based on the steps that the wizard follows for certain reports. Reports for which the steps are similar have been grouped together."
    Private Const ReportSelectionPrompt As String = "Select the desired report(s) using the checkboxes given below."
    Private Const ReportProceedPrompt As String = "Select the desired report to proceed."
    Private Const DomainSelectionPrompt As String = "For each of the following reports, select the list of domains for which you would like to generate the report. Double-click on a report or click Add Domains. The report for each of the selected domains will be exported as a separate file."
    Private Const ServerSelectionPrompt As String = "For each of the following reports, select the list of servers for which you would like to generate the report. Double-click on a report or click Add Servers. The report for each of the selected servers will be exported as a separate file."
    Private Const CriteriaPrompt As String = "You may specify a criteria for each of the following reports to filter data. Click Next to keep the current criteria as described under Criteria Description or click Edit Criteria to modify it."
    ''' <summary>
    ''' The leading space is part of the text, and each doubled quote in a VB literal becomes a
    ''' single quote character, so the date pattern appears as "yyyy-mm-dd hh.mm.ss" inside quotes.
    ''' </summary>
    Private Const DeliveryPrompt As String = " Select the report delivery options. You can Export and E-mail the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."
    Private Const TaskDetailsPrompt As String = "Enter a unique task name and specify its schedule settings. "
    Private Const FinishPrompt As String = "Click Finish to save the task details."
    Private Const AccountsPrompt As String = "Click 'Click here to add user or group accounts' option to add the user / group accounts to report their permissions on files/folders."
    Private Const SelectServerPrompt As String = "Select a server to view available users and groups. Click Select Server."
    Private Const AccountsSelectionPrompt As String = "Select the list of users and groups for which you would like to generate the permissions report. To view only a desired set of accounts, select the account type using the checkboxes given below and then click Refresh Accounts."
    Private Const SharesPrompt As String = "Use the link 'Click here to add server or shared folder' to add the name of the server or specific share folders. This will bring up a dialog to input servers and shares in several different ways. After selecting the list of servers and/or shared folders, click the Edit Options button available for each entry to modify the default properties such as setting folder levels for scanning each folder."
    Private Const AdditionalSettingsPrompt As String = "Select additional report settings."
    ''' <summary>
    ''' ControlChars.NewLine inserts a carriage return and line feed, so the restriction and the
    ''' "Click Next" hint appear on separate lines.
    ''' </summary>
    Private Const EditRestrictionMessage As String = "You cannot change the scheduled report for 'Permissions Reports' category during edit operation." & ControlChars.NewLine & "Click Next to proceed."
    Private Const SingleReportMessage As String = "Only one report can be selected in this category."
    Private Const MultipleReportMessage As String = "More than one report may be selected in this category."
    Private Const EmailNotSupportedMessage As String = "E-mail not support for SQL export"
#End Region

    'To access the details of the task.
    Public gTaskSettings As TaskSettings

    ''' <summary>
    ''' Several flags and names come in pairs with a 2 suffix; each pair is a separate field, and
    ''' setting one does not change the other.
    ''' </summary>
    Private _currentTask As ReportSettings
    Private _isInitialized As Boolean
    Private _exportSettingsShown As Boolean
    Private _selectedReportName2 As String
    Private _selectedCategoryName As String

    ''' <summary>
    ''' StepCount is declared apart from LastStep but is also a Short constant, so both compare
    ''' directly with _currentStep without conversion.
    ''' </summary>
    Private Const StepCount As Short = 6

    Private _isEditing As Boolean

    ''' <summary>
    ''' Both ExportSettings objects are created along with the form, so they are never Nothing when
    ''' the wizard first reads them.
    ''' </summary>
    Private _accountSelectionList As ExportSettings = New ExportSettings()
    Private _exportState As ExportSettings = New ExportSettings()

    ''' <summary>
    ''' Two separate mail settings form instances are built along with this form, so each keeps its
    ''' own settings, and opening one does not change the other.
    ''' </summary>
    Private _additionalMailSettings As NTFSSECURITYMANAGEMENTSUITE.frmAdditionalMailSettings = New NTFSSECURITYMANAGEMENTSUITE.frmAdditionalMailSettings()
    Private _secondaryMailSettings As NTFSSECURITYMANAGEMENTSUITE.frmAdditionalMailSettings = New NTFSSECURITYMANAGEMENTSUITE.frmAdditionalMailSettings()

    Private _isInitialized2 As Boolean
    Private _currentStep As Short
    Private _lastWizardStep As Short
    Private _closeRequested As Boolean
    Private _selectedReportName As String
    Private _isPermissionsReport As Boolean
    Private _defaultExportPath As String
    ''' <summary>
    ''' The task name starts as String.Empty rather than Nothing, so Length and comparisons work
    ''' before a name is entered.
    ''' </summary>
    Private _currentTaskName As String = String.Empty
    Private _hasChanges As Boolean = False
    Private _isDomainMode As Boolean = False
    Private _isServerMode As Boolean = False
    Private _isSharedFolderMode As Boolean = False
    Private _isReportsLoaded As Boolean = False
    Private _selectedReportIndex As Integer = 0

    ''' <summary>
    ''' Unlike the fields around it, this collection has no initializer and stays Nothing until it
    ''' is assigned.
    ''' </summary>
    Private _selectedAccounts As Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' The share and domain list is set to Nothing explicitly, so code must check for Nothing
    ''' before enumerating it.
    ''' </summary>
    Private _shareDomains As List(Of ShareDomainWrapper) = Nothing
    ''' <summary>
    ''' Created WithEvents with the argument True; its events reach this form through Handles
    ''' clauses on this field.
    ''' </summary>
    Private WithEvents objStatusUpdater As ProcessStatusUpdater = New ProcessStatusUpdater(True)

    Private _scheduleSummaryText As String
    ''' <summary>
    ''' The processing dialog controller is Friend and WithEvents, so code elsewhere in the assembly
    ''' can assign it, and handlers follow the assigned instance.
    ''' </summary>
    Friend WithEvents mobjProcessingDialog As ProgressDialogController

    ''' <summary>
    ''' Maps a key string to a list of strings; lookups of a missing key throw unless TryGetValue or
    ''' ContainsKey is used first.
    ''' </summary>
    Private _serverSharesMap As Dictionary(Of String, List(Of String))
    Private _folderTreeView As TreeView
    ''' <summary>
    ''' The tree loading and refreshing flags are plain Booleans that start as False.
    ''' </summary>
    Private _isTreeLoading As Boolean
    Private _isRefreshing As Boolean

    ' Variable to store the search info details.
    Private _searchInfo As New SearchInfo
    ''' <summary>The validation e-mail and the error, permission and account-category choices of the export.</summary>
    Public Property ValidationMailSubject As String
    ''' <summary>
    ''' These auto-properties start as Nothing until the constructor sets them to empty strings.
    ''' </summary>
    Public Property ValidationFromAddress As String
    Public Property ValidationToAddress As String
    Public Property ValidationMailBody As String
    Public Property ValidationMailServer As String
    Public Property SelectedErrors As String
    Public Property SelectedPermissions As String
    Public Property SelectedAccountcategory As String

    ''' <summary>
    ''' The properties are set to String.Empty before InitializeComponent runs, so code that reads
    ''' them during that setup gets an empty string rather than Nothing.
    ''' </summary>
    Public Sub New()
        Me.ValidationMailSubject = String.Empty
        Me.ValidationFromAddress = String.Empty
        Me.ValidationToAddress = String.Empty
        Me.ValidationMailBody = String.Empty
        Me.ValidationMailServer = String.Empty
        Me.SelectedErrors = String.Empty
        Me.SelectedPermissions = String.Empty
        Me.SelectedAccountcategory = String.Empty
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally ensures MyBase.Dispose runs even if disposing the component container
        ' throws.
        Try
            ' Components are disposed only on an explicit Dispose call (disposing True), and only
            ' when the designer created a container; on the finalizer path they are skipped.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' The base form releases its own window and child controls here, whatever happened in
            ' the Try block.
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
End Namespace
