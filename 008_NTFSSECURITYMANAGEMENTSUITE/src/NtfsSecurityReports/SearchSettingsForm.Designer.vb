Namespace NtfsSecurityReports
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SearchSettingsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public ToolTip1 As System.Windows.Forms.ToolTip

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SearchSettingsForm))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.ForwardButton = New System.Windows.Forms.Button()
        Me.BackwardButton = New System.Windows.Forms.Button()
        Me.ValueColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PropertiesColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.flxHosts = New System.Windows.Forms.DataGridView()
        Me.SummaryGroupBox = New System.Windows.Forms.GroupBox()
        Me.SummaryTextBox = New System.Windows.Forms.RichTextBox()
        CType(Me.flxHosts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdClose.Location = New System.Drawing.Point(296, 241)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdClose.Size = New System.Drawing.Size(77, 22)
        Me.cmdClose.TabIndex = 2
        Me.cmdClose.Text = "&Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'ForwardButton
        '
        Me.ForwardButton.Image = CType(resources.GetObject("cmdForward.Image"), System.Drawing.Image)
        Me.ForwardButton.Location = New System.Drawing.Point(28, 276)
        Me.ForwardButton.Name = "cmdForward"
        Me.ForwardButton.Size = New System.Drawing.Size(10, 23)
        Me.ForwardButton.TabIndex = 4
        Me.ForwardButton.UseVisualStyleBackColor = True
        Me.ForwardButton.Visible = False
        '
        'BackwardButton
        '
        Me.BackwardButton.Image = CType(resources.GetObject("cmdBackward.Image"), System.Drawing.Image)
        Me.BackwardButton.Location = New System.Drawing.Point(44, 276)
        Me.BackwardButton.Name = "cmdBackward"
        Me.BackwardButton.Size = New System.Drawing.Size(10, 23)
        Me.BackwardButton.TabIndex = 5
        Me.BackwardButton.UseVisualStyleBackColor = True
        Me.BackwardButton.Visible = False
        '
        'ValueColumn
        '
        Me.ValueColumn.HeaderText = "Value"
        Me.ValueColumn.Name = "Value"
        Me.ValueColumn.ReadOnly = True
        '
        'PropertiesColumn
        '
        Me.PropertiesColumn.HeaderText = "Properties"
        Me.PropertiesColumn.Name = "Properties"
        Me.PropertiesColumn.ReadOnly = True
        '
        'flxHosts
        '
        Me.flxHosts.AllowUserToAddRows = False
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.flxHosts.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.flxHosts.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.flxHosts.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.flxHosts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.flxHosts.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.PropertiesColumn, Me.ValueColumn})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.flxHosts.DefaultCellStyle = DataGridViewCellStyle2
        Me.flxHosts.Location = New System.Drawing.Point(28, 289)
        Me.flxHosts.MultiSelect = False
        Me.flxHosts.Name = "flxHosts"
        Me.flxHosts.ReadOnly = True
        Me.flxHosts.RowHeadersVisible = False
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.flxHosts.RowsDefaultCellStyle = DataGridViewCellStyle3
        Me.flxHosts.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.flxHosts.Size = New System.Drawing.Size(10, 10)
        Me.flxHosts.TabIndex = 3
        Me.flxHosts.Visible = False
        '
        'SummaryGroupBox
        '
        Me.SummaryGroupBox.Location = New System.Drawing.Point(2, 232)
        Me.SummaryGroupBox.Name = "GroupBox1"
        Me.SummaryGroupBox.Size = New System.Drawing.Size(388, 3)
        Me.SummaryGroupBox.TabIndex = 7
        Me.SummaryGroupBox.TabStop = False
        '
        'SummaryTextBox
        '
        Me.SummaryTextBox.Location = New System.Drawing.Point(2, 3)
        Me.SummaryTextBox.Name = "SummaryRichTextBox"
        Me.SummaryTextBox.ReadOnly = True
        Me.SummaryTextBox.Size = New System.Drawing.Size(371, 223)
        Me.SummaryTextBox.TabIndex = 8
        Me.SummaryTextBox.Text = ""
        '
        'SearchSettingsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(378, 265)
        Me.ControlBox = False
        Me.Controls.Add(Me.SummaryTextBox)
        Me.Controls.Add(Me.SummaryGroupBox)
        Me.Controls.Add(Me.BackwardButton)
        Me.Controls.Add(Me.ForwardButton)
        Me.Controls.Add(Me.flxHosts)
        Me.Controls.Add(Me.cmdClose)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSearchSettings"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Summary"
        CType(Me.flxHosts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents ForwardButton As System.Windows.Forms.Button
    Friend WithEvents BackwardButton As System.Windows.Forms.Button
    Friend WithEvents ValueColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents PropertiesColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents flxHosts As System.Windows.Forms.DataGridView
    Friend WithEvents SummaryGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents SummaryTextBox As System.Windows.Forms.RichTextBox
End Class
End Namespace
