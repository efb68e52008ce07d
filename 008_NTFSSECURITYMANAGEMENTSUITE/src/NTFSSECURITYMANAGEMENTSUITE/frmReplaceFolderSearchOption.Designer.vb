Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReplaceFolderSearchOption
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
        Me.InstructionLabel = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.Frame11 = New System.Windows.Forms.GroupBox()
        Me.EndSearchTextBox = New System.Windows.Forms.TextBox()
        Me.StartSearchTextBox = New System.Windows.Forms.TextBox()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.SearchPanel = New System.Windows.Forms.Panel()
        Me.btnEndReset = New System.Windows.Forms.Button()
        Me.AddEndButton = New System.Windows.Forms.Button()
        Me.btnEndRemove = New System.Windows.Forms.Button()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.AddStartButton = New System.Windows.Forms.Button()
        Me.EndSearchLabel = New System.Windows.Forms.Label()
        Me.StartSearchLabel = New System.Windows.Forms.Label()
        Me.EndStringsView = New System.Windows.Forms.ListView()
        Me.EndColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.StartStringsView = New System.Windows.Forms.ListView()
        Me.StartColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.FolderSearchIconLabel = New System.Windows.Forms.Label()
        Me.SearchPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'InstructionLabel
        '
        Me.InstructionLabel.Location = New System.Drawing.Point(2, 14)
        Me.InstructionLabel.Name = "Label2"
        Me.InstructionLabel.Size = New System.Drawing.Size(426, 25)
        Me.InstructionLabel.TabIndex = 22
        Me.InstructionLabel.Text = "Enter search criteria for sub-folders."
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(429, 271)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(70, 24)
        Me.cmdCancel.TabIndex = 21
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(355, 271)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(70, 24)
        Me.cmdOK.TabIndex = 20
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'Frame11
        '
        Me.Frame11.BackColor = System.Drawing.SystemColors.Control
        Me.Frame11.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame11.Location = New System.Drawing.Point(-7, 262)
        Me.Frame11.Name = "Frame11"
        Me.Frame11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame11.Size = New System.Drawing.Size(510, 8)
        Me.Frame11.TabIndex = 19
        Me.Frame11.TabStop = False
        '
        'EndSearchTextBox
        '
        Me.EndSearchTextBox.Location = New System.Drawing.Point(254, 23)
        Me.EndSearchTextBox.Name = "txtEnds"
        Me.EndSearchTextBox.Size = New System.Drawing.Size(165, 20)
        Me.EndSearchTextBox.TabIndex = 118
        '
        'StartSearchTextBox
        '
        Me.StartSearchTextBox.Location = New System.Drawing.Point(3, 22)
        Me.StartSearchTextBox.Name = "txtStarts"
        Me.StartSearchTextBox.Size = New System.Drawing.Size(165, 20)
        Me.StartSearchTextBox.TabIndex = 16
        '
        'btnReset
        '
        Me.btnReset.BackColor = System.Drawing.SystemColors.Control
        Me.btnReset.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnReset.Enabled = False
        Me.btnReset.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnReset.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnReset.Location = New System.Drawing.Point(175, 75)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnReset.Size = New System.Drawing.Size(70, 24)
        Me.btnReset.TabIndex = 127
        Me.btnReset.Text = "R&eset"
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'SearchPanel
        '
        Me.SearchPanel.Controls.Add(Me.btnEndReset)
        Me.SearchPanel.Controls.Add(Me.AddEndButton)
        Me.SearchPanel.Controls.Add(Me.btnEndRemove)
        Me.SearchPanel.Controls.Add(Me.btnRemove)
        Me.SearchPanel.Controls.Add(Me.AddStartButton)
        Me.SearchPanel.Controls.Add(Me.EndSearchLabel)
        Me.SearchPanel.Controls.Add(Me.btnReset)
        Me.SearchPanel.Controls.Add(Me.StartSearchLabel)
        Me.SearchPanel.Controls.Add(Me.StartSearchTextBox)
        Me.SearchPanel.Controls.Add(Me.EndStringsView)
        Me.SearchPanel.Controls.Add(Me.EndSearchTextBox)
        Me.SearchPanel.Controls.Add(Me.StartStringsView)
        Me.SearchPanel.Location = New System.Drawing.Point(4, 47)
        Me.SearchPanel.Name = "Panel1"
        Me.SearchPanel.Size = New System.Drawing.Size(498, 220)
        Me.SearchPanel.TabIndex = 28
        '
        'btnEndReset
        '
        Me.btnEndReset.BackColor = System.Drawing.SystemColors.Control
        Me.btnEndReset.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnEndReset.Enabled = False
        Me.btnEndReset.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEndReset.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnEndReset.Location = New System.Drawing.Point(423, 76)
        Me.btnEndReset.Name = "btnEndReset"
        Me.btnEndReset.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnEndReset.Size = New System.Drawing.Size(70, 24)
        Me.btnEndReset.TabIndex = 131
        Me.btnEndReset.Text = "Re&set"
        Me.btnEndReset.UseVisualStyleBackColor = True
        '
        'AddEndButton
        '
        Me.AddEndButton.Enabled = False
        Me.AddEndButton.Image = My.Resources.Resources.Replace_Add
        Me.AddEndButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.AddEndButton.Location = New System.Drawing.Point(423, 21)
        Me.AddEndButton.Name = "btnAddEnd"
        Me.AddEndButton.Size = New System.Drawing.Size(70, 24)
        Me.AddEndButton.TabIndex = 119
        Me.AddEndButton.Text = "A&dd"
        Me.AddEndButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.AddEndButton.UseVisualStyleBackColor = True
        '
        'btnEndRemove
        '
        Me.btnEndRemove.BackColor = System.Drawing.SystemColors.Control
        Me.btnEndRemove.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnEndRemove.Enabled = False
        Me.btnEndRemove.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnEndRemove.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnEndRemove.Image = My.Resources.Resources.Replace_Delete
        Me.btnEndRemove.Location = New System.Drawing.Point(423, 48)
        Me.btnEndRemove.Name = "btnEndRemove"
        Me.btnEndRemove.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnEndRemove.Size = New System.Drawing.Size(70, 24)
        Me.btnEndRemove.TabIndex = 130
        Me.btnEndRemove.Text = "Re&move"
        Me.btnEndRemove.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnEndRemove.UseVisualStyleBackColor = True
        '
        'btnRemove
        '
        Me.btnRemove.BackColor = System.Drawing.SystemColors.Control
        Me.btnRemove.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnRemove.Enabled = False
        Me.btnRemove.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRemove.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnRemove.Image = My.Resources.Resources.Replace_Delete
        Me.btnRemove.Location = New System.Drawing.Point(175, 48)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnRemove.Size = New System.Drawing.Size(70, 24)
        Me.btnRemove.TabIndex = 126
        Me.btnRemove.Text = "&Remove"
        Me.btnRemove.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnRemove.UseVisualStyleBackColor = True
        '
        'AddStartButton
        '
        Me.AddStartButton.Enabled = False
        Me.AddStartButton.Image = My.Resources.Resources.Replace_Add
        Me.AddStartButton.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.AddStartButton.Location = New System.Drawing.Point(175, 21)
        Me.AddStartButton.Name = "btnAddStart"
        Me.AddStartButton.Size = New System.Drawing.Size(70, 24)
        Me.AddStartButton.TabIndex = 17
        Me.AddStartButton.Text = "&Add"
        Me.AddStartButton.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.AddStartButton.UseVisualStyleBackColor = True
        '
        'EndSearchLabel
        '
        Me.EndSearchLabel.AutoSize = True
        Me.EndSearchLabel.Location = New System.Drawing.Point(254, 5)
        Me.EndSearchLabel.Name = "lblendsearch"
        Me.EndSearchLabel.Size = New System.Drawing.Size(159, 13)
        Me.EndSearchLabel.TabIndex = 28
        Me.EndSearchLabel.Text = "Search sub-folders that end with"
        '
        'StartSearchLabel
        '
        Me.StartSearchLabel.AutoSize = True
        Me.StartSearchLabel.Location = New System.Drawing.Point(0, 4)
        Me.StartSearchLabel.Name = "lblstartsearch"
        Me.StartSearchLabel.Size = New System.Drawing.Size(161, 13)
        Me.StartSearchLabel.TabIndex = 29
        Me.StartSearchLabel.Text = "Search sub-folders that start with"
        '
        'EndStringsView
        '
        Me.EndStringsView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.EndColumnHeader})
        Me.EndStringsView.FullRowSelect = True
        Me.EndStringsView.Location = New System.Drawing.Point(254, 48)
        Me.EndStringsView.Name = "lvwEndStrings"
        Me.EndStringsView.Size = New System.Drawing.Size(165, 167)
        Me.EndStringsView.TabIndex = 0
        Me.EndStringsView.UseCompatibleStateImageBehavior = False
        Me.EndStringsView.View = System.Windows.Forms.View.Details
        '
        'EndColumnHeader
        '
        Me.EndColumnHeader.Text = "Ends with"
        Me.EndColumnHeader.Width = 160
        '
        'StartStringsView
        '
        Me.StartStringsView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.StartColumnHeader})
        Me.StartStringsView.FullRowSelect = True
        Me.StartStringsView.Location = New System.Drawing.Point(4, 48)
        Me.StartStringsView.Name = "lvwStartStrings"
        Me.StartStringsView.Size = New System.Drawing.Size(165, 167)
        Me.StartStringsView.TabIndex = 0
        Me.StartStringsView.UseCompatibleStateImageBehavior = False
        Me.StartStringsView.View = System.Windows.Forms.View.Details
        '
        'StartColumnHeader
        '
        Me.StartColumnHeader.Text = "Starts with"
        Me.StartColumnHeader.Width = 159
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GroupBox1.Location = New System.Drawing.Point(-2, 40)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GroupBox1.Size = New System.Drawing.Size(510, 8)
        Me.GroupBox1.TabIndex = 30
        Me.GroupBox1.TabStop = False
        '
        'FolderSearchIconLabel
        '
        Me.FolderSearchIconLabel.Image = My.Resources.Resources._027_folder_search
        Me.FolderSearchIconLabel.Location = New System.Drawing.Point(446, 0)
        Me.FolderSearchIconLabel.Name = "Label4"
        Me.FolderSearchIconLabel.Size = New System.Drawing.Size(55, 47)
        Me.FolderSearchIconLabel.TabIndex = 29
        '
        'frmReplaceFolderSearchOption
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(500, 297)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.FolderSearchIconLabel)
        Me.Controls.Add(Me.SearchPanel)
        Me.Controls.Add(Me.InstructionLabel)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.Frame11)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmReplaceFolderSearchOption"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Folder Search Options"
        Me.SearchPanel.ResumeLayout(False)
        Me.SearchPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents InstructionLabel As System.Windows.Forms.Label
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Public WithEvents Frame11 As System.Windows.Forms.GroupBox
    Friend WithEvents EndSearchTextBox As System.Windows.Forms.TextBox
    Friend WithEvents StartSearchTextBox As System.Windows.Forms.TextBox
    Public WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents StartSearchLabel As System.Windows.Forms.Label
    Public WithEvents btnEndReset As System.Windows.Forms.Button
    Friend WithEvents StartStringsView As System.Windows.Forms.ListView
    Friend WithEvents EndSearchLabel As System.Windows.Forms.Label
    Public WithEvents btnEndRemove As System.Windows.Forms.Button
    Friend WithEvents EndStringsView As System.Windows.Forms.ListView
    Friend WithEvents StartColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents EndColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents SearchPanel As System.Windows.Forms.Panel
    Friend WithEvents AddEndButton As System.Windows.Forms.Button
    Friend WithEvents AddStartButton As System.Windows.Forms.Button
    Friend WithEvents FolderSearchIconLabel As System.Windows.Forms.Label
    Public WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Public WithEvents btnRemove As System.Windows.Forms.Button
End Class
End Namespace
