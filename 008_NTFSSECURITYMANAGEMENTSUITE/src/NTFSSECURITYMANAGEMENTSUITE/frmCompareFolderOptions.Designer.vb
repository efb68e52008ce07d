Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCompareFolderOptions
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
        Me.FolderLevelsLabel = New System.Windows.Forms.Label()
        Me.rdoCompareUpto = New System.Windows.Forms.RadioButton()
        Me.UDApplyUpto = New System.Windows.Forms.NumericUpDown()
        Me.UptoSuffixLabel = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CompareOnlyOnRadio = New System.Windows.Forms.RadioButton()
        Me.UDOnlyOn = New System.Windows.Forms.NumericUpDown()
        Me.OnlyOnSuffixLabel = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CompareAfterRadio = New System.Windows.Forms.RadioButton()
        Me.UDAfter = New System.Windows.Forms.NumericUpDown()
        Me.AfterSuffixLabel = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CompareLeafNodesRadio = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.Leaf2Label = New System.Windows.Forms.Label()
        Me.Leaf1Label = New System.Windows.Forms.Label()
        Me.AfterUnderlineLabel = New System.Windows.Forms.Label()
        Me.OnlyOnUnderlineLabel = New System.Windows.Forms.Label()
        Me.UptoUnderlineLabel = New System.Windows.Forms.Label()
        CType(Me.UDApplyUpto, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UDOnlyOn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UDAfter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'FolderLevelsLabel
        '
        Me.FolderLevelsLabel.AutoSize = True
        Me.FolderLevelsLabel.Location = New System.Drawing.Point(1, 9)
        Me.FolderLevelsLabel.Name = "Label5"
        Me.FolderLevelsLabel.Size = New System.Drawing.Size(70, 13)
        Me.FolderLevelsLabel.TabIndex = 16
        Me.FolderLevelsLabel.Text = "Folder Levels"
        '
        'rdoCompareUpto
        '
        Me.rdoCompareUpto.AutoSize = True
        Me.rdoCompareUpto.Location = New System.Drawing.Point(4, 27)
        Me.rdoCompareUpto.Name = "rdoCompareUpto"
        Me.rdoCompareUpto.Size = New System.Drawing.Size(67, 17)
        Me.rdoCompareUpto.TabIndex = 17
        Me.rdoCompareUpto.Text = "Compare"
        Me.rdoCompareUpto.UseVisualStyleBackColor = True
        '
        'UDApplyUpto
        '
        Me.UDApplyUpto.Enabled = False
        Me.UDApplyUpto.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UDApplyUpto.Location = New System.Drawing.Point(94, 27)
        Me.UDApplyUpto.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.UDApplyUpto.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.UDApplyUpto.Name = "UDApplyUpto"
        Me.UDApplyUpto.Size = New System.Drawing.Size(46, 21)
        Me.UDApplyUpto.TabIndex = 22
        Me.UDApplyUpto.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'UptoSuffixLabel
        '
        Me.UptoSuffixLabel.AutoSize = True
        Me.UptoSuffixLabel.Enabled = False
        Me.UptoSuffixLabel.Location = New System.Drawing.Point(141, 27)
        Me.UptoSuffixLabel.Name = "lblUpto"
        Me.UptoSuffixLabel.Size = New System.Drawing.Size(15, 13)
        Me.UptoSuffixLabel.TabIndex = 32
        Me.UptoSuffixLabel.Text = "st"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(161, 30)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(204, 13)
        Me.Label2.TabIndex = 33
        Me.Label2.Text = "level of sub-folder(s) in the shared folder"
        '
        'CompareOnlyOnRadio
        '
        Me.CompareOnlyOnRadio.AutoSize = True
        Me.CompareOnlyOnRadio.Location = New System.Drawing.Point(4, 54)
        Me.CompareOnlyOnRadio.Name = "rdoCompareonlyon"
        Me.CompareOnlyOnRadio.Size = New System.Drawing.Size(67, 17)
        Me.CompareOnlyOnRadio.TabIndex = 34
        Me.CompareOnlyOnRadio.Text = "Compare"
        Me.CompareOnlyOnRadio.UseVisualStyleBackColor = True
        '
        'UDOnlyOn
        '
        Me.UDOnlyOn.Enabled = False
        Me.UDOnlyOn.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UDOnlyOn.Location = New System.Drawing.Point(93, 54)
        Me.UDOnlyOn.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.UDOnlyOn.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.UDOnlyOn.Name = "UDOnlyOn"
        Me.UDOnlyOn.Size = New System.Drawing.Size(46, 21)
        Me.UDOnlyOn.TabIndex = 35
        Me.UDOnlyOn.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'OnlyOnSuffixLabel
        '
        Me.OnlyOnSuffixLabel.AutoSize = True
        Me.OnlyOnSuffixLabel.Enabled = False
        Me.OnlyOnSuffixLabel.Location = New System.Drawing.Point(141, 54)
        Me.OnlyOnSuffixLabel.Name = "lblOnlyon"
        Me.OnlyOnSuffixLabel.Size = New System.Drawing.Size(15, 13)
        Me.OnlyOnSuffixLabel.TabIndex = 36
        Me.OnlyOnSuffixLabel.Text = "st"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(161, 57)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(204, 13)
        Me.Label3.TabIndex = 37
        Me.Label3.Text = "level of sub-folder(s) in the shared folder"
        '
        'CompareAfterRadio
        '
        Me.CompareAfterRadio.AutoSize = True
        Me.CompareAfterRadio.Location = New System.Drawing.Point(4, 83)
        Me.CompareAfterRadio.Name = "rdoCompareafter"
        Me.CompareAfterRadio.Size = New System.Drawing.Size(101, 17)
        Me.CompareAfterRadio.TabIndex = 38
        Me.CompareAfterRadio.Text = "Compare folders"
        Me.CompareAfterRadio.UseVisualStyleBackColor = True
        '
        'UDAfter
        '
        Me.UDAfter.Enabled = False
        Me.UDAfter.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UDAfter.Location = New System.Drawing.Point(128, 83)
        Me.UDAfter.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.UDAfter.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.UDAfter.Name = "UDAfter"
        Me.UDAfter.Size = New System.Drawing.Size(46, 21)
        Me.UDAfter.TabIndex = 39
        Me.UDAfter.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'AfterSuffixLabel
        '
        Me.AfterSuffixLabel.AutoSize = True
        Me.AfterSuffixLabel.Enabled = False
        Me.AfterSuffixLabel.Location = New System.Drawing.Point(175, 83)
        Me.AfterSuffixLabel.Name = "lblAfter"
        Me.AfterSuffixLabel.Size = New System.Drawing.Size(15, 13)
        Me.AfterSuffixLabel.TabIndex = 40
        Me.AfterSuffixLabel.Text = "st"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.SystemColors.Control
        Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(195, 85)
        Me.Label6.Name = "Label6"
        Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label6.Size = New System.Drawing.Size(204, 13)
        Me.Label6.TabIndex = 41
        Me.Label6.Text = "level of sub-folder(s) in the shared folder"
        '
        'CompareLeafNodesRadio
        '
        Me.CompareLeafNodesRadio.AutoSize = True
        Me.CompareLeafNodesRadio.Location = New System.Drawing.Point(4, 110)
        Me.CompareLeafNodesRadio.Name = "rdoCompareLeafnodes"
        Me.CompareLeafNodesRadio.Size = New System.Drawing.Size(89, 17)
        Me.CompareLeafNodesRadio.TabIndex = 42
        Me.CompareLeafNodesRadio.Text = "Compare only"
        Me.CompareLeafNodesRadio.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GroupBox1.Location = New System.Drawing.Point(-2, 131)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GroupBox1.Size = New System.Drawing.Size(400, 8)
        Me.GroupBox1.TabIndex = 43
        Me.GroupBox1.TabStop = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(255, 141)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(66, 24)
        Me.cmdOK.TabIndex = 44
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(327, 141)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(68, 25)
        Me.cmdCancel.TabIndex = 45
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'Leaf2Label
        '
        Me.Leaf2Label.AutoSize = True
        Me.Leaf2Label.Location = New System.Drawing.Point(142, 112)
        Me.Leaf2Label.Name = "lblLeaf2"
        Me.Leaf2Label.Size = New System.Drawing.Size(97, 13)
        Me.Leaf2Label.TabIndex = 57
        Me.Leaf2Label.Text = "in the shared folder"
        '
        'Leaf1Label
        '
        Me.Leaf1Label.AutoSize = True
        Me.Leaf1Label.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Leaf1Label.Location = New System.Drawing.Point(88, 112)
        Me.Leaf1Label.Name = "lblLeaf1"
        Me.Leaf1Label.Size = New System.Drawing.Size(56, 13)
        Me.Leaf1Label.TabIndex = 56
        Me.Leaf1Label.Text = "leaf nodes"
        '
        'AfterUnderlineLabel
        '
        Me.AfterUnderlineLabel.AutoSize = True
        Me.AfterUnderlineLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AfterUnderlineLabel.Location = New System.Drawing.Point(100, 85)
        Me.AfterUnderlineLabel.Name = "lblAfter1"
        Me.AfterUnderlineLabel.Size = New System.Drawing.Size(28, 13)
        Me.AfterUnderlineLabel.TabIndex = 55
        Me.AfterUnderlineLabel.Text = "after"
        '
        'OnlyOnUnderlineLabel
        '
        Me.OnlyOnUnderlineLabel.AutoSize = True
        Me.OnlyOnUnderlineLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OnlyOnUnderlineLabel.Location = New System.Drawing.Point(66, 56)
        Me.OnlyOnUnderlineLabel.Name = "lblOnlyon1"
        Me.OnlyOnUnderlineLabel.Size = New System.Drawing.Size(26, 13)
        Me.OnlyOnUnderlineLabel.TabIndex = 54
        Me.OnlyOnUnderlineLabel.Text = "only"
        '
        'UptoUnderlineLabel
        '
        Me.UptoUnderlineLabel.AutoSize = True
        Me.UptoUnderlineLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UptoUnderlineLabel.Location = New System.Drawing.Point(66, 29)
        Me.UptoUnderlineLabel.Name = "lblUpto1"
        Me.UptoUnderlineLabel.Size = New System.Drawing.Size(28, 13)
        Me.UptoUnderlineLabel.TabIndex = 53
        Me.UptoUnderlineLabel.Text = "upto"
        '
        'frmCompareFolderOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(399, 168)
        Me.Controls.Add(Me.Leaf2Label)
        Me.Controls.Add(Me.Leaf1Label)
        Me.Controls.Add(Me.AfterUnderlineLabel)
        Me.Controls.Add(Me.OnlyOnUnderlineLabel)
        Me.Controls.Add(Me.UptoUnderlineLabel)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.CompareLeafNodesRadio)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.AfterSuffixLabel)
        Me.Controls.Add(Me.UDAfter)
        Me.Controls.Add(Me.CompareAfterRadio)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.OnlyOnSuffixLabel)
        Me.Controls.Add(Me.UDOnlyOn)
        Me.Controls.Add(Me.CompareOnlyOnRadio)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.UptoSuffixLabel)
        Me.Controls.Add(Me.UDApplyUpto)
        Me.Controls.Add(Me.rdoCompareUpto)
        Me.Controls.Add(Me.FolderLevelsLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCompareFolderOptions"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Folder Levels"
        CType(Me.UDApplyUpto, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UDOnlyOn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UDAfter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FolderLevelsLabel As System.Windows.Forms.Label
    Public WithEvents UDApplyUpto As System.Windows.Forms.NumericUpDown
    Friend WithEvents UptoSuffixLabel As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CompareOnlyOnRadio As System.Windows.Forms.RadioButton
    Public WithEvents UDOnlyOn As System.Windows.Forms.NumericUpDown
    Friend WithEvents OnlyOnSuffixLabel As System.Windows.Forms.Label
    Public WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CompareAfterRadio As System.Windows.Forms.RadioButton
    Public WithEvents UDAfter As System.Windows.Forms.NumericUpDown
    Friend WithEvents AfterSuffixLabel As System.Windows.Forms.Label
    Public WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CompareLeafNodesRadio As System.Windows.Forms.RadioButton
    Public WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents rdoCompareUpto As System.Windows.Forms.RadioButton
    Friend WithEvents Leaf2Label As System.Windows.Forms.Label
    Friend WithEvents Leaf1Label As System.Windows.Forms.Label
    Friend WithEvents AfterUnderlineLabel As System.Windows.Forms.Label
    Friend WithEvents OnlyOnUnderlineLabel As System.Windows.Forms.Label
    Friend WithEvents UptoUnderlineLabel As System.Windows.Forms.Label
End Class
End Namespace
