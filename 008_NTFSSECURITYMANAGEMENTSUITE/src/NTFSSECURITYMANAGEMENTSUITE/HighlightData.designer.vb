Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HighlightData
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
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.SeparatorGroupBox = New System.Windows.Forms.GroupBox()
        Me.AccountsTab = New System.Windows.Forms.TabPage()
        Me.AccountsList = New System.Windows.Forms.CheckedListBox()
        Me.PermissionsTab = New System.Windows.Forms.TabPage()
        Me.PermissionsList = New System.Windows.Forms.CheckedListBox()
        Me.HighlightTabs = New System.Windows.Forms.TabControl()
        Me.AccountsTab.SuspendLayout()
        Me.PermissionsTab.SuspendLayout()
        Me.HighlightTabs.SuspendLayout()
        Me.SuspendLayout()
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(210, 115)
        Me.OkButton.Name = "cmdOK"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 3
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(291, 115)
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 4
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'SeparatorGroupBox
        '
        Me.SeparatorGroupBox.Location = New System.Drawing.Point(3, 107)
        Me.SeparatorGroupBox.Name = "GroupBox1"
        Me.SeparatorGroupBox.Size = New System.Drawing.Size(375, 2)
        Me.SeparatorGroupBox.TabIndex = 5
        Me.SeparatorGroupBox.TabStop = False
        '
        'AccountsTab
        '
        Me.AccountsTab.Controls.Add(Me.AccountsList)
        Me.AccountsTab.Location = New System.Drawing.Point(4, 22)
        Me.AccountsTab.Name = "tbAccounts"
        Me.AccountsTab.Padding = New System.Windows.Forms.Padding(3)
        Me.AccountsTab.Size = New System.Drawing.Size(359, 72)
        Me.AccountsTab.TabIndex = 2
        Me.AccountsTab.Text = "Accounts"
        Me.AccountsTab.UseVisualStyleBackColor = True
        '
        'AccountsList
        '
        Me.AccountsList.CheckOnClick = True
        Me.AccountsList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AccountsList.FormattingEnabled = True
        Me.AccountsList.Items.AddRange(New Object() {"Unknown Accounts", "Expired Accounts", "Disabled Accounts", "Well Known Sid"})
        Me.AccountsList.Location = New System.Drawing.Point(3, 3)
        Me.AccountsList.Name = "chklistAccounts"
        Me.AccountsList.Size = New System.Drawing.Size(353, 66)
        Me.AccountsList.TabIndex = 2
        '
        'PermissionsTab
        '
        Me.PermissionsTab.Controls.Add(Me.PermissionsList)
        Me.PermissionsTab.Location = New System.Drawing.Point(4, 22)
        Me.PermissionsTab.Name = "tbpermissions"
        Me.PermissionsTab.Padding = New System.Windows.Forms.Padding(3)
        Me.PermissionsTab.Size = New System.Drawing.Size(359, 72)
        Me.PermissionsTab.TabIndex = 1
        Me.PermissionsTab.Text = "Permissions"
        Me.PermissionsTab.UseVisualStyleBackColor = True
        '
        'PermissionsList
        '
        Me.PermissionsList.CheckOnClick = True
        Me.PermissionsList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PermissionsList.FormattingEnabled = True
        Me.PermissionsList.Items.AddRange(New Object() {"Blocked Inheritance", "Full Control", "Modify", "Delete"})
        Me.PermissionsList.Location = New System.Drawing.Point(3, 3)
        Me.PermissionsList.Name = "chklistpermissions"
        Me.PermissionsList.Size = New System.Drawing.Size(353, 66)
        Me.PermissionsList.TabIndex = 1
        '
        'HighlightTabs
        '
        Me.HighlightTabs.Controls.Add(Me.PermissionsTab)
        Me.HighlightTabs.Controls.Add(Me.AccountsTab)
        Me.HighlightTabs.ItemSize = New System.Drawing.Size(42, 18)
        Me.HighlightTabs.Location = New System.Drawing.Point(3, 4)
        Me.HighlightTabs.Name = "tbHighlightItems"
        Me.HighlightTabs.SelectedIndex = 0
        Me.HighlightTabs.Size = New System.Drawing.Size(367, 98)
        Me.HighlightTabs.TabIndex = 7
        '
        'HighlightData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(373, 143)
        Me.Controls.Add(Me.HighlightTabs)
        Me.Controls.Add(Me.SeparatorGroupBox)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "HighlightData"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Highlight Details"
        Me.AccountsTab.ResumeLayout(False)
        Me.PermissionsTab.ResumeLayout(False)
        Me.HighlightTabs.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents SeparatorGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents AccountsTab As System.Windows.Forms.TabPage
    Friend WithEvents AccountsList As System.Windows.Forms.CheckedListBox
    Friend WithEvents PermissionsTab As System.Windows.Forms.TabPage
    Friend WithEvents PermissionsList As System.Windows.Forms.CheckedListBox
    Friend WithEvents HighlightTabs As System.Windows.Forms.TabControl
End Class
End Namespace
