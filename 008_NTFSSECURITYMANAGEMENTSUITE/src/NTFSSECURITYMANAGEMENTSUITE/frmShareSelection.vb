' Holds the declaration half of the share-selection form: its designer controls, the state fields
' its event code shares, its constructor and its disposal. Option Explicit On makes the compiler
' reject any variable that is not declared. Each control is a Friend WithEvents field, so handler
' methods in the class can bind to it with Handles clauses. The constructor must run
' InitializeComponent before the form is used, and Dispose releases the designer's component
' container before the base form tears down.
Option Explicit On

Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmShareSelection
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents fields can be rebound at run time; assigning one detaches the old control's
    ''' Handles-bound events and attaches the new one's.
    ''' </summary>
    Friend WithEvents tmrCredentials As System.Windows.Forms.Timer
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents tmrExpand As System.Windows.Forms.Timer
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents btnRefresh1 As System.Windows.Forms.Button
    Friend WithEvents PnlServerShares As System.Windows.Forms.Panel
    Friend WithEvents pnlExpandShares As System.Windows.Forms.Panel
    Friend WithEvents rdoSelectShares As System.Windows.Forms.RadioButton
    Friend WithEvents tvwSharedFolder As System.Windows.Forms.TreeView
    Friend WithEvents rdoAllShares As System.Windows.Forms.RadioButton
    ' Load hides it for the auditor; the designer's panel of that name (DomainPanel) also holds the
    ' server name box the auditor's server option needs, so it stays a panel off the form.
    Friend WithEvents pnlCredentials As New System.Windows.Forms.Panel
    Friend WithEvents cboServerName As System.Windows.Forms.ComboBox
    Friend WithEvents lblServerName As System.Windows.Forms.Label
    Friend WithEvents cboUserName As System.Windows.Forms.ComboBox
    Friend WithEvents chkCurrentUser As System.Windows.Forms.CheckBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents treeShares As System.Windows.Forms.TreeView
    Friend WithEvents btnValidate As System.Windows.Forms.Button
    Friend WithEvents PnlSharesFolderPath As System.Windows.Forms.Panel
    Friend WithEvents grdShares As System.Windows.Forms.DataGridView
    Friend WithEvents lblExample As System.Windows.Forms.Label
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents lblEnterShare As System.Windows.Forms.Label
    Friend WithEvents textFolderPath As System.Windows.Forms.TextBox
    Friend WithEvents PnlScanProfiles As System.Windows.Forms.Panel
    Friend WithEvents tvwScanProfiles As System.Windows.Forms.TreeView
    Friend WithEvents lblAllSharesDescription As System.Windows.Forms.Label
    Friend WithEvents PnlSelectSharesfromDomain As System.Windows.Forms.Panel
    Friend WithEvents btnRefreshDomain As System.Windows.Forms.Button
    Friend WithEvents btnAddDomain As System.Windows.Forms.Button
    Friend WithEvents btnInfoAd As System.Windows.Forms.Button
    Friend WithEvents btnInfoCB As System.Windows.Forms.Button
    Friend WithEvents rdoAD As System.Windows.Forms.RadioButton
    Friend WithEvents rdonet As System.Windows.Forms.RadioButton
    Friend WithEvents chkWorkstations As System.Windows.Forms.CheckBox
    Friend WithEvents chkservers As System.Windows.Forms.CheckBox
    Friend WithEvents chkDC As System.Windows.Forms.CheckBox
    Friend WithEvents tvwsharesDomain As System.Windows.Forms.TreeView
    Friend WithEvents pnlAuditor As System.Windows.Forms.Panel
    Friend WithEvents btnSelectShares As System.Windows.Forms.Button
    Friend WithEvents btnManualShares As System.Windows.Forms.Button
    Friend WithEvents btnNetworkShares As System.Windows.Forms.Button
    Friend WithEvents btnScanProfileShares As System.Windows.Forms.Button
    Friend WithEvents pnlManager As System.Windows.Forms.Panel
    Friend WithEvents cmdManualShares As System.Windows.Forms.Button
    Friend WithEvents cmdNetworkShares As System.Windows.Forms.Button
    Friend WithEvents cmdScanProfiles As System.Windows.Forms.Button
    Friend WithEvents lblTopDescription As System.Windows.Forms.Label
    Friend WithEvents lblSelectShares As System.Windows.Forms.Label
    Friend WithEvents lblManualShares As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents lblScanProfiles As System.Windows.Forms.Label
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents lblDomain As System.Windows.Forms.Label
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdRefresh1 As System.Windows.Forms.Button
    Friend WithEvents cmdRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents ImgChecklist As System.Windows.Forms.ImageList

    ''' <summary>
    ''' This is a per-instance field and is not constant, so any code holding the form can overwrite
    ''' it.
    ''' </summary>
    Public MODULE_NAME As String = "frmShareSelection"
    '///Connection Info
    Public objconnect As ConnectionSelInfo

    ''' <summary>
    ''' Shared, so one value serves every instance of the form, and a change made through one form
    ''' is seen by all the others.
    ''' </summary>
    Public Shared blnNotEnumerateShare As Boolean

    '//Report Info
    Public gobjReportInfo As NTFSSecurityManagementSuiteCommon.SearchInfo
    ''' <summary>
    ''' The Collection type is Visual Basic's one-based collection, so the first item is at index 1
    ''' and not 0.
    ''' </summary>
    Public colSharedFoldersInfo As Collection

    Public blnLocal As Boolean

    ''' <summary>
    ''' This list is created with the form and starts empty. lstSelectedShares below stays Nothing
    ''' until something assigns it, so reading it first needs a null check.
    ''' </summary>
    Public mHostShareInfo As New List(Of HostShareInfo)
    Public lstSelectedShares As List(Of HostShareInfo)

    ''' <summary>
    ''' These private flags and references hold state across separate event handlers. Every Boolean
    ''' starts False and every object reference starts Nothing when the form is constructed.
    ''' </summary>
    Private _dataHandler As NTFSAuditorManager.DataHandler
    Private _isRefreshing As Boolean
    Private _isLoading As Boolean
    Private _foundChildren As Boolean
    Private _currentNode As TreeNode
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so string operations on it work before any
    ''' path is set.
    ''' </summary>
    Private _currentPath As String = String.Empty
    Private _currentFolderName As String
    ''' <summary>
    ''' Created with the form, so adding to or clearing it never meets Nothing.
    ''' </summary>
    Private _checkedNodes As New List(Of TreeNode)
    Private _ignoreKeyboardSelection As Boolean
    Private _beforeCheckFlag As Boolean
    Private _afterExpandFlag As Boolean
    Private _scanDepth As Short
    Private _checkClickPending As Boolean
    Private _expandClickPending As Boolean
    Private _isValidated As Boolean
    Private _isDomainLoaded As Boolean
    Private _currentSharedFolder As NTFSSecurityManagementSuiteCommon.SharedFolderInfo
    ''' <summary>
    ''' The status updater is built with False as the form's fields initialise, before the
    ''' constructor body runs. Because it is a WithEvents field, its events can be handled with
    ''' Handles clauses.
    ''' </summary>
    Private WithEvents Updater As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(False)
    Private _isAdding As Boolean
    Private _selectedPaths As List(Of String)
    Private _selectedShareProfile As NTFSSuiteDomainScanner.ShareProfileInfo
    Private _selectedScanProfile As NTFSSuiteDomainScanner.ScanProfile

    ''' <summary>
    ''' These public credential strings start empty, not Nothing. Empty therefore means nothing has
    ''' been entered, and length checks are safe.
    ''' </summary>
    Public strUserName As String = String.Empty
    Public strPassword As String = String.Empty

    Private _isCurrentUser As Boolean
    ''' <summary>
    ''' These private domain credentials also start as empty strings and stay separate from the
    ''' public pair above.
    ''' </summary>
    Private DomainUserName As String = ""
    Private DomainPassword As String = ""
    Private _isDomainSelected As Boolean
    Private _isAuditing As Boolean
    Private _isManualEntry As Boolean
    Private _connectionEstablished As Boolean
    Private _connectionEstablished2 As Boolean
    Private _isPanelExpanding As Boolean

    ''' <summary>
    ''' Run InitializeComponent first. Any setup added here must come after it, so that the control
    ''' fields are assigned before they are used.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The debugger treats this member as non-user code and steps over it when Just My Code is on.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' A disposing value of False means finalizer cleanup, so managed components are left
            ' alone. A Nothing container means there is nothing to release.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' The Finally block makes the base form dispose even if releasing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
End Namespace
