Namespace NtfsSecurityReports
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReportHosts
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents chkHideIdenticalPermissions As System.Windows.Forms.CheckBox
	Public WithEvents cmdClose As System.Windows.Forms.Button
	Public WithEvents txtReporName As System.Windows.Forms.TextBox
	Public WithEvents lblHideIdenticalPerm As System.Windows.Forms.Label
	Public WithEvents lblCaption As System.Windows.Forms.Label
	Public WithEvents Label1 As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkHideIdenticalPermissions = New System.Windows.Forms.CheckBox()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.txtReporName = New System.Windows.Forms.TextBox()
        Me.lblHideIdenticalPerm = New System.Windows.Forms.Label()
        Me.lblCaption = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.flxHosts = New System.Windows.Forms.DataGridView()
        Me.DomainColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ServerColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.chkIncludeMembership = New System.Windows.Forms.CheckBox()
        Me.chkIncludeSid = New System.Windows.Forms.CheckBox()
        CType(Me.flxHosts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chkHideIdenticalPermissions
        '
        Me.chkHideIdenticalPermissions.BackColor = System.Drawing.SystemColors.Control
        Me.chkHideIdenticalPermissions.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkHideIdenticalPermissions.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkHideIdenticalPermissions.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkHideIdenticalPermissions.Location = New System.Drawing.Point(3, 322)
        Me.chkHideIdenticalPermissions.Name = "chkHideIdenticalPermissions"
        Me.chkHideIdenticalPermissions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkHideIdenticalPermissions.Size = New System.Drawing.Size(13, 13)
        Me.chkHideIdenticalPermissions.TabIndex = 5
        Me.chkHideIdenticalPermissions.Text = "Do not display files that have the same permissions as the parent folder"
        Me.chkHideIdenticalPermissions.UseVisualStyleBackColor = False
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(271, 381)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(77, 23)
        Me.cmdClose.TabIndex = 2
        Me.cmdClose.Text = "&Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'txtReporName
        '
        Me.txtReporName.AcceptsReturn = True
        Me.txtReporName.BackColor = System.Drawing.SystemColors.Control
        Me.txtReporName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtReporName.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtReporName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtReporName.Location = New System.Drawing.Point(78, 6)
        Me.txtReporName.MaxLength = 0
        Me.txtReporName.Name = "txtReporName"
        Me.txtReporName.ReadOnly = True
        Me.txtReporName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtReporName.Size = New System.Drawing.Size(270, 21)
        Me.txtReporName.TabIndex = 1
        '
        'lblHideIdenticalPerm
        '
        Me.lblHideIdenticalPerm.BackColor = System.Drawing.SystemColors.Control
        Me.lblHideIdenticalPerm.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblHideIdenticalPerm.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHideIdenticalPerm.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblHideIdenticalPerm.Location = New System.Drawing.Point(20, 322)
        Me.lblHideIdenticalPerm.Name = "lblHideIdenticalPerm"
        Me.lblHideIdenticalPerm.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblHideIdenticalPerm.Size = New System.Drawing.Size(307, 31)
        Me.lblHideIdenticalPerm.TabIndex = 6
        Me.lblHideIdenticalPerm.Text = "&Do not display files that have the same permissions as the parent folder"
        '
        'lblCaption
        '
        Me.lblCaption.AutoSize = True
        Me.lblCaption.BackColor = System.Drawing.SystemColors.Control
        Me.lblCaption.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCaption.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCaption.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCaption.Location = New System.Drawing.Point(32, 320)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCaption.Size = New System.Drawing.Size(53, 14)
        Me.lblCaption.TabIndex = 4
        Me.lblCaption.Text = "lblCaption"
        Me.lblCaption.Visible = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(2, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(69, 23)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Report Name:"
        '
        'flxHosts
        '
        Me.flxHosts.AllowUserToAddRows = False
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.flxHosts.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle4
        Me.flxHosts.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.flxHosts.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.flxHosts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.flxHosts.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DomainColumn, Me.ServerColumn})
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.flxHosts.DefaultCellStyle = DataGridViewCellStyle5
        Me.flxHosts.Location = New System.Drawing.Point(2, 34)
        Me.flxHosts.MultiSelect = False
        Me.flxHosts.Name = "flxHosts"
        Me.flxHosts.ReadOnly = True
        Me.flxHosts.RowHeadersVisible = False
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.flxHosts.RowsDefaultCellStyle = DataGridViewCellStyle6
        Me.flxHosts.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.flxHosts.Size = New System.Drawing.Size(346, 283)
        Me.flxHosts.TabIndex = 3
        '
        'DomainColumn
        '
        Me.DomainColumn.HeaderText = "Column1"
        Me.DomainColumn.Name = "DataGridViewTextBoxColumn3"
        Me.DomainColumn.ReadOnly = True
        '
        'ServerColumn
        '
        Me.ServerColumn.HeaderText = "Column2"
        Me.ServerColumn.Name = "DataGridViewTextBoxColumn4"
        Me.ServerColumn.ReadOnly = True
        '
        'chkIncludeMembership
        '
        Me.chkIncludeMembership.BackColor = System.Drawing.SystemColors.Control
        Me.chkIncludeMembership.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkIncludeMembership.Enabled = False
        Me.chkIncludeMembership.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkIncludeMembership.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkIncludeMembership.Location = New System.Drawing.Point(3, 356)
        Me.chkIncludeMembership.Name = "chkIncludeMembership"
        Me.chkIncludeMembership.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkIncludeMembership.Size = New System.Drawing.Size(209, 19)
        Me.chkIncludeMembership.TabIndex = 144
        Me.chkIncludeMembership.Text = "Include group membership information"
        Me.chkIncludeMembership.UseVisualStyleBackColor = False
        '
        'chkIncludeSid
        '
        Me.chkIncludeSid.BackColor = System.Drawing.SystemColors.Control
        Me.chkIncludeSid.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkIncludeSid.Enabled = False
        Me.chkIncludeSid.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkIncludeSid.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkIncludeSid.Location = New System.Drawing.Point(3, 381)
        Me.chkIncludeSid.Name = "chkIncludeSid"
        Me.chkIncludeSid.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkIncludeSid.Size = New System.Drawing.Size(123, 18)
        Me.chkIncludeSid.TabIndex = 143
        Me.chkIncludeSid.Text = "Include SID"
        Me.chkIncludeSid.UseVisualStyleBackColor = False
        '
        'frmReportHosts
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(350, 406)
        Me.Controls.Add(Me.chkIncludeMembership)
        Me.Controls.Add(Me.chkIncludeSid)
        Me.Controls.Add(Me.chkHideIdenticalPermissions)
        Me.Controls.Add(Me.flxHosts)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.txtReporName)
        Me.Controls.Add(Me.lblHideIdenticalPerm)
        Me.Controls.Add(Me.lblCaption)
        Me.Controls.Add(Me.Label1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmReportHosts"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Hosts-list"
        CType(Me.flxHosts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
	Public WithEvents flxHosts As System.Windows.Forms.DataGridView
	Friend WithEvents DomainColumn As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents ServerColumn As System.Windows.Forms.DataGridViewTextBoxColumn
	Public WithEvents chkIncludeMembership As System.Windows.Forms.CheckBox
	Public WithEvents chkIncludeSid As System.Windows.Forms.CheckBox
#End Region 
End Class
End Namespace
