' Declares the designer-side half of a wizard form: the controls it exposes as Friend WithEvents
' fields, the private state that the form's code shares between steps, and the disposal of the
' designer's component container. The controls are grouped into panels for folders, account
' selection, multiple-account replacement, permissions, report naming and the report view. The
' fields hold step and index counters, Boolean flags, and the values used to build
' FileSystemAccessRule objects. All of them keep language defaults until other code assigns them.
Imports Pelvera.Windows.Application.UI
Imports System.Security.AccessControl
Imports NTFSSecurityManagementSuiteCommon
Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmReplacePermissionsWizard
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handlers bind through Handles clauses. Assigning a different control to one
    ''' of these fields moves those handlers onto the new instance. Friend access lets any code in
    ''' the same assembly reach the controls.
    ''' </summary>
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents cmdclose As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlFolders As System.Windows.Forms.Panel
    Friend WithEvents chkFiles As System.Windows.Forms.CheckBox
    Friend WithEvents chkApplysubdirs As System.Windows.Forms.CheckBox
    Friend WithEvents cboSavedShareProfiles As System.Windows.Forms.ComboBox
    Friend WithEvents cmdRemove As System.Windows.Forms.Button
    Friend WithEvents AddServer As System.Windows.Forms.Button
    Friend WithEvents pnlAccountSelection As System.Windows.Forms.Panel
    Friend WithEvents txtSpecifyAccountName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmdRemoveAccounts As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmdAdUserAccounts As System.Windows.Forms.Button
    Friend WithEvents pnlPermissions As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' This is a project type, not a standard WinForms tree view, so its events and checkbox
    ''' behaviour come from that class rather than from System.Windows.Forms.TreeView.
    ''' </summary>
    Friend WithEvents trvchkPermissions As NTFSSecurityManagementSuite.Treeviewandcheckbox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents rdobtnDeny As System.Windows.Forms.RadioButton
    Friend WithEvents rdobtnAllow As System.Windows.Forms.RadioButton
    Friend WithEvents chkImmediateDir As System.Windows.Forms.CheckBox
    Friend WithEvents cmboxRightsOption As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents pnlReportName As System.Windows.Forms.Panel
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtReportDecription As System.Windows.Forms.TextBox
    Friend WithEvents txtReportName As System.Windows.Forms.TextBox
    Friend WithEvents pnlShowReport As System.Windows.Forms.Panel
    Friend WithEvents SummaryRichTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents pnlAccountReplaceMultiple As System.Windows.Forms.Panel
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents btnResetmultiple As System.Windows.Forms.Button
    Friend WithEvents btnBrowsemultiple As System.Windows.Forms.Button
    Friend WithEvents cboSavedUserProfilemultiple As System.Windows.Forms.ComboBox
    Friend WithEvents btnRemovemultiple As System.Windows.Forms.Button
    Friend WithEvents btnAddAccountmultiple As System.Windows.Forms.Button
    Friend WithEvents txtAccountmultiple As System.Windows.Forms.TextBox
    Friend WithEvents lvwSelectedAccounts As System.Windows.Forms.ListView
    Friend WithEvents cmdUserAcctinfo As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    ''' <summary>
    ''' A second ToolTip component, separate from ToolTip1. A hint set on one does not appear
    ''' through the other.
    ''' </summary>
    Friend WithEvents info As System.Windows.Forms.ToolTip
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents cmdviewselectedpermissions As System.Windows.Forms.Button
    Friend WithEvents btnviewpermission As System.Windows.Forms.Button
    Friend WithEvents btnSearchPattern As System.Windows.Forms.Button
    Friend WithEvents cmdEditFolderLevels As System.Windows.Forms.Button
    Friend WithEvents trvPermissions As System.Windows.Forms.TreeView
    Friend WithEvents rdobtnnewpermissions As System.Windows.Forms.RadioButton
    Friend WithEvents rdobtnexistpermissions As System.Windows.Forms.RadioButton
    Friend WithEvents btnNewinfo As System.Windows.Forms.Button
    Friend WithEvents btnExistinfo As System.Windows.Forms.Button
    Friend WithEvents ChkReplaceAcc As System.Windows.Forms.CheckBox
    Friend WithEvents lblCopyPermTo As System.Windows.Forms.Label
    Friend WithEvents lblCopyPermfrom As System.Windows.Forms.Label
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents TxtCopyFromAcc As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents grdFolders As System.Windows.Forms.DataGridView
    Friend WithEvents lblExample As System.Windows.Forms.Label
    Friend WithEvents lblExampleAccounts As System.Windows.Forms.Label
    Friend WithEvents grdmultipleSelectedAccounts As System.Windows.Forms.DataGridView

    ''' <summary>
    ''' Const strings are compile-time literals, so they cannot be changed at run time.
    ''' </summary>
    Private Const _mainTitle As String = "NTFSMANAGER-Main-frmReplacePermissionWizard"
    Private Const _reportScopeHint As String = "You can either generate the report across domains by selecting All Domains or for a specific domain"
    ''' <summary>
    ''' The only public constant here. Its value is copied into any referencing assembly when that
    ''' assembly compiles, so a change only reaches those callers after they are rebuilt.
    ''' </summary>
    Public Const REPORT_ID As String = "Report255"
    ''' <summary>
    ''' These counters are Short, so they hold -32768 to 32767. With VB's default overflow checking,
    ''' storing 32768 raises an OverflowException instead of wrapping. All of them start at 0.
    ''' </summary>
    Private _domainIndex As Short
    Private _currentStep As Short
    Private _cachedSelection As Object
    Private _cachedAccountInfo As Object
    Private _isLoadingAccounts As Boolean
    Private _isSearching As Boolean
    Private _folderIndex As Short
    Private _accountIndex As Short
    Private _permissionIndex As Short
    Private _levelIndex As Short
    Private _rowIndex As Short
    Private _selectedIndex As Short
    Private _maxLevel As Short
    Private _isReportVisible As Boolean
    Private _isDirty As Boolean
    Private _isValidated As Boolean
    Private _isBusy As Boolean
    Private Const _shareCategoryKey As String = "shares"
    Private Const _domainControllerKey As String = "dc"
    ''' <summary>
    ''' Declared as Short so it can be compared or assigned to the Short index fields without
    ''' conversion.
    ''' </summary>
    Private Const _defaultSelectionIndex As Short = 1
    Private Const _serverSelectionHint As String = "Select one or more server(s) to enumerate the shared folders and a server to view all the user/group accounts available."
    ''' <summary>
    ''' A Microsoft.VisualBasic.Collection, which is indexed from 1 rather than 0. Item(0) on it
    ''' raises an error.
    ''' </summary>
    Private _pathCollection As Collection
    Private _selectedServer As String
    ''' <summary>
    ''' An enum field defaults to its zero value until assigned.
    ''' </summary>
    Private _currentDomainInfo As NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum
    Private _isServerLoaded As Boolean
    Private _importFilePath As String
    Private _folderName As String
    ''' <summary>
    ''' This field and CurrentRowIndex are named without the leading underscore used elsewhere, and
    ''' CurrentRowIndex is Integer rather than Short. Widening an Integer into the Short counters
    ''' can overflow.
    ''' </summary>
    Private SourceAccountName As String
    Private _domainName As String
    Private _sourcePath As String
    Private _targetPath As String
    Private _sourceAccount As String
    ''' <summary>
    ''' These fields hold the inputs to a FileSystemAccessRule: rights, inheritance, propagation and
    ''' allow or deny. Their defaults are AccessControlType 0 (Allow), InheritanceFlags 0 (None) and
    ''' PropagationFlags 0 (None). So a rule built before they are set grants access that applies to
    ''' the object itself only.
    ''' </summary>
    Private _fileRights As FileSystemRights
    Private _directorySecurity As DirectorySecurity
    ''' <summary>
    ''' FileSystemAccessRule properties are read-only. Changing rights or flags means building a new
    ''' rule and storing it here.
    ''' </summary>
    Private _folderAccessRule As FileSystemAccessRule
    Private _fileSecurity As FileSecurity
    Private _fileAccessRule As FileSystemAccessRule
    Private _accessControlType As AccessControlType
    Private CurrentRowIndex As Integer
    Private _inheritanceFlags As InheritanceFlags
    Private _propagationFlags As PropagationFlags
    Private _reportName As String
    Private _reportPath As String
    Private _reportTitle As String
    Private _isSharesLoaded As Boolean
    Private _isAccountsLoaded As Boolean
    Private _permissionManagerInfo As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo
    Private _isSearchActive As Boolean
    Private Const _sharedFoldersHint As String = "Use the link 'Click here to add shared folder' to add the name of the specific share folders. This will bring up a dialog to input shares in several different ways. After selection, your list of shared folders will be displayed here."
    Private _isEvaluationMode As Boolean
    Private _copyToAccount As String
    Private _accountCount As Integer
    ''' <summary>
    ''' Nothing until code creates the list or dictionary, so reading either one first raises a
    ''' NullReferenceException.
    ''' </summary>
    Private _shareDomains As List(Of ShareDomainWrapper)
    ''' <summary>
    ''' Dictionary keys are unique and compared case-sensitively by default. Calling Add with an
    ''' existing key throws an ArgumentException, while the indexer replaces that key's list.
    ''' </summary>
    Private _collectedAccounts As Dictionary(Of String, List(Of String))
    Private _domainTree As System.Windows.Forms.TreeView

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure the base Dispose runs even if disposing the component container
        ' throws.
        Try
            ' When disposing is False, the call comes from finalization, and managed components
            ' must not be touched. _components stays Nothing unless the designer created a
            ' container.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' The base Form disposes its child controls and window handle here.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
End Namespace
