' Declares the control fields, wizard state and fixed prompt text of a Windows Forms wizard, along
' with a native HideCaret import and the Dispose override that releases the form's component
' container. Every control field is declared WithEvents, so any handler bound with a Handles
' clause is attached or detached whenever that field is assigned. The step, level, index and count
' fields are Short and the mode flags are Boolean, so each starts at zero or False until some code
' assigns it. Disposal cleans up the component container first and always reaches the base Form's
' Dispose, even when that cleanup throws.
Imports NTFSSecurityManagementSuiteCommon

Imports Pelvera.Windows.Application
Imports Pelvera.Windows.Application.UI
Imports System.Windows.Forms

Imports Pelvera.Windows.Management.TaskScheduler


Imports Pelvera.NTFSManager.Analyser

Imports Pelvera.NTFSAuditor.Collector
Imports Pelvera.NTFSAuditor.Analyser

Imports Pelvera.NTFSManager.Collector

Imports Pelvera.NTFSChangeAuditor.Analyser
Imports System.Runtime.InteropServices

Namespace NTFSSECURITYMANAGEMENTSUITE
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each control field stays Nothing until the form creates the control and assigns it, so a
    ''' Handles-bound event cannot fire for a control before that assignment.
    ''' </summary>
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents Sep2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents AddServer As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents chkFiles As System.Windows.Forms.CheckBox
    Friend WithEvents pnlPermissions As System.Windows.Forms.Panel
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents chkAllow As System.Windows.Forms.CheckBox
    Friend WithEvents chkDeny As System.Windows.Forms.CheckBox
    Friend WithEvents chkExactPerms As System.Windows.Forms.CheckBox
    Friend WithEvents pnlReportName As System.Windows.Forms.Panel
    Friend WithEvents txtReportDecription As System.Windows.Forms.TextBox
    Friend WithEvents txtReportName As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    ''' <summary>
    ''' The nested table layout, group box and panel fields hold the containers that the checkbox,
    ''' radio button and tree view controls sit in, so any change to layout has to keep those parent
    ''' and child relationships intact.
    ''' </summary>
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents trvAdvancedPermissions As System.Windows.Forms.TreeView
    Friend WithEvents cboSavedUserProfiiles As System.Windows.Forms.ComboBox
    Friend WithEvents cmdUserAcctInfo As System.Windows.Forms.Button
    Friend WithEvents cmdAdUserAccounts As System.Windows.Forms.Button
    Friend WithEvents txtSpecifyAccountName As System.Windows.Forms.TextBox
    Friend WithEvents cmdLoadLocalAccounts As System.Windows.Forms.Button
    Friend WithEvents cmdRemoveAccounts As System.Windows.Forms.Button
    Friend WithEvents cmdBrowse As System.Windows.Forms.Button
    Friend WithEvents trvBasicPermissions As System.Windows.Forms.TreeView
    Friend WithEvents optAdvPermission As System.Windows.Forms.RadioButton
    Friend WithEvents optBasicPermission As System.Windows.Forms.RadioButton
    Friend WithEvents optShowExplicit As System.Windows.Forms.RadioButton
    Friend WithEvents optShowInherited As System.Windows.Forms.RadioButton
    Friend WithEvents optShowBoth As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdRemove As System.Windows.Forms.Button
    Friend WithEvents cmdReset As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblSpecifyAccountName As System.Windows.Forms.Label
    Friend WithEvents info As System.Windows.Forms.ToolTip
    Friend WithEvents pnlDACLPermissions As System.Windows.Forms.Panel
    Friend WithEvents cmdShareProfileInfo As System.Windows.Forms.Button
    Friend WithEvents cboSavedShareProfiles As System.Windows.Forms.ComboBox
    Friend WithEvents pnlSACL As System.Windows.Forms.Panel
    Friend WithEvents chkShowExactSACL As System.Windows.Forms.CheckBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents grpAuditType As System.Windows.Forms.GroupBox
    Friend WithEvents optSaclExplicit As System.Windows.Forms.RadioButton
    Friend WithEvents optSaclInherit As System.Windows.Forms.RadioButton
    Friend WithEvents optSaclShowBoth As System.Windows.Forms.RadioButton
    Friend WithEvents chkSuccess As System.Windows.Forms.CheckBox
    Friend WithEvents chkFailure As System.Windows.Forms.CheckBox
    Friend WithEvents grpPermissions As System.Windows.Forms.GroupBox
    Friend WithEvents trvAuditPermissions As System.Windows.Forms.TreeView
    Friend WithEvents chkAll As System.Windows.Forms.CheckBox
    Friend WithEvents btnSearchPattern As System.Windows.Forms.Button
    Friend WithEvents PnlPermissionACL As System.Windows.Forms.Panel
    Friend WithEvents rdobtnACLexactexplicit As System.Windows.Forms.RadioButton
    Friend WithEvents rdobtnACLexactinherit As System.Windows.Forms.RadioButton
    Friend WithEvents ChkExactACL As System.Windows.Forms.CheckBox
    Friend WithEvents PnlPermACL As System.Windows.Forms.Panel
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents optACLInheritOrExplicit As System.Windows.Forms.RadioButton
    Friend WithEvents optACLExplicit As System.Windows.Forms.RadioButton
    Friend WithEvents optACLInherited As System.Windows.Forms.RadioButton
    Friend WithEvents optACLInheritAndExplicit As System.Windows.Forms.RadioButton
    Friend WithEvents ChkACLAllow As System.Windows.Forms.CheckBox
    Friend WithEvents ChkACLDeny As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents tvwACLBasicPermission As System.Windows.Forms.TreeView
    Friend WithEvents tvwACLAdvPermission As System.Windows.Forms.TreeView
    Friend WithEvents optACLAdvPermission As System.Windows.Forms.RadioButton
    Friend WithEvents optACLBasicPermission As System.Windows.Forms.RadioButton
    Friend WithEvents pnlACLSelectedAccount As System.Windows.Forms.Panel
    Friend WithEvents rbtnACLSelectAcc As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnACLAccounttype As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnACLAllAccount As System.Windows.Forms.RadioButton
    Friend WithEvents grpACLAccount As System.Windows.Forms.GroupBox
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents cmdACLReset As System.Windows.Forms.Button
    Friend WithEvents cmdACLRemoveAccounts As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents lblACLServer As System.Windows.Forms.Label
    Friend WithEvents lblACLAccount As System.Windows.Forms.Label
    Friend WithEvents lblACLScan As System.Windows.Forms.Label
    Friend WithEvents cmdACLBrowse As System.Windows.Forms.Button
    Friend WithEvents cboACLSavedUserProfiles As System.Windows.Forms.ComboBox
    Friend WithEvents cmdACLUserAccountInfo As System.Windows.Forms.Button
    Friend WithEvents cmdACLAdUserAccounts As System.Windows.Forms.Button
    Friend WithEvents txtACLSpecifyAccountName As System.Windows.Forms.TextBox
    Friend WithEvents pnlAcctype As System.Windows.Forms.Panel
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents rdobtnaclnotsameacc As System.Windows.Forms.RadioButton
    Friend WithEvents rdobtnaclsameacc As System.Windows.Forms.RadioButton
    Friend WithEvents btnCustomize As System.Windows.Forms.Button
    Friend WithEvents RtxboxDescription As System.Windows.Forms.RichTextBox
    Friend WithEvents ChkShowExactAccount As System.Windows.Forms.CheckBox
    Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
    Friend WithEvents ChkACLGroupAcc As System.Windows.Forms.CheckBox
    Friend WithEvents ChkACLUserAcc As System.Windows.Forms.CheckBox
    Friend WithEvents RichTextBox2 As System.Windows.Forms.RichTextBox
    Friend WithEvents lblExampleShare As System.Windows.Forms.Label
    ''' <summary>
    ''' The three DataGridView fields are WithEvents like the other controls, so their cell and
    ''' selection events can be handled through Handles clauses once the grids are assigned.
    ''' </summary>
    Friend WithEvents grdFolders As System.Windows.Forms.DataGridView
    Friend WithEvents lblExampleAccounts As System.Windows.Forms.Label
    Friend WithEvents grdSelectedAccounts As System.Windows.Forms.DataGridView
    Friend WithEvents lblExampleACLSelectedAccounts As System.Windows.Forms.Label
    Friend WithEvents grdACLSelectedAccounts As System.Windows.Forms.DataGridView

#Region "Global Variables : "

#Region "Common: "

    ''' <summary>
    ''' Because this is a Const, its string value is inlined wherever it is referenced and cannot
    ''' change at run time.
    ''' </summary>
    Private Const _formKey As String = "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard"
    ''' <summary>
    ''' This is prompt text kept as a constant, so editing it changes the wording shown to the user
    ''' without touching any logic.
    ''' </summary>
    Private Const _domainReportHint As String = "You can either generate the report across domains by selecting All Domains or for a specific domain"

#End Region

    ''' <summary>
    ''' Both step counters start at 0 because Short fields default to zero, so whichever wizard step
    ''' counts as the first one has to be assigned or compared with that default in mind.
    ''' </summary>
    Private _lastStep As Short
    Private _currentStep As Short
    ''' <summary>
    ''' Each Boolean flag here, _isInitialized included, starts as False, and a flag only becomes
    ''' True when code explicitly sets it.
    ''' </summary>
    Private _isInitialized As Boolean
    Private _isDirty As Boolean
    ''' <summary>
    ''' A Short holds values from -32768 to 32767, so any level, depth, row or column value that is
    ''' assigned here must stay inside that range or the assignment will overflow.
    ''' </summary>
    Private _maxLevel As Short
    Private _minLevel As Short
    Private _scanDepth As Short
    Private _columnCount As Short
    Private _rowCount As Short
    Private _selectedIndex As Short
    Private _lastIndex As Short
    Private _isCancelled As Boolean
    Private _isScanning As Boolean
    Private _isValid As Boolean
    Private _ignoreNextClick As Boolean
    ''' <summary>
    ''' These two constants are string literals, so a typing mistake in either one could not be
    ''' caught by the compiler wherever they are used as keys.
    ''' </summary>
    Private Const _sharesKey As String = "shares"
    Private Const _dcKey As String = "dc"
    ''' <summary>
    ''' A default level of 1, rather than the zero that _maxLevel, _minLevel and _scanDepth start
    ''' with, gives code a non-zero level to fall back on.
    ''' </summary>
    Private Const _defaultLevel As Short = 1
    Private Const _serverPrompt As String = "Select one or more server(s) to enumerate the shared folders and a server to view all the user/group accounts available."
    ''' <summary>
    ''' This is a Visual Basic Collection, which is indexed from 1 and not from 0, and the field
    ''' remains Nothing until an instance is created and assigned to it.
    ''' </summary>
    Private _selectedShares As Collection
    Private _selectedServer As String
    ''' <summary>
    ''' An enum field starts at whatever member has the numeric value zero, so until it is assigned
    ''' it holds that zero value and not an explicit choice.
    ''' </summary>
    Private _scanOptions As NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum
    Private _isEnumerating As Boolean
    Private _currentShare As String
    Private _domainName As String
    Private _userName As String
    Private _reportPath As String
    Private _isExporting As Boolean
    Private _includeAll As Boolean
    ''' <summary>
    ''' This is a reference-typed field with no initializer, so it is Nothing until it is assigned
    ''' and has to be checked before any of its members are used.
    ''' </summary>
    Private _reportSelection As BuiltinReportSelectionInfo
    Private _isSearchRunning As Boolean
    Private Const _addServerHelp As String = "Use the link 'Click here to add server or shared folder' to add the name of the server or specific share folders. This will bring up a dialog to input servers and shares in several different ways. After selecting the list of servers and/or shared folders, click the Edit Options button available for each entry to modify the default properties such as setting folder levels for scanning each folder."
    Private _selectedDomain As String
    ''' <summary>
    ''' The list stays Nothing, not empty, until it is assigned, so any loop over it needs a Nothing
    ''' check first.
    ''' </summary>
    Private _profileShares As List(Of NTFSSecurityManagementSuiteCommon.ShareDomainWrapper)
    ''' <summary>
    ''' Holding a TreeView in a field keeps that control reachable for as long as the form is alive,
    ''' whether or not it is currently parented to any container.
    ''' </summary>
    Private _collectedTreeView As TreeView

#End Region

    ''' <summary>
    ''' The user32 HideCaret function hides the caret in the window whose handle is passed in, and
    ''' it returns False when that window does not own the caret. The EntryPoint setting maps this
    ''' Shared declaration onto that export.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="HideCaret")> Private Shared Function HideCaret(ByVal p0 As System.IntPtr) As Boolean
    End Function

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure the base disposal below runs even when disposing the component
        ' container raises an exception.
        Try
            ' AndAlso short-circuits, so the container is only touched when disposing is True and
            ' is not Nothing. When Dispose is reached with disposing False, other managed objects
            ' should not be touched.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' The base Form's Dispose releases the window handle and disposes the child controls,
            ' so it has to run on both the True and the False paths.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
End Namespace
