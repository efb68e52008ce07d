' Declares the controls and private state of a wizard form built on Windows Forms, and releases
' its component container when the form is disposed. The controls are WithEvents fields, so
' handlers bind to them by Handles clauses. Constants hold a settings key, a report identifier and
' help and hint texts. Private fields hold step and page counters, counts, flags, selected names
' and collections, all starting at their type defaults. Dispose is the only method and must reach
' the base form's Dispose.
Imports Pelvera.NTFSManager.Analyser
Imports Pelvera.NTFSAuditor.Collector
Imports Pelvera.NTFSAuditor.Analyser
Imports Pelvera.DirectoryServices
Imports Pelvera.Common
Imports Pelvera.NTFSSuite.DomainScanner
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.Windows.Application

Namespace NTFSSECURITYMANAGEMENTSUITE
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmManagerPowerSearchWizard
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets procedures attach to each control's events with Handles clauses; assigning a
    ''' new control to one of these fields moves those handlers from the old control to the new one,
    ''' and assigning Nothing detaches them.
    ''' </summary>
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents Sep2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents AddServer As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents chkFiles As System.Windows.Forms.CheckBox
    Friend WithEvents pnlPermissions As System.Windows.Forms.Panel
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents chkAllow As System.Windows.Forms.CheckBox
    Friend WithEvents chkDeny As System.Windows.Forms.CheckBox
    Friend WithEvents chkAllowInherited As System.Windows.Forms.CheckBox
    Friend WithEvents chkDenyInherited As System.Windows.Forms.CheckBox
    Friend WithEvents chkExactPerms As System.Windows.Forms.CheckBox
    Friend WithEvents pnlReportName As System.Windows.Forms.Panel
    Friend WithEvents txtReportDecription As System.Windows.Forms.TextBox
    Friend WithEvents txtReportName As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents trvAdvancedPermissions As System.Windows.Forms.TreeView
    Friend WithEvents cboSavedUserProfiiles As System.Windows.Forms.ComboBox
    Friend WithEvents cmdLoadDomainAccounts As System.Windows.Forms.Button
    Friend WithEvents cmdUserAcctInfo As System.Windows.Forms.Button
    Friend WithEvents cmdAdUserAccounts As System.Windows.Forms.Button
    Friend WithEvents txtSpecifyAccountName As System.Windows.Forms.TextBox
    Friend WithEvents cmdLoadLocalAccounts As System.Windows.Forms.Button
    Friend WithEvents cmdRemoveAccounts As System.Windows.Forms.Button
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents trvBasicPermissions As System.Windows.Forms.TreeView
    Friend WithEvents optAdvPermission As System.Windows.Forms.RadioButton
    Friend WithEvents optBasicPermission As System.Windows.Forms.RadioButton
    Friend WithEvents optShowExplicit As System.Windows.Forms.RadioButton
    Friend WithEvents optShowInherited As System.Windows.Forms.RadioButton
    Friend WithEvents optShowBoth As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdRemove As System.Windows.Forms.Button
    Friend WithEvents cmdReset As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblSpecifyAccountName As System.Windows.Forms.Label
    Friend WithEvents info As System.Windows.Forms.ToolTip
    Friend WithEvents cmdShareProfileInfo As System.Windows.Forms.Button
    Friend WithEvents cboSavedShareProfiles As System.Windows.Forms.ComboBox
    Friend WithEvents btnSearchPattern As System.Windows.Forms.Button
    Friend WithEvents lblExample As System.Windows.Forms.Label
    Friend WithEvents grdFolders As System.Windows.Forms.DataGridView
    Friend WithEvents lblExampleSelectedAccounts As System.Windows.Forms.Label
    Friend WithEvents grdSelectedAccounts As System.Windows.Forms.DataGridView

    ''' <summary>
    ''' Being a Const, this key is fixed at compile time and cannot be changed while the form runs.
    ''' </summary>
    Private Const FormSettingsKey As String = "NTFSMANAGER-Main-frmPowerSearchWizard"
    Private Const AllDomainsHelpText As String = "You can either generate the report across domains by selecting All Domains or for a specific domain"
    ''' <summary>
    ''' Public Const lets other code read this identifier through the class name without an
    ''' instance; its value is copied into referencing code at compile time, so changing it requires
    ''' rebuilding that code.
    ''' </summary>
    Public Const REPORT_ID As String = "Report255"

    ''' <summary>
    ''' These counters are Short, so they hold -32768 to 32767; with Visual Basic's default overflow
    ''' checking, adding 1 to 32767 raises an OverflowException rather than wrapping.
    ''' </summary>
    Private _initialStep As Short
    Private _currentStep As Short
    Private _formReady As Boolean
    Private _isInitialized As Boolean
    Private _selectedAccountCount As Short
    Private _pageNumber As Short
    Private _folderCount As Short
    Private _serverCount As Short
    Private _accountCount As Short
    Private _maxLevels As Short
    Private _scanDepth As Short
    ''' <summary>
    ''' Each flag starts as False when the form is created, so code reading it sees False until
    ''' something sets it.
    ''' </summary>
    Private _suppressEvents As Boolean
    Private _isSelectingAll As Boolean
    Private _isDirty As Boolean
    Private _hasReportName As Boolean

    Private Const SharesValue As String = "shares"
    Private Const DomainControllerKey As String = "dc"
    ''' <summary>
    ''' Typed Short so it assigns to _pageNumber without conversion; a fresh page count starts at 1,
    ''' not 0.
    ''' </summary>
    Private Const InitialPageNumber As Short = 1

    Private Const ServerSelectionHint As String = "Select one or more server(s) to enumerate the shared folders and a server to view all the user/group accounts available."
    Private _sharedFolderCollection As Collection
    Private _selectedServer As String
    ''' <summary>
    ''' Until assigned, this holds the enum's zero value, which may not match any named member.
    ''' </summary>
    Private _scanOptions As NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum
    Private _includeInheritedFiles As Boolean
    Private _currentReportPath As String
    ''' <summary>
    ''' WithEvents lets handlers on this form receive the progress dialog controller's events;
    ''' setting the field to Nothing detaches them.
    ''' </summary>
    Private WithEvents mobjProcessingDialog As NtfsSecurityReports.ProgressDialogController

    ''' <summary>
    ''' Starts as Nothing; a dictionary must be assigned before any lookup, or the access throws a
    ''' NullReferenceException.
    ''' </summary>
    Private _accountsByServer As Dictionary(Of String, List(Of String))

    Private _permissionsTree As TreeView

    Private _serverName As String
    Private _shareName As String
    Private _folderName As String
    Private _isAllDomains As Boolean
    Private _isSpecificDomain As Boolean
    Private _reportSelection As BuiltinReportSelectionInfo
    Private _isSearchRunning As Boolean

    Private Const FolderHelpText As String = "Use the link 'Click here to add shared folder' to add the name of the specific share folders. This will bring up a dialog to shares in several different ways. After selecting the list of servers and/or shared folders, click the Edit Options button available for each entry to modify the default properties such as setting folder levels for scanning each folder."
    Private _shareDomains As List(Of NTFSSecurityManagementSuiteCommon.ShareDomainWrapper)

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure the base Dispose still runs if disposing the component container
        ' throws, so the form's own resources are released either way.
        Try
            ' When disposing is False the call comes from finalization, where other managed
            ' objects such as the container may already be finalized and must not be touched; the
            ' Nothing check covers a form whose container was never created.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' Runs in both the disposing and finalizing cases, letting the base form release its
            ' window handle and child controls.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
End Namespace
