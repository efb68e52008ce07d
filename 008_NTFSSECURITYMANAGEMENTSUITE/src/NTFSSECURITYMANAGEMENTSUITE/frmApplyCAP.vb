' Declares the controls and private state of a tabbed, step-by-step Windows Forms dialog, with its
' constructor and disposal. The control fields are WithEvents, so handlers marked with Handles
' attach only once a control is assigned to the field; until then each field is Nothing. The state
' fields below them hold the current step, flags, the selection handed in through
' ManagerSelectionInfoObject and several string lists, which start empty, False or Nothing.
' System.Activities is imported for the InArgument(Of String) field.
Imports System.Activities

Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmApplyCAP
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Every control field from here to grdFolderPath is WithEvents, so assigning a new control to
    ''' one of them detaches its handlers from the old control and attaches them to the new one.
    ''' </summary>
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents info As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTip3 As System.Windows.Forms.ToolTip
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents btnAddFrom As System.Windows.Forms.Button
    Friend WithEvents lblFolderName As System.Windows.Forms.Label
    Friend WithEvents txtFolderPath As System.Windows.Forms.TextBox
    Friend WithEvents cmbScanProfile As System.Windows.Forms.ComboBox
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents lstFolderPath As System.Windows.Forms.ListView
    Friend WithEvents FolderPath As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents txtReportDecription As System.Windows.Forms.TextBox
    Friend WithEvents txtReportName As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents DomainName As System.Windows.Forms.ColumnHeader
    Friend WithEvents cboCAP As System.Windows.Forms.ComboBox
    Friend WithEvents lblCAP As System.Windows.Forms.Label
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents SummaryRichTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblChange As System.Windows.Forms.LinkLabel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ChkApplyToSubFolders As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' The PowerPacks shapes are not Windows Forms controls themselves; they are drawn inside this
    ''' ShapeContainer.
    ''' </summary>
    Friend WithEvents ShapeContainer2 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents RectangleShape1 As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Friend WithEvents lblPermissionEntries As System.Windows.Forms.Label
    Friend WithEvents lblApplyTo As System.Windows.Forms.Label
    Friend WithEvents lstCAP As System.Windows.Forms.ListView
    ''' <summary>
    ''' The brackets are needed because Type is a reserved word in Visual Basic.
    ''' </summary>
    Friend WithEvents [Type] As System.Windows.Forms.ColumnHeader
    Friend WithEvents Principal As System.Windows.Forms.ColumnHeader
    Friend WithEvents Access As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents tvwRules As System.Windows.Forms.TreeView
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents btnAddSourcefolderinfo As System.Windows.Forms.Button
    Friend WithEvents cmdShareProfileInfo As System.Windows.Forms.Button
    Friend WithEvents btnimportinfo As System.Windows.Forms.Button
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents txtAppliesTo As System.Windows.Forms.TextBox
    Friend WithEvents chkFiles As System.Windows.Forms.CheckBox
    Friend WithEvents btnExportCurrentCAP As System.Windows.Forms.Button
    Friend WithEvents btnExportInfo As System.Windows.Forms.Button
    Friend WithEvents btnChangeInfo As System.Windows.Forms.Button
    Friend WithEvents lblExample As System.Windows.Forms.Label
    Friend WithEvents grdFolderPath As System.Windows.Forms.DataGridView

    Private Const WizardIdentifier As String = "NTFSMANAGER-Main-frmApplyCAPWizard"
    Private _permissionManagerInfo As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo
    Private _isInitialized As Boolean
    ''' <summary>
    ''' As an Int16 the step index covers -32768 to 32767 and starts at 0.
    ''' </summary>
    Private _currentStep As Int16
    ''' <summary>
    ''' A Visual Basic Collection, whose items are indexed from 1 rather than 0; with no initializer
    ''' it starts as Nothing.
    ''' </summary>
    Private _pendingFolders As Microsoft.VisualBasic.Collection
    Private _evalLimitShown As Boolean = False
    ''' <summary>
    ''' String fields set to String.Empty can be compared or measured without a null check;
    ''' _importFilePath below has no initializer and starts as Nothing.
    ''' </summary>
    Private _searchKeyword As String = String.Empty
    Private _searchInfo As New NTFSSecurityManagementSuiteCommon.SearchInfo
    Private _isSaved As Boolean = False
    Private _isImporting As Boolean
    Private _hasUnsavedChanges As Boolean
    Private _selectedDomain As String = String.Empty
    Private _importFilePath As String

    ''' <summary>
    ''' Created by the field initializer, which runs before the constructor body and
    ''' InitializeComponent, so its events are wired as soon as the form is constructed.
    ''' </summary>
    Private WithEvents objStatusUpdater As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(False)
    Private _selectedCapName As String = String.Empty
    Private _computerName As String = String.Empty
    Private _dacClient As New NTFSManagerDataCom.DynamicAccessControl.GetDAC
    ''' <summary>
    ''' A Public field rather than a property, so other classes can read and overwrite it directly.
    ''' </summary>
    Public _DomainController As String = String.Empty
    ''' <summary>A saved search the wizard opens with (SearchReportName), and the name of a new one.</summary>
    Public Property IsSearchLoaded As Boolean
    Public Property SearchReportName As String = String.Empty
    Public Property TempReportName As String = String.Empty
    Public Property IsInputFromProgram As Boolean
    ''' <summary>The selection the main window hands in and reads back once the dialog closes.</summary>
    Public WriteOnly Property ManagerSelectionInfoObject() As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo
        Set(ByVal value As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo)
            ' The setter only stores the value; Nothing is accepted and nothing is checked.
            _permissionManagerInfo = value
        End Set
    End Property
    Public Property IsInputFromActionPane As Boolean
    Private _CentralAccessPolicy As InArgument(Of String)
    ''' <summary>
    ''' Public, so other classes can refer to the same separator string.
    ''' </summary>
    Public Const PERM_SEPERATOR As String = "#"
    ''' <summary>
    ''' These lists are created empty along with the form, so they can be added to or counted
    ''' without a null check.
    ''' </summary>
    Private _availableCaps As New List(Of String)
    Private _applicableCaps As New List(Of String)
    Private _capsWithPermissions As New List(Of String)
    Private _capConditions As New List(Of String)
    Private _capDescriptions As New List(Of String)
    ''' <summary>
    ''' Declared As Object, so calls on it are bound only at run time and are not checked by the
    ''' compiler.
    ''' </summary>
    Private _capMappings As Object = New CapMappings()
    Private _isApplyToSubfolders As Boolean
    Private _conditionsText As String = String.Empty
    Private _descriptionsText As String = String.Empty
    ''' <summary>
    ''' Unlike the lists above, this one starts as Nothing and must be checked or created before
    ''' use.
    ''' </summary>
    Private _shareDomains As List(Of NTFSSecurityManagementSuiteCommon.ShareDomainWrapper) = Nothing
    Private _collectedTreeView As System.Windows.Forms.TreeView

    ''' <summary>
    ''' Any setup added here that uses a control field belongs after the InitializeComponent call,
    ''' which the designer uses to create the controls.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' disposing is True only on an explicit Dispose call, not from the finalizer, and
            ' AndAlso skips the call when the container is Nothing.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' Placed in Finally so the base form is disposed even if disposing the container
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
End Namespace
