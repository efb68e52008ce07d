' Declares the controls, display captions, tree keys and state flags of a dialog made of buttons,
' option buttons, check boxes, panels and a tree view, and also builds and disposes it. The
' controls are WithEvents fields, so handlers elsewhere in the class can attach to them through
' Handles clauses. The constructor must run InitializeComponent before any of those fields are
' used. Dispose releases the component container before handing off to the base form.
Imports Pelvera.Windows.Application.UI

Namespace NTFSSuiteDomainScanner
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmAccLoadDlg
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

    Friend WithEvents cmdFind As System.Windows.Forms.Button
    Friend WithEvents cmdClear As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents tsAdd As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pnlDomains As System.Windows.Forms.Panel
    Friend WithEvents btnAddDomains As System.Windows.Forms.Button
    Friend WithEvents btnAD As System.Windows.Forms.Button
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents optAD As System.Windows.Forms.RadioButton
    Friend WithEvents optNetBrowser As System.Windows.Forms.RadioButton
    Friend WithEvents chkADServers As System.Windows.Forms.CheckBox
    Friend WithEvents chkADDomainControllers As System.Windows.Forms.CheckBox
    Friend WithEvents chkADWorkstations As System.Windows.Forms.CheckBox
    Friend WithEvents tvwScanProfiles As System.Windows.Forms.TreeView
    Friend WithEvents pnlScanProfiles As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmdScanProfiles As System.Windows.Forms.Button
    Friend WithEvents cmdNetworkShares As System.Windows.Forms.Button
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents lblDomain As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents ImgChecklist As System.Windows.Forms.ImageList

    ''' <summary>
    ''' Public constants can be read through the class name without an instance of the dialog.
    ''' </summary>
    Public Const ENUMERATION As String = "Enumeration.ark"
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so comparisons and length checks on it need
    ''' no null test.
    ''' </summary>
    Private _currentSelection As String = String.Empty
    Private KeyboardInputIgnored As Boolean
    ''' <summary>
    ''' A Short holds counts up to 32767, and incrementing past that raises an overflow exception
    ''' under default checked arithmetic.
    ''' </summary>
    Private _checkedNodeCount As Short
    ''' <summary>
    ''' Boolean fields default to False, so a new dialog starts neither scanning nor updating.
    ''' </summary>
    Private _isScanning As Boolean
    Private _isUpdating As Boolean
    Public Const SERVER_PROFILE As String = "Load Accounts from Server"
    Public Const SCAN_PROFILE_SERVERS As String = "Load Accounts from a Scan Profile (Computers)"
    Public Const SCAN_PROFILE_USERS As String = "Load Accounts from a Scan Profile (Users/Groups)"
    Public Const SHARE_TAG As String = "#SHARE#"
    Public Const USER_TAG As String = "#USER_NAME#"
    ''' <summary>
    ''' The short keys pair with the captions below: SERVER with Servers, DC with Domain Controllers
    ''' and WKC with Workstations.
    ''' </summary>
    Public Const DC_KEY As String = "DC"
    Public Const WK_KEY As String = "WKC"
    Public Const SC_KEY As String = "SERVER"
    Public Const SC_TEXT As String = "Servers"
    Public Const DC_TEXT As String = "Domain Controllers"
    Public Const WK_TEXT As String = "Workstations"
    Public Const SCANPROFILE_ROOT As String = "SCANROOT"
    Public Const SCANPROFILE_USER_ROOT As String = "SCANUSERROOT"
    Public Const ROOT_SCAN As String = "rootscan"
    Public Const EMPTY_PROFILE As String = "<No Profile found.>"
    ''' <summary>
    ''' The field initializer runs before the constructor body, so this object exists before
    ''' InitializeComponent is called.
    ''' </summary>
    Private WithEvents objStatusUpdater As New ProcessStatusUpdater(True)
    Private _loadCancelled As Boolean = False
    Private _isCancelled As Boolean = False
    Private _rootNode As New TreeNode
    Private _selectedProfile As String = String.Empty
    Private _isSearching As Boolean
    Private _isLoadingProfiles As Boolean
    Public Const SCAN_PROFILE As String = "View and select Accounts available from the Scan Profiles displayed below. A Scan Profile is a predefined list of Servers, Shares or Accounts. If you do not have any predefined list of Servers and Accounts, Click the link ‘Add new profile’ option to configure a profile. You may use the Scan profiles to set up your favorite list of Servers and Accounts for repeated use later."
    Public Const DOMAIN As String = "You may browse and enumerate domain or local accounts from your network. You will need to select the appropriate enumeration method to list all available domains and servers and then drill down to view the list of available User or Group accounts."

    ''' <summary>
    ''' InitializeComponent creates and lays out the controls declared above, and until it returns
    ''' those fields are Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base form dispose itself even if disposing the component
        ' container throws.
        Try
            ' The container is released only on an explicit Dispose; from the finalizer, disposing
            ' is False and managed objects are left alone.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' Passing disposing on lets the base class make the same managed versus unmanaged
            ' distinction.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
End Namespace
