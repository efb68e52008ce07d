Namespace NtfsSecurityReports
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmEnterpriseWithShares
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents cmdEditProfile As System.Windows.Forms.Button
    Public WithEvents optScanOption1 As System.Windows.Forms.RadioButton
    Public WithEvents cboScanProfiles As System.Windows.Forms.ComboBox
    Public WithEvents cmdNewProfile As System.Windows.Forms.Button
    Public WithEvents tvwEnterprise As System.Windows.Forms.TreeView
    Public WithEvents optScanOption0 As System.Windows.Forms.RadioButton
    Public WithEvents Frame2 As System.Windows.Forms.GroupBox
    Public WithEvents cmdApplyTo As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents FraSeparator As System.Windows.Forms.GroupBox
    Public WithEvents tvwSelected As System.Windows.Forms.TreeView
    Public WithEvents tvwApplyToReports As System.Windows.Forms.TreeView
    Public WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents grpBrowserService As System.Windows.Forms.GroupBox
    Friend WithEvents lblBrowserService As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents pnlFileServer As System.Windows.Forms.Panel
    Friend WithEvents TabFileServer As System.Windows.Forms.TabControl
    Friend WithEvents tbShareDomain As System.Windows.Forms.TabPage
    Friend WithEvents tbScanprofile As System.Windows.Forms.TabPage
    Friend WithEvents chkADWorkstations As System.Windows.Forms.CheckBox
    Friend WithEvents chkADServers As System.Windows.Forms.CheckBox
    Friend WithEvents chkADDomainControllers As System.Windows.Forms.CheckBox
    Friend WithEvents btnAddDomains As System.Windows.Forms.Button
    Friend WithEvents btnAD As System.Windows.Forms.Button
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents optAD As System.Windows.Forms.RadioButton
    Friend WithEvents optNetBrowser As System.Windows.Forms.RadioButton
    Friend WithEvents tvwScanProfiles As System.Windows.Forms.TreeView
    Friend WithEvents btnRefresh As System.Windows.Forms.Button

    Private Const FormTag As String = "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare"
    Private Const DomainSelectionHint As String = "Select one or more domains. Click on the Apply to Reports button in order to apply the same list of domains for all the selected Reports."
    Private Const ScanScopeHint As String = "To generate the report for all servers in a domain, select the domain, or select a set of servers to restrict the domain scan. Or you may select a Scan Profile."
    Private Const ServerSelectionHint As String = "Select a server to view available users and groups."
    Private Const ShareBrowseHint As String = "View and select Shares and Folders available from computers displayed below."

    Private _isDomainScanEnabled As Boolean
    Private _ignoreNodeSelection As Boolean
    Private _checkStateChanged As Boolean
    Private _ignoreNextClick As Boolean
    Private _isTreeExpanding As Boolean
    Private _checkedCount As Short
    Private _isInitializationPending As Boolean
    Private _isProfileChanged As Boolean
    Public gobjReportInfo As NTFSSecurityManagementSuiteCommon.SearchInfo
    Private _allowsDomainSelection As Boolean
    Private _enumerateNodes As Boolean
    Private _hostInputOption As NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum
    Private _currentProfileName As String
    Private _hostInputDetail As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileTypeEnum
    Public colSharedFoldersInfo As Collection
    Private _isFormInitialized As Boolean = False
    Private _searchInfo As New NTFSSecurityManagementSuiteCommon.SearchInfo()
    Private _selectedText As String = String.Empty
    Private _currentDomain As String = String.Empty
    Private _isScanning As Boolean = False
    Private _currentSharedFolder As NTFSSecurityManagementSuiteCommon.SharedFolderInfo
    Private _sharedFolderList As System.Windows.Forms.ListView
    Public blnNotEnumerateShare As Boolean
    Private _isReady As Boolean = False

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso _components IsNot Nothing Then
            _components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

End Class
End Namespace
