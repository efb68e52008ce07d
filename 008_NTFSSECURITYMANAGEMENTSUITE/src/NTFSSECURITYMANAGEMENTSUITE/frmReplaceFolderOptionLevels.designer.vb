Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReplaceFolderOptionLevels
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
        Me.rdoReplaceLeafnodes = New System.Windows.Forms.RadioButton()
        Me.SubfolderLevelsLabel = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.UDApplyafter = New System.Windows.Forms.NumericUpDown()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.UDApplyOnlyon = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.UDApplyUpto = New System.Windows.Forms.NumericUpDown()
        Me.rdoReplaceafter = New System.Windows.Forms.RadioButton()
        Me.rdoReplaceonlyon = New System.Windows.Forms.RadioButton()
        Me.rdoReplaceUpto = New System.Windows.Forms.RadioButton()
        Me.Frame11 = New System.Windows.Forms.GroupBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.OnLevelSuffixLabel = New System.Windows.Forms.Label()
        Me.AfterLevelSuffixLabel = New System.Windows.Forms.Label()
        Me.UptoLevelSuffixLabel = New System.Windows.Forms.Label()
        Me.UptoWordLabel = New System.Windows.Forms.Label()
        Me.OnlyWordLabel = New System.Windows.Forms.Label()
        Me.AfterWordLabel = New System.Windows.Forms.Label()
        Me.LeafWordLabel = New System.Windows.Forms.Label()
        Me.LeafSuffixLabel = New System.Windows.Forms.Label()
        CType(Me.UDApplyafter, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UDApplyOnlyon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UDApplyUpto, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'rdoReplaceLeafnodes
        '
        Me.rdoReplaceLeafnodes.AutoSize = True
        Me.rdoReplaceLeafnodes.Location = New System.Drawing.Point(11, 115)
        Me.rdoReplaceLeafnodes.Name = "rdoReplaceLeafnodes"
        Me.rdoReplaceLeafnodes.Size = New System.Drawing.Size(82, 17)
        Me.rdoReplaceLeafnodes.TabIndex = 38
        Me.rdoReplaceLeafnodes.Text = "Include only"
        Me.rdoReplaceLeafnodes.UseVisualStyleBackColor = True
        '
        'SubfolderLevelsLabel
        '
        Me.SubfolderLevelsLabel.AutoSize = True
        Me.SubfolderLevelsLabel.Location = New System.Drawing.Point(2, 7)
        Me.SubfolderLevelsLabel.Name = "Label5"
        Me.SubfolderLevelsLabel.Size = New System.Drawing.Size(92, 13)
        Me.SubfolderLevelsLabel.TabIndex = 37
        Me.SubfolderLevelsLabel.Text = "Sub-folder Levels:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(198, 92)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(204, 13)
        Me.Label4.TabIndex = 36
        Me.Label4.Text = "level of sub-folder(s) in the shared folder"
        '
        'UDApplyafter
        '
        Me.UDApplyafter.Enabled = False
        Me.UDApplyafter.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UDApplyafter.Location = New System.Drawing.Point(131, 88)
        Me.UDApplyafter.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.UDApplyafter.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.UDApplyafter.Name = "UDApplyafter"
        Me.UDApplyafter.Size = New System.Drawing.Size(46, 21)
        Me.UDApplyafter.TabIndex = 35
        Me.UDApplyafter.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(156, 62)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(204, 13)
        Me.Label3.TabIndex = 34
        Me.Label3.Text = "level of sub-folder(s) in the shared folder"
        '
        'UDApplyOnlyon
        '
        Me.UDApplyOnlyon.Enabled = False
        Me.UDApplyOnlyon.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UDApplyOnlyon.Location = New System.Drawing.Point(92, 59)
        Me.UDApplyOnlyon.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.UDApplyOnlyon.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.UDApplyOnlyon.Name = "UDApplyOnlyon"
        Me.UDApplyOnlyon.Size = New System.Drawing.Size(45, 21)
        Me.UDApplyOnlyon.TabIndex = 33
        Me.UDApplyOnlyon.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(163, 34)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(204, 13)
        Me.Label2.TabIndex = 32
        Me.Label2.Text = "level of sub-folder(s) in the shared folder"
        '
        'UDApplyUpto
        '
        Me.UDApplyUpto.Enabled = False
        Me.UDApplyUpto.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UDApplyUpto.Location = New System.Drawing.Point(97, 29)
        Me.UDApplyUpto.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.UDApplyUpto.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.UDApplyUpto.Name = "UDApplyUpto"
        Me.UDApplyUpto.Size = New System.Drawing.Size(46, 21)
        Me.UDApplyUpto.TabIndex = 31
        Me.UDApplyUpto.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'rdoReplaceafter
        '
        Me.rdoReplaceafter.AutoSize = True
        Me.rdoReplaceafter.Location = New System.Drawing.Point(11, 88)
        Me.rdoReplaceafter.Name = "rdoReplaceafter"
        Me.rdoReplaceafter.Size = New System.Drawing.Size(94, 17)
        Me.rdoReplaceafter.TabIndex = 30
        Me.rdoReplaceafter.Text = "Include folders"
        Me.rdoReplaceafter.UseVisualStyleBackColor = True
        '
        'rdoReplaceonlyon
        '
        Me.rdoReplaceonlyon.AutoSize = True
        Me.rdoReplaceonlyon.Location = New System.Drawing.Point(11, 60)
        Me.rdoReplaceonlyon.Name = "rdoReplaceonlyon"
        Me.rdoReplaceonlyon.Size = New System.Drawing.Size(60, 17)
        Me.rdoReplaceonlyon.TabIndex = 29
        Me.rdoReplaceonlyon.Text = "Include"
        Me.rdoReplaceonlyon.UseVisualStyleBackColor = True
        '
        'rdoReplaceUpto
        '
        Me.rdoReplaceUpto.AutoSize = True
        Me.rdoReplaceUpto.Location = New System.Drawing.Point(11, 30)
        Me.rdoReplaceUpto.Name = "rdoReplaceUpto"
        Me.rdoReplaceUpto.Size = New System.Drawing.Size(60, 17)
        Me.rdoReplaceUpto.TabIndex = 28
        Me.rdoReplaceUpto.Text = "Include"
        Me.rdoReplaceUpto.UseVisualStyleBackColor = True
        '
        'Frame11
        '
        Me.Frame11.BackColor = System.Drawing.SystemColors.Control
        Me.Frame11.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame11.Location = New System.Drawing.Point(-1, 132)
        Me.Frame11.Name = "Frame11"
        Me.Frame11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame11.Size = New System.Drawing.Size(410, 8)
        Me.Frame11.TabIndex = 39
        Me.Frame11.TabStop = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(333, 141)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(65, 25)
        Me.cmdCancel.TabIndex = 41
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(265, 141)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(65, 25)
        Me.cmdOK.TabIndex = 40
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'OnLevelSuffixLabel
        '
        Me.OnLevelSuffixLabel.AutoSize = True
        Me.OnLevelSuffixLabel.Enabled = False
        Me.OnLevelSuffixLabel.Location = New System.Drawing.Point(138, 58)
        Me.OnLevelSuffixLabel.Name = "lblReplaceOn"
        Me.OnLevelSuffixLabel.Size = New System.Drawing.Size(15, 13)
        Me.OnLevelSuffixLabel.TabIndex = 42
        Me.OnLevelSuffixLabel.Text = "st"
        '
        'AfterLevelSuffixLabel
        '
        Me.AfterLevelSuffixLabel.AutoSize = True
        Me.AfterLevelSuffixLabel.Enabled = False
        Me.AfterLevelSuffixLabel.Location = New System.Drawing.Point(180, 87)
        Me.AfterLevelSuffixLabel.Name = "lblReplaceAfter"
        Me.AfterLevelSuffixLabel.Size = New System.Drawing.Size(15, 13)
        Me.AfterLevelSuffixLabel.TabIndex = 43
        Me.AfterLevelSuffixLabel.Text = "st"
        '
        'UptoLevelSuffixLabel
        '
        Me.UptoLevelSuffixLabel.AutoSize = True
        Me.UptoLevelSuffixLabel.Enabled = False
        Me.UptoLevelSuffixLabel.Location = New System.Drawing.Point(146, 28)
        Me.UptoLevelSuffixLabel.Name = "lblReplaceUpto"
        Me.UptoLevelSuffixLabel.Size = New System.Drawing.Size(15, 13)
        Me.UptoLevelSuffixLabel.TabIndex = 44
        Me.UptoLevelSuffixLabel.Text = "st"
        '
        'UptoWordLabel
        '
        Me.UptoWordLabel.AutoSize = True
        Me.UptoWordLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UptoWordLabel.Location = New System.Drawing.Point(66, 32)
        Me.UptoWordLabel.Name = "lblUpto1"
        Me.UptoWordLabel.Size = New System.Drawing.Size(28, 13)
        Me.UptoWordLabel.TabIndex = 45
        Me.UptoWordLabel.Text = "upto"
        '
        'OnlyWordLabel
        '
        Me.OnlyWordLabel.AutoSize = True
        Me.OnlyWordLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OnlyWordLabel.Location = New System.Drawing.Point(65, 62)
        Me.OnlyWordLabel.Name = "lblOnlyon1"
        Me.OnlyWordLabel.Size = New System.Drawing.Size(26, 13)
        Me.OnlyWordLabel.TabIndex = 46
        Me.OnlyWordLabel.Text = "only"
        '
        'AfterWordLabel
        '
        Me.AfterWordLabel.AutoSize = True
        Me.AfterWordLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AfterWordLabel.Location = New System.Drawing.Point(100, 90)
        Me.AfterWordLabel.Name = "lblAfter1"
        Me.AfterWordLabel.Size = New System.Drawing.Size(28, 13)
        Me.AfterWordLabel.TabIndex = 47
        Me.AfterWordLabel.Text = "after"
        '
        'LeafWordLabel
        '
        Me.LeafWordLabel.AutoSize = True
        Me.LeafWordLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LeafWordLabel.Location = New System.Drawing.Point(89, 117)
        Me.LeafWordLabel.Name = "lblLeaf1"
        Me.LeafWordLabel.Size = New System.Drawing.Size(56, 13)
        Me.LeafWordLabel.TabIndex = 48
        Me.LeafWordLabel.Text = "leaf nodes"
        '
        'LeafSuffixLabel
        '
        Me.LeafSuffixLabel.AutoSize = True
        Me.LeafSuffixLabel.Location = New System.Drawing.Point(143, 117)
        Me.LeafSuffixLabel.Name = "lblLeaf2"
        Me.LeafSuffixLabel.Size = New System.Drawing.Size(97, 13)
        Me.LeafSuffixLabel.TabIndex = 49
        Me.LeafSuffixLabel.Text = "in the shared folder"
        '
        'frmReplaceFolderOptionLevels
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(401, 168)
        Me.Controls.Add(Me.LeafSuffixLabel)
        Me.Controls.Add(Me.LeafWordLabel)
        Me.Controls.Add(Me.AfterWordLabel)
        Me.Controls.Add(Me.OnlyWordLabel)
        Me.Controls.Add(Me.UptoWordLabel)
        Me.Controls.Add(Me.UptoLevelSuffixLabel)
        Me.Controls.Add(Me.AfterLevelSuffixLabel)
        Me.Controls.Add(Me.OnLevelSuffixLabel)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.Frame11)
        Me.Controls.Add(Me.rdoReplaceLeafnodes)
        Me.Controls.Add(Me.SubfolderLevelsLabel)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.UDApplyafter)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.UDApplyOnlyon)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.UDApplyUpto)
        Me.Controls.Add(Me.rdoReplaceafter)
        Me.Controls.Add(Me.rdoReplaceonlyon)
        Me.Controls.Add(Me.rdoReplaceUpto)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmReplaceFolderOptionLevels"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Subfolder Levels"
        CType(Me.UDApplyafter, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UDApplyOnlyon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UDApplyUpto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SubfolderLevelsLabel As System.Windows.Forms.Label
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents UDApplyafter As System.Windows.Forms.NumericUpDown
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents UDApplyOnlyon As System.Windows.Forms.NumericUpDown
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents UDApplyUpto As System.Windows.Forms.NumericUpDown
    Public WithEvents Frame11 As System.Windows.Forms.GroupBox
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents rdoReplaceLeafnodes As System.Windows.Forms.RadioButton
    Public WithEvents rdoReplaceafter As System.Windows.Forms.RadioButton
    Public WithEvents rdoReplaceonlyon As System.Windows.Forms.RadioButton
    Public WithEvents rdoReplaceUpto As System.Windows.Forms.RadioButton
    Friend WithEvents OnLevelSuffixLabel As System.Windows.Forms.Label
    Friend WithEvents AfterLevelSuffixLabel As System.Windows.Forms.Label
    Friend WithEvents UptoLevelSuffixLabel As System.Windows.Forms.Label
    Friend WithEvents UptoWordLabel As System.Windows.Forms.Label
    Friend WithEvents OnlyWordLabel As System.Windows.Forms.Label
    Friend WithEvents AfterWordLabel As System.Windows.Forms.Label
    Friend WithEvents LeafWordLabel As System.Windows.Forms.Label
    Friend WithEvents LeafSuffixLabel As System.Windows.Forms.Label
End Class
End Namespace
