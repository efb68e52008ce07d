' Declares a Windows Forms wizard class that holds its controls and working state: tab pages, path
' lists and grids, account lists, and the radio buttons, check boxes and info buttons that choose
' how rules are applied. Dispose and the constructor are the only members with bodies here. The
' constructor builds every control through InitializeComponent before the form is used. Dispose
' tears down the designer's component container before releasing the form itself. The private
' fields hold counters, flags, lookup maps and helper views that the form's other members share.
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.Windows.Application.UI
Imports System.Security.AccessControl
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmCopyPermissionsWizard
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally guarantees the base form is disposed even if releasing the component
        ' container throws.
        Try
            ' disposing is False when the call comes from the finalizer, so managed components are
            ' released only on explicit disposal. The null check covers a form whose designer
            ' never created a container.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' The base call releases the window handle and child controls; being in Finally, it
            ' runs on every path out of the Try.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handlers attach with Handles clauses, and Friend exposes each control to
    ''' other code in the same assembly.
    ''' </summary>
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents btnReset As System.Windows.Forms.Button
    ''' <summary>
    ''' Source paths have both a ListView and a DataGridView declared (grdFolderPath below), and
    ''' targets likewise have lstTargetFolderPath and grdTargetFolderPath.
    ''' </summary>
    Friend WithEvents lstFolderPath As System.Windows.Forms.ListView
    Friend WithEvents FolderPath As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents txtSourceFolderPath As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnRemoveTarget As System.Windows.Forms.Button
    Friend WithEvents lstTargetFolderPath As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnAddTarget As System.Windows.Forms.Button
    Friend WithEvents txtTargetFolderPath As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents lstSelectAccounts As System.Windows.Forms.ListView
    Friend WithEvents AccountName As System.Windows.Forms.ColumnHeader
    Friend WithEvents AccessType As System.Windows.Forms.ColumnHeader
    Friend WithEvents Security As System.Windows.Forms.ColumnHeader
    Friend WithEvents IsInherited As System.Windows.Forms.ColumnHeader
    Friend WithEvents ApplyTo As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents chkReplaceChild As System.Windows.Forms.CheckBox
    Friend WithEvents chkInheritanceRule As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Radio buttons that share one parent container are mutually exclusive, so which of rdoRemove,
    ''' rdoAddSelected, rdoReplace, rdoAdd and the inheritance options deselect each other depends
    ''' on the panel each is placed in.
    ''' </summary>
    Friend WithEvents rdoRemove As System.Windows.Forms.RadioButton
    Friend WithEvents rdoAddSelected As System.Windows.Forms.RadioButton
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage7 As System.Windows.Forms.TabPage
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TabPage8 As System.Windows.Forms.TabPage
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents btnAddFrom As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents btnTargetImport As System.Windows.Forms.Button
    Friend WithEvents btnTargetAddFrom As System.Windows.Forms.Button
    Friend WithEvents txtTempDesc As System.Windows.Forms.TextBox
    Friend WithEvents txtTempName As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents chkSelectAll As System.Windows.Forms.CheckBox
    Friend WithEvents cmbScanProfile As System.Windows.Forms.ComboBox
    Friend WithEvents cmbScanProfileTarget As System.Windows.Forms.ComboBox
    Friend WithEvents btnAddSourcefolderinfo As System.Windows.Forms.Button
    Friend WithEvents btnAddTargetfolderinfo As System.Windows.Forms.Button
    Friend WithEvents cmdShareProfileInfo As System.Windows.Forms.Button
    Friend WithEvents cmbShareProfileInformation As System.Windows.Forms.Button
    Friend WithEvents btnimportinfo As System.Windows.Forms.Button
    Friend WithEvents btnInfoImport As System.Windows.Forms.Button
    Friend WithEvents cmdReplaceAllAccinfo As System.Windows.Forms.Button
    Friend WithEvents cmdremovechildexplicit As System.Windows.Forms.Button
    Friend WithEvents SummaryRichTextBox As System.Windows.Forms.RichTextBox
    ''' <summary>
    ''' ToolTip is a component, not a control, so the designer typically registers it with the
    ''' _components container, and the Dispose override then releases it.
    ''' </summary>
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents info As System.Windows.Forms.ToolTip
    Friend WithEvents cmdviewchildExplicit As System.Windows.Forms.Button
    Friend WithEvents btnShowExistChildpermissions As System.Windows.Forms.Button
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTip3 As System.Windows.Forms.ToolTip
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents PnlexistingAccountRule As System.Windows.Forms.Panel
    Friend WithEvents cmdAddpermission As System.Windows.Forms.Button
    Friend WithEvents cmdReplaceexistAcc As System.Windows.Forms.Button
    Friend WithEvents rdoReplace As System.Windows.Forms.RadioButton
    Friend WithEvents rdoAdd As System.Windows.Forms.RadioButton
    Friend WithEvents pnlAdvancedrule As System.Windows.Forms.Panel
    Friend WithEvents rdoAllowInheritance As System.Windows.Forms.RadioButton
    Friend WithEvents rdoBlockInheritance As System.Windows.Forms.RadioButton
    Friend WithEvents pnlDenyInheritance As System.Windows.Forms.Panel
    Friend WithEvents cmdRemoveinherit As System.Windows.Forms.Button
    Friend WithEvents rdoRemoveInheritance As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCopyInheritance As System.Windows.Forms.RadioButton
    Friend WithEvents cmdCopyinherit As System.Windows.Forms.Button
    Friend WithEvents cmdAllowinherit As System.Windows.Forms.Button
    Friend WithEvents chkSelectInheritOnly As System.Windows.Forms.CheckBox
    Friend WithEvents chkSelectExplicitOnly As System.Windows.Forms.CheckBox
    Friend WithEvents btnInfoSelectInheritPermissions As System.Windows.Forms.Button
    Friend WithEvents btnInfoSelectExplicitOnly As System.Windows.Forms.Button
    Friend WithEvents ChkIncludeDescendants As System.Windows.Forms.CheckBox
    Friend WithEvents btnIncludeDescendantsInfo As System.Windows.Forms.Button
    Friend WithEvents lblExample As System.Windows.Forms.Label
    Friend WithEvents grdTargetFolderPath As System.Windows.Forms.DataGridView
    Friend WithEvents lblSourceExample As System.Windows.Forms.Label
    Friend WithEvents grdFolderPath As System.Windows.Forms.DataGridView

    ''' <summary>
    ''' Private Const values are fixed at compile time and cannot be reassigned at run time.
    ''' </summary>
    Private Const _wizardFormKey As String = "NTFSMANAGER-Main-frmCopyPermissionWizard"
    Private Const _reportScopeNote As String = "You can either generate the report across domains by selecting All Domains or for a specific domain"
    ''' <summary>
    ''' A Public Const is copied into any referencing assembly when that assembly is compiled, so
    ''' changing this value requires rebuilding those callers as well.
    ''' </summary>
    Public Const REPORT_ID As String = "Report255"
    ''' <summary>
    ''' Boolean fields start as False whether or not an initializer is written, so the explicit
    ''' False initializers here change nothing at run time.
    ''' </summary>
    Private _isFormReady As Boolean = False
    ''' <summary>
    ''' Short limits this index to the range -32768 to 32767.
    ''' </summary>
    Private _pageIndex As Short
    Private IsEvaluationMode As Boolean
    Private _isValidating As Boolean = False
    Private CollectedShares As Collection
    Private EvaluationLimitWarned As Boolean = False
    Private _isSearching As Boolean = False
    ''' <summary>
    ''' Field initializers run before the rest of the constructor body, so this SearchInfo and the
    ''' other New instances below already exist when InitializeComponent runs.
    ''' </summary>
    Private _searchInfo As New SearchInfo
    ''' <summary>
    ''' With no initializer this field is Nothing until something assigns it, so code must assign or
    ''' null-check it before reading its members.
    ''' </summary>
    Private _permissionManagerInfo As PermissionManagerinfo
    Private _isProcessing As Boolean
    Private _isCancelled As Boolean = False
    Private _originalTaskName As String = String.Empty
    Private _targetFolderPath As String = String.Empty
    Private _sourceFolderName As String = String.Empty
    ''' <summary>
    ''' _pathListView, TargetGrid2, _profileComboBox and the other views declared without New are
    ''' Nothing until assigned. _flagsListView and _accountListView2, by contrast, are created for
    ''' each form instance.
    ''' </summary>
    Private _pathListView As ListView
    Private TargetGrid2 As DataGridView
    Private _flagsListView As New ListView
    Private _accountListView2 As New ListView
    Private _profileComboBox As ComboBox
    Private _importFilePath As String
    Private _checkedItemCount As Integer
    Private _targetFolderCount As Integer
    Private RowIndex As Integer
    Private _selectedColumnIndex As Integer
    Private _accountNameFilter As String
    Private _domainName As String
    Private _rightsText As String
    Private _currentListItem As ListViewItem
    Private _accessRights As FileSystemRights
    Private _explicitCheckCount As Integer
    Private _inheritedCount As Integer
    Private _explicitMatchCount As Integer
    Private _childObjectCount As Integer
    Private _isAdvancedMode As Boolean
    ''' <summary>
    ''' Because the field is declared WithEvents and created in its initializer, handlers with
    ''' Handles clauses on objStatusUpdater are connected as soon as the form instance exists.
    ''' </summary>
    Private WithEvents objStatusUpdater As New ProcessStatusUpdater(False)
    ''' <summary>
    ''' On a Dictionary, Add throws ArgumentException for a key already present, while assigning
    ''' through the indexer overwrites the existing entry.
    ''' </summary>
    Private _errorMessages As New Dictionary(Of Integer, String)
    Private _isTemplateLoaded As Boolean
    ''' <summary>
    ''' With the default comparer these String keys are case-sensitive, so two paths that differ
    ''' only by letter case occupy separate entries in _sourceFolderMap and _targetFolderMap.
    ''' </summary>
    Private _sourceFolderMap As New Dictionary(Of String, String)
    Private _targetFolderMap As New Dictionary(Of String, String)
    Private _isExplicitOnly As Boolean = False
    Private _isInheritOnly As Boolean = False
    Private _isReplaceMode As Boolean
    Private _isDescendantsIncluded As Boolean = False
    Private _domainCount As Integer = 0
    ''' <summary>
    ''' The list starts empty, so counting or looping over it before anything is added yields zero
    ''' items rather than an error.
    ''' </summary>
    Private _accountNames As New List(Of String)
    Private _accountDetailsView As ListView
    Private _sourceInfoView As ListView
    Private _aceTypesList As ListView
    Private _summaryView As ListView
    Private _checkedItemIndex As Integer
    Private _replacedCount As Integer
    Private IsTargetGridMode As Boolean
    ''' <summary>
    ''' Nothing here is the same as leaving the field uninitialized. Code reading _profileShares
    ''' must handle Nothing until a list is assigned.
    ''' </summary>
    Private _profileShares As List(Of ShareDomainWrapper) = Nothing
    Private _folderTreeView As TreeView

    ''' <summary>
    ''' Controls and their Handles wiring exist only after InitializeComponent returns, so any setup
    ''' added here must follow that call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
End Namespace
