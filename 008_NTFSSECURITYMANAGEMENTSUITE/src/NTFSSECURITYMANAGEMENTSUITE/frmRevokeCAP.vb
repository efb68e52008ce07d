' Declares the controls and private state of a Windows Forms form that is one part of a partial
' class. Its layout is built by InitializeComponent, which the constructor calls after every field
' initializer below has run. The fields hold string lists, a GetDAC instance, a SearchInfo, two
' status updaters and wizard flags, all shared across the class's parts. Dispose releases the
' component container and then always hands off to the base form.
Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmRevokeCAP
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses anywhere in the partial class subscribe to each control's
    ''' events, and Friend makes the controls reachable from the whole assembly.
    ''' </summary>
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnAddFrom As System.Windows.Forms.Button
    Friend WithEvents lblFolderName As System.Windows.Forms.Label
    Friend WithEvents txtFolderPath As System.Windows.Forms.TextBox
    Friend WithEvents cmbScanProfile As System.Windows.Forms.ComboBox
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents lstFolderPath As System.Windows.Forms.ListView
    Friend WithEvents FolderPath As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents txtReportDecription As System.Windows.Forms.TextBox
    Friend WithEvents txtReportName As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents rdoRevokeExact As System.Windows.Forms.RadioButton
    Friend WithEvents rdoRevokeCAP As System.Windows.Forms.RadioButton
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents lblChange As System.Windows.Forms.LinkLabel
    Friend WithEvents cboCAP As System.Windows.Forms.ComboBox
    Friend WithEvents lblCAP As System.Windows.Forms.Label
    Friend WithEvents tvwRules As System.Windows.Forms.TreeView
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblApplyTo As System.Windows.Forms.Label
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents lstCAP As System.Windows.Forms.ListView
    ''' <summary>
    ''' The brackets are needed because Type is a reserved word in Visual Basic; the column is still
    ''' referred to as Type in code.
    ''' </summary>
    Friend WithEvents [Type] As System.Windows.Forms.ColumnHeader
    Friend WithEvents Principal As System.Windows.Forms.ColumnHeader
    Friend WithEvents Access As System.Windows.Forms.ColumnHeader
    Friend WithEvents TabPage7 As System.Windows.Forms.TabPage
    Friend WithEvents SummaryRichTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DomainName As System.Windows.Forms.ColumnHeader
    Friend WithEvents ChkApplyToSubFolders As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' The rectangle and line shapes are drawn inside this ShapeContainer rather than being
    ''' ordinary controls on the form.
    ''' </summary>
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents RectangleShape1 As Microsoft.VisualBasic.PowerPacks.RectangleShape
    Friend WithEvents lblPermissionEntry As System.Windows.Forms.Label
    Friend WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Friend WithEvents btnAddTargetfolderinfo As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents info As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTip3 As System.Windows.Forms.ToolTip
    Friend WithEvents cmdShareProfileInfo As System.Windows.Forms.Button
    Friend WithEvents btnimportinfo As System.Windows.Forms.Button
    Friend WithEvents txtAppliesTo As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents chkFiles As System.Windows.Forms.CheckBox
    Friend WithEvents cmdRevokeall As System.Windows.Forms.Button
    Friend WithEvents cmdRevokeselected As System.Windows.Forms.Button
    Friend WithEvents btnExportCurrentCAP As System.Windows.Forms.Button
    Friend WithEvents btnExportInfo As System.Windows.Forms.Button
    Friend WithEvents btnChangeInfo As System.Windows.Forms.Button
    Friend WithEvents grdFolderPath As System.Windows.Forms.DataGridView
    Friend WithEvents lblExample As System.Windows.Forms.Label
    ''' <summary>
    ''' Unlike the controls above, this TreeView is Private and not WithEvents, so no Handles clause
    ''' can attach to its events.
    ''' </summary>
    Private ShareTree As System.Windows.Forms.TreeView

#Region "Constants"
    Private Const WizardKey As String = "NTFSMANAGER-Main-frmRevokeCAPWizard"
#End Region

#Region "Variables"

    ''' <summary>
    ''' Class-level Dim fields are private. Those without an initializer start at their defaults:
    ''' PermissionInfo, SelectedShares and _importFileName are Nothing, _isInitialized is False and
    ''' _stepIndex is 0.
    ''' </summary>
    Dim PermissionInfo As NTFSSecurityManagementSuiteCommon.PermissionManagerinfo
    Dim _isInitialized As Boolean
    Dim _stepIndex As Short
    Dim SelectedShares As Collection
    Dim _evaluationWarningShown As Boolean = False
    Dim _currentFolder As String = String.Empty
    Dim _currentTarget As String = String.Empty
    Dim ComputerName As String = String.Empty
    ''' <summary>
    ''' Created during field initialization, so the instance exists before InitializeComponent runs
    ''' in the constructor.
    ''' </summary>
    Dim DacService As NTFSManagerDataCom.DynamicAccessControl.GetDAC = New NTFSManagerDataCom.DynamicAccessControl.GetDAC()
    ''' <summary>
    ''' Being Public Const, it can be read as frmRevokeCAP.PERM_SEPERATOR from other code without a
    ''' form instance.
    ''' </summary>
    Public Const PERM_SEPERATOR As String = "#"
    Dim _searchInfo As NTFSSecurityManagementSuiteCommon.SearchInfo = New NTFSSecurityManagementSuiteCommon.SearchInfo()
    Dim _isExporting As Boolean = False
    Dim _hasChanges As Boolean
    Dim _selectedCap As String = String.Empty
    Dim _importFileName As String
    ''' <summary>
    ''' Each of these five lists starts empty rather than Nothing, so code can Add or Clear them
    ''' without a null check.
    ''' </summary>
    Dim AvailableCaps As List(Of String) = New List(Of String)
    Dim ApplicableCaps As List(Of String) = New List(Of String)
    Dim CapsWithPermissions As List(Of String) = New List(Of String)
    Dim CapConditions As List(Of String) = New List(Of String)
    Dim CapDescriptions As List(Of String) = New List(Of String)
    Public _DomainController As String = String.Empty
    ''' <summary>
    ''' Because the field is typed Object, member calls made through it are bound late at run time
    ''' rather than checked at compile time.
    ''' </summary>
    Dim _sddlLookup As Object = New SddlLookup()
    ''' <summary>
    ''' One Dim declares both flags; each starts as False.
    ''' </summary>
    Dim _isEvaluationVersion, _isClosing As Boolean
    Dim ConditionText As String = String.Empty
    Dim DescriptionText As String = String.Empty
    ''' <summary>
    ''' Both updaters are built with False during field initialization, and WithEvents lets Handles
    ''' clauses receive their events.
    ''' </summary>
    Private WithEvents objStatusUpdater As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(False)
    Private WithEvents statusupdater As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(False)
    ''' <summary>
    ''' Starts as Nothing, so code must assign a list before adding to or enumerating it.
    ''' </summary>
    Dim ProfileShares As List(Of NTFSSecurityManagementSuiteCommon.ShareDomainWrapper) = Nothing
#End Region

    ''' <summary>
    ''' InitializeComponent sits in the designer part of this partial class and creates every
    ''' WithEvents control declared above.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Disposing is True when called through Dispose() and False from the finalizer. Only in
        ' the first case are the managed components released; _components stays Nothing if no
        ' component was registered.
        Try
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' Placed in Finally so the base form is disposed even when disposing the component
            ' container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
End Namespace
