Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSVFolderOptions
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
        Me.SharedFolderLabel = New System.Windows.Forms.Label()
        Me.LeafNodesLabel = New System.Windows.Forms.Label()
        Me.AfterLabel = New System.Windows.Forms.Label()
        Me.OnlyLabel = New System.Windows.Forms.Label()
        Me.UptoLabel = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.IncludeLeafNodesRadio = New System.Windows.Forms.RadioButton()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.AfterSuffixLabel = New System.Windows.Forms.Label()
        Me.UDAfter = New System.Windows.Forms.NumericUpDown()
        Me.IncludeAfterRadio = New System.Windows.Forms.RadioButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.OnlySuffixLabel = New System.Windows.Forms.Label()
        Me.UDOnlyOn = New System.Windows.Forms.NumericUpDown()
        Me.IncludeOnlyRadio = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.UptoSuffixLabel = New System.Windows.Forms.Label()
        Me.UDApplyUpto = New System.Windows.Forms.NumericUpDown()
        Me.rdoIncludeUpto = New System.Windows.Forms.RadioButton()
        Me.FolderLevelsLabel = New System.Windows.Forms.Label()
        Me.ApplyToAllCheckBox = New System.Windows.Forms.CheckBox()
        Me.ApplyFoldersListView = New System.Windows.Forms.ListView()
        CType(Me.UDAfter, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UDOnlyOn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UDApplyUpto, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SharedFolderLabel
        '
        Me.SharedFolderLabel.AutoSize = True
        Me.SharedFolderLabel.Location = New System.Drawing.Point(138, 109)
        Me.SharedFolderLabel.Name = "lblLeaf2"
        Me.SharedFolderLabel.Size = New System.Drawing.Size(97, 13)
        Me.SharedFolderLabel.TabIndex = 79
        Me.SharedFolderLabel.Text = "in the shared folder"
        '
        'LeafNodesLabel
        '
        Me.LeafNodesLabel.AutoSize = True
        Me.LeafNodesLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LeafNodesLabel.Location = New System.Drawing.Point(84, 109)
        Me.LeafNodesLabel.Name = "lblLeaf1"
        Me.LeafNodesLabel.Size = New System.Drawing.Size(56, 13)
        Me.LeafNodesLabel.TabIndex = 78
        Me.LeafNodesLabel.Text = "leaf nodes"
        '
        'AfterLabel
        '
        Me.AfterLabel.AutoSize = True
        Me.AfterLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AfterLabel.Location = New System.Drawing.Point(96, 82)
        Me.AfterLabel.Name = "lblAfter1"
        Me.AfterLabel.Size = New System.Drawing.Size(28, 13)
        Me.AfterLabel.TabIndex = 77
        Me.AfterLabel.Text = "after"
        '
        'OnlyLabel
        '
        Me.OnlyLabel.AutoSize = True
        Me.OnlyLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OnlyLabel.Location = New System.Drawing.Point(60, 53)
        Me.OnlyLabel.Name = "lblOnlyon1"
        Me.OnlyLabel.Size = New System.Drawing.Size(26, 13)
        Me.OnlyLabel.TabIndex = 76
        Me.OnlyLabel.Text = "only"
        '
        'UptoLabel
        '
        Me.UptoLabel.AutoSize = True
        Me.UptoLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UptoLabel.Location = New System.Drawing.Point(60, 26)
        Me.UptoLabel.Name = "lblUpto1"
        Me.UptoLabel.Size = New System.Drawing.Size(28, 13)
        Me.UptoLabel.TabIndex = 75
        Me.UptoLabel.Text = "upto"
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(319, 139)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(68, 25)
        Me.cmdCancel.TabIndex = 74
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(247, 139)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(66, 24)
        Me.cmdOK.TabIndex = 73
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GroupBox1.Location = New System.Drawing.Point(-1, 128)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GroupBox1.Size = New System.Drawing.Size(400, 8)
        Me.GroupBox1.TabIndex = 72
        Me.GroupBox1.TabStop = False
        '
        'IncludeLeafNodesRadio
        '
        Me.IncludeLeafNodesRadio.AutoSize = True
        Me.IncludeLeafNodesRadio.Location = New System.Drawing.Point(6, 107)
        Me.IncludeLeafNodesRadio.Name = "rdoIncludeLeafnodes"
        Me.IncludeLeafNodesRadio.Size = New System.Drawing.Size(82, 17)
        Me.IncludeLeafNodesRadio.TabIndex = 71
        Me.IncludeLeafNodesRadio.Text = "Include only"
        Me.IncludeLeafNodesRadio.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.SystemColors.Control
        Me.Label6.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label6.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(188, 82)
        Me.Label6.Name = "Label6"
        Me.Label6.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label6.Size = New System.Drawing.Size(204, 13)
        Me.Label6.TabIndex = 70
        Me.Label6.Text = "level of sub-folder(s) in the shared folder"
        '
        'AfterSuffixLabel
        '
        Me.AfterSuffixLabel.AutoSize = True
        Me.AfterSuffixLabel.Enabled = False
        Me.AfterSuffixLabel.Location = New System.Drawing.Point(171, 80)
        Me.AfterSuffixLabel.Name = "lblAfter"
        Me.AfterSuffixLabel.Size = New System.Drawing.Size(15, 13)
        Me.AfterSuffixLabel.TabIndex = 69
        Me.AfterSuffixLabel.Text = "st"
        '
        'UDAfter
        '
        Me.UDAfter.Enabled = False
        Me.UDAfter.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UDAfter.Location = New System.Drawing.Point(124, 80)
        Me.UDAfter.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.UDAfter.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.UDAfter.Name = "UDAfter"
        Me.UDAfter.Size = New System.Drawing.Size(46, 21)
        Me.UDAfter.TabIndex = 68
        Me.UDAfter.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'IncludeAfterRadio
        '
        Me.IncludeAfterRadio.AutoSize = True
        Me.IncludeAfterRadio.Location = New System.Drawing.Point(6, 80)
        Me.IncludeAfterRadio.Name = "rdoIncludeafter"
        Me.IncludeAfterRadio.Size = New System.Drawing.Size(94, 17)
        Me.IncludeAfterRadio.TabIndex = 67
        Me.IncludeAfterRadio.Text = "Include folders"
        Me.IncludeAfterRadio.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(152, 54)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label3.Size = New System.Drawing.Size(204, 13)
        Me.Label3.TabIndex = 66
        Me.Label3.Text = "level of sub-folder(s) in the shared folder"
        '
        'OnlySuffixLabel
        '
        Me.OnlySuffixLabel.AutoSize = True
        Me.OnlySuffixLabel.Enabled = False
        Me.OnlySuffixLabel.Location = New System.Drawing.Point(135, 51)
        Me.OnlySuffixLabel.Name = "lblOnlyon"
        Me.OnlySuffixLabel.Size = New System.Drawing.Size(15, 13)
        Me.OnlySuffixLabel.TabIndex = 65
        Me.OnlySuffixLabel.Text = "st"
        '
        'UDOnlyOn
        '
        Me.UDOnlyOn.Enabled = False
        Me.UDOnlyOn.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UDOnlyOn.Location = New System.Drawing.Point(86, 51)
        Me.UDOnlyOn.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.UDOnlyOn.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.UDOnlyOn.Name = "UDOnlyOn"
        Me.UDOnlyOn.Size = New System.Drawing.Size(46, 21)
        Me.UDOnlyOn.TabIndex = 64
        Me.UDOnlyOn.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'IncludeOnlyRadio
        '
        Me.IncludeOnlyRadio.AutoSize = True
        Me.IncludeOnlyRadio.Location = New System.Drawing.Point(6, 51)
        Me.IncludeOnlyRadio.Name = "rdoIncludeonlyon"
        Me.IncludeOnlyRadio.Size = New System.Drawing.Size(60, 17)
        Me.IncludeOnlyRadio.TabIndex = 63
        Me.IncludeOnlyRadio.Text = "Include"
        Me.IncludeOnlyRadio.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(155, 27)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(204, 13)
        Me.Label2.TabIndex = 62
        Me.Label2.Text = "level of sub-folder(s) in the shared folder"
        '
        'UptoSuffixLabel
        '
        Me.UptoSuffixLabel.AutoSize = True
        Me.UptoSuffixLabel.Enabled = False
        Me.UptoSuffixLabel.Location = New System.Drawing.Point(135, 24)
        Me.UptoSuffixLabel.Name = "lblUpto"
        Me.UptoSuffixLabel.Size = New System.Drawing.Size(15, 13)
        Me.UptoSuffixLabel.TabIndex = 61
        Me.UptoSuffixLabel.Text = "st"
        '
        'UDApplyUpto
        '
        Me.UDApplyUpto.Enabled = False
        Me.UDApplyUpto.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UDApplyUpto.Location = New System.Drawing.Point(88, 24)
        Me.UDApplyUpto.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.UDApplyUpto.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.UDApplyUpto.Name = "UDApplyUpto"
        Me.UDApplyUpto.Size = New System.Drawing.Size(46, 21)
        Me.UDApplyUpto.TabIndex = 60
        Me.UDApplyUpto.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'rdoIncludeUpto
        '
        Me.rdoIncludeUpto.AutoSize = True
        Me.rdoIncludeUpto.Location = New System.Drawing.Point(6, 24)
        Me.rdoIncludeUpto.Name = "rdoIncludeUpto"
        Me.rdoIncludeUpto.Size = New System.Drawing.Size(60, 17)
        Me.rdoIncludeUpto.TabIndex = 59
        Me.rdoIncludeUpto.Text = "Include"
        Me.rdoIncludeUpto.UseVisualStyleBackColor = True
        '
        'FolderLevelsLabel
        '
        Me.FolderLevelsLabel.AutoSize = True
        Me.FolderLevelsLabel.Location = New System.Drawing.Point(3, 6)
        Me.FolderLevelsLabel.Name = "Label5"
        Me.FolderLevelsLabel.Size = New System.Drawing.Size(70, 13)
        Me.FolderLevelsLabel.TabIndex = 58
        Me.FolderLevelsLabel.Text = "Folder Levels"
        '
        'ApplyToAllCheckBox
        '
        Me.ApplyToAllCheckBox.AutoSize = True
        Me.ApplyToAllCheckBox.Location = New System.Drawing.Point(6, 142)
        Me.ApplyToAllCheckBox.Name = "chkApplyToAllFolders"
        Me.ApplyToAllCheckBox.Size = New System.Drawing.Size(190, 17)
        Me.ApplyToAllCheckBox.TabIndex = 80
        Me.ApplyToAllCheckBox.Text = "Apply this setting to all folders in list"
        Me.ApplyToAllCheckBox.UseVisualStyleBackColor = True
        '
        'ApplyFoldersListView
        '
        Me.ApplyFoldersListView.Location = New System.Drawing.Point(378, 168)
        Me.ApplyFoldersListView.Name = "lvwApplyFolders"
        Me.ApplyFoldersListView.Size = New System.Drawing.Size(10, 10)
        Me.ApplyFoldersListView.TabIndex = 82
        Me.ApplyFoldersListView.UseCompatibleStateImageBehavior = False
        Me.ApplyFoldersListView.Visible = False
        '
        'frmSVFolderOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(391, 169)
        Me.Controls.Add(Me.ApplyFoldersListView)
        Me.Controls.Add(Me.ApplyToAllCheckBox)
        Me.Controls.Add(Me.SharedFolderLabel)
        Me.Controls.Add(Me.LeafNodesLabel)
        Me.Controls.Add(Me.AfterLabel)
        Me.Controls.Add(Me.OnlyLabel)
        Me.Controls.Add(Me.UptoLabel)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.IncludeLeafNodesRadio)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.AfterSuffixLabel)
        Me.Controls.Add(Me.UDAfter)
        Me.Controls.Add(Me.IncludeAfterRadio)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.OnlySuffixLabel)
        Me.Controls.Add(Me.UDOnlyOn)
        Me.Controls.Add(Me.IncludeOnlyRadio)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.UptoSuffixLabel)
        Me.Controls.Add(Me.UDApplyUpto)
        Me.Controls.Add(Me.rdoIncludeUpto)
        Me.Controls.Add(Me.FolderLevelsLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSVFolderOptions"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Folder Levels"
        CType(Me.UDAfter, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UDOnlyOn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UDApplyUpto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SharedFolderLabel As System.Windows.Forms.Label
    Friend WithEvents LeafNodesLabel As System.Windows.Forms.Label
    Friend WithEvents AfterLabel As System.Windows.Forms.Label
    Friend WithEvents OnlyLabel As System.Windows.Forms.Label
    Friend WithEvents UptoLabel As System.Windows.Forms.Label
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents IncludeLeafNodesRadio As System.Windows.Forms.RadioButton
    Public WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents AfterSuffixLabel As System.Windows.Forms.Label
    Public WithEvents UDAfter As System.Windows.Forms.NumericUpDown
    Friend WithEvents IncludeAfterRadio As System.Windows.Forms.RadioButton
    Public WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents OnlySuffixLabel As System.Windows.Forms.Label
    Public WithEvents UDOnlyOn As System.Windows.Forms.NumericUpDown
    Friend WithEvents IncludeOnlyRadio As System.Windows.Forms.RadioButton
    Public WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents UptoSuffixLabel As System.Windows.Forms.Label
    Public WithEvents UDApplyUpto As System.Windows.Forms.NumericUpDown
    Public WithEvents rdoIncludeUpto As System.Windows.Forms.RadioButton
    Friend WithEvents FolderLevelsLabel As System.Windows.Forms.Label
    Friend WithEvents ApplyToAllCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ApplyFoldersListView As System.Windows.Forms.ListView
End Class
End Namespace
