' Declares a permissions-editing form: its controls, its state fields and the native imports it
' relies on. The controls form a nest of split containers, panels and table layouts. These hold a
' server and share tree, account grids, and basic and advanced permission grids. Each permission
' grid pairs allow and deny image columns with matching text tag columns. Every control field is
' declared without an initializer, so it stays Nothing until the constructor's InitializeComponent
' call assigns it. Dispose releases the designer component container before the base form tears
' itself down.
Imports NTFSSuiteDomainScanner
Imports System.Runtime.InteropServices
Imports System.Security.Principal


Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmPermissionsModifier
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes MyBase.Dispose run even if disposing the component container
        ' throws, so the form's window handle and base resources are still released.
        Try
            ' Components are disposed only when disposing is True, meaning an explicit Dispose
            ' call. On the finalizer path other managed objects may already be gone and must not
            ' be touched. The Nothing check covers a form whose designer never created a
            ' container.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' The base call must come last so the container's components are released while the
            ' form they belong to still exists.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The WithEvents control fields start as Nothing. Any event handlers bound through Handles
    ''' clauses attach only once InitializeComponent assigns each field.
    ''' </summary>
    Friend WithEvents ImgChecklist As System.Windows.Forms.ImageList
    Friend WithEvents pnlModifier As System.Windows.Forms.Panel
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents PnlDirectory As System.Windows.Forms.Panel
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainer5 As System.Windows.Forms.SplitContainer
    Friend WithEvents PnlAllpermissions As System.Windows.Forms.Panel
    Friend WithEvents PnlBasicpermissions As System.Windows.Forms.Panel
    Friend WithEvents grdBasicpermission As System.Windows.Forms.DataGridView
    Friend WithEvents PnlAdvancedPermission As System.Windows.Forms.Panel
    Friend WithEvents SplitContainer3 As System.Windows.Forms.SplitContainer
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents chkImmediateDir As System.Windows.Forms.CheckBox
    Friend WithEvents PnlExtraPermission As System.Windows.Forms.Panel
    ''' <summary>
    ''' These four image columns carry generic designer names, unlike the named Allow, Deny,
    ''' BasicAllow and BasicDeny columns further down.
    ''' </summary>
    Friend WithEvents DataGridViewImageColumn1 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents DataGridViewImageColumn2 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents DataGridViewImageColumn3 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents DataGridViewImageColumn4 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents Basicpermissiontext As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' BasicAllow and BasicDeny are image columns, while BasicAllowTag and BasicDenyTag are text
    ''' columns of the same grid. Each image cell can therefore be paired with a text value in the
    ''' same row.
    ''' </summary>
    Friend WithEvents BasicAllow As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents BasicDeny As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents BasicAllowTag As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents BasicDenyTag As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents tvwEnterprise As System.Windows.Forms.TreeView
    Friend WithEvents FolderBrowserDialog2 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents SplitContainer8 As System.Windows.Forms.SplitContainer
    Friend WithEvents btnBasicCancel As System.Windows.Forms.Button
    Friend WithEvents btnUpdateBasic As System.Windows.Forms.Button
    Friend WithEvents PnlBasiccontrol As System.Windows.Forms.Panel
    Friend WithEvents mnuContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmdAddDomain As System.Windows.Forms.Button
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents PnlAllAccounts As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents SplitContainer6 As System.Windows.Forms.SplitContainer
    Friend WithEvents grdBasicAccounts As System.Windows.Forms.DataGridView
    Friend WithEvents PnlAdvancedAccounts As System.Windows.Forms.Panel
    Friend WithEvents grdAdvancedAccounts As System.Windows.Forms.DataGridView
    Friend WithEvents pnlAdvancedAccountlbl As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents chkAllowinheritance As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnGrantcall As System.Windows.Forms.Button
    Friend WithEvents btnRefreshDomain As System.Windows.Forms.Button
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdAddDomains As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents grdAdvancedpermissions As System.Windows.Forms.DataGridView
    ''' <summary>
    ''' Columns of the advanced permission grid follow the basic grid's pattern: a text label, allow
    ''' and deny images, and their text tags. Two further text columns, Basic and IndexValue, are
    ''' added on top.
    ''' </summary>
    Friend WithEvents PermissionText As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Allow As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents Deny As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents AllowTag As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DenyTag As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Basic As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents IndexValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblOwnerName As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    ''' <summary>
    ''' Text columns for an account grid: account name, ACE type, inheritance type, an index and a
    ''' SID value, all stored as text in each row.
    ''' </summary>
    Friend WithEvents AccountColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ACEType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents InheritenceType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents IndexBasic As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Sidvalue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pnlAddServer As System.Windows.Forms.Panel
    Friend WithEvents tabFileServer As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents txtServerName As System.Windows.Forms.TextBox
    Friend WithEvents btnAddServer As System.Windows.Forms.Button
    Friend WithEvents lblServerName As System.Windows.Forms.Label
    Friend WithEvents cboUserName As System.Windows.Forms.ComboBox
    Friend WithEvents chkCurrentUser As System.Windows.Forms.CheckBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents btnDomainServer As System.Windows.Forms.Button
    Friend WithEvents tvwShares As System.Windows.Forms.TreeView
    Friend WithEvents chkADWorkstations As System.Windows.Forms.CheckBox
    Friend WithEvents chkADServers As System.Windows.Forms.CheckBox
    Friend WithEvents chkADDomainControllers As System.Windows.Forms.CheckBox
    Friend WithEvents btnAddDomains As System.Windows.Forms.Button
    Friend WithEvents btnAD As System.Windows.Forms.Button
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents optAD As System.Windows.Forms.RadioButton
    Friend WithEvents optNetBrowser As System.Windows.Forms.RadioButton
    Friend WithEvents pbHideOFF As System.Windows.Forms.PictureBox
    Friend WithEvents pbClose As System.Windows.Forms.PictureBox
    Friend WithEvents pbHideON As System.Windows.Forms.PictureBox
    Friend WithEvents tbAction As System.Windows.Forms.ToolStrip
    Friend WithEvents tlpShowActionFrame As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents tvwTools As System.Windows.Forms.ToolStrip
    Friend WithEvents btunRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents TableLayoutPanel5 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanel6 As System.Windows.Forms.TableLayoutPanel
    ''' <summary>
    ''' LineShape1 is drawn through a ShapeContainer from the Visual Basic PowerPacks library, so
    ''' that assembly must be referenced for the form to build.
    ''' </summary>
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape

#Region "Declarations"

    ''' <summary>
    ''' A public constant, readable from outside the class without an instance.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSManager-Main-frmPermissionsModifier"

    Private _isLoadingShares As Boolean
    Private _ignoreKeyboardInput As Boolean
    Private _ignoreNextCheck As Boolean

    Private _checkSuppressed As Boolean

    Private _isSorted As Boolean
    Private _checkedCount As Short
    Private _isEnumerating As Boolean
    Private _isValidated As Boolean

    Private _isGranted As Boolean
    Private _isInherited As Boolean
    Private _isLoaded As Boolean = False
    Private _isRefreshing As Boolean = False
    Private _isSearching As Boolean = False
    ''' <summary>
    ''' These lists are created with the form, so they start empty rather than Nothing and can be
    ''' added to without a prior check.
    ''' </summary>
    Dim _domainNames As New List(Of String)
    Dim _shareNames As New List(Of String)
    Dim _accountNames As New List(Of String)
    Dim _accessLabels As New List(Of String)
    Dim _separatedRights As New List(Of String)

    Private _workerThread As System.Threading.Thread

    ''' <summary>
    ''' Shared, so one value is seen by every instance of this form and persists across instances
    ''' for the life of the application domain.
    ''' </summary>
    Public Shared blnNotEnumerateShare As Boolean

    Private _shareProfile As ShareProfileInfo

    ''' <summary>
    ''' Keyed by Short, so lookups must use a Short key; an Integer argument widens only where the
    ''' compiler converts it implicitly.
    ''' </summary>
    Dim _aceTypeNames As New Dictionary(Of Short, String)

    Private _selectedItem As Object = Nothing
    Private _lastSelection As Object = Nothing

    Private _selectedDomain As String = Nothing
    Private _currentNode As TreeNode

    Private _currentPath As String = String.Empty
    Private _sharePath As String = String.Empty
    Private _ownerName As String = String.Empty
    Private _accountFilter As String = String.Empty
    Private _searchText As String = String.Empty
    ''' <summary>
    ''' Created with the form and declared WithEvents, so a handler with a matching Handles clause
    ''' receives its events; the constructor argument is False.
    ''' </summary>
    Private WithEvents statusupdater As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(False)
    Private _translatedAccountName As String = String.Empty
    Private _translatedDomainName As String = String.Empty
    Private _currentAccount As String = String.Empty
    Private _lastError As String
    Private _domainName As String
    Private _rootPath As String
    Private _contextTag As Object = Nothing
    Private _resultText As String = String.Empty
    ''' <summary>
    ''' Defaults to a comma but is a variable, so a different separator can be set at runtime.
    ''' </summary>
    Private _listSeparator As String = ","
    Private _isCancelled As Boolean = False

    Public Const NO_REPORT As String = "No saved search(s) found. "
    ''' <summary>
    ''' The registry path of the Windows Uninstall key under the local software hive, where
    ''' installed programs are listed.
    ''' </summary>
    Public Const DEFAULT_REGISTRY_PATH As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"
    Private _exportFolder As String = String.Empty
    Private _extraText As String = String.Empty
    Dim _selectedIndexes As New List(Of Integer)
    Dim _groupNames As New List(Of String)

    Private _groupFilter As String = String.Empty
    Private _sidText As String
    Private _ownerSid As SecurityIdentifier
    Private _selectedRowIndex As Integer
    ''' <summary>
    ''' Both dictionaries use Integer keys, so two dictionaries can share one key and hold a name
    ''' and a tag for it.
    ''' </summary>
    Private _permissionNames As New Dictionary(Of Integer, String)
    Private _permissionTags As New Dictionary(Of Integer, String)
    Private _rowCount As Integer
    Private _reportFolder As String
    Private _isExporting As Boolean

    ''' <summary>
    ''' ConvertSidToStringSid writes into ptrSid a pointer to a string buffer allocated by the
    ''' system, which the caller must release with LocalFree. The Boolean result is False on
    ''' failure, and SetLastError lets Marshal.GetLastWin32Error report why.
    ''' </summary>
    <DllImport("advapi32.dll", SetLastError:=True, CharSet:=CharSet.Auto)> Public Shared Function ConvertSidToStringSid(ByVal pSID As IntPtr, ByRef ptrSid As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' LookupAccountName passes cbSid and cbDomainName ByRef so the API can report the buffer sizes
    ''' it needs. A first call with too small a buffer fails and returns those sizes for a second
    ''' call.
    ''' </summary>
    Private Declare Auto Function LookupAccountName Lib "advapi32.dll" (ByVal systemName As String, ByVal accountName As String, ByVal sid As IntPtr, ByRef cbSid As Integer, ByVal domainName As String, ByRef cbDomainName As Integer, ByRef use As Integer) As Boolean

    ''' <summary>
    ''' This import is bound to the ANSI export LookupAccountSidA and takes the SID as a byte array,
    ''' so its strings are marshalled as ANSI text, unlike the Auto imports around it.
    ''' </summary>
    Public Declare Ansi Function LookupAccountSid Lib "advapi32.dll" Alias "LookupAccountSidA" (ByVal systemName As String, ByVal psid() As Byte, ByVal accountName As String, ByRef cbAccount As _
    Integer, ByVal domainName As String, ByRef cbDomainName As Integer, ByRef use As Integer) _
    As Boolean

    ''' <summary>
    ''' WNetAddConnection3 returns a Win32 error code rather than a Boolean: zero means the
    ''' connection was made, and any other value is the failure code.
    ''' </summary>
    Private Declare Auto Function WNetAddConnection3 Lib "mpr.dll" (ByVal hwndOwner As System.IntPtr, <MarshalAs(UnmanagedType.Struct)> ByRef netResource As NETRESOURCE, ByVal password As String, ByVal userName As String, ByVal flags As Integer) As Integer

    ''' <summary>
    ''' WNetCancelConnection2 also returns a Win32 error code, with zero on success. With force True
    ''' it drops the connection even when files on it are still open.
    ''' </summary>
    Private Declare Auto Function WNetCancelConnection2 Lib "mpr.dll" (ByVal name As String, ByVal flags As Integer, ByVal force As Boolean) As Integer

    Dim _excludedAccounts As New List(Of String)

    ''' <summary>
    ''' A public integer constant with the value 25.
    ''' </summary>
    Public Const EvalRestrictionvalue As Integer = 25

    Private _isDirty As Boolean

    ''' <summary>
    ''' Private integer constants: three levels (1, 8 and 16) and two states (1 and 0), fixed at
    ''' compile time.
    ''' </summary>
    Private Const LevelLow As Integer = 1
    Private Const LevelMid As Integer = 8
    Private Const LevelHigh As Integer = 16
    Private Const StateActive As Integer = 1
    Private Const StateNone As Integer = 0

    ''' <summary>
    ''' These fields are typed by enums from the common library, so they hold only that enum's
    ''' members and start at the enum's zero value.
    ''' </summary>
    Private _shareRecord As NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum
    Private _shareLabel As String
    Private _profileRecord As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum

#End Region 'Declarations

#Region "Constructors"

    ''' <summary>
    ''' This public WithEvents field is created by its initializer as part of construction, before
    ''' the constructor body calls InitializeComponent. Event handlers bound to it through Handles
    ''' clauses are therefore attached from the start.
    ''' </summary>
    Public WithEvents BRSelectionInfoObject As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo = New NTFSSecurityManagementSuiteCommon.PermissionManagerinfo

    ''' <summary>
    ''' InitializeComponent must run first: until it does, every control field is Nothing and
    ''' touching one would throw.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

#End Region 'Constructors

#Region "Public Variables"

    Public objconnect As ConnectionSelInfo

    ''' <summary>
    ''' A second ProcessStatusUpdater, separate from statusupdater and also declared WithEvents, so
    ''' each can raise events to its own handlers.
    ''' </summary>
    Private WithEvents Updater As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(False)

    ''' <summary>
    ''' Created with the form, so callers can read or set its properties without first checking for
    ''' Nothing.
    ''' </summary>
    Public gobjReportInfo As New NTFSSecurityManagementSuiteCommon.SearchInfo

    ''' <summary>
    ''' A Visual Basic Collection, which indexes its items from 1. It has no initializer, so it is
    ''' Nothing until assigned.
    ''' </summary>
    Public colSharedFoldersInfo As Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' A connection flag and name that start as False and empty, so a fresh form reports no
    ''' connection.
    ''' </summary>
    Private _isConnected As Boolean = False
    Private _connectionName As String = String.Empty
    Private _accountSid As String = String.Empty
    Private _isPrivileged As Boolean = False

    ''' <summary>
    ''' Has no initializer, so it starts as False.
    ''' </summary>
    Private _actionPaneVisible As Boolean

#End Region 'Public Variables

End Class
End Namespace
