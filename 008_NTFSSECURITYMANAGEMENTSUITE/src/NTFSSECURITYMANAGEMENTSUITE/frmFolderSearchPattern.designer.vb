Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFolderSearchPattern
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
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Frame11 = New System.Windows.Forms.GroupBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.StartSearchLabel = New System.Windows.Forms.Label()
        Me.SearchPanel = New System.Windows.Forms.Panel()
        Me.btnEndReset = New System.Windows.Forms.Button()
        Me.AddEndButton = New System.Windows.Forms.Button()
        Me.btnEndRemove = New System.Windows.Forms.Button()
        Me.btnRemove = New System.Windows.Forms.Button()
        Me.AddStartButton = New System.Windows.Forms.Button()
        Me.EndSearchLabel = New System.Windows.Forms.Label()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.StartTextBox = New System.Windows.Forms.TextBox()
        Me.EndListView = New System.Windows.Forms.ListView()
        Me.EndColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.EndTextBox = New System.Windows.Forms.TextBox()
        Me.StartListView = New System.Windows.Forms.ListView()
        Me.StartColumnHeader = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.FolderIconLabel = New System.Windows.Forms.Label()
        Me.SearchPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'Frame11
        '
        Me.Frame11.BackColor = System.Drawing.SystemColors.Control
        Me.Frame11.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame11.Location = New System.Drawing.Point(0, 272)
        Me.Frame11.Name = "Frame11"
        Me.Frame11.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame11.Size = New System.Drawing.Size(500, 8)
        Me.Frame11.TabIndex = 10
        Me.Frame11.TabStop = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(424, 281)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCancel.Size = New System.Drawing.Size(70, 25)
        Me.cmdCancel.TabIndex = 13
        Me.cmdCancel.Text = "&Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOK.Location = New System.Drawing.Point(354, 282)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOK.Size = New System.Drawing.Size(66, 24)
        Me.cmdOK.TabIndex = 12
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Location = New System.Drawing.Point(2, 13)
        Me.DescriptionLabel.Name = "lblDescription"
        Me.DescriptionLabel.Size = New System.Drawing.Size(408, 23)
        Me.DescriptionLabel.TabIndex = 14
        Me.DescriptionLabel.Text = "Label1"
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GroupBox1.Location = New System.Drawing.Point(-3, 45)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GroupBox1.Size = New System.Drawing.Size(500, 8)
        Me.GroupBox1.TabIndex = 15
        Me.GroupBox1.TabStop = False
        '
        'StartSearchLabel
        '
        Me.StartSearchLabel.AutoSize = True
        Me.StartSearchLabel.Location = New System.Drawing.Point(0, 4)
        Me.StartSearchLabel.Name = "lblstartsearch"
        Me.StartSearchLabel.Size = New System.Drawing.Size(153, 13)
        Me.StartSearchLabel.TabIndex = 29
        Me.StartSearchLabel.Text = "Apply sub-folders that start with"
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
        Me.SearchPanel.Controls.Add(Me.StartTextBox)
        Me.SearchPanel.Controls.Add(Me.EndListView)
        Me.SearchPanel.Controls.Add(Me.EndTextBox)
        Me.SearchPanel.Controls.Add(Me.StartListView)
        Me.SearchPanel.Location = New System.Drawing.Point(1, 53)
        Me.SearchPanel.Name = "Panel1"
        Me.SearchPanel.Size = New System.Drawing.Size(498, 220)
        Me.SearchPanel.TabIndex = 29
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
        Me.btnEndReset.TabIndex = 28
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
        Me.AddEndButton.TabIndex = 19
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
        Me.btnEndRemove.TabIndex = 27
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
        Me.btnRemove.TabIndex = 26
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
        Me.EndSearchLabel.Size = New System.Drawing.Size(151, 13)
        Me.EndSearchLabel.TabIndex = 28
        Me.EndSearchLabel.Text = "Apply sub-folders that end with"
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
        Me.btnReset.TabIndex = 27
        Me.btnReset.Text = "R&eset"
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'StartTextBox
        '
        Me.StartTextBox.Location = New System.Drawing.Point(3, 22)
        Me.StartTextBox.Name = "txtStarts"
        Me.StartTextBox.Size = New System.Drawing.Size(165, 20)
        Me.StartTextBox.TabIndex = 16
        '
        'EndListView
        '
        Me.EndListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.EndColumnHeader})
        Me.EndListView.FullRowSelect = True
        Me.EndListView.Location = New System.Drawing.Point(254, 48)
        Me.EndListView.Name = "lvwEndStrings"
        Me.EndListView.Size = New System.Drawing.Size(165, 167)
        Me.EndListView.TabIndex = 0
        Me.EndListView.UseCompatibleStateImageBehavior = False
        Me.EndListView.View = System.Windows.Forms.View.Details
        '
        'EndColumnHeader
        '
        Me.EndColumnHeader.Text = "Ends with"
        Me.EndColumnHeader.Width = 160
        '
        'EndTextBox
        '
        Me.EndTextBox.Location = New System.Drawing.Point(254, 23)
        Me.EndTextBox.Name = "txtEnds"
        Me.EndTextBox.Size = New System.Drawing.Size(165, 20)
        Me.EndTextBox.TabIndex = 18
        '
        'StartListView
        '
        Me.StartListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.StartColumnHeader})
        Me.StartListView.FullRowSelect = True
        Me.StartListView.Location = New System.Drawing.Point(4, 48)
        Me.StartListView.Name = "lvwStartStrings"
        Me.StartListView.Size = New System.Drawing.Size(165, 167)
        Me.StartListView.TabIndex = 0
        Me.StartListView.UseCompatibleStateImageBehavior = False
        Me.StartListView.View = System.Windows.Forms.View.Details
        '
        'StartColumnHeader
        '
        Me.StartColumnHeader.Text = "Starts with"
        Me.StartColumnHeader.Width = 159
        '
        'FolderIconLabel
        '
        Me.FolderIconLabel.Image = My.Resources.Resources._027_folder_search
        Me.FolderIconLabel.Location = New System.Drawing.Point(439, 3)
        Me.FolderIconLabel.Name = "Label4"
        Me.FolderIconLabel.Size = New System.Drawing.Size(55, 47)
        Me.FolderIconLabel.TabIndex = 30
        '
        'frmFolderSearchPattern
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(499, 310)
        Me.Controls.Add(Me.FolderIconLabel)
        Me.Controls.Add(Me.SearchPanel)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.Frame11)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFolderSearchPattern"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Folder Search Options"
        Me.SearchPanel.ResumeLayout(False)
        Me.SearchPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents Frame11 As System.Windows.Forms.GroupBox
    Public WithEvents cmdCancel As System.Windows.Forms.Button
    Public WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Public WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents StartSearchLabel As System.Windows.Forms.Label
    Friend WithEvents SearchPanel As System.Windows.Forms.Panel
    Public WithEvents btnEndReset As System.Windows.Forms.Button
    Friend WithEvents AddEndButton As System.Windows.Forms.Button
    Public WithEvents btnEndRemove As System.Windows.Forms.Button
    Public WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents AddStartButton As System.Windows.Forms.Button
    Friend WithEvents EndSearchLabel As System.Windows.Forms.Label
    Public WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents StartTextBox As System.Windows.Forms.TextBox
    Friend WithEvents EndListView As System.Windows.Forms.ListView
    Friend WithEvents EndColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents EndTextBox As System.Windows.Forms.TextBox
    Friend WithEvents StartListView As System.Windows.Forms.ListView
    Friend WithEvents StartColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents FolderIconLabel As System.Windows.Forms.Label
End Class
End Namespace
