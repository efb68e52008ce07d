Imports Pelvera.Windows.Application
Imports Pelvera.Windows.Application.UI
Imports System.ComponentModel
Imports NTFSSecurityManagementSuiteCommon.DataGridViewInheritedVS
Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports Pelvera.ReportServices
Imports NTFSSecurityManagementSuiteCommon.NativeAPI
Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon.NativeAPI32Bit
Imports Pelvera.Windows.Management
Imports Pelvera.NTFSSuite.DomainScanner
Imports System.Runtime.InteropServices

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmModifyPermissions
    Inherits System.Windows.Forms.Form

    Friend WithEvents IndexColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents fraActionPane As System.Windows.Forms.Panel
    Public WithEvents fraStandardAction As System.Windows.Forms.Panel
    Friend WithEvents FileServerTabs As System.Windows.Forms.TabControl
    Friend WithEvents ServerNameLabel As System.Windows.Forms.Label
    Friend WithEvents UserNameComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents CurrentUserCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents UserNameLabel As System.Windows.Forms.Label
    Friend WithEvents DomainServerButton As System.Windows.Forms.Button
    Public WithEvents fraActionTitle As System.Windows.Forms.Panel
    Public WithEvents lblActionTitle As System.Windows.Forms.Label

#Region "Constant Declaration"

#End Region

#Region "Declaration"

    ''' <summary>
    ''' To show the Searching properties window with progress
    ''' </summary>
    Private WithEvents mobjProcessingDialog As NtfsSecurityReports.ProgressDialogController

    ''' <summary>
    ''' To show the update window with progress
    ''' </summary>
    Private WithEvents mobjupdateDialog As NtfsSecurityReports.ProgressDialogController

#End Region

#Region "Properties"

    'BR : Variable used if any error occur. If error occur initialise with False
    Public Property IsErrorFreeStatus() As Boolean
        Get
            Return _errorFree
        End Get
        Set(ByVal value As Boolean)
            _errorFree = value
        End Set
    End Property

    'BR : List used store the list of error descriton will used in error free report
    Public Property ErrorDescription() As List(Of String)
        Get
            Return _errorDescriptions
        End Get
        Set(ByVal value As List(Of String))
            _errorDescriptions = value
        End Set
    End Property

    ''' <summary>
    ''' Used to track the status if Search is loaded
    ''' </summary>
    Public Property IsSearchLoaded() As Boolean
        Get
            Return _isLoading
        End Get
        Set(ByVal value As Boolean)
            _isLoading = value
        End Set
    End Property

    ''' <summary>
    ''' Used to track the status if Search is loaded
    ''' </summary>
    Private _isDirectoryEnumeratedState As Boolean
    Public Property IsDirectoryEnumerated() As Boolean
        Get
            Return _isDirectoryEnumeratedState
        End Get
        Set(ByVal value As Boolean)
            _isDirectoryEnumeratedState = value
        End Set
    End Property

    ''' <summary>
    ''' Set true if single account is selected from the listview
    ''' </summary>
    Public Property IsBasicAccountSelected() As Boolean
        Get
            Return _isBasicAccountSelected
        End Get
        Set(ByVal value As Boolean)
            _isBasicAccountSelected = value
        End Set
    End Property

    Private _BRSelectionInfoObject As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo
    Public Property BRSelectionInfoObject() As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo
        Get
            Return _BRSelectionInfoObject
        End Get
        Set(ByVal value As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo)
            _BRSelectionInfoObject = value
        End Set
    End Property

    ''' <summary>
    ''' Property stores the selected Subfolder list
    ''' </summary>
    ''' <returns>List of string stored in variable</returns>
    Private _selectedSubfolderPaths As New List(Of String)
    Public Property Selectedpath() As List(Of String)
        Get
            Return _selectedSubfolderPaths
        End Get
        Set(ByVal value As List(Of String))
            _selectedSubfolderPaths = value
        End Set
    End Property

    ''' <summary>
    ''' Property stores the selected Allow permissions values
    ''' </summary>
    Public Property AllowPermissionList() As List(Of String)
        Get
            Return _allowPermissions
        End Get
        Set(ByVal value As List(Of String))
            _allowPermissions = value
        End Set
    End Property

    ''' <summary>
    ''' Property stores the Account info
    ''' </summary>
    ''' <returns>Dictionary stored in variable </returns>
    Public Property SelectedAccount() As Dictionary(Of Integer, String)
        Get
            Return _secondIntNameMap
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            _secondIntNameMap = value
        End Set
    End Property

    ''' <summary>
    ''' Property stores the ListView Item indexes info
    ''' </summary>
    ''' <value>List of integer </value>
    ''' <returns>List of Integer stored in variable </returns>
    Public Property lstindex() As List(Of Integer)
        Get
            Return _selectedIndexes
        End Get
        Set(ByVal value As List(Of Integer))
            _selectedIndexes = value
        End Set
    End Property

    ''' <summary>
    ''' Property stores the selected Account info
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    Public Property selectedaccountname() As String
        Get
            Return _currentAccount
        End Get
        Set(ByVal value As String)
            _currentAccount = value
        End Set
    End Property

    ''' <summary>
    ''' Property stores the selected Account Sid
    ''' </summary>
    Public Property selectedaccountSid() As SecurityIdentifier
        Get
            Return _ownerSid
        End Get
        Set(ByVal value As SecurityIdentifier)
            _ownerSid = value
        End Set
    End Property

    ''' <summary>
    ''' Property stores the list of selected Account Names 
    ''' </summary>
    Public Property SelectedAccountlist() As List(Of String)
        Get
            Return _selectedAccountNames
        End Get
        Set(ByVal value As List(Of String))
            _selectedAccountNames = value
        End Set
    End Property

    Public Property selectedindex() As Integer
        Get
            Return _selectedIndex
        End Get
        Set(ByVal value As Integer)
            _selectedIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Property stores the object of ConnectionSelInfo Class
    ''' </summary>
    ''' <returns>Object stored in variable</returns>
    Public Property ConnectInfo() As ConnectionSelInfo
        Get
            Return objconnect
        End Get
        Set(ByVal value As ConnectionSelInfo)
            objconnect = value
        End Set
    End Property

    ''' <summary>
    ''' Property stores the selected server info
    ''' </summary>
    Public Property ShareProfObject() As NTFSSuiteDomainScanner.ShareProfileInfo
        Get
            Return _shareProfile
        End Get
        Set(ByVal value As NTFSSuiteDomainScanner.ShareProfileInfo)
            _shareProfile = value
        End Set
    End Property

    ''' <summary>
    ''' Runs on every activation, not just the first. Toolbar images are reapplied each time the
    ''' window regains focus.
    ''' </summary>
    Private Sub ApplyToolBarImages(ByVal sender As Object, _
       ByVal e As System.EventArgs) Handles Me.Activated
        NtfsSecurityReports.ReportHelpers.SetToolBarButtonsImage(tbrTools, IconImageList)
        ' Also runs on each activation, so the main form's data-available state is set to False
        ' whenever this window comes forward.
        My.Forms.MainForm.SetDataAvailable(False)
    End Sub

    Private Sub InitializeForm(ByVal sender As System.Object, _
       ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any failure below is logged under "Form_Load" and jumps to FineExit. The remaining setup
        ' steps after the failing line are skipped, and the window still opens.
        On Error GoTo ErrorHandler
        _isEnumerating = False
        _isReplacing = False
        _isAddingServer = False
        ' Runs before any control is set up. If it raises, every later step in this method is
        ' skipped.
        NtfsSecurityReports.StartupModule.GObj_DataHandler.CheckDb("ViewReport")
        fraActionPane.Visible = False
        ' Keeps the add-server panel the same width as the action toolbar at load. It is not
        ' resized here after that.
        AddServerPanel.Width = ActionToolStrip.Width
        LoadAccounts()
        LoadExistingProfiles(UserNameComboBox)
        ResetView()
        ' GridPanel is brought to front after InfoPanel, both here and in ResetView, so GridPanel
        ' ends up on top. Swapping the order would hide the grids.
        Call InfoPanel.BringToFront()
        Call InfoPanel.Show()
        Call GridPanel.BringToFront()
        Call GridPanel.Show()
        Call DomainsGrid.Rows.Clear()
        ' vbNewLine splits the tab caption onto two lines.
        ManualServerTab.Text = "Manually enter" & vbNewLine & " Servers"
        BrowseTab.Text = "Browse Network domains" & vbNewLine & " to select Servers"
' Both the normal path and the error path reach this point, so the cursor reset always happens.
FineExit:
        ' Passes 0 on both exit paths of the load.
        NtfsSecurityReports.ReportHelpers.LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
        Exit Sub
ErrorHandler:
        ' Err is read before Resume, which clears it. Moving this call after Resume would log an
        ' empty error.
        WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Form_Load")
        Resume FineExit
    End Sub

    ''' <summary>
    ''' Clears all three grids and returns the view to its starting state. The options stay disabled
    ''' until something enables them again.
    ''' </summary>
    Private Sub ResetView()
        Call InfoPanel.BringToFront()
        Call InfoPanel.Show()
        Call GroupsGrid.Rows.Clear()
        Call UsersGrid.Rows.Clear()
        Call GridPanel.Show()
        Call GridPanel.BringToFront()
        Call DomainsGrid.Rows.Clear()
        ' The prompt goes into Text rather than into the item list. It stays shown until an option
        ' is picked.
        cmboxRightsOption.Text = "--Select Applyonto option--"
        OptionsPanel.Enabled = False
    End Sub

    ''' <summary>
    ''' Runs after a node collapses. It
    ''' marks the expansion state as not complete.
    ''' </summary>
    Private Sub OnTreeNodeCollapsed(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles FolderTree.AfterCollapse
        Dim node As TreeNode = e.Node
        _expandedFlag = True
        _expansionComplete = False
        ' A collapsed folder gets the closed-folder icon back. SelectedImageKey is changed as
        ' well, so the icon does not flip when the node is selected.
        If node.ImageKey = "Openfolder" Then
            node.ImageKey = "Folder"
            node.SelectedImageKey = "Folder"
        End If
        If node.ImageKey = "RootDir" Then
            node.ImageKey = "RootDir"
            node.SelectedImageKey = "RootDir"
        End If
    End Sub
#End Region

End Class
End Namespace
