' Declares the controls, hint texts and state fields of a Windows Forms dialog whose inputs cover
' file servers, domain shares, Active Directory computer types, a network browser and scan
' profiles. Every control field is declared WithEvents, so handlers in the partial class can bind
' to it with a Handles clause. Private Boolean flags record loading, busy, check, refresh and
' closing state. The constructor builds the controls, and Dispose releases them.
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports Microsoft.VisualBasic.PowerPacks
Imports System.Security
Imports System.DirectoryServices
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmCompareShares
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents pnlFileServer As System.Windows.Forms.Panel
    Friend WithEvents btnAddDomains As System.Windows.Forms.Button
    Friend WithEvents btnAD As System.Windows.Forms.Button
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents tvwScanProfiles As System.Windows.Forms.TreeView
    Friend WithEvents pnlSharesFromDomain As System.Windows.Forms.Panel
    Friend WithEvents chkADWorkstations As System.Windows.Forms.CheckBox
    Friend WithEvents chkADServers As System.Windows.Forms.CheckBox
    Friend WithEvents chkADDomainControllers As System.Windows.Forms.CheckBox
    Friend WithEvents optAD As System.Windows.Forms.RadioButton
    Friend WithEvents optNetBrowser As System.Windows.Forms.RadioButton
    Friend WithEvents pnlScanProfiles As System.Windows.Forms.Panel
    Friend WithEvents btnNetworkShares As System.Windows.Forms.Button
    Friend WithEvents btnScanProfileShares As System.Windows.Forms.Button
    Friend WithEvents lblScanProfiles As System.Windows.Forms.Label
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents lblDomain As System.Windows.Forms.Label
    Friend WithEvents cmdRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents ImgChecklist As System.Windows.Forms.ImageList

#Region "Global variables"
    Const EnterpriseShareFormKey As String = "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare"
    ''' <summary>
    ''' The hint texts are compile-time constants, so changing a message means editing these lines.
    ''' </summary>
    Const DomainSelectionHint As String = "Select one or more domains. Click on the Apply to Reports button in order to apply the same list of domains for all the selected Reports."
    Const ScanScopeHint As String = "To generate the report for all servers in a domain, select the domain, or select a set of servers to restrict the domain scan. Or you may select a Scan Profile."
    Const ServerSelectionHint As String = "Select a server to view available users and groups."
    Const SharesBrowseHint As String = "View and select Shares and Folders available from computers and shares displayed below."
    Dim _isActivated As Boolean
    Dim _hostCheckPending As Boolean
    Dim _isCheckChangePending As Boolean
    Dim _isBusy As Boolean
    Dim _isValid As Boolean
    ''' <summary>
    ''' Short caps the count at 32767, and with VB's default overflow checking, incrementing past
    ''' that raises an OverflowException.
    ''' </summary>
    Private _checkedNodeCount As Short
    Dim m_FirstTime As Boolean
    Dim _hostNodeSelected As Boolean
    ''' <summary>
    ''' This field is Public and not initialized, so it stays Nothing until a caller assigns it,
    ''' whereas the private _searchInfo below is created together with the form.
    ''' </summary>
    Public gobjReportInfo As SearchInfo
    Dim _isClosing As Boolean
    Dim _fillUnchecked As Boolean
    Dim _currentProfile As NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum
    Dim _profileName As String
    Dim _scanSettings As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum
    Public colSharedFoldersInfo As Collection
    ''' <summary>
    ''' Because the field is Shared, every instance of the form sees the same value, and the value
    ''' remains after a form closes.
    ''' </summary>
    Public Shared blnNotEnumerateShare As Boolean
    Dim _isLoadingShares As Boolean = False
    Dim _searchInfo As New SearchInfo
    Dim _domainFilter As String = String.Empty
    Dim _currentPath As String = String.Empty
    Dim _isRefreshing As Boolean = False
    Dim _currentFolderInfo As SharedFolderInfo
    Dim _sharesList As System.Windows.Forms.ListView
    Dim _currentNode As TreeNode
    Dim _currentFolderName As String = String.Empty
    Dim _lastPath As String = String.Empty
    Dim _isUpdating As Boolean
    ''' <summary>
    ''' The list is created together with the form, so code can add domains to it without checking
    ''' for Nothing.
    ''' </summary>
    Dim _domainList As New List(Of String)
    Dim _isLoaded As Boolean
    Dim _isCancelled As Boolean
    Dim _hasPendingChanges As Boolean

#End Region

    ''' <summary>
    ''' InitializeComponent must run first, because until it does, each WithEvents control field is
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Managed components are released only on an explicit Dispose call, not during
            ' finalization, and only if the container was created.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' Placing this call in Finally ensures the base form still releases its handle and
            ' child controls even if disposing the components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
End Namespace
