Imports NTFSSecurityManagementSuiteCommon

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportExportForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Managed components are released only on the Dispose path, not from the finalizer, where
        ' they may already have been finalized.
        If Disposing Then
            ' The container is created by InitializeComponent, so this check covers a form
            ' disposed before that call.
            If Not (_components Is Nothing) Then
                ' The tray icon and tooltip belong to this container, so disposing it also removes
                ' the tray icon from the notification area.
                _components.Dispose()
            End If
        End If
        ' Called on both paths so the window handle is always released.
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Public ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' The status box runs from 4 to 35 vertically and this box starts at 35, so the two read-only,
    ''' borderless boxes stack into one text panel ending at 105.
    ''' </summary>
    Public WithEvents txtFolderName As System.Windows.Forms.TextBox
    Public WithEvents txtStatus As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Added to Controls after both text boxes, so it sits below them in z-order and is covered
    ''' where they overlap.
    ''' </summary>
    Public WithEvents LblStatus As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReportExportForm))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me._components)
        Me.txtFolderName = New System.Windows.Forms.TextBox()
        Me.txtStatus = New System.Windows.Forms.TextBox()
        Me.LblStatus = New System.Windows.Forms.Label()
        Me.ReportGrid = New System.Windows.Forms.DataGridView()
        Me.FirstColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SecondColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.fennodexProgBar = New System.Windows.Forms.DataGridView()
        Me.NTFSSANotification = New System.Windows.Forms.NotifyIcon(Me._components)
        Me.NTFSSAMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.HideMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.ReportGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fennodexProgBar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.NTFSSAMenuStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtFolderName
        '
        Me.txtFolderName.AcceptsReturn = True
        Me.txtFolderName.BackColor = System.Drawing.SystemColors.Control
        Me.txtFolderName.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtFolderName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFolderName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFolderName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFolderName.Location = New System.Drawing.Point(2, 35)
        Me.txtFolderName.MaxLength = 0
        Me.txtFolderName.Multiline = True
        Me.txtFolderName.Name = "txtFolderName"
        Me.txtFolderName.ReadOnly = True
        Me.txtFolderName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFolderName.Size = New System.Drawing.Size(319, 70)
        Me.txtFolderName.TabIndex = 3
        Me.txtFolderName.Text = "Text1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Text2" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) &
    "Text3" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'txtStatus
        '
        Me.txtStatus.AcceptsReturn = True
        Me.txtStatus.BackColor = System.Drawing.SystemColors.Control
        Me.txtStatus.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtStatus.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtStatus.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStatus.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtStatus.Location = New System.Drawing.Point(2, 4)
        Me.txtStatus.MaxLength = 0
        Me.txtStatus.Multiline = True
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.ReadOnly = True
        Me.txtStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtStatus.Size = New System.Drawing.Size(319, 31)
        Me.txtStatus.TabIndex = 2
        Me.txtStatus.Text = "Text1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Text2" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'LblStatus
        '
        Me.LblStatus.BackColor = System.Drawing.SystemColors.Control
        Me.LblStatus.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblStatus.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblStatus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblStatus.Location = New System.Drawing.Point(8, 15)
        Me.LblStatus.Name = "LblStatus"
        Me.LblStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblStatus.Size = New System.Drawing.Size(305, 47)
        Me.LblStatus.TabIndex = 0
        Me.LblStatus.Text = "Status : "
        '
        'ReportGrid
        '
        Me.ReportGrid.AllowUserToAddRows = False
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReportGrid.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.ReportGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.ReportGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.ReportGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.FirstColumn, Me.SecondColumn})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ReportGrid.DefaultCellStyle = DataGridViewCellStyle2
        Me.ReportGrid.Location = New System.Drawing.Point(200, 88)
        Me.ReportGrid.MultiSelect = False
        Me.ReportGrid.Name = "Grd1"
        Me.ReportGrid.ReadOnly = True
        Me.ReportGrid.RowHeadersVisible = False
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ReportGrid.RowsDefaultCellStyle = DataGridViewCellStyle3
        Me.ReportGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.ReportGrid.Size = New System.Drawing.Size(121, 49)
        Me.ReportGrid.TabIndex = 4
        Me.ReportGrid.Visible = False
        '
        'FirstColumn
        '
        Me.FirstColumn.HeaderText = "Column1"
        Me.FirstColumn.Name = "DataGridViewTextBoxColumn3"
        Me.FirstColumn.ReadOnly = True
        '
        'SecondColumn
        '
        Me.SecondColumn.HeaderText = "Column2"
        Me.SecondColumn.Name = "DataGridViewTextBoxColumn4"
        Me.SecondColumn.ReadOnly = True
        '
        'fennodexProgBar
        '
        Me.fennodexProgBar.AllowUserToAddRows = False
        Me.fennodexProgBar.AllowUserToResizeColumns = False
        Me.fennodexProgBar.AllowUserToResizeRows = False
        Me.fennodexProgBar.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.fennodexProgBar.BackgroundColor = System.Drawing.SystemColors.Control
        Me.fennodexProgBar.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.fennodexProgBar.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.fennodexProgBar.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.fennodexProgBar.ColumnHeadersVisible = False
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.HotTrack
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.fennodexProgBar.DefaultCellStyle = DataGridViewCellStyle4
        Me.fennodexProgBar.GridColor = System.Drawing.SystemColors.Control
        Me.fennodexProgBar.Location = New System.Drawing.Point(0, 88)
        Me.fennodexProgBar.Name = "fennodexProgBar"
        Me.fennodexProgBar.RowHeadersVisible = False
        Me.fennodexProgBar.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.fennodexProgBar.Size = New System.Drawing.Size(323, 19)
        Me.fennodexProgBar.TabIndex = 12
        '
        'NTFSSANotification
        '
        Me.NTFSSANotification.BalloonTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.NTFSSANotification.BalloonTipText = "Pelvera NTFS Security Management Suite Scheduler"
        Me.NTFSSANotification.BalloonTipTitle = "Pelvera NTFS Security Management Suite"
        Me.NTFSSANotification.ContextMenuStrip = Me.NTFSSAMenuStrip
        Me.NTFSSANotification.Icon = CType(resources.GetObject("NTFSSANotification.Icon"), System.Drawing.Icon)
        Me.NTFSSANotification.Text = "Pelvera NTFS Security Management Suite Scheduler"
        Me.NTFSSANotification.Visible = True
        '
        'NTFSSAMenuStrip
        '
        Me.NTFSSAMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HideMenuItem, Me.ShowMenuItem})
        Me.NTFSSAMenuStrip.Name = "NTFSSAMenuStrip"
        Me.NTFSSAMenuStrip.Size = New System.Drawing.Size(112, 48)
        '
        'HideMenuItem
        '
        Me.HideMenuItem.Name = "HideMenuItem"
        Me.HideMenuItem.Size = New System.Drawing.Size(111, 22)
        Me.HideMenuItem.Text = "Hide"
        '
        'ShowMenuItem
        '
        Me.ShowMenuItem.Name = "ShowMenuItem"
        Me.ShowMenuItem.Size = New System.Drawing.Size(111, 22)
        Me.ShowMenuItem.Text = "Show"
        '
        'frmExporter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(323, 107)
        Me.ControlBox = False
        Me.Controls.Add(Me.fennodexProgBar)
        Me.Controls.Add(Me.txtFolderName)
        Me.Controls.Add(Me.txtStatus)
        Me.Controls.Add(Me.LblStatus)
        Me.Controls.Add(Me.ReportGrid)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmExporter"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Scheduled Report Generator"
        CType(Me.ReportGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fennodexProgBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.NTFSSAMenuStrip.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    ''' <summary>
    ''' Starts hidden, and its Name is "Grd1", so lookups by name must use that string rather than
    ''' the field name.
    ''' </summary>
    Public WithEvents ReportGrid As System.Windows.Forms.DataGridView
    ''' <summary>
    ''' The column Name values differ from the field names, so lookups in Columns by name must use
    ''' those strings.
    ''' </summary>
    Friend WithEvents FirstColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SecondColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    ''' <summary>
    ''' Sits at the bottom of the client area: top 88 plus height 19 gives the client height of 107.
    ''' </summary>
    Public WithEvents fennodexProgBar As System.Windows.Forms.DataGridView
    ''' <summary>
    ''' Visible from initialization with the Hide and Show menu attached, while the form itself
    ''' stays off the taskbar.
    ''' </summary>
    Public WithEvents NTFSSANotification As System.Windows.Forms.NotifyIcon
    Friend WithEvents NTFSSAMenuStrip As System.Windows.Forms.ContextMenuStrip
    Public WithEvents HideMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ShowMenuItem As System.Windows.Forms.ToolStripMenuItem

#Region "Variable"

    Dim _isLoading As Boolean
    Dim _folderPath As String
    Dim _connection As Object
    Dim _isCancelled As Boolean
    Dim _reportSource As Object
    Dim _printerName As String
    Dim _evalMessage As String
    Dim _autoStart As Boolean
    Dim _taskName As String
    Dim _logFilePath As String
    Dim _auditLabel As String
    Dim _progressControl As NTFSAuditorSchedule.FennodexProgressControl

    Dim _hasError As Boolean
    ''' <summary>
    ''' Short holds up to 32,767; with Visual Basic's default overflow checking, adding one more
    ''' raises OverflowException.
    ''' </summary>
    Dim _exportCount As Short
    Dim _hasDetailFlag As Boolean
    Dim _hasSummaryFlag As Boolean
    Dim _lastDbName As String

    Dim _lastQuery As String
    Dim _evalType As mGlob.FENNODEXEvalType
    Dim _sqlExporter As SQLExportInfo

#End Region

#Region "Hide Form Caret"
    ''' <summary>
    ''' HideCaret takes the handle of the window that owns the caret.
    ''' </summary>
    Private Declare Function HideCaret Lib "user32" (ByVal Val As Integer) As Integer
#End Region

#Region "Form Events"
    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment on the UI thread for COM-based features such
    ''' as common dialogs.
    ''' </summary>
    <STAThread>
    Public Shared Sub Main()
        ' Run ends its message loop when this default instance closes, so closing the form ends
        ' the program.
        Application.Run(My.Forms.ReportExportForm)
    End Sub

#End Region


#Region " Project Upgradation Issues "

    Dim _reportRows As Short
    Dim _pageIndex As Short

#End Region

    ''' <summary>
    ''' Auto-implemented, so it reads Nothing until a caller assigns it.
    ''' </summary>
    Public Property ValidatorInfo As ValidatorStreamInfo
End Class
