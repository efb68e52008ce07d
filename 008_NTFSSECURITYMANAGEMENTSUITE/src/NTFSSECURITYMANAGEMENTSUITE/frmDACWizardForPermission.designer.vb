Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDACWizardForPermission
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    Friend WithEvents Sep1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents Sep2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents AddServer As System.Windows.Forms.Button
    Friend WithEvents optProfComputer As System.Windows.Forms.RadioButton
    Friend WithEvents optSelectServer As System.Windows.Forms.RadioButton
    Friend WithEvents cmdEditProfile As System.Windows.Forms.Button
    Friend WithEvents cmdNewProfile As System.Windows.Forms.Button
    Friend WithEvents cboSavedProfiles As System.Windows.Forms.ComboBox
    Friend WithEvents cmdInfoHelp As System.Windows.Forms.Button
    Friend WithEvents cmdSpecifyAccountName As System.Windows.Forms.Button
    Friend WithEvents txtSpecifyAccountName As System.Windows.Forms.TextBox
    Friend WithEvents lblSpecifyAccountName As System.Windows.Forms.Label
    Friend WithEvents chkUsethisEnum As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdEditAccountProf As System.Windows.Forms.Button
    Friend WithEvents cmdNewAccountProf As System.Windows.Forms.Button
    Friend WithEvents cboSavedAccProfile As System.Windows.Forms.ComboBox
    Friend WithEvents optProfUserGroup As System.Windows.Forms.RadioButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdAddDomain As System.Windows.Forms.Button
    Friend WithEvents tsAdd As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbAddDomain As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents grpDescription As System.Windows.Forms.GroupBox
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents cmdRemove As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cboSavedUserProfiiles As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cmdReset As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents info As System.Windows.Forms.ToolTip
    Friend WithEvents cboSavedShareProfiles As System.Windows.Forms.ComboBox
    Friend WithEvents cmdShareProfileInfo As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdInfo As System.Windows.Forms.Button
    Friend WithEvents tsAdDomain As System.Windows.Forms.Button
    Friend WithEvents newprofile As System.Windows.Forms.Button
    Friend WithEvents editprofile As System.Windows.Forms.Button
    Friend WithEvents cboProfilelist As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents lblExampleFolders As System.Windows.Forms.Label
    Friend WithEvents grdFolders As System.Windows.Forms.DataGridView
    Friend WithEvents lblExampleSelectedAccounts As System.Windows.Forms.Label
    Friend WithEvents grdSelectedAccounts As System.Windows.Forms.DataGridView
    Friend WithEvents grdServers As System.Windows.Forms.DataGridView

    Private Const ReportWizardKey As String = "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission"
    Private Const DomainReportHelpText As String = "You can either generate the report across domains by selecting All Domains or for a specific domain"
    Private _selectedServerIndex As Short
    Private _currentStep As Short
    Private _isLoading As Boolean
    Private _isArrowKeyNavigation As Boolean
    Private _checkedTotalCount As Short
    Private _folderIndex As Short
    Private _accountIndex As Short
    Private _domainCount As Short
    Private _lastCheckedDomainCount As Short
    Private _serverCount As Short
    Private _lastCheckedServerCount As Short
    Private _isProcessing As Boolean
    Private _isSearching As Boolean
    Private _isCancelled As Boolean
    Private Const SharesKey As String = "shares"
    Private Const DomainControllerKey As String = "dc"
    Private Const DefaultLevel As Short = 1
    Private Const SelectServerHelpText As String = "Select one or more server(s) to enumerate the shared folders and a server to view all the user/group accounts available."
    Private _sharedFoldersCollection As Collection
    Private _currentProfileName As String
    Private _wizardState As NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum
    Private _isLoaded As Boolean
    Private _currentDomainName As String
    Private _selectedServerName As String
    Private _selectedShareName As String
    Private _reportPath As String
    Private _isBusy As Boolean
    Private _isReportMode As Boolean
    Private _reportSelection As BuiltinReportSelectionInfo
    Private _isSearchMode As Boolean
    Private Const AddServerHelpText As String = "Use the link 'Click here to add server or shared folder' to add the name of the server or specific share folders. This will bring up a dialog to input servers and shares in several different ways. After selecting the list of servers and/or shared folders, click the Edit Options button available for each entry to modify the default properties such as setting folder levels for scanning each folder."
    Private _profileShares As List(Of NTFSSecurityManagementSuiteCommon.ShareDomainWrapper)
    Private _checkedSharePaths As Dictionary(Of String, List(Of String))
    Private _folderTree As System.Windows.Forms.TreeView
End Class
End Namespace
