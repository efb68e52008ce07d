Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmShareLoadDlg
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmShareLoadDlg))
        Me.ButtonPanel = New System.Windows.Forms.TableLayoutPanel
        Me.OkButton = New System.Windows.Forms.Button
        Me.CancelButton = New System.Windows.Forms.Button
        Me.HostOptionLabel = New System.Windows.Forms.Label
        Me.HostOptionCombo = New System.Windows.Forms.ComboBox
        Me.AddToolStrip = New System.Windows.Forms.ToolStrip
        Me.AddDomainButton = New System.Windows.Forms.ToolStripButton
        Me.tvwUserListServers = New System.Windows.Forms.TreeView
        Me.DescriptionPanel = New System.Windows.Forms.Panel
        Me.HeaderLabel = New System.Windows.Forms.Label
        Me.TopGroupBox = New System.Windows.Forms.GroupBox
        Me.BottomGroupBox = New System.Windows.Forms.GroupBox
        Me.FindLabel = New System.Windows.Forms.Label
        Me.SearchBox = New System.Windows.Forms.TextBox
        Me.FindButton = New System.Windows.Forms.Button
        Me.ClearButton = New System.Windows.Forms.Button
        Me.ButtonPanel.SuspendLayout()
        Me.AddToolStrip.SuspendLayout()
        Me.DescriptionPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'ButtonPanel
        '
        Me.ButtonPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonPanel.ColumnCount = 2
        Me.ButtonPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonPanel.Controls.Add(Me.OkButton, 0, 0)
        Me.ButtonPanel.Controls.Add(Me.CancelButton, 1, 0)
        Me.ButtonPanel.Location = New System.Drawing.Point(323, 284)
        Me.ButtonPanel.Name = "TableLayoutPanel1"
        Me.ButtonPanel.RowCount = 1
        Me.ButtonPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.ButtonPanel.Size = New System.Drawing.Size(153, 29)
        Me.ButtonPanel.TabIndex = 0
        '
        'OkButton
        '
        Me.OkButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OkButton.Location = New System.Drawing.Point(4, 3)
        Me.OkButton.Name = "cmdOK"
        Me.OkButton.Size = New System.Drawing.Size(67, 23)
        Me.OkButton.TabIndex = 0
        Me.OkButton.Text = "OK"
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(81, 3)
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.Size = New System.Drawing.Size(67, 23)
        Me.CancelButton.TabIndex = 1
        Me.CancelButton.Text = "Cancel"
        '
        'HostOptionLabel
        '
        Me.HostOptionLabel.AutoSize = True
        Me.HostOptionLabel.Location = New System.Drawing.Point(12, 41)
        Me.HostOptionLabel.Name = "Label5"
        Me.HostOptionLabel.Size = New System.Drawing.Size(87, 13)
        Me.HostOptionLabel.TabIndex = 110
        Me.HostOptionLabel.Text = "Select an option:"
        '
        'HostOptionCombo
        '
        Me.HostOptionCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.HostOptionCombo.FormattingEnabled = True
        Me.HostOptionCombo.Items.AddRange(New Object() {"Load Shares from Server", "Load Shares from a Scan Profile (Computers)"})
        Me.HostOptionCombo.Location = New System.Drawing.Point(99, 38)
        Me.HostOptionCombo.Name = "cboHostOption"
        Me.HostOptionCombo.Size = New System.Drawing.Size(377, 21)
        Me.HostOptionCombo.TabIndex = 109
        '
        'AddToolStrip
        '
        Me.AddToolStrip.AutoSize = False
        Me.AddToolStrip.CanOverflow = False
        Me.AddToolStrip.Dock = System.Windows.Forms.DockStyle.None
        Me.AddToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.AddToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddDomainButton})
        Me.AddToolStrip.Location = New System.Drawing.Point(381, 73)
        Me.AddToolStrip.Name = "tsAdd"
        Me.AddToolStrip.Size = New System.Drawing.Size(95, 20)
        Me.AddToolStrip.TabIndex = 108
        Me.AddToolStrip.Text = "ToolStrip1"
        '
        'AddDomainButton
        '
        Me.AddDomainButton.Image = CType(resources.GetObject("tsbAddDomain.Image"), System.Drawing.Image)
        Me.AddDomainButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AddDomainButton.Name = "tsbAddDomain"
        Me.AddDomainButton.Size = New System.Drawing.Size(89, 17)
        Me.AddDomainButton.Text = "Add Domains"
        '
        'tvwUserListServers
        '
        Me.tvwUserListServers.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvwUserListServers.HideSelection = False
        Me.tvwUserListServers.Indent = 20
        Me.tvwUserListServers.ItemHeight = 20
        Me.tvwUserListServers.Location = New System.Drawing.Point(15, 94)
        Me.tvwUserListServers.Name = "tvwUserListServers"
        Me.tvwUserListServers.Size = New System.Drawing.Size(461, 178)
        Me.tvwUserListServers.TabIndex = 107
        '
        'DescriptionPanel
        '
        Me.DescriptionPanel.BackColor = System.Drawing.SystemColors.Window
        Me.DescriptionPanel.Controls.Add(Me.HeaderLabel)
        Me.DescriptionPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionPanel.Location = New System.Drawing.Point(0, 0)
        Me.DescriptionPanel.Name = "pnldescription"
        Me.DescriptionPanel.Size = New System.Drawing.Size(481, 29)
        Me.DescriptionPanel.TabIndex = 111
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HeaderLabel.Location = New System.Drawing.Point(3, 2)
        Me.HeaderLabel.Name = "lblHeader"
        Me.HeaderLabel.Size = New System.Drawing.Size(181, 19)
        Me.HeaderLabel.TabIndex = 0
        Me.HeaderLabel.Text = "Select Share Folders"
        '
        'TopGroupBox
        '
        Me.TopGroupBox.Location = New System.Drawing.Point(0, 32)
        Me.TopGroupBox.Name = "GroupBox2"
        Me.TopGroupBox.Size = New System.Drawing.Size(555, 3)
        Me.TopGroupBox.TabIndex = 113
        Me.TopGroupBox.TabStop = False
        Me.TopGroupBox.Text = "GroupBox2"
        '
        'BottomGroupBox
        '
        Me.BottomGroupBox.Location = New System.Drawing.Point(0, 277)
        Me.BottomGroupBox.Name = "GroupBox1"
        Me.BottomGroupBox.Size = New System.Drawing.Size(555, 3)
        Me.BottomGroupBox.TabIndex = 114
        Me.BottomGroupBox.TabStop = False
        Me.BottomGroupBox.Text = "GroupBox1"
        '
        'FindLabel
        '
        Me.FindLabel.AutoSize = True
        Me.FindLabel.Location = New System.Drawing.Point(12, 292)
        Me.FindLabel.Name = "Label1"
        Me.FindLabel.Size = New System.Drawing.Size(30, 13)
        Me.FindLabel.TabIndex = 115
        Me.FindLabel.Text = "Find:"
        '
        'SearchBox
        '
        Me.SearchBox.Location = New System.Drawing.Point(48, 289)
        Me.SearchBox.Name = "txtSearch"
        Me.SearchBox.Size = New System.Drawing.Size(154, 20)
        Me.SearchBox.TabIndex = 116
        '
        'FindButton
        '
        Me.FindButton.Image = CType(resources.GetObject("cmdFind.Image"), System.Drawing.Image)
        Me.FindButton.Location = New System.Drawing.Point(208, 284)
        Me.FindButton.Name = "cmdFind"
        Me.FindButton.Size = New System.Drawing.Size(32, 29)
        Me.FindButton.TabIndex = 117
        Me.FindButton.UseVisualStyleBackColor = True
        '
        'ClearButton
        '
        Me.ClearButton.Location = New System.Drawing.Point(246, 287)
        Me.ClearButton.Name = "cmdClear"
        Me.ClearButton.Size = New System.Drawing.Size(44, 23)
        Me.ClearButton.TabIndex = 118
        Me.ClearButton.Text = "Clear"
        Me.ClearButton.UseVisualStyleBackColor = True
        '
        'frmShareLoadDlg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(481, 315)
        Me.Controls.Add(Me.ClearButton)
        Me.Controls.Add(Me.FindButton)
        Me.Controls.Add(Me.SearchBox)
        Me.Controls.Add(Me.FindLabel)
        Me.Controls.Add(Me.BottomGroupBox)
        Me.Controls.Add(Me.TopGroupBox)
        Me.Controls.Add(Me.DescriptionPanel)
        Me.Controls.Add(Me.HostOptionLabel)
        Me.Controls.Add(Me.HostOptionCombo)
        Me.Controls.Add(Me.tvwUserListServers)
        Me.Controls.Add(Me.ButtonPanel)
        Me.Controls.Add(Me.AddToolStrip)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmShareLoadDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Shares Loading Dialog"
        Me.ButtonPanel.ResumeLayout(False)
        Me.AddToolStrip.ResumeLayout(False)
        Me.AddToolStrip.PerformLayout()
        Me.DescriptionPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents HostOptionLabel As System.Windows.Forms.Label
    Friend WithEvents HostOptionCombo As System.Windows.Forms.ComboBox
    Friend WithEvents AddToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents AddDomainButton As System.Windows.Forms.ToolStripButton
    Public WithEvents tvwUserListServers As System.Windows.Forms.TreeView
    Friend WithEvents DescriptionPanel As System.Windows.Forms.Panel
    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
    Friend WithEvents TopGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents BottomGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents FindLabel As System.Windows.Forms.Label
    Friend WithEvents SearchBox As System.Windows.Forms.TextBox
    Friend WithEvents FindButton As System.Windows.Forms.Button
    Friend WithEvents ClearButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
End Class
End Namespace
