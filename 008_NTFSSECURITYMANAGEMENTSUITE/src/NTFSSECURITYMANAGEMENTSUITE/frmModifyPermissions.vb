' Declares a Windows Forms window's controls, the working state its handlers share, a set of
' constants, and Win32 imports for account-name and SID lookup and for opening and closing network
' connections. Field initializers run before the constructor body, so the lists, dictionaries, the
' report object and both status updaters already exist when InitializeComponent builds the
' controls. Every control field is declared WithEvents, so handlers in the class can attach to it
' with Handles clauses. Dispose releases the component container and then always hands off to the
' base form.
Imports System.Runtime.InteropServices
Imports System.Security.Principal

Namespace NTFSSECURITYMANAGEMENTSUITE
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmModifyPermissions
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Control fields that the designer fills in; because they are WithEvents, assigning a new
    ''' object to one of them moves any Handles bindings from the old object to the new one.
    ''' </summary>
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents imgChecklist As System.Windows.Forms.ImageList
    Friend WithEvents pnlModifier As System.Windows.Forms.Panel
    Friend WithEvents splitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents pnlDirectory As System.Windows.Forms.Panel
    Friend WithEvents splitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents splitContainer5 As System.Windows.Forms.SplitContainer
    Friend WithEvents PnlAllpermissions As System.Windows.Forms.Panel
    Friend WithEvents pnlBasicPermissions As System.Windows.Forms.Panel
    Friend WithEvents grdBasicPermission As System.Windows.Forms.DataGridView
    Friend WithEvents pnlAdvancedPermission As System.Windows.Forms.Panel
    Friend WithEvents splitContainer3 As System.Windows.Forms.SplitContainer
    Friend WithEvents lblApplyOnto As System.Windows.Forms.Label
    Friend WithEvents chkImmediateDir As System.Windows.Forms.CheckBox
    Friend WithEvents pnlExtraPermission As System.Windows.Forms.Panel
    Friend WithEvents dataGridViewImageColumn1 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents dataGridViewImageColumn2 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents dataGridViewImageColumn3 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents dataGridViewImageColumn4 As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents basicPermissionTextColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents basicAllowColumn As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents basicDenyColumn As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents basicAllowTagColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents basicDenyTagColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents tvwEnterprise As System.Windows.Forms.TreeView
    Friend WithEvents folderBrowserDialog2 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents splitContainer8 As System.Windows.Forms.SplitContainer
    Friend WithEvents btnBasicCancel As System.Windows.Forms.Button
    Friend WithEvents btnUpdateBasic As System.Windows.Forms.Button
    Friend WithEvents pnlBasicControl As System.Windows.Forms.Panel
    Friend WithEvents mnuContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmdAddDomain As System.Windows.Forms.Button
    Friend WithEvents tableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tableLayoutPanel4 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents label9 As System.Windows.Forms.Label
    Friend WithEvents pnlAllAccounts As System.Windows.Forms.Panel
    Friend WithEvents panel3 As System.Windows.Forms.Panel
    Friend WithEvents tableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents label4 As System.Windows.Forms.Label
    Friend WithEvents splitContainer6 As System.Windows.Forms.SplitContainer
    Friend WithEvents grdBasicAccounts As System.Windows.Forms.DataGridView
    Friend WithEvents pnlAdvancedAccounts As System.Windows.Forms.Panel
    Friend WithEvents grdAdvancedAccounts As System.Windows.Forms.DataGridView
    Friend WithEvents pnlAdvancedAccountLabel As System.Windows.Forms.Panel
    Friend WithEvents label2 As System.Windows.Forms.Label
    Friend WithEvents chkAllowInheritance As System.Windows.Forms.CheckBox
    Friend WithEvents btnRemoveAccount As System.Windows.Forms.Button
    Friend WithEvents tableLayoutPanel5 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents toolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents tableLayoutPanel6 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnGrantCall As System.Windows.Forms.Button
    Friend WithEvents btnRefreshDomain As System.Windows.Forms.Button
    Friend WithEvents toolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents tbrTools2 As System.Windows.Forms.ToolStrip
    Friend WithEvents addDomainsButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents refreshButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdAddDomains As System.Windows.Forms.ToolStripButton
    Friend WithEvents toolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents grdAdvancedPermissions As System.Windows.Forms.DataGridView
    Friend WithEvents permissionTextColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents allowColumn As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents denyColumn As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents allowTagColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents denyTagColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents basicColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents indexValueColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pnlBasicAccOption As System.Windows.Forms.Panel
    Friend WithEvents TableLayoutPanel7 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnAddAdvanceAccount As System.Windows.Forms.Button
    Friend WithEvents btnRemoveAdvanceAccount As System.Windows.Forms.Button
    Friend WithEvents btnAddBasicAccount As System.Windows.Forms.Button
    Friend WithEvents panel2 As System.Windows.Forms.Panel
    Friend WithEvents panel1 As System.Windows.Forms.Panel
    Friend WithEvents TableLayoutPanel8 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmboxRightsOption2 As System.Windows.Forms.ComboBox
    Friend WithEvents btnReplace As System.Windows.Forms.Button
    Friend WithEvents btnReplaceAdvance As System.Windows.Forms.Button
    Friend WithEvents lblOwnerName As System.Windows.Forms.Label
    ''' <summary>
    ''' ShapeContainer and LineShape come from the Visual Basic Power Packs library, so the project
    ''' needs that assembly referenced for these two fields to compile.
    ''' </summary>
    Friend WithEvents shapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents lineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents accountColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents aceTypeColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents inheritanceTypeColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents indexBasicColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents sidColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents actionToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents showActionFrameButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents addServerPanel As System.Windows.Forms.Panel
    Friend WithEvents fraStandardAction2 As System.Windows.Forms.Panel
    Friend WithEvents tabFileServer As System.Windows.Forms.TabControl
    Friend WithEvents manualServerTab As System.Windows.Forms.TabPage
    Friend WithEvents serverNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents addServerButton As System.Windows.Forms.Button
    Friend WithEvents lblServerName As System.Windows.Forms.Label
    Friend WithEvents cboUserName As System.Windows.Forms.ComboBox
    Friend WithEvents chkCurrentUser As System.Windows.Forms.CheckBox
    Friend WithEvents passwordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents browseTab As System.Windows.Forms.TabPage
    Friend WithEvents toolsTreeStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents btnRefreshTool As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnDomainServer As System.Windows.Forms.Button
    Friend WithEvents sharesTreeView As System.Windows.Forms.TreeView
    Friend WithEvents adWorkstationsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents adServersCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents adDomainControllersCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents addDomainsButton As System.Windows.Forms.Button
    Friend WithEvents adButton As System.Windows.Forms.Button
    Friend WithEvents browseButton As System.Windows.Forms.Button
    Friend WithEvents adOptionButton As System.Windows.Forms.RadioButton
    Friend WithEvents netBrowserOptionButton As System.Windows.Forms.RadioButton
    Friend WithEvents hideOffPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents actionTitlePanel As System.Windows.Forms.Panel
    Friend WithEvents closePictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents actionTitleLabel As System.Windows.Forms.Label
    Friend WithEvents hideOnPictureBox As System.Windows.Forms.PictureBox

    ''' <summary>
    ''' Name of the Module
    ''' </summary>
    ''' <remarks></remarks>
    Public Const MODULE_NAME As String = "NTFSManager-Main-frmPermissionsModifier"

    ''' <summary>
    ''' Fields given no initializer start at their type's default: False for Boolean, 0 for numbers,
    ''' and Nothing for strings and objects.
    ''' </summary>
    Private _isLoading As Boolean = False
    Private _isBasicAccountSelected As Boolean = False
    Private _isDirty As Boolean = False
    Private _permissionManagerInfo As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo
    Private _basicPermissionNames As New List(Of String)
    Private _advancedPermissionNames As New List(Of String)
    Private _allowPermissions As New List(Of String)
    Private _basicPermissions As New List(Of String)
    Private _addedAccounts As New List(Of String)
    Private _newPermissions As String = Nothing
    Private _oldPermissions As String = Nothing
    Private _workerThread As System.Threading.Thread
    ''' <summary>
    ''' Keys are Short; Dictionary.Add throws ArgumentException on a duplicate key, so code that
    ''' refills this map must clear it first or assign through the indexer.
    ''' </summary>
    Private _shortKeyNames As New Dictionary(Of Short, String)
    Private _selectedNode As Object = Nothing
    Private _selectedTag As Object = Nothing
    Private _importFilePath As String = Nothing
    Private ParentNode As TreeNode
    Private UncPath As String = String.Empty
    Private _savedProfileName As String = String.Empty
    Private _nodeText As String = String.Empty
    Private _password As String = String.Empty
    Private _selectedNodePath As String = String.Empty

    ''' <summary>
    ''' for populate the permission in the status updater
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents statusupdater As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(False)

    ''' <summary>
    ''' No initializer, so this is Nothing until assigned; any Handles clauses for its events only
    ''' take effect once an object is stored here.
    ''' </summary>
    Friend WithEvents processingDialog As NtfsSecurityReports.ProgressDialogController

    ''' <summary>
    ''' Works like processingDialog: Nothing until set, and handlers attach when a value is
    ''' assigned.
    ''' </summary>
    Friend WithEvents updateDialog As NtfsSecurityReports.ProgressDialogController

    ''' <summary>
    ''' Declares an object for the Updater.
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents Updater As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(False)

    Private _accountName As String = String.Empty
    Private _accountSid As String = String.Empty
    Private SelectedUncPath As String = String.Empty
    ''' <summary>
    ''' Unlike the fields above, these strings are Nothing rather than empty; VB's = treats Nothing
    ''' and "" as equal, but calling a member such as Length on them throws until they are assigned.
    ''' </summary>
    Private _searchText As String
    Private _shareName As String
    Private _shareRemark As String
    Private _lastSelection As Object = Nothing
    Private _permissionFilter As String = String.Empty
    ''' <summary>
    ''' Starts as a comma so any joining or splitting that uses this field has a separator before
    ''' anything changes it.
    ''' </summary>
    Private _listSeparator As String = ","
    ''' <summary>
    ''' Shared, so one value is seen by every instance of the form and can be read or set without an
    ''' instance; it starts False.
    ''' </summary>
    Public Shared blnNotEnumerateShare As Boolean
    Private _shareProfile As NTFSSuiteDomainScanner.ShareProfileInfo
    Private _evalLimitWarned As Boolean = False
    ''' <summary>
    ''' Public Const values are copied into any assembly that reads them when that assembly
    ''' compiles, so changing this text or the path below only reaches callers that are rebuilt.
    ''' </summary>
    Public Const NO_REPORT As String = "No saved search(s) found. "
    ''' <summary>
    ''' The path names no hive, so whoever uses it must open it beneath a root key such as
    ''' LocalMachine.
    ''' </summary>
    Public Const DEFAULT_REGISTRY_PATH As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"
    Private _lastSearchText As String = String.Empty
    Private _isPowerExport As String = String.Empty
    Private _selectedIndexes As New List(Of Integer)
    Private _selectedAccountNames As New List(Of String)
    Private LastSelectedPath As String = String.Empty
    Private _currentAccount As String
    ''' <summary>
    ''' Nothing until assigned, so code reading it must handle the unset case.
    ''' </summary>
    Private _ownerSid As SecurityIdentifier
    Private _selectedIndex As Integer
    ''' <summary>
    ''' Both maps are keyed by Integer and start empty; as with the Short map, Add on an existing
    ''' key throws.
    ''' </summary>
    Private _intNameMap As New Dictionary(Of Integer, String)
    Private _secondIntNameMap As New Dictionary(Of Integer, String)
    Private _listItemCounter As Integer
    Private _currentFilter As String
    Private _errorFree As Boolean
    Private _errorDescriptions As New List(Of String)
    Private _isEvalVersion As Boolean

    ''' <summary>
    ''' Compile-time constant of 25; referencing assemblies keep the value they were built with.
    ''' </summary>
    Public Const EvalRestrictionvalue As Integer = 25

    Public objconnect As ConnectionSelInfo

    ''' <summary>
    ''' The three access flags are separate powers of two, so they combine with Or and are tested
    ''' with And; for example, 1 Or 16 gives 17, 17 And 16 gives 16 (set), and 17 And 8 gives 0
    ''' (clear).
    ''' </summary>
    Private Const _basicAccessFlag As Integer = 1
    Private Const _advancedAccessFlag As Integer = 8
    Private Const _extraAccessFlag As Integer = 16
    ''' <summary>
    ''' Mode values 1 and 0, so a non-zero test tells the default mode apart from the no-access
    ''' mode.
    ''' </summary>
    Private Const _defaultAccessMode As Integer = 1
    Private Const _noAccessMode As Integer = 0

    Private _isEnumerating As Boolean
    Private _checkToggleGuard As Boolean
    Private _expansionComplete As Boolean
    Private _expandedFlag As Boolean
    Private _isCancelled As Boolean
    ''' <summary>
    ''' Short tops out at 32767; with VB's default overflow checking, counting past that throws
    ''' OverflowException.
    ''' </summary>
    Private _checkedCount As Short
    Private _isReplacing As Boolean
    Private _isAddingServer As Boolean

    Public gobjReportInfo As New NTFSSecurityManagementSuiteCommon.SearchInfo()

    Private _isLoadingShares As Boolean
    Private _isLoadingAccounts As Boolean
    Private _shareProfile2 As NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum
    Private _lastServerName As String
    Private _sharePermissionProfile As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum

    '''<summary>
    ''' Stores the path of the focused node
    ''' </summary>
    ''' <remarks></remarks>
    Public colSharedFoldersInfo As Collection

    Private _isAdvancedShown As Boolean = False
    Private _lastDomainName As String = String.Empty
    Private _lastShareName As String = String.Empty
    Private _isFormReady As Boolean = False
    Private _isActionPaneVisible As Boolean

    ''' <summary>
    ''' On success ptrSid points to a string the system allocates, which must be read with
    ''' Marshal.PtrToStringAuto and released with LocalFree; a False return leaves it unset.
    ''' </summary>
    Public Declare Auto Function ConvertSidToStringSid Lib "advapi32.dll" (ByVal pSID As IntPtr, ByRef ptrSid As IntPtr) As Boolean

    ''' <summary>
    ''' Uses the usual two-call pattern: a first call with zero sizes fails but reports the needed
    ''' byte count in cbSid and the character count in cchReferencedDomainName, then the caller
    ''' allocates those sizes and calls again; peUse receives the account type.
    ''' </summary>
    Private Declare Auto Function LookupAccountName Lib "advapi32.dll" (ByVal lpSystemName As String, ByVal lpAccountName As String, ByVal Sid As IntPtr, ByRef cbSid As Integer, ByVal ReferencedDomainName As String, ByRef cchReferencedDomainName As Integer, ByRef peUse As Integer) As Boolean

    ''' <summary>
    ''' Bound to the ANSI entry point, so the names travel as ANSI text and psid is the SID in
    ''' binary form; the caller passes buffer sizes in and reads the lengths written back.
    ''' </summary>
    Public Declare Ansi Function LookupAccountSid Lib "advapi32.dll" Alias "LookupAccountSidA" ( _
        ByVal systemName As String, _
        ByVal psid() As Byte, _
        ByVal accountName As String, _
        ByRef cbAccount As Integer, _
        ByVal domainName As String, _
        ByRef cbDomainName As Integer, _
        ByRef use As Integer) As Boolean

    ''' <summary>
    ''' Returns a Win32 error code where 0 means success; passing Nothing for the user name and
    ''' password makes the connection use the current logon's credentials.
    ''' </summary>
    Private Declare Auto Function WNetAddConnection3 Lib "mpr.dll" (ByVal hWndOwner As IntPtr, <MarshalAs(UnmanagedType.Struct)> ByRef lpNetResource As NetResource, ByVal lpPassword As String, ByVal lpUserName As String, ByVal dwFlags As Integer) As Integer

    ''' <summary>
    ''' Also returns 0 on success; lpName may be a local device or a remote name, and fForce set to
    ''' True drops the connection even while files on it are open.
    ''' </summary>
    Private Declare Auto Function WNetCancelConnection2 Lib "mpr.dll" (ByVal lpName As String, ByVal dwFlags As Integer, ByVal fForce As Boolean) As Integer

    ''' <summary>
    ''' InitializeComponent must run before any code touches the control fields, which stay Nothing
    ''' until then.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally ensures the base form is disposed even if releasing the container throws.
        Try
            ' The container is released only when disposing is True, meaning an explicit Dispose
            ' call; during finalization the managed objects it holds may already have been
            ' finalized.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
End Namespace
