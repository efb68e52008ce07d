Option Strict Off

Namespace NtfsSecurityReports
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Friend Class ReportWizardForm
        Inherits System.Windows.Forms.Form

        ''' <summary>The category of a scheduled built-in report task (ScheduledReportCategory).</summary>
        Public Enum ReportCategories
            BuiltinReportCategory_Unknown = 0
            BuiltinReportCategory_DOMAIN_USER_RESOURCE_REPORTS = 1
            BuiltinReportCategory_PERMISSIONS_REPORTS = 2
            SECURITY_VULNERABILITIES_PERMISSIONS_REPORTS = 3
        End Enum

        'Required by the Windows Form Designer
        Private Components As System.ComponentModel.IContainer
        ''' <summary>
        ''' Declared without WithEvents, unlike the controls below, so no Handles clause in this
        ''' class can bind to its events; a handler for it would have to be attached with
        ''' AddHandler.
        ''' </summary>
        Public ToolTip1 As System.Windows.Forms.ToolTip
        ''' <summary>
        ''' Each WithEvents field acts as a property: assigning a new control to it unhooks the
        ''' Handles methods from the old instance and hooks them to the new one, and assigning
        ''' Nothing leaves them unhooked.
        ''' </summary>
        Friend WithEvents ReportsComboBox As System.Windows.Forms.ComboBox
        Friend WithEvents MainFrame As System.Windows.Forms.GroupBox
        Friend WithEvents BottomSeparatorFrame As System.Windows.Forms.GroupBox
        Friend WithEvents HeaderPicture As System.Windows.Forms.PictureBox
        Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
        Friend WithEvents ActionLabel As System.Windows.Forms.Label
        Friend WithEvents InfoLabel As System.Windows.Forms.Label
        Friend WithEvents BannerPanel As System.Windows.Forms.Panel
        Friend WithEvents CloseButton As System.Windows.Forms.Button
        Friend WithEvents BackButton As System.Windows.Forms.Button
        Friend WithEvents NextButton As System.Windows.Forms.Button
        Friend WithEvents TreeViewImageList As System.Windows.Forms.ImageList
        Friend WithEvents PermissionsReportTitle0Box As System.Windows.Forms.TextBox
        Friend WithEvents ExtraLabel27 As System.Windows.Forms.Label
        Friend WithEvents UserServerSelectionPanel As System.Windows.Forms.Panel
        Friend WithEvents AddAccountButton As System.Windows.Forms.Button
        Friend WithEvents RemoveAccountButton As System.Windows.Forms.Button
        Friend WithEvents PermissionsReportTitle1Box As System.Windows.Forms.TextBox
        Friend WithEvents SelectedAccountsListView As System.Windows.Forms.ListView
        Friend WithEvents lvwAccountsList As System.Windows.Forms.ListView
        Friend WithEvents GlobalGroupCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents LocalGroupCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents UserCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents ShowAccountsButton As System.Windows.Forms.Button
        Friend WithEvents ExtraLabel24 As System.Windows.Forms.Label
        Friend WithEvents AccountTypeFrame As System.Windows.Forms.GroupBox
        Friend WithEvents ExtraLabel26 As System.Windows.Forms.Label
        Friend WithEvents ExtraLabel23 As System.Windows.Forms.Label
        Friend WithEvents UserListSelectionPanel As System.Windows.Forms.Panel
        Friend WithEvents ImportFolderPathButton As System.Windows.Forms.Button
        Friend WithEvents HideIdenticalPermissionsCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents SelectAllFoldersCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents PermissionsReportTitle2Box As System.Windows.Forms.TextBox
        Friend WithEvents AddFolderButton As System.Windows.Forms.Button
        Friend WithEvents FolderPathTextBox As System.Windows.Forms.TextBox
        Friend WithEvents EditFolderSettingsButton As System.Windows.Forms.Button
        Friend WithEvents DomainList3Button As System.Windows.Forms.Button
        Friend WithEvents FoldersListView As System.Windows.Forms.ListView
        Friend WithEvents HideIdenticalPermLabel As System.Windows.Forms.Label
        Friend WithEvents ExtraLabel25 As System.Windows.Forms.Label
        Friend WithEvents ExtraLabel21 As System.Windows.Forms.Label
        Friend WithEvents ShareServerSelectionPanel As System.Windows.Forms.Panel
        Friend WithEvents ExtraFrame10 As System.Windows.Forms.GroupBox
        Friend WithEvents AdvancedButton As System.Windows.Forms.Button
        Friend WithEvents TaskNameTextBox As System.Windows.Forms.TextBox
        Friend WithEvents GenReport0RadioButton As System.Windows.Forms.RadioButton
        Friend WithEvents GenReport1RadioButton As System.Windows.Forms.RadioButton
        Friend WithEvents SetPasswordButton As System.Windows.Forms.Button
        Friend WithEvents RunAsTextBox As System.Windows.Forms.TextBox
        Friend WithEvents ScheduleTaskComboBox As System.Windows.Forms.ComboBox
        Friend WithEvents Day1CheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents Day2CheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents Day3CheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents Day4CheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents Day5CheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents Day6CheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents Day0CheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents ExtraLabel6 As System.Windows.Forms.Label
        Friend WithEvents ExtraLabel11 As System.Windows.Forms.Label
        Friend WithEvents ScheduleInfo1Frame As System.Windows.Forms.GroupBox
        Friend WithEvents ExtraLabel12 As System.Windows.Forms.Label
        Friend WithEvents ExtraLabel13 As System.Windows.Forms.Label
        Friend WithEvents ScheduleInfo4Frame As System.Windows.Forms.GroupBox
        Friend WithEvents MonthsButton As System.Windows.Forms.Button
        Friend WithEvents DayOptionRadioButton As System.Windows.Forms.RadioButton
        Friend WithEvents TheOptionRadioButton As System.Windows.Forms.RadioButton
        Friend WithEvents WeekComboBox As System.Windows.Forms.ComboBox
        Friend WithEvents DayComboBox As System.Windows.Forms.ComboBox
        Friend WithEvents ExtraLabel5 As System.Windows.Forms.Label
        Friend WithEvents ExtraLabel7 As System.Windows.Forms.Label
        Friend WithEvents ScheduleInfo2Frame As System.Windows.Forms.GroupBox
        Friend WithEvents ExtraLabel15 As System.Windows.Forms.Label
        Friend WithEvents ScheduleInfo3Frame As System.Windows.Forms.GroupBox
        Friend WithEvents EveryLabel As System.Windows.Forms.Label
        Friend WithEvents DaysLabel As System.Windows.Forms.Label
        Friend WithEvents ScheduleInfo0Frame As System.Windows.Forms.GroupBox
        Friend WithEvents StartTimeLabel As System.Windows.Forms.Label
        Friend WithEvents ExtraLabel9 As System.Windows.Forms.Label
        Friend WithEvents ExtraLabel4 As System.Windows.Forms.Label
        Friend WithEvents ExtraLabel3 As System.Windows.Forms.Label
        Friend WithEvents WeekNumericUpDown As System.Windows.Forms.NumericUpDown
        Friend WithEvents MinuteNumericUpDown As System.Windows.Forms.NumericUpDown
        Friend WithEvents DayNumericUpDown As System.Windows.Forms.NumericUpDown
        Friend WithEvents MonthDayNumericUpDown As System.Windows.Forms.NumericUpDown
        Friend WithEvents OnceDateTimePicker As System.Windows.Forms.DateTimePicker
        Friend WithEvents StartTimePicker As System.Windows.Forms.DateTimePicker
        Friend WithEvents DomainsGrid As System.Windows.Forms.DataGridView
        Friend WithEvents DomainColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents DomainColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents ServersGrid As System.Windows.Forms.DataGridView
        Friend WithEvents ServerColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents ServerColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents SummaryGrid As System.Windows.Forms.DataGridView
        Friend WithEvents SummaryColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents SummaryColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
        Friend WithEvents CompressCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents FileFormatComboBox As System.Windows.Forms.ComboBox
        Friend WithEvents ExportFormatLabel As System.Windows.Forms.Label
        Friend WithEvents ToAddressLabel As System.Windows.Forms.Label
        Friend WithEvents EmailCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents AdditionalSettingsButton As System.Windows.Forms.Button
        Friend WithEvents CheckNameButton As System.Windows.Forms.Button
        Friend WithEvents ToAddressTextBox As System.Windows.Forms.RichTextBox
        Friend WithEvents ReportsTreeView As System.Windows.Forms.TreeView
        Friend WithEvents SelectScanProfileRadioButton As System.Windows.Forms.RadioButton
        Friend WithEvents SelectServerRadioButton As System.Windows.Forms.RadioButton
        Friend WithEvents SavedProfilesComboBox As System.Windows.Forms.ComboBox
        Friend WithEvents EditProfileButton As System.Windows.Forms.Button
        Friend WithEvents cmdNewProfile As System.Windows.Forms.Button
        Friend WithEvents ProfileNameLabel As System.Windows.Forms.Label
        Friend WithEvents SpecifyAccountNameTextBox As System.Windows.Forms.TextBox
        Friend WithEvents UseThisEnumCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents InfoHelpButton As System.Windows.Forms.Button
        Friend WithEvents SpecifyAccountNameButton As System.Windows.Forms.Button
        Friend WithEvents ExtraLabel20 As System.Windows.Forms.Label
        Friend WithEvents cmdEditAccountProf As System.Windows.Forms.Button
        Friend WithEvents NewAccountProfileButton As System.Windows.Forms.Button
        Friend WithEvents SavedAccountProfileComboBox As System.Windows.Forms.ComboBox
        Friend WithEvents ProfileUserGroupRadioButton As System.Windows.Forms.RadioButton
        Friend WithEvents SecondaryToolTip As System.Windows.Forms.ToolTip
        Friend WithEvents EvalInfoLabel As System.Windows.Forms.Label
        Friend WithEvents IncludeMembershipCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents IncludeSidCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents BrowseAccountsButton As System.Windows.Forms.Button
        Friend WithEvents UserListServersTreeView As System.Windows.Forms.TreeView
        Friend WithEvents AddDomainButton As System.Windows.Forms.Button
        Friend WithEvents RemoveButton As System.Windows.Forms.Button
        Friend WithEvents SavedUserProfilesComboBox As System.Windows.Forms.ComboBox
        Friend WithEvents ResetButton As System.Windows.Forms.Button
        Friend WithEvents InfoTipButton As System.Windows.Forms.Button
        Friend WithEvents ExtraLabel22 As System.Windows.Forms.Label
        Friend WithEvents ExtraLabel28 As System.Windows.Forms.Label
        Friend WithEvents SpecifyAccountNameLabel As System.Windows.Forms.Label
        Friend WithEvents InfoToolTip As System.Windows.Forms.ToolTip
        Friend WithEvents ShareProfileInfoButton As System.Windows.Forms.Button
        Friend WithEvents ExtraLabel29 As System.Windows.Forms.Label
        Friend WithEvents SavedShareProfilesComboBox As System.Windows.Forms.ComboBox
        Friend WithEvents ExcelVersionLabel As System.Windows.Forms.Label
        Friend WithEvents ExcelVersionComboBox As System.Windows.Forms.ComboBox
        Friend WithEvents ValidateErrorsPanel As System.Windows.Forms.Panel
        Friend WithEvents IncludeErrorsCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents ErrorDetailsButton As System.Windows.Forms.Button
        Friend WithEvents HighlightItemsCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents ValidationEmailDetailsButton As System.Windows.Forms.Button
        Friend WithEvents SkipDataCollectionRadioButton As System.Windows.Forms.RadioButton
        Friend WithEvents CollectDataRadioButton As System.Windows.Forms.RadioButton
        Friend WithEvents ValidateErrorCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents ExtraLabel31 As System.Windows.Forms.Label
        Friend WithEvents ExtraCheckBox4 As System.Windows.Forms.CheckBox
        Friend WithEvents ExtraTextBox1 As System.Windows.Forms.TextBox
        Friend WithEvents HighlightErrorsButton As System.Windows.Forms.Button
        Friend WithEvents HighlightFrame As System.Windows.Forms.GroupBox
        Friend WithEvents ExtraGroupBox1 As System.Windows.Forms.GroupBox
        Friend WithEvents HighlightErrorsGroupBox As System.Windows.Forms.GroupBox
        Friend WithEvents InvalidPathCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents NoNetworkCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents AccessDeniedCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents ExtraGroupBox3 As System.Windows.Forms.GroupBox
        Friend WithEvents HighlightItemsTabControl As System.Windows.Forms.TabControl
        Friend WithEvents PermissionsTabPage As System.Windows.Forms.TabPage
        Friend WithEvents PermissionsCheckedList As System.Windows.Forms.CheckedListBox
        Friend WithEvents AccountsTabPage As System.Windows.Forms.TabPage
        Friend WithEvents AccountsCheckedList As System.Windows.Forms.CheckedListBox
        Friend WithEvents ExcludeInheritedCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents FilterButton As System.Windows.Forms.Button
        Friend WithEvents FilterUsersCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents IncludeMemberCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents CustomizeButton As System.Windows.Forms.Button
        Friend WithEvents IncludeFilesCheckBox As System.Windows.Forms.CheckBox
        Friend WithEvents FoldersGrid As System.Windows.Forms.DataGridView
        Friend WithEvents ExampleFoldersLabel As System.Windows.Forms.Label
        Friend WithEvents ExampleSelectedAccountsLabel As System.Windows.Forms.Label
        Friend WithEvents SelectedAccountsGrid As System.Windows.Forms.DataGridView
        Friend WithEvents CriteriaFrame1 As System.Windows.Forms.GroupBox
        Friend WithEvents CriteriaTreeView1 As System.Windows.Forms.TreeView

        Private Const HelpTopicKey As String = "NTFSSecurityManagementSuite-Main-frmPowerExport"
        Private Const DomainsCaption As String = "Domains"
        Private Const ServersReportsCaption As String = "Servers Reports"
        Private Const ReportTypeSelectionHint As String = "Select the type of report you want to schedule."
        ''' <summary>
        ''' Each title suffix begins with a colon and a space, so the text it is appended to needs
        ''' no separator of its own.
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
        Private Const DomainSelectionInstructions As String = "For each of the following reports, select the list of domains for which you would like to generate the report. Double-click on a report or click Add Domains. The report for each of the selected domains will be exported as a separate file."
        Private Const ServerSelectionInstructions As String = "For each of the following reports, select the list of servers for which you would like to generate the report. Double-click on a report or click Add Servers. The report for each of the selected servers will be exported as a separate file."
        Private Const CriteriaInstructions As String = "You may specify a criteria for each of the following reports to filter data."
        ''' <summary>
        ''' The doubled quotes inside this literal each produce one quote character, so the format
        ''' appears in quotes. The leading space is also part of the message.
        ''' </summary>
        Private Const DeliveryOptionsInstructions As String = " Select the report delivery options. You can Export and E-mail the reports using the options below. In case of export option, for each task, a sub-folder with the task name will be created under the specified export path. All selected reports will be exported to a time-stamped folder in the format ""yyyy-mm-dd hh.mm.ss"" under the task name folder."
        ''' <summary>
        ''' The trailing space is part of the message, so anything appended after it follows without
        ''' a gap.
        ''' </summary>
        Private Const ScheduleInstructions As String = "Enter a unique task name and specify its schedule settings. "
        Private Const SummaryInstructions As String = "Click Finish to save the task details."
        Private Const AccountsInstructions As String = "Click 'Click here to add user or group accounts' option to add the user / group accounts to report their permissions on files/folders."
        Private Const SelectServerInstructions As String = "Select a server to view available users and groups. Click Select Server."
        Private Const AccountListInstructions As String = "Select the list of users and groups for which you would like to generate the permissions report. To view only a desired set of accounts, select the account type using the checkboxes given below and then click Refresh Accounts."
        Private Const ServerFolderInstructions As String = "Use the link 'Click here to add server or shared folder' to add the name of the server or specific share folders. This will bring up a dialog to input servers and shares in several different ways. After selecting the list of servers and/or shared folders, click the Edit Options button available for each entry to modify the default properties such as setting folder levels for scanning each folder."
        Private Const AdditionalSettingsInstructions As String = "Select additional report settings."
        ''' <summary>
        ''' Two lines joined with vbNewLine. The quoted category name is spelled the same as
        ''' PermissionsReportsCategory, so renaming the category means changing both literals.
        ''' </summary>
        Private Const EditModeWarning As String = "You cannot change the scheduled report for 'Permissions Reports' category during edit operation." & vbNewLine & "Click Next to proceed."
        Private Const SingleSelectionNotice As String = "Only one report can be selected in this category."
        Private Const MultiSelectionNotice As String = "More than one report may be selected in this category."
        Private Const SqlExportMailNotice As String = "E-mail not support for SQL export"

        ''' <summary>
        ''' Public field, so any code holding the form can replace the instance outright. It is
        ''' Nothing until something assigns it.
        ''' </summary>
        Public gTaskSettings As TaskSettings
        Private _taskDetails As ReportSettings
        Private IsInitializing As Boolean
        Private IsValidating As Boolean
        ''' <summary>
        ''' String fields start as Nothing, not "". VB's = operator treats Nothing and "" as equal,
        ''' but calling a member such as Length or Trim on an unassigned one throws
        ''' NullReferenceException.
        ''' </summary>
        Private SelectedReportName As String
        Private SelectedPath As String
        Private IsDirty As Boolean

        ''' <summary>
        ''' These counts and the step index fields below are Short. With Option Strict Off an
        ''' Integer result can be assigned to them without a cast. A value outside -32768 to 32767
        ''' then fails with OverflowException at run time rather than at compile time.
        ''' </summary>
        Private Const ReportStepCount As Short = 6
        Private Const ServerStepCount As Short = 6
        Private Const ScheduleStepCount As Short = 8
        Private Const CriteriaStepCount As Short = 7
        Private Const ExportStepCount As Short = 5
        Private Const SummaryStepCount As Short = 4
        Private Const FullScanLabel As String = "[Full Scan]"
        Private Const RestrictedScanLabel As String = "[Restricted Scan]"

        ''' <summary>
        ''' Microsoft.VisualBasic.Collection is 1-based and compares its string keys
        ''' case-insensitively. Adding a key that is already present throws ArgumentException.
        ''' </summary>
        Private SelectedReportsCollection As Microsoft.VisualBasic.Collection
        Private PrimaryStep As ExportSettings
        Private SecondaryStep As ExportSettings
        ''' <summary>
        ''' The step index fields from here to WizardStepCount all start at 0 until assigned. An
        ''' index that was never set therefore looks the same as one deliberately set to 0.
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
        ''' Comparing a category name with this constant through = follows Option Compare. That is
        ''' Binary unless the project sets Text, so by default case matters.
        ''' </summary>
        Private Const PermissionsReportsCategory As String = "Permissions Reports"
        Private IsShareReport As Boolean
        Private IsServerReport As Boolean
        Private IsDomainReport As Boolean
        ''' <summary>
        ''' This has the same Collection rules as SelectedReportsCollection: indexing is 1-based,
        ''' keys are case-insensitive, and a duplicate key throws.
        ''' </summary>
        Private SelectedAccountsCollection As Microsoft.VisualBasic.Collection
        Private IsAccountSelected As Boolean
        Private IsFolderSelected As Boolean
        Private IsCriteriaSet As Boolean
        Private IsExportEnabled As Boolean
        ''' <summary>
        ''' Two separate fields of the same form type, so each holds its own instance; assigning or
        ''' disposing one does not touch the other.
        ''' </summary>
        Private AdditionalMailSettingsForm As NTFSSECURITYMANAGEMENTSUITE.frmAdditionalMailSettings
        ''' <summary>The validation e-mail and the error, permission and account-category choices of the export.</summary>
        Public Property ValidationMailSubject As String
        Public Property ValidationFromAddress As String
        Public Property ValidationToAddress As String
        Public Property ValidationMailBody As String
        Public Property ValidationMailServer As String
        Public Property SelectedErrors As String
        Public Property SelectedPermissions As String
        Public Property SelectedAccountcategory As String
        ''' <summary>The field list and filter of the report and the account kinds it includes.</summary>
        Public Property CustomFields As String = String.Empty
        Public Property FilterConditions As String = String.Empty
        Public Property UnknownAccounts As Boolean
        Public Property DisabledAccounts As Boolean
        Public Property ExpiredAccounts As Boolean
        Private SecondaryMailSettingsForm As NTFSSECURITYMANAGEMENTSUITE.frmAdditionalMailSettings
        Private IsMailEnabled As Boolean
        ''' <summary>
        ''' No comparer is given, so string keys are case-sensitive, unlike the keys of the
        ''' Collection fields above. Add with an existing key throws ArgumentException, and reading
        ''' a missing key through the indexer throws KeyNotFoundException. Use TryGetValue or
        ''' ContainsKey when a key may be absent.
        ''' </summary>
        Private ReportNameMap As System.Collections.Generic.Dictionary(Of String, String)
        Private ReportPathMap As System.Collections.Generic.Dictionary(Of String, String)
        ''' <summary>
        ''' Keyed by Integer while the step indices are Short. A Short widens to Integer without
        ''' loss, so a step index can be passed as the key without a cast.
        ''' </summary>
        Private StepTitleMap As System.Collections.Generic.Dictionary(Of Integer, String)
        ''' <summary>
        ''' WithEvents on a non-control object: replacing this reference moves its Handles methods
        ''' to the new instance and detaches them from the old one, so the old instance no longer
        ''' reaches this form's handlers.
        ''' </summary>
        Friend WithEvents StatusUpdater As Pelvera.Windows.Application.UI.ProcessStatusUpdater
        Private ProcessedItemCount As Integer
        Private IsProcessing As Boolean
        Private BuiltinReportSelection As NTFSSECURITYMANAGEMENTSUITE.BuiltinReportSelectionInfo
        Private CurrentSearchInfo As NTFSSecurityManagementSuiteCommon.SearchInfo
        Private SelectedShareName As String
        ''' <summary>
        ''' The generic list and dictionary fields start as Nothing, so code that adds to them must
        ''' create them first.
        ''' </summary>
        Private ShareDomainWrappers As System.Collections.Generic.List(Of NTFSSecurityManagementSuiteCommon.ShareDomainWrapper)
        Private SelectedTaskName As String
        Private SelectedItemNames As System.Collections.Generic.List(Of String)
        Private IsConfirmed As Boolean
        Private IsRefreshing As Boolean
        Private IsSaved As Boolean
        ''' <summary>
        ''' Each value is a List held by reference. Changing a list obtained from this map changes
        ''' what the map holds, since no copy is stored.
        ''' </summary>
        Private ServerFolderMap As System.Collections.Generic.Dictionary(Of String, System.Collections.Generic.List(Of String))
        Private ActiveTreeView As System.Windows.Forms.TreeView
        Private ReportNodeSelection As NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum
        Private SelectedProfileName As String
        ''' <summary>
        ''' The WithEvents rule above applies here too: assigning a new controller rebinds this
        ''' form's Handles methods to it.
        ''' </summary>
        Friend WithEvents ProcessingDialogControl As ProgressDialogController
        Private IsPermissionsReport As Boolean
        Private IsScheduleValid As Boolean
        Private ScheduleDescription As String

    End Class
End Namespace
