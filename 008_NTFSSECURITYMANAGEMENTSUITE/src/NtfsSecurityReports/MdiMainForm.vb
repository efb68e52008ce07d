' Declares the main window of the NTFS security reports tool as one partial piece of a
' designer-generated form. It holds the fields for the window's controls, image lists, menus,
' dialogs and file watcher. It also holds the flags and form references that the form's other
' parts share. Fields declared WithEvents let handler methods elsewhere in the partial class
' attach through Handles clauses. Dispose releases the component container before the base form
' tears down its own handle and controls.
Namespace NtfsSecurityReports
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declared without WithEvents, like CdlgPrint, so no Handles clause can bind to its events,
    ''' and handlers would have to be attached with AddHandler.
    ''' </summary>
    Public ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' With WithEvents, assigning a new instance to the field moves every Handles-bound handler
    ''' from the old object to the new one.
    ''' </summary>
    Public WithEvents ImgToolBar As System.Windows.Forms.ImageList
    Public WithEvents WarningLabel As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents filterStatus As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents custom As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents msg As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents ProgressLabel As System.Windows.Forms.ToolStripStatusLabel
    Public WithEvents SbrMain As System.Windows.Forms.StatusStrip
    Public WithEvents SmallIconImages As System.Windows.Forms.ImageList
    Public WithEvents LargeIconImages As System.Windows.Forms.ImageList
    Public WithEvents img13by13 As System.Windows.Forms.ImageList
    Public WithEvents ImgEvent As System.Windows.Forms.ImageList
    Public CdlgPrint As System.Windows.Forms.PrintDialog
    Public WithEvents ImgPolicy As System.Windows.Forms.ImageList
    ''' <summary>
    ''' Friend fields are visible only inside this assembly, while the Public fields above can be
    ''' reached from outside it.
    ''' </summary>
    Friend WithEvents hlpProvider As System.Windows.Forms.HelpProvider
    Friend WithEvents dlgOpenFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents img As System.Windows.Forms.ImageList
    Friend WithEvents sbrPanel As System.Windows.Forms.Panel
    ''' <summary>
    ''' The watcher raises its events on a worker thread unless its SynchronizingObject is set, so
    ''' handlers that touch controls depend on that setting.
    ''' </summary>
    Friend WithEvents fswWatcher As System.IO.FileSystemWatcher
    Friend WithEvents ImgListTvw As System.Windows.Forms.ImageList
    Friend WithEvents iml16by16BMPbackup As System.Windows.Forms.ImageList
    Friend WithEvents img16by16 As System.Windows.Forms.ImageList
    Friend WithEvents Picture1 As System.Windows.Forms.PictureBox
    Friend WithEvents MnuPopupSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MnuPopupCustomize As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuPopupFilter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuPopupSep3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MnuPopupExport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuPopupExportP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuPopupPrintP As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuPopupSep4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MnuPopupPowerExport As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuPopupCompare As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MnuPopupSep5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MnuPopupFav As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmnuActionOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuActionAutoHide As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmnuActionClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CMenuForActionPane As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents pbDown As System.Windows.Forms.PictureBox
    Friend WithEvents pbUP As System.Windows.Forms.PictureBox
    Friend WithEvents fraStandardAction As System.Windows.Forms.Panel
    Friend WithEvents fraActionOpenButton As System.Windows.Forms.Panel
    Friend WithEvents cmdFind As System.Windows.Forms.Button
    Friend WithEvents txtFind As System.Windows.Forms.TextBox
    Friend WithEvents cmdOpen As System.Windows.Forms.Button
    Friend WithEvents pbHideOFF As System.Windows.Forms.PictureBox
    Friend WithEvents fraActionTitle As System.Windows.Forms.Panel
    Friend WithEvents pbAutoHide As System.Windows.Forms.PictureBox
    Friend WithEvents lblActionTitle As System.Windows.Forms.Label
    Friend WithEvents pbHideON As System.Windows.Forms.PictureBox
    Friend WithEvents pbClose As System.Windows.Forms.PictureBox
    Friend WithEvents tbAction As System.Windows.Forms.ToolStrip
    Friend WithEvents tlpShowActionFrame As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnShowReportsPane As System.Windows.Forms.Button
    Friend WithEvents btnEvntVwrPane As System.Windows.Forms.Button

    ''' <summary>
    ''' As a Const, its value is copied into every assembly that reads it, so changing it needs
    ''' those callers to be rebuilt.
    ''' </summary>
    Public Const MODULE_NAME As String = "NTFSSecurityManagementSuite-MDIArk"

    ''' <summary>
    ''' Boolean fields start as False, so the form begins with no pane shown, no filter applied and
    ''' no load in progress until code sets them.
    ''' </summary>
    Private _actionPaneVisible As Boolean
    Public ISPrinterAvailable As Boolean
    Private _filterApplied As Boolean
    Private _autoHideEnabled2 As Boolean
    Private _isLoading As Boolean
    ''' <summary>
    ''' The array stays Nothing until it is assigned, so code that reads it must check for that
    ''' first.
    ''' </summary>
    Private _treeNodes As System.Windows.Forms.TreeNode()

    Private _pendingTabName As String
    ''' <summary>
    ''' ElementHost is the Windows Forms control that hosts a WPF element. wpfAddressCtrl can only
    ''' appear on this form through such a host. Both are held as Object, so the form still loads
    ''' where WPF is missing; CreateRibbonHost alone names their types.
    ''' </summary>
    Private _addressBarHost As Object
    ''' <summary>
    ''' Because it is typed as Object, any member call on it is late-bound, and a wrong member name
    ''' fails only at run time.
    ''' </summary>
    Public wpfAddressCtrl As Object
    Private _isEvaluationCopy As Boolean
    Private _isFiltering As Boolean

    'Forms Declarations
    Private _reportForm As System.Windows.Forms.Form
    ''' <summary>
    ''' The child form references stay Nothing until assigned, so each use must allow for a form
    ''' that was never created.
    ''' </summary>
    Private _actionForm As System.Windows.Forms.Form
    Private _previewForm As System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' The flag is True only for an explicit Dispose call, and managed objects such as the
        ' container are touched only then, never during finalization.
        If Disposing Then
            ' The container is Nothing when no component needing it was created, so the check
            ' prevents a null reference on disposal.
            If Not (_components Is Nothing) Then
                _components.Dispose()
            End If
        End If
        ' Runs on both paths so that the base form always releases its window handle and child
        ' controls.
        MyBase.Dispose(Disposing)
    End Sub

End Class
End Namespace
