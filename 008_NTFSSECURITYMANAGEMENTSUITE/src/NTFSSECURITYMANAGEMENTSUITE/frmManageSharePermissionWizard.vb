' Declares the fields of a Windows Forms wizard that manages share permissions: its controls, its
' wizard step counters, lists of access-entry records, selection flags and lookup dictionaries.
' The controls are WithEvents fields, so any method with a Handles clause on them is wired up
' automatically once they are assigned. The constructor must run InitializeComponent before any
' control is read. Dispose releases the component container before handing off to the base form.
' The other fields hold state shared across the form's members, and each starts as its declaration
' sets it.
Imports Pelvera.Windows.Application.UI
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmManageSharePermissionWizard
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

    Friend WithEvents cmdRemove As System.Windows.Forms.Button
    ''' <summary>
    ''' With WithEvents, assigning a new control to one of these fields detaches the handlers from
    ''' the old control and attaches them to the new one, so Handles-based handlers keep working
    ''' after a control is replaced.
    ''' </summary>
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblSpecifyAccountName As System.Windows.Forms.Label
    Friend WithEvents cmdReset As System.Windows.Forms.Button
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents cboSavedUserProfiiles As System.Windows.Forms.ComboBox
    Friend WithEvents cmdRemoveAccounts As System.Windows.Forms.Button
    Friend WithEvents cmdUserAcctInfo As System.Windows.Forms.Button
    Friend WithEvents cmdAdUserAccounts As System.Windows.Forms.Button
    Friend WithEvents txtSpecifyAccountName As System.Windows.Forms.TextBox
    Friend WithEvents grdGrantPermissions As System.Windows.Forms.DataGridView
    Friend WithEvents rdogrant As System.Windows.Forms.RadioButton
    Friend WithEvents rdorevoke As System.Windows.Forms.RadioButton
    Friend WithEvents cmdViewPermission As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents grdRevokePermissions As System.Windows.Forms.DataGridView
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' Type is bracketed because it is a Visual Basic keyword, and the brackets let it serve as a
    ''' field name.
    ''' </summary>
    Friend WithEvents [Type] As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AccountName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AccountType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AcessType As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents Permissions As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents lblAcces As System.Windows.Forms.Label
    Friend WithEvents lblPermissions As System.Windows.Forms.Label
    Friend WithEvents cboAccessType As System.Windows.Forms.ComboBox
    Friend WithEvents cboPermission As System.Windows.Forms.ComboBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents rdobtnSelecteuser As System.Windows.Forms.RadioButton
    Friend WithEvents rdoExistingAccounts As System.Windows.Forms.RadioButton
    Friend WithEvents rdobtnNewAccounts As System.Windows.Forms.RadioButton
    Friend WithEvents pnlAddnewAccounts As System.Windows.Forms.Panel
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtAccountmultiple As System.Windows.Forms.TextBox
    Friend WithEvents btnRemovemultiple As System.Windows.Forms.Button
    Friend WithEvents btnAddAccountmultiple As System.Windows.Forms.Button
    Friend WithEvents lvwAddedAccounts As System.Windows.Forms.ListView
    Friend WithEvents lvwRemoveAccounts As System.Windows.Forms.ListView
    Friend WithEvents rdoRemoveSpecificAccounts As System.Windows.Forms.RadioButton
    Friend WithEvents rdoRemoveallAccounts As System.Windows.Forms.RadioButton
    Friend WithEvents rdobtnRemovePermissionAccounts As System.Windows.Forms.RadioButton
    Friend WithEvents lvwSelectedAccounts As System.Windows.Forms.ListView
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents tvwSelectUsers As System.Windows.Forms.TreeView
    Friend WithEvents tvwRemoveUsers As System.Windows.Forms.TreeView
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cboApplyRule As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents grdSharePath As System.Windows.Forms.DataGridView
    Friend WithEvents grdAccounts As System.Windows.Forms.DataGridView

    ''' <summary>
    ''' As a public constant it can be read as frmManageSharePermissionWizard.MODULE_NAME without an
    ''' instance.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSManager-Main-frmManageSharePermissions"
    ''' <summary>
    ''' This starts False explicitly, and _isEvaluationLimited below takes the Boolean default,
    ''' which is also False.
    ''' </summary>
    Private _evaluationLimitShown As Boolean = False
    Private _isEvaluationLimited As Boolean
    ''' <summary>
    ''' Declared without New, so this collection is Nothing until some code assigns it.
    ''' </summary>
    Private _collectedFolders As Microsoft.VisualBasic.Collection
    Public Const Share_folder As String = "Click here to add share(s)"
    '    '******************************************************************************************************************************************************************
    '    '* Variables to show current screen number which will be used to decide wizards controls navigation for Add/Remove account permissions
    '    '*****************************************************************************************************************************************************************
    Dim _currentStep As Int16 = 2
    ''' <summary>
    ''' The Int16 default is 0, so this counter starts at zero, unlike _currentStep, which starts at
    ''' 2.
    ''' </summary>
    Dim _currentStep2 As Int16
    '    '******************************************************************************************************************************************************************
    '    '* Lists to store ACE information
    '    '*****************************************************************************************************************************************************************
    Dim _accessEntries As List(Of NTFSAuditorManager.ACE_ShareInformation)
    ''' <summary>
    ''' Like _accessEntries, this list is not created here and stays Nothing until it is assigned.
    ''' </summary>
    Dim _aceInformationList As List(Of ACE_Information)
    Dim _savedShareFolders As List(Of ShareDomainWrapper) = Nothing

    '   'Flags to check whether we already bound accounts into tree view
    Public blnApplyPermExistingAccounts As Boolean
    Public blnSelectAccountToApplyPerm As Boolean
    Public blnAddAccounts As Boolean    'flag to check we add new accounts already
    Public blnRemoveAccountWithSamePerm As Boolean      'flag to check whether we remove accounts with same perm
    Public blnRemoveAllAccounts As Boolean      'flag to check whether we remove all accounts
    Public blnRemoveSpecificAccounts As Boolean      'flag to check whether we remove specific accounts
    ''' <summary>
    ''' These three public lists are created with New at declaration, so they are empty rather than
    ''' Nothing when the form is constructed, and callers can add to them right away.
    ''' </summary>
    Public lstSelectedShares As New List(Of String)     ' to keep track of selected shares
    Public lstPermission As New List(Of String)
    Public lstSelectedAccounts As New List(Of String) 'List object to hold the selected Accounts

    Private _searchInfo As New SearchInfo
    ''' <summary>
    ''' Declared WithEvents, so handlers with a Handles statusupdater clause receive its events; it
    ''' is built when the form instance is created.
    ''' </summary>
    Private WithEvents statusupdater As New ProcessStatusUpdater(False)

    ''' <summary>
    ''' Both dictionaries are left Nothing here, so code that reads them must assign them first.
    ''' </summary>
    Dim _nameLookup As Dictionary(Of String, String)
    Dim _permissionsByShare As Dictionary(Of String, List(Of String))
    Dim _selectionTree As System.Windows.Forms.TreeView
    ''' <summary>
    ''' This starts False, so the form is not marked busy when it is constructed.
    ''' </summary>
    Dim _isBusy As Boolean = False

    ''' <summary>
    ''' The WithEvents control fields stay Nothing until they are assigned, so InitializeComponent
    ''' has to run here before any code uses them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally ensures the base form disposes its own resources even if disposing the
        ' component container throws.
        Try
            ' AndAlso short-circuits, so the container is touched only when disposing is True and
            ' the container exists; when disposing is False, only the base disposal runs.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
End Namespace
