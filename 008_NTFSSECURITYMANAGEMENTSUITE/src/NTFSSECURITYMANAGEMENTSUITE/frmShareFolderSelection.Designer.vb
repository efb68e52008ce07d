Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmShareFolderSelection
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
        Me.SharesTree = New System.Windows.Forms.TreeView()
        Me.SelectAllCheckBox = New System.Windows.Forms.CheckBox()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.SeparatorGroupBox = New System.Windows.Forms.GroupBox()
        Me.AddComputersButton = New System.Windows.Forms.Button()
        Me.RefreshButton = New System.Windows.Forms.Button()
        Me.txtComputer = New System.Windows.Forms.TextBox()
        Me.cmdAdd = New System.Windows.Forms.Button()
        Me.ComputerGroupBox = New System.Windows.Forms.GroupBox()
        Me.ComputerGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'SharesTree
        '
        Me.SharesTree.CheckBoxes = True
        Me.SharesTree.Location = New System.Drawing.Point(12, 75)
        Me.SharesTree.Name = "trvShares"
        Me.SharesTree.Size = New System.Drawing.Size(365, 208)
        Me.SharesTree.TabIndex = 0
        '
        'SelectAllCheckBox
        '
        Me.SelectAllCheckBox.AutoSize = True
        Me.SelectAllCheckBox.Location = New System.Drawing.Point(12, 296)
        Me.SelectAllCheckBox.Name = "chkSelectAll"
        Me.SelectAllCheckBox.Size = New System.Drawing.Size(70, 17)
        Me.SelectAllCheckBox.TabIndex = 1
        Me.SelectAllCheckBox.Text = "Select All"
        Me.SelectAllCheckBox.UseVisualStyleBackColor = True
        '
        'OkButton
        '
        Me.OkButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OkButton.Location = New System.Drawing.Point(322, 296)
        Me.OkButton.Name = "cmdOk"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 2
        Me.OkButton.Text = "OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(403, 296)
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 3
        Me.CancelButton.Text = "Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'SeparatorGroupBox
        '
        Me.SeparatorGroupBox.Location = New System.Drawing.Point(2, 287)
        Me.SeparatorGroupBox.Name = "GroupBox1"
        Me.SeparatorGroupBox.Size = New System.Drawing.Size(506, 3)
        Me.SeparatorGroupBox.TabIndex = 4
        Me.SeparatorGroupBox.TabStop = False
        Me.SeparatorGroupBox.Text = "GroupBox1"
        '
        'AddComputersButton
        '
        Me.AddComputersButton.Location = New System.Drawing.Point(383, 74)
        Me.AddComputersButton.Name = "cmdAddServer"
        Me.AddComputersButton.Size = New System.Drawing.Size(95, 25)
        Me.AddComputersButton.TabIndex = 5
        Me.AddComputersButton.Text = "Add Computers"
        Me.AddComputersButton.UseVisualStyleBackColor = True
        '
        'RefreshButton
        '
        Me.RefreshButton.Location = New System.Drawing.Point(383, 105)
        Me.RefreshButton.Name = "cmdRefreshSharesCollection"
        Me.RefreshButton.Size = New System.Drawing.Size(95, 25)
        Me.RefreshButton.TabIndex = 6
        Me.RefreshButton.Text = "Refresh"
        Me.RefreshButton.UseVisualStyleBackColor = True
        '
        'txtComputer
        '
        Me.txtComputer.AcceptsReturn = True
        Me.txtComputer.BackColor = System.Drawing.SystemColors.Window
        Me.txtComputer.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtComputer.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtComputer.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtComputer.Location = New System.Drawing.Point(10, 21)
        Me.txtComputer.MaxLength = 0
        Me.txtComputer.Name = "txtComputer"
        Me.txtComputer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtComputer.Size = New System.Drawing.Size(248, 20)
        Me.txtComputer.TabIndex = 13
        '
        'cmdAdd
        '
        Me.cmdAdd.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAdd.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdAdd.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAdd.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdAdd.Location = New System.Drawing.Point(264, 21)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdAdd.Size = New System.Drawing.Size(69, 21)
        Me.cmdAdd.TabIndex = 14
        Me.cmdAdd.Text = "&Add"
        Me.cmdAdd.UseVisualStyleBackColor = True
        '
        'ComputerGroupBox
        '
        Me.ComputerGroupBox.Controls.Add(Me.txtComputer)
        Me.ComputerGroupBox.Controls.Add(Me.cmdAdd)
        Me.ComputerGroupBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ComputerGroupBox.Location = New System.Drawing.Point(8, 12)
        Me.ComputerGroupBox.Name = "GroupBox2"
        Me.ComputerGroupBox.Size = New System.Drawing.Size(369, 57)
        Me.ComputerGroupBox.TabIndex = 15
        Me.ComputerGroupBox.TabStop = False
        Me.ComputerGroupBox.Text = "Enter Computer &Name (Domain\Server Name)"
        '
        'frmShareFolderSelection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(481, 321)
        Me.Controls.Add(Me.ComputerGroupBox)
        Me.Controls.Add(Me.RefreshButton)
        Me.Controls.Add(Me.AddComputersButton)
        Me.Controls.Add(Me.SeparatorGroupBox)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.SelectAllCheckBox)
        Me.Controls.Add(Me.SharesTree)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmShareFolderSelection"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Shares Selection"
        Me.ComputerGroupBox.ResumeLayout(False)
        Me.ComputerGroupBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SharesTree As System.Windows.Forms.TreeView
    Friend WithEvents SelectAllCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents SeparatorGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents AddComputersButton As System.Windows.Forms.Button
    Friend WithEvents RefreshButton As System.Windows.Forms.Button
    Public WithEvents txtComputer As System.Windows.Forms.TextBox
    Public WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents ComputerGroupBox As System.Windows.Forms.GroupBox
End Class
End Namespace
