Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFolderOptionLevels
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing Then
				If Not components Is Nothing Then
					components.Dispose()
				End If
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents Frame10 As System.Windows.Forms.GroupBox
	Public WithEvents txtFolderPath As System.Windows.Forms.TextBox
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents Frame11 As System.Windows.Forms.GroupBox
	Public WithEvents cmdCancel As System.Windows.Forms.Button
	Public WithEvents cmdOK As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Frame10 = New System.Windows.Forms.GroupBox
        Me.txtFolderPath = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Frame11 = New System.Windows.Forms.GroupBox
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.ApplyUptoRadio = New System.Windows.Forms.RadioButton
        Me.ApplyOnlyonRadio = New System.Windows.Forms.RadioButton
        Me.ApplyAfterRadio = New System.Windows.Forms.RadioButton
        Me.UDApplyUpto = New System.Windows.Forms.NumericUpDown
        Me.Label2 = New System.Windows.Forms.Label
        Me.UDApplyOnlyon = New System.Windows.Forms.NumericUpDown
        Me.Label3 = New System.Windows.Forms.Label
        Me.UDApplyafter = New System.Windows.Forms.NumericUpDown
        Me.Label4 = New System.Windows.Forms.Label
        Me.FolderLevelsLabel = New System.Windows.Forms.Label
        Me.ApplyLeafOnlyRadio = New System.Windows.Forms.RadioButton
        Me.UptoOrdinalLabel = New System.Windows.Forms.Label
        Me.OnlyonOrdinalLabel = New System.Windows.Forms.Label
        Me.AfterOrdinalLabel = New System.Windows.Forms.Label
        Me.UptoWordLabel = New System.Windows.Forms.Label
        Me.OnlyonWordLabel = New System.Windows.Forms.Label
        Me.AfterWordLabel = New System.Windows.Forms.Label
        Me.InSharedFolderLabel = New System.Windows.Forms.Label
        Me.LeafNodesLabel = New System.Windows.Forms.Label
        CType(Me.UDApplyUpto, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UDApplyOnlyon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UDApplyafter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Frame10
        '
        Me.Frame10.BackColor = System.Drawing.SystemColors.Control
        Me.Frame10.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame10.Location = New System.Drawing.Point(-4, 37)
        Me.Frame10.Name = "Frame10"
        Me.Frame10.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame10.Size = New System.Drawing.Size(400, 8)
        Me.Frame10.TabIndex = 13
        Me.Frame10.TabStop = False
        '
        'txtFolderPath
        '
        Me.txtFolderPath.AcceptsReturn = True
        Me.txtFolderPath.BackColor = System.Drawing.SystemColors.Control
        Me.txtFolderPath.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFolderPath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFolderPath.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFolderPath.Location = New System.Drawing.Point(148, 9)
        Me.txtFolderPath.MaxLength = 0
        Me.txtFolderPath.Name = "txtFolderPath"
        Me.txtFolderPath.ReadOnly = True
        Me.txtFolderPath.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFolderPath.Size = New System.Drawing.Size(237, 21)
        Me.txtFolderPath.TabIndex = 12
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(1, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label1.Size = New System.Drawing.Size(149, 13)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Server or Shared folder Path:"
        '
        'Frame11
        '
        Me.Frame11.BackColor = System.Drawing.SystemColors.Control
        Me.Frame11.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame11.Location = New System.Drawing.Point(-4, 175)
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
        Me.cmdCancel.Location = New System.Drawing.Point(318, 186)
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
        Me.cmdOK.Location = New System.Drawing.Point(246, 187)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(66, 24)
        Me.cmdOK.TabIndex = 15
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'rdoApplyUpto
        '
        Me.ApplyUptoRadio.AutoSize = True
        Me.ApplyUptoRadio.Location = New System.Drawing.Point(12, 70)
        Me.ApplyUptoRadio.Name = "rdoApplyUpto"
        Me.ApplyUptoRadio.Size = New System.Drawing.Size(51, 17)
        Me.ApplyUptoRadio.TabIndex = 17
        Me.ApplyUptoRadio.TabStop = True
        Me.ApplyUptoRadio.Text = "Apply"
        Me.ApplyUptoRadio.UseVisualStyleBackColor = True
        '
        'rdoApplyonlyon
        '
        Me.ApplyOnlyonRadio.AutoSize = True
        Me.ApplyOnlyonRadio.Location = New System.Drawing.Point(12, 100)
        Me.ApplyOnlyonRadio.Name = "rdoApplyonlyon"
        Me.ApplyOnlyonRadio.Size = New System.Drawing.Size(51, 17)
        Me.ApplyOnlyonRadio.TabIndex = 18
        Me.ApplyOnlyonRadio.TabStop = True
        Me.ApplyOnlyonRadio.Text = "Apply"
        Me.ApplyOnlyonRadio.UseVisualStyleBackColor = True
        '
        'rdoApplyafter
        '
        Me.ApplyAfterRadio.AutoSize = True
        Me.ApplyAfterRadio.Location = New System.Drawing.Point(12, 128)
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
        Me.UDApplyUpto.Location = New System.Drawing.Point(88, 69)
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
        Me.Label2.Location = New System.Drawing.Point(154, 74)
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
        Me.UDApplyOnlyon.Location = New System.Drawing.Point(87, 99)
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
        Me.Label3.Location = New System.Drawing.Point(152, 102)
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
        Me.UDApplyafter.Location = New System.Drawing.Point(120, 128)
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
        Me.Label4.Location = New System.Drawing.Point(186, 132)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label4.Size = New System.Drawing.Size(204, 13)
        Me.Label4.TabIndex = 25
        Me.Label4.Text = "level of sub-folder(s) in the shared folder"
        '
        'Label5
        '
        Me.FolderLevelsLabel.AutoSize = True
        Me.FolderLevelsLabel.Location = New System.Drawing.Point(3, 47)
        Me.FolderLevelsLabel.Name = "Label5"
        Me.FolderLevelsLabel.Size = New System.Drawing.Size(73, 13)
        Me.FolderLevelsLabel.TabIndex = 26
        Me.FolderLevelsLabel.Text = "Folder Levels:"
        '
        'rdoReplaceLeafnodes
        '
        Me.ApplyLeafOnlyRadio.AutoSize = True
        Me.ApplyLeafOnlyRadio.Location = New System.Drawing.Point(12, 155)
        Me.ApplyLeafOnlyRadio.Name = "rdoReplaceLeafnodes"
        Me.ApplyLeafOnlyRadio.Size = New System.Drawing.Size(73, 17)
        Me.ApplyLeafOnlyRadio.TabIndex = 27
        Me.ApplyLeafOnlyRadio.TabStop = True
        Me.ApplyLeafOnlyRadio.Text = "Apply only"
        Me.ApplyLeafOnlyRadio.UseVisualStyleBackColor = True
        '
        'lblUpto
        '
        Me.UptoOrdinalLabel.AutoSize = True
        Me.UptoOrdinalLabel.Enabled = False
        Me.UptoOrdinalLabel.Location = New System.Drawing.Point(136, 68)
        Me.UptoOrdinalLabel.Name = "lblUpto"
        Me.UptoOrdinalLabel.Size = New System.Drawing.Size(15, 13)
        Me.UptoOrdinalLabel.TabIndex = 30
        Me.UptoOrdinalLabel.Text = "st"
        '
        'lblOnlyon
        '
        Me.OnlyonOrdinalLabel.AutoSize = True
        Me.OnlyonOrdinalLabel.Enabled = False
        Me.OnlyonOrdinalLabel.Location = New System.Drawing.Point(135, 96)
        Me.OnlyonOrdinalLabel.Name = "lblOnlyon"
        Me.OnlyonOrdinalLabel.Size = New System.Drawing.Size(15, 13)
        Me.OnlyonOrdinalLabel.TabIndex = 31
        Me.OnlyonOrdinalLabel.Text = "st"
        '
        'lblAfter
        '
        Me.AfterOrdinalLabel.AutoSize = True
        Me.AfterOrdinalLabel.Enabled = False
        Me.AfterOrdinalLabel.Location = New System.Drawing.Point(168, 127)
        Me.AfterOrdinalLabel.Name = "lblAfter"
        Me.AfterOrdinalLabel.Size = New System.Drawing.Size(15, 13)
        Me.AfterOrdinalLabel.TabIndex = 32
        Me.AfterOrdinalLabel.Text = "st"
        '
        'lblUpto1
        '
        Me.UptoWordLabel.AutoSize = True
        Me.UptoWordLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UptoWordLabel.Location = New System.Drawing.Point(59, 72)
        Me.UptoWordLabel.Name = "lblUpto1"
        Me.UptoWordLabel.Size = New System.Drawing.Size(28, 13)
        Me.UptoWordLabel.TabIndex = 47
        Me.UptoWordLabel.Text = "upto"
        '
        'lblOnlyon1
        '
        Me.OnlyonWordLabel.AutoSize = True
        Me.OnlyonWordLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OnlyonWordLabel.Location = New System.Drawing.Point(59, 102)
        Me.OnlyonWordLabel.Name = "lblOnlyon1"
        Me.OnlyonWordLabel.Size = New System.Drawing.Size(26, 13)
        Me.OnlyonWordLabel.TabIndex = 48
        Me.OnlyonWordLabel.Text = "only"
        '
        'lblAfter1
        '
        Me.AfterWordLabel.AutoSize = True
        Me.AfterWordLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AfterWordLabel.Location = New System.Drawing.Point(91, 130)
        Me.AfterWordLabel.Name = "lblAfter1"
        Me.AfterWordLabel.Size = New System.Drawing.Size(28, 13)
        Me.AfterWordLabel.TabIndex = 49
        Me.AfterWordLabel.Text = "after"
        '
        'lblLeaf2
        '
        Me.InSharedFolderLabel.AutoSize = True
        Me.InSharedFolderLabel.Location = New System.Drawing.Point(135, 157)
        Me.InSharedFolderLabel.Name = "lblLeaf2"
        Me.InSharedFolderLabel.Size = New System.Drawing.Size(97, 13)
        Me.InSharedFolderLabel.TabIndex = 52
        Me.InSharedFolderLabel.Text = "in the shared folder"
        '
        'lblLeaf1
        '
        Me.LeafNodesLabel.AutoSize = True
        Me.LeafNodesLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LeafNodesLabel.Location = New System.Drawing.Point(81, 157)
        Me.LeafNodesLabel.Name = "lblLeaf1"
        Me.LeafNodesLabel.Size = New System.Drawing.Size(56, 13)
        Me.LeafNodesLabel.TabIndex = 51
        Me.LeafNodesLabel.Text = "leaf nodes"
        '
        'frmFolderOptionLevels
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(390, 214)
        Me.Controls.Add(Me.InSharedFolderLabel)
        Me.Controls.Add(Me.LeafNodesLabel)
        Me.Controls.Add(Me.AfterWordLabel)
        Me.Controls.Add(Me.OnlyonWordLabel)
        Me.Controls.Add(Me.UptoWordLabel)
        Me.Controls.Add(Me.AfterOrdinalLabel)
        Me.Controls.Add(Me.OnlyonOrdinalLabel)
        Me.Controls.Add(Me.UptoOrdinalLabel)
        Me.Controls.Add(Me.ApplyLeafOnlyRadio)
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
        Me.Controls.Add(Me.Frame10)
        Me.Controls.Add(Me.txtFolderPath)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFolderOptionLevels"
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
#End Region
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
    Friend WithEvents ApplyLeafOnlyRadio As System.Windows.Forms.RadioButton
    Friend WithEvents UptoOrdinalLabel As System.Windows.Forms.Label
    Friend WithEvents OnlyonOrdinalLabel As System.Windows.Forms.Label
    Friend WithEvents AfterOrdinalLabel As System.Windows.Forms.Label
    Friend WithEvents UptoWordLabel As System.Windows.Forms.Label
    Friend WithEvents OnlyonWordLabel As System.Windows.Forms.Label
    Friend WithEvents AfterWordLabel As System.Windows.Forms.Label
    Friend WithEvents InSharedFolderLabel As System.Windows.Forms.Label
    Friend WithEvents LeafNodesLabel As System.Windows.Forms.Label
End Class
End Namespace
