' Declares the controls, constants, state fields and public settings of a multi-step wizard form
' that collects the choices for a built-in permission report, along with the disposal of its
' component container. A caller hands in a BuiltinReportSelectionInfo through the write-only
' BRSelectionInfoObject property, which is kept in _reportSelection, and sets the remaining public
' properties before showing the form. The control fields are declared WithEvents so event handlers
' can bind to them through Handles clauses. Dispose releases _components first and then always
' runs the base form's disposal.
Imports NTFSSECURITYMANAGEMENTSUITECOMMON
Imports Pelvera.Windows.Application.UI

Namespace NTFSSECURITYMANAGEMENTSUITE

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Public Class frmBRWizardForPermission
        Inherits System.Windows.Forms.Form

        'Required by the Windows Form Designer
        Private _components As System.ComponentModel.IContainer

        ''' <summary>
        ''' WithEvents means assigning a new control to any of these fields detaches handlers from
        ''' the old instance and attaches them to the new one, so replacing a control keeps its
        ''' Handles-bound handlers working.
        ''' </summary>
        Friend WithEvents Sep1 As System.Windows.Forms.TableLayoutPanel
        Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
        Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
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
        Friend WithEvents chkExcludeInheritance As System.Windows.Forms.CheckBox
        Friend WithEvents btnFilter As System.Windows.Forms.Button
        Friend WithEvents chkFilterUsers As System.Windows.Forms.CheckBox
        Friend WithEvents btnCustomize As System.Windows.Forms.Button
        Friend WithEvents chkIncludefiles As System.Windows.Forms.CheckBox
        Friend WithEvents lblExample As System.Windows.Forms.Label
        Friend WithEvents lblExampleAccounts As System.Windows.Forms.Label
        Friend WithEvents grdFolders As System.Windows.Forms.DataGridView
        Friend WithEvents grdSelectedAccounts As System.Windows.Forms.DataGridView

#Region "Constants"

        Private Const FormKey = "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission"

        Private Const DomainReportHint = "You can either generate the report across domains by selecting All Domains or for a specific domain"

#End Region

#Region "Variables"

        ''' <summary>
        ''' Both step counters are Short and start at 0, so they hold values only up to 32767.
        ''' </summary>
        Private TotalSteps As Short
        Private CurrentStep As Short

        Private _isLoading As Boolean


        Private _isRefreshing As Boolean

        Private _depthLevel As Short
        Private _levelCount As Short
        Private _lastIndex As Short
        Private _currentDepth As Short
        Private _maxDepth As Short

        Private _pendingIndex As Short
        Private _rowCount As Short


        Private _isDirty As Boolean
        Private _isBusy As Boolean
        Private _isSearching As Boolean


#End Region


#Region "Private Members"

        Private Const SharesKeyword = "shares"


        Private Const DcKeyword = "dc"
        ''' <summary>
        ''' This is the only constant here with an explicit As clause, so it is a Short and fits
        ''' directly into the Short depth fields below.
        ''' </summary>
        Private Const DefaultDepth As Short = 1


        Private Const ServerSelectionHint As String = "Select one or more server(s) to enumerate the shared folders and a server to view all the user/group accounts available."


        ''' <summary>
        ''' A Visual Basic Collection is indexed from 1, not 0, so the first selected share is
        ''' _selectedShares(1); the field stays Nothing until assigned.
        ''' </summary>
        Private _selectedShares As Collection
        Private _currentServer As String

        Private _objectType As NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum


        Private _isLoaded As Boolean
        Private _importFilePath As String

        ''' <summary>
        ''' Handlers for the progress dialog's events attach through this WithEvents field, and
        ''' assigning a new controller moves them to the new instance.
        ''' </summary>
        Private WithEvents mobjProcessingDialog As NtfsSecurityReports.ProgressDialogController

        Private _profileName As String
        Private _accountName As String
        Private _domainName As String

        Private _isExporting As Boolean
        Private _isImporting As Boolean

        Private _reportSelection As BuiltinReportSelectionInfo

        ''' <summary>
        ''' No initializer, so this list is Nothing until a value is assigned and must be created
        ''' before items are added.
        ''' </summary>
        Private _shareDomains As List(Of ShareDomainWrapper)

        Private _hasSearchResults As Boolean
        Private Const AddServerHint = "Use the link 'Click here to add server or shared folder' to add the name of the server or specific share folders. This will bring up a dialog to input servers and shares in several different ways. After selecting the list of servers and/or shared folders, click the Edit Options button available for each entry to modify the default properties such as setting folder levels for scanning each folder."


#End Region

        ''' <summary>
        ''' Options the code sets and reads that this form's designer does not place (owner, inherited
        ''' from, resolve names, preview, custom-field check): they stay off the form, unchecked.
        ''' </summary>
        Friend WithEvents chkShowOwner As New System.Windows.Forms.CheckBox
        ''' <summary>
        ''' Each of these is created by its New initializer when the form is constructed, so reading
        ''' Checked (False) or other properties needs no Nothing check unless the field is
        ''' reassigned.
        ''' </summary>
        Friend WithEvents lblShowOwner As New System.Windows.Forms.Label
        Friend WithEvents chkShowInheritedFrom As New System.Windows.Forms.CheckBox
        Friend WithEvents cbIncludeOwner As New System.Windows.Forms.CheckBox
        Friend WithEvents cbResolveAccNam As New System.Windows.Forms.CheckBox
        Friend WithEvents chkIncludefilesOwner As New System.Windows.Forms.CheckBox
        Friend WithEvents chkCustomFields As New System.Windows.Forms.CheckBox
        Friend WithEvents cmdPreview As New System.Windows.Forms.Button

        ''' <summary>
        ''' The selection the caller hands in before showing the wizard; the wizard fills it and clears
        ''' IsDialogCancelled on Finish.
        ''' </summary>
        Public WriteOnly Property BRSelectionInfoObject() As BuiltinReportSelectionInfo
            Set(ByVal value As BuiltinReportSelectionInfo)
                ' There is no Get accessor, so outside code can only replace the selection; inside
                ' the form it is read through _reportSelection.
                _reportSelection = value
            End Set
        End Property

        ''' <summary>
        ''' An auto-property that starts as False until the caller sets it.
        ''' </summary>
        Public Property IsInputFromActionPane As Boolean

        ''' <summary>The object type (folders or files) of the selected permission report.</summary>
        Public Property ObjectType() As NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum
            Get
                ' Returns the backing field unchanged; it is the enum's default (zero) value until
                ' set.
                Return _objectType
            End Get
            Set(ByVal value As NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum)
                _objectType = value
            End Set
        End Property

        ''' <summary>True while a saved (scheduled) task is edited rather than a new one made.</summary>
        Public Property blnIsEditTask As Boolean

        ''' <summary>
        ''' Typed as Object rather than Boolean, so any value, or Nothing, can be stored here.
        ''' </summary>
        Public Property IsInputFromProgram As Object
        ''' <summary>
        ''' Both dictionaries start as Nothing and must be assigned before keys are looked up.
        ''' </summary>
        Public Property SelectedDC As Dictionary(Of String, String)
        Public Property SelectedWk As Dictionary(Of String, String)
        ''' <summary>
        ''' CustomFields and FilterConditions start as empty strings rather than Nothing, so string
        ''' operations on them work before anything is assigned.
        ''' </summary>
        Public Property CustomFields As String = String.Empty
        ''' <summary>
        ''' Each form instance gets its own new, empty list from this initializer.
        ''' </summary>
        Public Property Fields As New List(Of String)
        Public Property FilterConditions As String = String.Empty
        ''' <summary>
        ''' These three account flags all start as False.
        ''' </summary>
        Public Property UnknownAccounts As Boolean
        Public Property DisabledAccounts As Boolean
        Public Property ExpiredAccounts As Boolean

        ''' <summary>
        ''' Starts as Nothing; each server key maps to its own list of strings once the dictionary
        ''' is created.
        ''' </summary>
        Private _accountsByServer As Dictionary(Of String, List(Of String))

        Private _selectionTree As System.Windows.Forms.TreeView

        'Form overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' The Finally block makes sure the base form is disposed even if disposing the
            ' components throws.
            Try
                ' When disposing is False (the finalizer path), managed components are not
                ' touched; _components is also Nothing when nothing was ever added to it, hence
                ' the check.
                If disposing AndAlso _components IsNot Nothing Then
                    _components.Dispose()
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

    End Class
End Namespace
