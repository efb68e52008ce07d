' Declares a Windows Forms wizard window: its Friend controls and the private state fields that
' the wizard's logic reads and updates. The constructor runs field initializers first and then
' InitializeComponent, so the dictionaries, the search info and the status updater already exist
' before any control is set up. Dispose releases the component container only on an explicit
' dispose, then always hands off to the base form.
Imports NTFSSecurityManagementSuiteCommon
Imports ExchangeReportServices
Imports Pelvera.Common.Windows.UI.ActiveDirectory
Imports System.IO.Path
Imports Pelvera.Common.Utilities
Imports Pelvera.Windows.Application.Utilities.General
Imports PowerPackConstants = Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6.PrinterConstants
Imports System.ServiceProcess
Imports NTFSSecurityManagementSuiteOperation.ContextMenuOpertaions


Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmSVWizard
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets procedures with Handles clauses receive these controls' events, and Friend
    ''' access lets other code in the same assembly reach each control directly.
    ''' </summary>
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents info As System.Windows.Forms.ToolTip
    Friend WithEvents grpDescription As System.Windows.Forms.GroupBox
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents chkFiles As System.Windows.Forms.CheckBox
    Friend WithEvents btnFilter As System.Windows.Forms.Button
    Friend WithEvents btnCustomize As System.Windows.Forms.Button
    Friend WithEvents chkFilterUsers As System.Windows.Forms.CheckBox
    Friend WithEvents chkExcludeInheritance As System.Windows.Forms.CheckBox
    Friend WithEvents cmdShareProfileInfo As System.Windows.Forms.Button
    Friend WithEvents cboSavedShareProfiles As System.Windows.Forms.ComboBox
    Friend WithEvents cmdRemove As System.Windows.Forms.Button
    Friend WithEvents AddServer As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents cmdReset As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cboSavedUserProfiiles As System.Windows.Forms.ComboBox
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents cmdInfoHelp As System.Windows.Forms.Button
    Friend WithEvents cmdSpecifyAccountName As System.Windows.Forms.Button
    Friend WithEvents txtSpecifyAccountName As System.Windows.Forms.TextBox
    Friend WithEvents lblSpecifyAccountName As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Sep2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cboSavedProfiles As System.Windows.Forms.ComboBox
    Friend WithEvents Sep1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cboSavedAccProfile As System.Windows.Forms.ComboBox
    Friend WithEvents cmdFolderLevels As System.Windows.Forms.Button
    Friend WithEvents lblExampleSharedFolder As System.Windows.Forms.Label
    Friend WithEvents grdFolders As System.Windows.Forms.DataGridView
    Friend WithEvents lblExampleSelectedAccounts As System.Windows.Forms.Label
    Friend WithEvents grdSelectedAccounts As System.Windows.Forms.DataGridView

    ' Global variables
    Const FormKey = "NTFSSecurityManagementSuite-Main-frmSVWizard"
    ' Wizard steps
    Private _totalSteps As Short
    ''' <summary>
    ''' Step counters are Short, so they hold values up to 32767, far more than any wizard's steps.
    ''' </summary>
    Private _currentStep As Short
    Private _isProcessing As Boolean
    Private _currentProfileName As String
    ''' <summary>
    ''' Holds no selection until code assigns one, so reads before then see Nothing.
    ''' </summary>
    Private _selectedReport As BuiltinReportSelectionInfo
    Private SharedFolders As Collection
    ''' <summary>
    ''' Created inline, so the filter information is never Nothing when the form starts, even before
    ''' any filter is chosen.
    ''' </summary>
    Private _searchInfo As SearchInfo = New SearchInfo  'Hold the filter information

    Private _importFilePath As String
    ''' <summary>
    ''' Starts as Nothing rather than an empty list, so code that reads it before it is loaded must
    ''' check for Nothing first.
    ''' </summary>
    Private _profileShares As List(Of ShareDomainWrapper) = Nothing
    ''' <summary>
    ''' Constructed with True during field initialization; WithEvents lets this form handle its
    ''' events through Handles clauses.
    ''' </summary>
    Private WithEvents objStatusUpdater As Pelvera.Windows.Application.UI.ProcessStatusUpdater = New Pelvera.Windows.Application.UI.ProcessStatusUpdater(True)
    ''' <summary>
    ''' The three lookup maps start empty rather than Nothing, so code can add to them or test keys
    ''' without a null check.
    ''' </summary>
    Dim _profileMap As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Dim _shareMap As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Dim _levelNames As Dictionary(Of Integer, String) = New Dictionary(Of Integer, String)
    ''' <summary>
    ''' The state flags below all start False, and the folder level starts at 0, until wizard code
    ''' changes them.
    ''' </summary>
    Dim _cancelRequested As Boolean = False
    Dim _isFiltering As Boolean = False
    ''' <summary>
    ''' Fixed help text for the folder step, kept as a constant so it cannot be reassigned at run
    ''' time.
    ''' </summary>
    Const FolderHelpText As String = "Use the link 'Click here to add server or shared folder' to add the name of the server or specific share folders. This will bring up a dialog to input servers and shares in several different ways. After selecting the list of servers and/or shared folders, click the Edit Options button available for each entry to modify the default properties such as setting folder levels for scanning each folder."
    Dim _currentDescription As String = String.Empty

    Dim _isLoaded As Boolean = False
    Dim _isSorted As Boolean = False
    Dim _isDirty As Boolean = False
    Dim _isCustomized As Boolean = False
    Dim _folderLevel As Integer = 0
    Dim _isSearchActive As Boolean = False
    ''' <summary>
    ''' Unlike the maps above, this one gets no initializer and stays Nothing until something
    ''' assigns it.
    ''' </summary>
    Dim CollectedNodes As Dictionary(Of String, System.Collections.Generic.List(Of String))
    ''' <summary>
    ''' Declared without WithEvents or an initializer, so it is Nothing until assigned and no
    ''' Handles clause can bind to its events.
    ''' </summary>
    Private SelectionTree As System.Windows.Forms.TreeView

    ''' <summary>
    ''' Field initializers run before InitializeComponent here, so the preset fields are already in
    ''' place when the controls are built.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' AndAlso skips the container when disposing is False, as in a finalizer call, or when
            ' no container was ever created.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' Placed in Finally so the base form's cleanup still runs even if disposing the
            ' component container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
End Namespace
