' Declares the fields of a partial Windows Forms dialog for configuration settings: the controls
' it hosts, four private helper references, a set of string key constants and two state flags.
' Each control field is Friend WithEvents, so handler methods declared with Handles attach to
' whichever instance is currently assigned to that field. The helper fields and flags keep their
' type's default value until other members of the class set them. Dispose is the only method here;
' it releases the component container before handing off to the base Form.
Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfigurationSettings
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Friend makes each control reachable from any code in the same assembly. With WithEvents,
    ''' assigning a new control to the field moves Handles-bound handlers from the old instance to
    ''' the new one, and setting the field to Nothing silently detaches them.
    ''' </summary>
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ImgConfigsettings As System.Windows.Forms.ImageList
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblheaderdescription As System.Windows.Forms.Label
    Friend WithEvents lblHeader As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents pnlProfileManager As System.Windows.Forms.Panel
    Friend WithEvents AddProfile As System.Windows.Forms.ToolStripButton
    Friend WithEvents pnlEmailSettings As System.Windows.Forms.Panel
    Friend WithEvents lblsampleemail As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents lblemailaddress As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents lblEmailDescription As System.Windows.Forms.Label
    Friend WithEvents lblServerName As System.Windows.Forms.Label
    Friend WithEvents lblServerDescription As System.Windows.Forms.Label
    Friend WithEvents pnlEmpty As System.Windows.Forms.Panel
    Friend WithEvents TableLayoutPanel3 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlEnumeration As System.Windows.Forms.Panel
    Friend WithEvents lblADDesc As System.Windows.Forms.Label
    Friend WithEvents lblNetBrowserDesc As System.Windows.Forms.Label
    Friend WithEvents optNetBrowser As System.Windows.Forms.RadioButton
    Friend WithEvents optAD As System.Windows.Forms.RadioButton
    Friend WithEvents pnlConMGR As System.Windows.Forms.Panel
    Friend WithEvents ConMgrOptions As System.Windows.Forms.ToolStrip
    Friend WithEvents dgConnections As System.Windows.Forms.DataGridView
    Friend WithEvents Connect As System.Windows.Forms.ToolStripButton
    Friend WithEvents RefreshConnections As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblemptydetails As System.Windows.Forms.Label
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents pnlSQL As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents optMDBDatabase As System.Windows.Forms.RadioButton
    Friend WithEvents optSQLDatabase As System.Windows.Forms.RadioButton
    Friend WithEvents txtSQLPassword As System.Windows.Forms.TextBox
    Friend WithEvents cboSQLUserName As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents optSqlAuth As System.Windows.Forms.RadioButton
    Friend WithEvents optWinAuth As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents txtSQLSerName As System.Windows.Forms.TextBox
    Friend WithEvents lblsqleg As System.Windows.Forms.Label
    Friend WithEvents lblSqlServer As System.Windows.Forms.Label
    Friend WithEvents pnlForestSettings As System.Windows.Forms.Panel
    Friend WithEvents dgForest As System.Windows.Forms.DataGridView
    Friend WithEvents forestMGROptions As System.Windows.Forms.ToolStrip
    Friend WithEvents RefreshForest As System.Windows.Forms.ToolStripButton
    Friend WithEvents ConnectForest As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' No line here binds these column fields to a grid. A DataGridViewColumn can belong to only
    ''' one DataGridView at a time, so each column field must be added to just one of the two grids.
    ''' </summary>
    Friend WithEvents forestDCName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents forestUserName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents forestPassword As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents forestConnectionStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents tsbAddForest As System.Windows.Forms.ToolStripButton
    Friend WithEvents DomainName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ForestName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents UserName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Password As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ConnectionStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' A HelpProvider supplies help through extender properties that are set per control, so this
    ''' one field can serve many controls on the form.
    ''' </summary>
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents grpDatabaseOption As System.Windows.Forms.GroupBox
    Friend WithEvents OptMultipleDB As System.Windows.Forms.RadioButton
    Friend WithEvents optSingleDB As System.Windows.Forms.RadioButton
    Friend WithEvents EditProfile As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblDays As System.Windows.Forms.Label
    Friend WithEvents chkIncludeLastlogonFilterDate As System.Windows.Forms.CheckBox
    Friend WithEvents numLastlogonFilterDate As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkStartup As System.Windows.Forms.CheckBox
    Friend WithEvents pnlNTFSMDatabaseOption As System.Windows.Forms.Panel
    Friend WithEvents rdomdb As System.Windows.Forms.RadioButton
    Friend WithEvents pnlModules As System.Windows.Forms.Panel
    Friend WithEvents rdoAllModules As System.Windows.Forms.RadioButton
    Friend WithEvents rdoLicensedModule As System.Windows.Forms.RadioButton
    Friend WithEvents btnScheduleInfo As System.Windows.Forms.Button
    Friend WithEvents chkADWorkstations As System.Windows.Forms.CheckBox
    Friend WithEvents chkADServers As System.Windows.Forms.CheckBox
    Friend WithEvents chkADDomainControllers As System.Windows.Forms.CheckBox

#Region " Declarration "

    ''' <summary>
    ''' Unlike the controls, these fields are private and not WithEvents, so they are hidden outside
    ''' the class and no Handles clause can bind to them. Each holds its type's default value until
    ''' it is assigned.
    ''' </summary>
    Private _profileRecords As NtfsSecurityReports.AppConstants.IDeletedDomainChecker
    Private _forestRecords As NtfsSecurityReports.AppConstants.IServiceRestarter
    Private _connections As NtfsSecurityReports.ReportHelpers.DatabaseType
    Private _databaseCreator As NTFSSecurityManagementSuiteCommon.mGlob.SQLDatabaseCreation

#End Region

#Region " Constants "

    'List of treenodes in configuration settings tree view
    Public Const APP_NODE As String = "ntfsauditnode"
    ''' <summary>
    ''' Const values are copied into calling code at compile time, so a changed string reaches other
    ''' assemblies only after they are rebuilt. All keys are lower case, so a case-sensitive
    ''' comparison against them must match that casing.
    ''' </summary>
    Public Const AUDITOR_NODE As String = "ntfsauditorsettingsnode"
    Public Const EMAIL_NODE As String = "emailnode"
    Public Const SQL_NODE As String = "sqlnode"
    Public Const MDB_NODE As String = "mdbnode"
    Public Const CONNECTION_NODE As String = "connection"
    Public Const ENUMERATION_NODE As String = "enumeration"
    Public Const PROFILE_NODE As String = "profilemanager"

    'List of Treenodes of conenction manager childnodes in congifuration settings module's treeview
    Public Const NEW_CONNECTION As String = "newconnection"
    ''' <summary>
    ''' All sixteen key strings in this region are distinct, so they can share one lookup without
    ''' collisions; any new key must keep that rule.
    ''' </summary>
    Public Const EDIT_CONNECTION As String = "editconnection"
    Public Const DELETE_CONNECTION As String = "deleteconnection"
    Public Const PROPERTIES As String = "properties"

    ''' <summary>
    ''' The forest keys follow the same new, edit and delete naming as the connection keys above.
    ''' </summary>
    Public Const FOREST_NODE As String = "forestnode"
    Public Const NEW_FOREST As String = "newforest"
    Public Const EDIT_FOREST As String = "editforest"
    Public Const DELETE_FOREST As String = "deleteforest"

#End Region

    ''' <summary>
    ''' Both flags start False, the Boolean default, and because they are private only members of
    ''' this class can change them.
    ''' </summary>
    Private _loadingSettings As Boolean

    Private _isEditing As Boolean

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally guarantees that MyBase.Dispose runs even if disposing the container throws,
        ' so the form's own resources are still released before the exception propagates.
        Try
            ' Components are released only when disposing is True, which is the explicit Dispose
            ' path and not finalization. The Nothing check covers a form whose container was never
            ' created.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            ' The base call runs last, after the container's components are gone, and it receives
            ' the same disposing flag.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
End Namespace
