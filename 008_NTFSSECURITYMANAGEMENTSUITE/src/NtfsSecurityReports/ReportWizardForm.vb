' Holds the state of a wizard form that schedules reports. It declares the Windows Forms controls
' the form lays out, the heading and instruction text for each page, and the flags, step indices,
' collections and maps that its pages share. The page texts cover report selection, domain or
' server selection, criteria, delivery, schedule, summary, and account and server-list
' configuration. Option Strict Off allows late binding and implicit narrowing conversions, so a
' type mismatch in such a call fails at run time, not at compile time. The DesignerGenerated
' attribute marks the class as one the Windows Forms designer maintains.
Option Strict Off

Namespace NtfsSecurityReports
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Friend Class ReportWizardForm
        Inherits System.Windows.Forms.Form

        ''' <summary>The category of a scheduled built-in report task (ScheduledReportCategory).</summary>
        Public Enum ReportCategories
            ''' <summary>
            ''' Zero is the default value of any enum-typed field or variable, so a category that
            ''' was never assigned reads as BuiltinReportCategory_Unknown.
            ''' </summary>
            BuiltinReportCategory_Unknown = 0
            BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS = 1
            BuiltinReportCategory_PERMISSIONS_REPORTS = 2
            ''' <summary>
            ''' Unlike the other members, value 3 has no BuiltinReportCategory_ prefix, so any
            ''' conversion between member names and values must use this exact name.
            ''' </summary>
            SECURITY_VULNERABILITIES_PERMISSIONS_REPORTS = 3
        End Enum

        'Required by the Windows Form Designer
        Private Components As System.ComponentModel.IContainer
        Public ToolTip1 As System.Windows.Forms.ToolTip
        ''' <summary>
        ''' WithEvents lets Handles clauses in this partial class attach to these controls.
        ''' Assigning a new instance to such a field moves those handlers to the new object and
        ''' detaches them from the old one.
        ''' </summary>
        Friend WithEvents ReportsComboBox As System.Windows.Forms.ComboBox
        Friend WithEvents Frame3 As System.Windows.Forms.GroupBox
        Friend WithEvents FraBottomsep As System.Windows.Forms.GroupBox
        Friend WithEvents Picture1 As System.Windows.Forms.PictureBox
        Friend WithEvents lblDescription As System.Windows.Forms.Label
        Friend WithEvents ActionLabel As System.Windows.Forms.Label
        Friend WithEvents InfoLabel As System.Windows.Forms.Label
        Friend WithEvents fraBanner As System.Windows.Forms.Panel
        Friend WithEvents cmdClose As System.Windows.Forms.Button
        Friend WithEvents BackButton As System.Windows.Forms.Button
        Friend WithEvents NextButton As System.Windows.Forms.Button
        Friend WithEvents ImgListTvw As System.Windows.Forms.ImageList
        ''' <summary>
        ''' These three title boxes are separate controls numbered 0 to 2, not a control array, so
        ''' each must be read or set by its own name.
        ''' </summary>
        Friend WithEvents txtPermissionsReportTitle0 As System.Windows.Forms.TextBox
        Friend WithEvents Label27 As System.Windows.Forms.Label
        Friend WithEvents UserServerSelectionPanel As System.Windows.Forms.Panel
        Friend WithEvents cmdAddAccntToList As System.Windows.Forms.Button
        Friend WithEvents cmdRemoveAccntFromList As System.Windows.Forms.Button
        Friend WithEvents txtPermissionsReportTitle1 As System.Windows.Forms.TextBox
        Friend WithEvents lvwSelectedAccounts As System.Windows.Forms.ListView
        Friend WithEvents lvwAccountsList As System.Windows.Forms.ListView
        Friend WithEvents chkGlobalGroup As System.Windows.Forms.CheckBox
        Friend WithEvents chkLocalGroup As System.Windows.Forms.CheckBox
        Friend WithEvents chkUser As System.Windows.Forms.CheckBox
        Friend WithEvents cmdShowAccounts As System.Windows.Forms.Button
        Friend WithEvents Label24 As System.Windows.Forms.Label
        Friend WithEvents Frame12 As System.Windows.Forms.GroupBox
        Friend WithEvents Label26 As System.Windows.Forms.Label
        Friend WithEvents Label23 As System.Windows.Forms.Label
        Friend WithEvents UserListSelectionPanel As System.Windows.Forms.Panel
        Friend WithEvents cmdImportFolderUNCPathFromFile As System.Windows.Forms.Button
        Friend WithEvents chkHideIdenticalPermissions As System.Windows.Forms.CheckBox
        Friend WithEvents chkSelectAllFolders As System.Windows.Forms.CheckBox
        Friend WithEvents txtPermissionsReportTitle2 As System.Windows.Forms.TextBox
        Friend WithEvents cmdAddFolder As System.Windows.Forms.Button
        Friend WithEvents txtFolderPath As System.Windows.Forms.TextBox
        Friend WithEvents cmdEditFolderSettings As System.Windows.Forms.Button
        Friend WithEvents cmdDomainList3 As System.Windows.Forms.Button
        Friend WithEvents lvwFolders As System.Windows.Forms.ListView
        Friend WithEvents lblHideIdenticalPerm As System.Windows.Forms.Label
        Friend WithEvents Label25 As System.Windows.Forms.Label
        Friend WithEvents Label21 As System.Windows.Forms.Label
        Friend WithEvents ShareServerSelectionPanel As System.Windows.Forms.Panel
        Friend WithEvents Frame10 As System.Windows.Forms.GroupBox
        Friend WithEvents cmdAdvanced As System.Windows.Forms.Button
        Friend WithEvents TaskNameTextBox As System.Windows.Forms.TextBox
        Friend WithEvents optGenReport0 As System.Windows.Forms.RadioButton
        Friend WithEvents optGenReport1 As System.Windows.Forms.RadioButton
        Friend WithEvents cmdSetpassword As System.Windows.Forms.Button
        Friend WithEvents txtRunas As System.Windows.Forms.TextBox
        Friend WithEvents ScheduleTaskComboBox As System.Windows.Forms.ComboBox
        ''' <summary>
        ''' The seven day check boxes are numbered 0 to 6, with chkday0 declared last. Declaration
        ''' order does not affect layout; the TabIndex of each control decides tab order.
        ''' </summary>
        Friend WithEvents chkday1 As System.Windows.Forms.CheckBox
        Friend WithEvents chkday2 As System.Windows.Forms.CheckBox
        Friend WithEvents chkday3 As System.Windows.Forms.CheckBox
        Friend WithEvents chkday4 As System.Windows.Forms.CheckBox
        Friend WithEvents chkday5 As System.Windows.Forms.CheckBox
        Friend WithEvents chkday6 As System.Windows.Forms.CheckBox
        Friend WithEvents chkday0 As System.Windows.Forms.CheckBox
        Friend WithEvents Label6 As System.Windows.Forms.Label
        Friend WithEvents Label11 As System.Windows.Forms.Label
        Friend WithEvents FrmScheduleInfo1 As System.Windows.Forms.GroupBox
        Friend WithEvents Label12 As System.Windows.Forms.Label
        Friend WithEvents Label13 As System.Windows.Forms.Label
        Friend WithEvents FrmScheduleInfo4 As System.Windows.Forms.GroupBox
        Friend WithEvents cmdMonths As System.Windows.Forms.Button
        Friend WithEvents OptDay As System.Windows.Forms.RadioButton
        Friend WithEvents OptThe As System.Windows.Forms.RadioButton
        Friend WithEvents cboWeek As System.Windows.Forms.ComboBox
        Friend WithEvents cboday As System.Windows.Forms.ComboBox
        Friend WithEvents Label5 As System.Windows.Forms.Label
        Friend WithEvents Label7 As System.Windows.Forms.Label
        Friend WithEvents FrmScheduleInfo2 As System.Windows.Forms.GroupBox
        Friend WithEvents Label15 As System.Windows.Forms.Label
        Friend WithEvents FrmScheduleInfo3 As System.Windows.Forms.GroupBox
        Friend WithEvents lblEvery As System.Windows.Forms.Label
        Friend WithEvents lblDays As System.Windows.Forms.Label
        Friend WithEvents FrmScheduleInfo0 As System.Windows.Forms.GroupBox
        Friend WithEvents lblStartTime As System.Windows.Forms.Label
        Friend WithEvents Label9 As System.Windows.Forms.Label
        Friend WithEvents Label4 As System.Windows.Forms.Label
        Friend WithEvents Label3 As System.Windows.Forms.Label
        ''' <summary>
        ''' NumericUpDown.Value is a Decimal. Under Option Strict Off it converts implicitly to
        ''' Short or Integer, and a value outside the target range throws OverflowException at run
        ''' time.
        ''' </summary>
        Friend WithEvents UDWeek As System.Windows.Forms.NumericUpDown
        Friend WithEvents UDMin As System.Windows.Forms.NumericUpDown
        Friend WithEvents UDDay As System.Windows.Forms.NumericUpDown
        Friend WithEvents UDMonthDay As System.Windows.Forms.NumericUpDown
        Friend WithEvents DtpOnce As System.Windows.Forms.DateTimePicker
        Friend WithEvents dtpStartTime As System.Windows.Forms.DateTimePicker
        Friend WithEvents DomainsGrid As System.Windows.Forms.DataGridView
        Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents ServersGrid As System.Windows.Forms.DataGridView
        Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents grdSummary As System.Windows.Forms.DataGridView
        Friend WithEvents DataGridViewTextBoxColumn5 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents DataGridViewTextBoxColumn6 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents chkcompress As System.Windows.Forms.CheckBox
        Friend WithEvents cbofileformat As System.Windows.Forms.ComboBox
        Friend WithEvents lblexportformat As System.Windows.Forms.Label
        Friend WithEvents lbltoaddress As System.Windows.Forms.Label
        Friend WithEvents chkemail As System.Windows.Forms.CheckBox
        Friend WithEvents cmdAdditionalSettings As System.Windows.Forms.Button
        Friend WithEvents cmdcheckname As System.Windows.Forms.Button
        Friend WithEvents txttoaddress As System.Windows.Forms.RichTextBox
        Friend WithEvents ReportsTreeView As System.Windows.Forms.TreeView
        Friend WithEvents optSelectScanProfile As System.Windows.Forms.RadioButton
        Friend WithEvents optSelectServer As System.Windows.Forms.RadioButton
        Friend WithEvents cboSavedProfiles As System.Windows.Forms.ComboBox
        Friend WithEvents cmdEditProfile As System.Windows.Forms.Button
        Friend WithEvents cmdNewProfile As System.Windows.Forms.Button
        Friend WithEvents lblProfileName As System.Windows.Forms.Label
        Friend WithEvents txtSpecifyAccountName As System.Windows.Forms.TextBox
        Friend WithEvents chkUsethisEnum As System.Windows.Forms.CheckBox
        Friend WithEvents cmdInfoHelp As System.Windows.Forms.Button
        Friend WithEvents cmdSpecifyAccountName As System.Windows.Forms.Button
        Friend WithEvents Label20 As System.Windows.Forms.Label
        Friend WithEvents cmdEditAccountProf As System.Windows.Forms.Button
        Friend WithEvents cmdNewAccountProf As System.Windows.Forms.Button
        Friend WithEvents cboSavedAccProfile As System.Windows.Forms.ComboBox
        Friend WithEvents optProfUserGroup As System.Windows.Forms.RadioButton
        ''' <summary>
        ''' This extra ToolTip component, like cmdtooltip2, is declared WithEvents so its events,
        ''' such as Popup, can be handled separately from ToolTip1.
        ''' </summary>
        Friend WithEvents cmdtooltip As System.Windows.Forms.ToolTip
        Friend WithEvents lblEvalInfo As System.Windows.Forms.Label
        Friend WithEvents chkIncludeMembership As System.Windows.Forms.CheckBox
        Friend WithEvents chkIncludeSid As System.Windows.Forms.CheckBox
        Friend WithEvents cmdBrowseAccounts As System.Windows.Forms.Button
        Friend WithEvents tvwUserListServers As System.Windows.Forms.TreeView
        Friend WithEvents cmdAddDomain As System.Windows.Forms.Button
        Friend WithEvents cmdRemove As System.Windows.Forms.Button
        Friend WithEvents cboSavedUserProfiiles As System.Windows.Forms.ComboBox
        Friend WithEvents cmdReset As System.Windows.Forms.Button
        Friend WithEvents cmdInfotip As System.Windows.Forms.Button
        Friend WithEvents Label22 As System.Windows.Forms.Label
        Friend WithEvents Label28 As System.Windows.Forms.Label
        Friend WithEvents lblSpecifyAccountName As System.Windows.Forms.Label
        Friend WithEvents cmdtooltip2 As System.Windows.Forms.ToolTip
        Friend WithEvents cmdShareProfileInfo As System.Windows.Forms.Button
        Friend WithEvents Label29 As System.Windows.Forms.Label
        Friend WithEvents cboSavedShareProfiles As System.Windows.Forms.ComboBox
        Friend WithEvents lblExcelVersion As System.Windows.Forms.Label
        Friend WithEvents cmbExcelVersion As System.Windows.Forms.ComboBox
        Friend WithEvents ValidateErrorsPanel As System.Windows.Forms.Panel
        Friend WithEvents chkIncludeErrors As System.Windows.Forms.CheckBox
        Friend WithEvents cmdErrorDetails As System.Windows.Forms.Button
        Friend WithEvents chkHighlightItems As System.Windows.Forms.CheckBox
        Friend WithEvents ValidationEmailDetails As System.Windows.Forms.Button
        Friend WithEvents optSkipDataCollection As System.Windows.Forms.RadioButton
        Friend WithEvents optCollectData As System.Windows.Forms.RadioButton
        Friend WithEvents chkValidateError As System.Windows.Forms.CheckBox
        Friend WithEvents Label31 As System.Windows.Forms.Label
        Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
        Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
        Friend WithEvents cmdHighlighterrors As System.Windows.Forms.Button
        Friend WithEvents frmforhighlight As System.Windows.Forms.GroupBox
        Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
        Friend WithEvents grbHighlightErrors As System.Windows.Forms.GroupBox
        Friend WithEvents chkInvalidPath As System.Windows.Forms.CheckBox
        Friend WithEvents chkNoNetwork As System.Windows.Forms.CheckBox
        Friend WithEvents chkAccessDenied As System.Windows.Forms.CheckBox
        Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
        Friend WithEvents tabHighlightItems As System.Windows.Forms.TabControl
        Friend WithEvents tbpermissions As System.Windows.Forms.TabPage
        Friend WithEvents chklistpermissions As System.Windows.Forms.CheckedListBox
        Friend WithEvents tbAccounts As System.Windows.Forms.TabPage
        Friend WithEvents chklistAccounts As System.Windows.Forms.CheckedListBox
        Friend WithEvents chkExcludeInheritedPermissions As System.Windows.Forms.CheckBox
        Friend WithEvents btnFilter As System.Windows.Forms.Button
        Friend WithEvents chkFilterUsers As System.Windows.Forms.CheckBox
        Friend WithEvents chkIncludeMember As System.Windows.Forms.CheckBox
        Friend WithEvents btnCustomize As System.Windows.Forms.Button
        Friend WithEvents chkIncludefiles As System.Windows.Forms.CheckBox
        Friend WithEvents grdFolders As System.Windows.Forms.DataGridView
        Friend WithEvents lblExampleFolders As System.Windows.Forms.Label
        Friend WithEvents lblExampleSelectedAccounts As System.Windows.Forms.Label
        Friend WithEvents grdSelectedAccounts As System.Windows.Forms.DataGridView
        Friend WithEvents frCriteria1 As System.Windows.Forms.GroupBox
        Friend WithEvents tvwCriteria1 As System.Windows.Forms.TreeView

        Private Const HelpTopicKey As String = "NTFSSecurityManagementSuite-Main-frmPowerExport"
        Private Const DomainsCaption As String = "Domains"
        Private Const ServersReportsCaption As String = "Servers Reports"
        Private Const ReportTypeSelectionHint As String = "Select the type of report you want to schedule."
        ''' <summary>
        ''' Each TitleSuffix constant begins with a colon and a space, so it follows an existing
        ''' heading rather than standing alone. For example, appending ": Summary" to a heading X
        ''' gives "X: Summary".
        ''' </summary>
        Private Const ReportSelectionTitleSuffix As String = ": Report Selection"
        Private Const DomainSelectionTitleSuffix As String = ": Domain Selection"
        Private Const ServerSelectionTitleSuffix As String = ": Server Selection"
        Private Const ReportCriteriaTitleSuffix As String = ": Report Criteria"
        Private Const DeliveryOptionsTitleSuffix As String = ": Delivery Options"
        Private Const ScheduleSettingsTitleSuffix As String = ": Schedule Settings"
        Private Const SummaryTitleSuffix As String = ": Summary"
        Private Const ConfigureAccountsTitleSuffix As String = ": Configure User/Group Account(s)"
        Private Const ConfigureServerListTitleSuffix As String = ": Configure server or shared folder-list"
        Private Const ReportCategoryHint As String = "Select report category"
        Private Const AdditionalSettingsTitleSuffix As String = ": Additional report settings"
        Private Const ReportCategoryNote As String = "Note: The reports have been categorized based on the steps that the wizard follows for certain reports. Reports for which the steps are similar have been grouped together."
        Private Const SelectReportsHint As String = "Select the desired report(s) using the checkboxes given below."
        Private Const SelectReportToProceedHint As String = "Select the desired report to proceed."
        ''' <summary>
        ''' DomainSelectionInstructions and ServerSelectionInstructions differ only in the words
        ''' domains/Add Domains versus servers/Add Servers, so a wording change to one usually
        ''' belongs in both.
        ''' </summary>
        Private Const DomainSelectionInstructions As String = "For each of the following reports, select the list of domains for which you would like to generate the report. Double-click on a report or click Add Domains. The report for each of the selected domains will be exported as a separate file."
        Private Const ServerSelectionInstructions As String = "For each of the following reports, select the list of servers for which you would like to generate the report. Double-click on a report or click Add Servers. The report for each of the selected servers will be exported as a separate file."
        Private Const CriteriaInstructions As String = "You may specify a criteria for each of the following reports to filter data."
        ''' <summary>
        ''' The string starts with a space, and each doubled quotation mark inside it is a VB escape
        ''' that displays as one quotation mark. The user therefore sees the timestamp pattern
        ''' yyyy-mm-dd hh.mm.ss wrapped in single quote characters.
        ''' </summary>
        Private Const DeliveryOptionsInstructions As String = " Select the report delivery options. You can Export and E-mail the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."
        ''' <summary>
        ''' This text ends with a trailing space, so any text appended directly after it stays
        ''' separated by one space.
        ''' </summary>
        Private Const ScheduleInstructions As String = "Enter a unique task name and specify its schedule settings. "
        Private Const SummaryInstructions As String = "Click Finish to save the task details."
        Private Const AccountsInstructions As String = "Click 'Click here to add user or group accounts' option to add the user / group accounts to report their permissions on files/folders."
        Private Const SelectServerInstructions As String = "Select a server to view available users and groups. Click Select Server."
        Private Const AccountListInstructions As String = "Select the list of users and groups for which you would like to generate the permissions report. To view only a desired set of accounts, select the account type using the checkboxes given below and then click Refresh Accounts."
        Private Const ServerFolderInstructions As String = "Use the link 'Click here to add server or shared folder' to add the name of the server or specific share folders. This will bring up a dialog to input servers and shares in several different ways. After selecting the list of servers and/or shared folders, click the Edit Options button available for each entry to modify the default properties such as setting folder levels for scanning each folder."
        Private Const AdditionalSettingsInstructions As String = "Select additional report settings."
        ''' <summary>
        ''' vbNewLine inserts a carriage return and line feed, so the warning shows as two lines
        ''' with "Click Next to proceed." on the second. The quoted category name here is the same
        ''' text as PermissionsReportsCategory, so a rename must change both strings.
        ''' </summary>
        Private Const EditModeWarning As String = "You cannot change the scheduled report for 'Permissions Reports' category during edit operation." & vbNewLine & "Click Next to proceed."
        ''' <summary>
        ''' SingleSelectionNotice and MultiSelectionNotice are the two alternatives for describing
        ''' how many reports a category allows. Exactly one of them fits any given category.
        ''' </summary>
        Private Const SingleSelectionNotice As String = "Only one report can be selected in this category."
        Private Const MultiSelectionNotice As String = "More than one report may be selected in this category."
        Private Const SqlExportMailNotice As String = "E-mail not support for SQL export"

        ''' <summary>
        ''' A public field, so any code holding a reference to the form can read or replace the task
        ''' settings directly, with no property code in between.
        ''' </summary>
        Public gTaskSettings As TaskSettings
        Private _taskDetails As ReportSettings
        Private IsInitializing As Boolean
        Private IsValidating As Boolean
        Private SelectedReportName As String
        Private SelectedPath As String
        Private IsDirty As Boolean

        ''' <summary>
        ''' The step-count constants are Short, the same type as the step-index fields below, so
        ''' arithmetic between them needs no conversion. A Short result above 32767 throws
        ''' OverflowException.
        ''' </summary>
        Private Const ReportStepCount As Short = 6
        Private Const ServerStepCount As Short = 6
        Private Const ScheduleStepCount As Short = 8
        Private Const CriteriaStepCount As Short = 7
        Private Const ExportStepCount As Short = 5
        Private Const SummaryStepCount As Short = 4
        ''' <summary>
        ''' The two scan labels keep their square brackets as part of the text. A comparison against
        ''' them must include the brackets; for example "Full Scan" does not equal FullScanLabel.
        ''' </summary>
        Private Const FullScanLabel As String = "[Full Scan]"
        Private Const RestrictedScanLabel As String = "[Restricted Scan]"

        ''' <summary>
        ''' Microsoft.VisualBasic.Collection is 1-based, and reading a key that is absent throws
        ''' instead of returning Nothing. The field has no New, so it is Nothing until a collection
        ''' is assigned, and calling Add before that throws NullReferenceException.
        ''' </summary>
        Private SelectedReportsCollection As Microsoft.VisualBasic.Collection
        ''' <summary>
        ''' PrimaryStep has no initializer, while SecondaryStep is created by its New clause each
        ''' time the form is constructed. The two start in different states: PrimaryStep needs its
        ''' own assignment before use.
        ''' </summary>
        Private PrimaryStep As ExportSettings
        Private SecondaryStep As New ExportSettings
        ''' <summary>
        ''' All step-index fields are Short and start at zero. A value compared with a step-count
        ''' constant stays within Short, so a Short cast of an Integer result outside that range
        ''' throws.
        ''' </summary>
        Private CurrentStepIndex As Short
        Private IsEditMode As Boolean
        Private IsNewTask As Boolean
        Private PreviousStepIndex As Short
        Private NextStepIndex As Short
        Private LastStepIndex As Short
        Private FirstStepIndex As Short
        Private MinStepIndex As Short
        Private MaxStepIndex As Short
        Private StepOffset As Short
        Private WizardStepCount As Short
        ''' <summary>
        ''' The Boolean state flags from here on start as False, so each one describes its condition
        ''' only after code sets it to True.
        ''' </summary>
        Private IsCancelled As Boolean
        Private IsFinished As Boolean
        Private IsSaving As Boolean
        Private IsBackNavigation As Boolean
        Private IsNextEnabled As Boolean
        Private IsLoadingReports As Boolean
        Private IsSelectionChanged As Boolean
        Private IsTreeLoaded As Boolean
        Private IsDomainSelected As Boolean
        Private ReportCategoryName As String
        ''' <summary>
        ''' This category name must stay identical to the quoted name inside EditModeWarning. String
        ''' equality with = is case-sensitive under the default Option Compare Binary, so
        ''' "permissions reports" would not match.
        ''' </summary>
        Private Const PermissionsReportsCategory As String = "Permissions Reports"
        Private IsShareReport As Boolean
        Private IsServerReport As Boolean
        Private IsDomainReport As Boolean
        ''' <summary>
        ''' Like SelectedReportsCollection, this is a 1-based VB Collection with no New, so it stays
        ''' Nothing until assigned. Adding an item with a key that is already present throws
        ''' ArgumentException.
        ''' </summary>
        Private SelectedAccountsCollection As Microsoft.VisualBasic.Collection
        Private IsAccountSelected As Boolean
        Private IsFolderSelected As Boolean
        Private IsCriteriaSet As Boolean
        Private IsExportEnabled As Boolean
        ''' <summary>
        ''' Both frmAdditionalMailSettings references, this one and SecondaryMailSettingsForm, start
        ''' as Nothing. Each form must be created and assigned before its members are used.
        ''' </summary>
        Private AdditionalMailSettingsForm As NTFSSECURITYMANAGEMENTSUITE.frmAdditionalMailSettings
        ''' <summary>The validation e-mail and the error, permission and account-category choices of the export.</summary>
        Public Property ValidationMailSubject As String
        ''' <summary>
        ''' These String auto-properties have no initializer, so they read Nothing until set. Under
        ''' VB semantics Nothing = "" is True, but calling an instance member such as Length on
        ''' Nothing throws NullReferenceException.
        ''' </summary>
        Public Property ValidationFromAddress As String
        Public Property ValidationToAddress As String
        Public Property ValidationMailBody As String
        Public Property ValidationMailServer As String
        Public Property SelectedErrors As String
        Public Property SelectedPermissions As String
        Public Property SelectedAccountcategory As String
        ''' <summary>The field list and filter of the report and the account kinds it includes.</summary>
        Public Property CustomFields As String = String.Empty
        ''' <summary>
        ''' Unlike the validation mail properties, CustomFields and FilterConditions start as
        ''' String.Empty. Code can concatenate them or read Length without first checking for
        ''' Nothing.
        ''' </summary>
        Public Property FilterConditions As String = String.Empty
        ''' <summary>
        ''' These Boolean auto-properties default to False, so a report includes unknown, disabled
        ''' or expired accounts only after the matching property is set to True.
        ''' </summary>
        Public Property UnknownAccounts As Boolean
        Public Property DisabledAccounts As Boolean
        Public Property ExpiredAccounts As Boolean
        Private SecondaryMailSettingsForm As NTFSSECURITYMANAGEMENTSUITE.frmAdditionalMailSettings
        Private IsMailEnabled As Boolean
        ''' <summary>
        ''' Both maps use the default ordinal, case-sensitive string comparer, so "Report" and
        ''' "report" are distinct keys. The indexer throws KeyNotFoundException for a missing key,
        ''' Add throws ArgumentException for a duplicate, and both fields are Nothing until created.
        ''' </summary>
        Private ReportNameMap As System.Collections.Generic.Dictionary(Of String, String)
        Private ReportPathMap As System.Collections.Generic.Dictionary(Of String, String)
        ''' <summary>
        ''' Keys are Integer while the step-index fields are Short. Short widens to Integer
        ''' implicitly, so a step index can be used directly as a key, such as CurrentStepIndex 3
        ''' looking up key 3.
        ''' </summary>
        Private StepTitleMap As System.Collections.Generic.Dictionary(Of Integer, String)
        ''' <summary>
        ''' Declared WithEvents so Handles clauses here can react to its status events. Replacing
        ''' the instance moves those handlers to the new updater.
        ''' </summary>
        Friend WithEvents StatusUpdater As Pelvera.Windows.Application.UI.ProcessStatusUpdater
        ''' <summary>
        ''' ProcessedItemCount is an Integer, so it can count past the Short range used by the step
        ''' indices without overflowing.
        ''' </summary>
        Private ProcessedItemCount As Integer
        Private IsProcessing As Boolean
        Private BuiltinReportSelection As NTFSSECURITYMANAGEMENTSUITE.BuiltinReportSelectionInfo
        Private CurrentSearchInfo As NTFSSecurityManagementSuiteCommon.SearchInfo
        Private SelectedShareName As String
        Private ShareDomainWrappers As System.Collections.Generic.List(Of NTFSSecurityManagementSuiteCommon.ShareDomainWrapper)
        Private SelectedTaskName As String
        ''' <summary>
        ''' A List(Of String) keeps duplicates and insertion order, so adding the same name twice
        ''' stores it twice unless the caller checks Contains first.
        ''' </summary>
        Private SelectedItemNames As System.Collections.Generic.List(Of String)
        Private IsConfirmed As Boolean
        Private IsRefreshing As Boolean
        Private IsSaved As Boolean
        ''' <summary>
        ''' Each server key maps to its own List(Of String). A key's list must be created and stored
        ''' before folders are added to it, and lookups by server name are case-sensitive under the
        ''' default comparer.
        ''' </summary>
        Private ServerFolderMap As System.Collections.Generic.Dictionary(Of String, System.Collections.Generic.List(Of String))
        ''' <summary>
        ''' TreeView is a reference type, so this field points at an existing control rather than a
        ''' copy. Nodes added or removed through it appear in that control at once.
        ''' </summary>
        Private ActiveTreeView As System.Windows.Forms.TreeView
        ''' <summary>
        ''' An enum field starts at the member whose value is zero until a node selection assigns
        ''' it.
        ''' </summary>
        Private ReportNodeSelection As NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum
        Private SelectedProfileName As String
        ''' <summary>
        ''' ProcessingDialogControl is declared WithEvents so this class can handle the progress
        ''' controller's events through Handles clauses.
        ''' </summary>
        Friend WithEvents ProcessingDialogControl As ProgressDialogController
        Private IsPermissionsReport As Boolean
        Private IsScheduleValid As Boolean
        Private ScheduleDescription As String

    End Class
End Namespace
