Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFolderLevelSelection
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
        Me.Frame11 = New System.Windows.Forms.GroupBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.ApplyUptoRadio = New System.Windows.Forms.RadioButton()
        Me.ApplyOnlyonRadio = New System.Windows.Forms.RadioButton()
        Me.ApplyAfterRadio = New System.Windows.Forms.RadioButton()
        Me.UDApplyUpto = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.UDApplyOnlyon = New System.Windows.Forms.NumericUpDown()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.UDApplyafter = New System.Windows.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.FolderLevelsLabel = New System.Windows.Forms.Label()
        Me.ApplyLeafRadio = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.UptoSuffixLabel = New System.Windows.Forms.Label()
        Me.OnlyonSuffixLabel = New System.Windows.Forms.Label()
        Me.AfterSuffixLabel = New System.Windows.Forms.Label()
        Me.UptoLabel = New System.Windows.Forms.Label()
        Me.OnlyonLabel = New System.Windows.Forms.Label()
        Me.AfterLabel = New System.Windows.Forms.Label()
        Me.LeafNodesLabel = New System.Windows.Forms.Label()
        Me.SharedFolderLabel = New System.Windows.Forms.Label()
        CType(Me.UDApplyUpto, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UDApplyOnlyon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UDApplyafter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Frame11
        '
        Me.Frame11.BackColor = System.Drawing.SystemColors.Control
        Me.Frame11.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame11.Location = New System.Drawing.Point(-2, 139)
        Me.Frame11.Name = "Frame11"
        Me.Frame11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame11.Size = New System.Drawing.Size(400, 8)
        Me.Frame11.TabIndex = 14
        Me.Frame11.TabStop = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(319, 148)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(68, 25)
        Me.cmdCancel.TabIndex = 16
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(247, 149)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(66, 24)
        Me.cmdOK.TabIndex = 15
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'ApplyUptoRadio
        '
        Me.ApplyUptoRadio.AutoSize = True
        Me.ApplyUptoRadio.Location = New System.Drawing.Point(9, 32)
        Me.ApplyUptoRadio.Name = "rdoApplyUpto"
        Me.ApplyUptoRadio.Size = New System.Drawing.Size(51, 17)
        Me.ApplyUptoRadio.TabIndex = 17
        Me.ApplyUptoRadio.TabStop = True
        Me.ApplyUptoRadio.Text = "Apply"
        Me.ApplyUptoRadio.UseVisualStyleBackColor = True
        '
        'ApplyOnlyonRadio
        '
        Me.ApplyOnlyonRadio.AutoSize = True
        Me.ApplyOnlyonRadio.Location = New System.Drawing.Point(9, 62)
        Me.ApplyOnlyonRadio.Name = "rdoApplyonlyon"
        Me.ApplyOnlyonRadio.Size = New System.Drawing.Size(51, 17)
        Me.ApplyOnlyonRadio.TabIndex = 18
        Me.ApplyOnlyonRadio.TabStop = True
        Me.ApplyOnlyonRadio.Text = "Apply"
        Me.ApplyOnlyonRadio.UseVisualStyleBackColor = True
        '
        'ApplyAfterRadio
        '
        Me.ApplyAfterRadio.AutoSize = True
        Me.ApplyAfterRadio.Location = New System.Drawing.Point(9, 90)
        Me.ApplyAfterRadio.Name = "rdoApplyafter"
        Me.ApplyAfterRadio.Size = New System.Drawing.Size(85, 17)
        Me.ApplyAfterRadio.TabIndex = 19
        Me.ApplyAfterRadio.TabStop = True
        Me.ApplyAfterRadio.Text = "Apply folders"
        Me.ApplyAfterRadio.UseVisualStyleBackColor = True
        '
        'UDApplyUpto
        '
        Me.UDApplyUpto.Enabled = False
        Me.UDApplyUpto.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UDApplyUpto.Location = New System.Drawing.Point(85, 31)
        Me.UDApplyUpto.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.UDApplyUpto.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.UDApplyUpto.Name = "UDApplyUpto"
        Me.UDApplyUpto.Size = New System.Drawing.Size(46, 21)
        Me.UDApplyUpto.TabIndex = 20
        Me.UDApplyUpto.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(152, 36)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(204, 13)
        Me.Label2.TabIndex = 21
        Me.Label2.Text = "level of sub-folder(s) in the shared folder"
        '
        'UDApplyOnlyon
        '
        Me.UDApplyOnlyon.Enabled = False
        Me.UDApplyOnlyon.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UDApplyOnlyon.Location = New System.Drawing.Point(82, 61)
        Me.UDApplyOnlyon.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.UDApplyOnlyon.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.UDApplyOnlyon.Name = "UDApplyOnlyon"
        Me.UDApplyOnlyon.Size = New System.Drawing.Size(46, 21)
        Me.UDApplyOnlyon.TabIndex = 22
        Me.UDApplyOnlyon.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(148, 64)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(204, 13)
        Me.Label3.TabIndex = 23
        Me.Label3.Text = "level of sub-folder(s) in the shared folder"
        '
        'UDApplyafter
        '
        Me.UDApplyafter.Enabled = False
        Me.UDApplyafter.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UDApplyafter.Location = New System.Drawing.Point(119, 90)
        Me.UDApplyafter.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.UDApplyafter.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.UDApplyafter.Name = "UDApplyafter"
        Me.UDApplyafter.Size = New System.Drawing.Size(46, 21)
        Me.UDApplyafter.TabIndex = 24
        Me.UDApplyafter.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(187, 94)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(204, 13)
        Me.Label4.TabIndex = 25
        Me.Label4.Text = "level of sub-folder(s) in the shared folder"
        '
        'FolderLevelsLabel
        '
        Me.FolderLevelsLabel.AutoSize = True
        Me.FolderLevelsLabel.Location = New System.Drawing.Point(0, 6)
        Me.FolderLevelsLabel.Name = "Label5"
        Me.FolderLevelsLabel.Size = New System.Drawing.Size(73, 13)
        Me.FolderLevelsLabel.TabIndex = 26
        Me.FolderLevelsLabel.Text = "Folder Levels:"
        '
        'ApplyLeafRadio
        '
        Me.ApplyLeafRadio.AutoSize = True
        Me.ApplyLeafRadio.Location = New System.Drawing.Point(9, 117)
        Me.ApplyLeafRadio.Name = "rdoReplaceLeafnodes"
        Me.ApplyLeafRadio.Size = New System.Drawing.Size(73, 17)
        Me.ApplyLeafRadio.TabIndex = 27
        Me.ApplyLeafRadio.TabStop = True
        Me.ApplyLeafRadio.Text = "Apply only"
        Me.ApplyLeafRadio.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GroupBox1.Location = New System.Drawing.Point(-3, 18)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GroupBox1.Size = New System.Drawing.Size(400, 8)
        Me.GroupBox1.TabIndex = 28
        Me.GroupBox1.TabStop = False
        '
        'UptoSuffixLabel
        '
        Me.UptoSuffixLabel.AutoSize = True
        Me.UptoSuffixLabel.Enabled = False
        Me.UptoSuffixLabel.Location = New System.Drawing.Point(135, 29)
        Me.UptoSuffixLabel.Name = "lblUpto"
        Me.UptoSuffixLabel.Size = New System.Drawing.Size(15, 13)
        Me.UptoSuffixLabel.TabIndex = 29
        Me.UptoSuffixLabel.Text = "st"
        '
        'OnlyonSuffixLabel
        '
        Me.OnlyonSuffixLabel.AutoSize = True
        Me.OnlyonSuffixLabel.Enabled = False
        Me.OnlyonSuffixLabel.Location = New System.Drawing.Point(130, 60)
        Me.OnlyonSuffixLabel.Name = "lblOnlyon"
        Me.OnlyonSuffixLabel.Size = New System.Drawing.Size(15, 13)
        Me.OnlyonSuffixLabel.TabIndex = 30
        Me.OnlyonSuffixLabel.Text = "st"
        '
        'AfterSuffixLabel
        '
        Me.AfterSuffixLabel.AutoSize = True
        Me.AfterSuffixLabel.Enabled = False
        Me.AfterSuffixLabel.Location = New System.Drawing.Point(168, 88)
        Me.AfterSuffixLabel.Name = "lblAfter"
        Me.AfterSuffixLabel.Size = New System.Drawing.Size(15, 13)
        Me.AfterSuffixLabel.TabIndex = 31
        Me.AfterSuffixLabel.Text = "st"
        '
        'UptoLabel
        '
        Me.UptoLabel.AutoSize = True
        Me.UptoLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UptoLabel.Location = New System.Drawing.Point(56, 34)
        Me.UptoLabel.Name = "lblUpto1"
        Me.UptoLabel.Size = New System.Drawing.Size(28, 13)
        Me.UptoLabel.TabIndex = 46
        Me.UptoLabel.Text = "upto"
        '
        'OnlyonLabel
        '
        Me.OnlyonLabel.AutoSize = True
        Me.OnlyonLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OnlyonLabel.Location = New System.Drawing.Point(56, 64)
        Me.OnlyonLabel.Name = "lblOnlyon1"
        Me.OnlyonLabel.Size = New System.Drawing.Size(26, 13)
        Me.OnlyonLabel.TabIndex = 47
        Me.OnlyonLabel.Text = "only"
        '
        'AfterLabel
        '
        Me.AfterLabel.AutoSize = True
        Me.AfterLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AfterLabel.Location = New System.Drawing.Point(90, 92)
        Me.AfterLabel.Name = "lblAfter1"
        Me.AfterLabel.Size = New System.Drawing.Size(28, 13)
        Me.AfterLabel.TabIndex = 48
        Me.AfterLabel.Text = "after"
        '
        'LeafNodesLabel
        '
        Me.LeafNodesLabel.AutoSize = True
        Me.LeafNodesLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LeafNodesLabel.Location = New System.Drawing.Point(79, 119)
        Me.LeafNodesLabel.Name = "lblLeaf1"
        Me.LeafNodesLabel.Size = New System.Drawing.Size(56, 13)
        Me.LeafNodesLabel.TabIndex = 49
        Me.LeafNodesLabel.Text = "leaf nodes"
        '
        'SharedFolderLabel
        '
        Me.SharedFolderLabel.AutoSize = True
        Me.SharedFolderLabel.Location = New System.Drawing.Point(133, 119)
        Me.SharedFolderLabel.Name = "lblLeaf2"
        Me.SharedFolderLabel.Size = New System.Drawing.Size(97, 13)
        Me.SharedFolderLabel.TabIndex = 50
        Me.SharedFolderLabel.Text = "in the shared folder"
        '
        'frmFolderLevelSelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(391, 176)
        Me.Controls.Add(Me.SharedFolderLabel)
        Me.Controls.Add(Me.LeafNodesLabel)
        Me.Controls.Add(Me.AfterLabel)
        Me.Controls.Add(Me.OnlyonLabel)
        Me.Controls.Add(Me.UptoLabel)
        Me.Controls.Add(Me.AfterSuffixLabel)
        Me.Controls.Add(Me.OnlyonSuffixLabel)
        Me.Controls.Add(Me.UptoSuffixLabel)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.ApplyLeafRadio)
        Me.Controls.Add(Me.FolderLevelsLabel)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.UDApplyafter)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.UDApplyOnlyon)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.UDApplyUpto)
        Me.Controls.Add(Me.ApplyAfterRadio)
        Me.Controls.Add(Me.ApplyOnlyonRadio)
        Me.Controls.Add(Me.ApplyUptoRadio)
        Me.Controls.Add(Me.Frame11)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFolderLevelSelection"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Folder Levels"
        CType(Me.UDApplyUpto, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UDApplyOnlyon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UDApplyafter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents Frame11 As System.Windows.Forms.GroupBox
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents ApplyUptoRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ApplyOnlyonRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ApplyAfterRadio As System.Windows.Forms.RadioButton
    Public WithEvents UDApplyUpto As System.Windows.Forms.NumericUpDown
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents UDApplyOnlyon As System.Windows.Forms.NumericUpDown
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents UDApplyafter As System.Windows.Forms.NumericUpDown
    Public WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents FolderLevelsLabel As System.Windows.Forms.Label
    Friend WithEvents ApplyLeafRadio As System.Windows.Forms.RadioButton
    Public WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents UptoSuffixLabel As System.Windows.Forms.Label
    Friend WithEvents OnlyonSuffixLabel As System.Windows.Forms.Label
    Friend WithEvents AfterSuffixLabel As System.Windows.Forms.Label
    Friend WithEvents UptoLabel As System.Windows.Forms.Label
    Friend WithEvents OnlyonLabel As System.Windows.Forms.Label
    Friend WithEvents AfterLabel As System.Windows.Forms.Label
    Friend WithEvents LeafNodesLabel As System.Windows.Forms.Label
    Friend WithEvents SharedFolderLabel As System.Windows.Forms.Label
End Class
End Namespace
