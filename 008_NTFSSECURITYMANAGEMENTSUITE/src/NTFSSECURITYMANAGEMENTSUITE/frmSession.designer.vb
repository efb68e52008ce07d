Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSession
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
        Me.DescriptionLabel = New System.Windows.Forms.Label
        Me.CredentialsGroupBox = New System.Windows.Forms.GroupBox
        Me.CredentialsPanel = New System.Windows.Forms.Panel
        Me.PasswordLabel = New System.Windows.Forms.Label
        Me.UserNameLabel = New System.Windows.Forms.Label
        Me.PasswordTextBox = New System.Windows.Forms.TextBox
        Me.UserNameTextBox = New System.Windows.Forms.TextBox
        Me.ServerNameLabel = New System.Windows.Forms.Label
        Me.ServerLabel = New System.Windows.Forms.Label
        Me.OkButton = New System.Windows.Forms.Button
        Me.CancelButton = New System.Windows.Forms.Button
        Me.FooterGroupBox = New System.Windows.Forms.GroupBox
        Me.SeparatorGroupBox = New System.Windows.Forms.GroupBox
        Me.CredentialsPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DescriptionLabel.Location = New System.Drawing.Point(1, 3)
        Me.DescriptionLabel.Name = "lblDescription"
        Me.DescriptionLabel.Size = New System.Drawing.Size(311, 28)
        Me.DescriptionLabel.TabIndex = 0
        Me.DescriptionLabel.Text = "Enter the server credentials to view the shares from the specified server."
        '
        'CredentialsGroupBox
        '
        Me.CredentialsGroupBox.Location = New System.Drawing.Point(4, 38)
        Me.CredentialsGroupBox.Name = "GroupBox1"
        Me.CredentialsGroupBox.Size = New System.Drawing.Size(313, 2)
        Me.CredentialsGroupBox.TabIndex = 1
        Me.CredentialsGroupBox.TabStop = False
        '
        'CredentialsPanel
        '
        Me.CredentialsPanel.Controls.Add(Me.PasswordLabel)
        Me.CredentialsPanel.Controls.Add(Me.UserNameLabel)
        Me.CredentialsPanel.Controls.Add(Me.PasswordTextBox)
        Me.CredentialsPanel.Controls.Add(Me.UserNameTextBox)
        Me.CredentialsPanel.Controls.Add(Me.ServerNameLabel)
        Me.CredentialsPanel.Controls.Add(Me.ServerLabel)
        Me.CredentialsPanel.Location = New System.Drawing.Point(0, 38)
        Me.CredentialsPanel.Name = "Panel1"
        Me.CredentialsPanel.Size = New System.Drawing.Size(312, 111)
        Me.CredentialsPanel.TabIndex = 2
        '
        'PasswordLabel
        '
        Me.PasswordLabel.AutoSize = True
        Me.PasswordLabel.Location = New System.Drawing.Point(12, 81)
        Me.PasswordLabel.Name = "lblPassword"
        Me.PasswordLabel.Size = New System.Drawing.Size(60, 13)
        Me.PasswordLabel.TabIndex = 5
        Me.PasswordLabel.Text = "Password: "
        '
        'UserNameLabel
        '
        Me.UserNameLabel.AutoSize = True
        Me.UserNameLabel.Location = New System.Drawing.Point(12, 46)
        Me.UserNameLabel.Name = "lblUsername"
        Me.UserNameLabel.Size = New System.Drawing.Size(66, 13)
        Me.UserNameLabel.TabIndex = 4
        Me.UserNameLabel.Text = "User Name: "
        '
        'PasswordTextBox
        '
        Me.PasswordTextBox.Location = New System.Drawing.Point(89, 78)
        Me.PasswordTextBox.Name = "txtPassword"
        Me.PasswordTextBox.Size = New System.Drawing.Size(195, 21)
        Me.PasswordTextBox.TabIndex = 3
        Me.PasswordTextBox.UseSystemPasswordChar = True
        '
        'UserNameTextBox
        '
        Me.UserNameTextBox.Location = New System.Drawing.Point(89, 43)
        Me.UserNameTextBox.Name = "txtUserName"
        Me.UserNameTextBox.Size = New System.Drawing.Size(195, 21)
        Me.UserNameTextBox.TabIndex = 2
        '
        'ServerNameLabel
        '
        Me.ServerNameLabel.Location = New System.Drawing.Point(89, 13)
        Me.ServerNameLabel.Name = "lblServerName"
        Me.ServerNameLabel.Size = New System.Drawing.Size(198, 23)
        Me.ServerNameLabel.TabIndex = 1
        '
        'ServerLabel
        '
        Me.ServerLabel.AutoSize = True
        Me.ServerLabel.Location = New System.Drawing.Point(12, 13)
        Me.ServerLabel.Name = "lblServer"
        Me.ServerLabel.Size = New System.Drawing.Size(73, 13)
        Me.ServerLabel.TabIndex = 0
        Me.ServerLabel.Text = "Server Name:"
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(150, 165)
        Me.OkButton.Name = "cmdOk"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 3
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelButton
        '
        Me.CancelButton.Location = New System.Drawing.Point(231, 165)
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.Size = New System.Drawing.Size(73, 23)
        Me.CancelButton.TabIndex = 4
        Me.CancelButton.Text = "C&ancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'FooterGroupBox
        '
        Me.FooterGroupBox.Location = New System.Drawing.Point(0, 151)
        Me.FooterGroupBox.Name = "GroupBox2"
        Me.FooterGroupBox.Size = New System.Drawing.Size(313, 2)
        Me.FooterGroupBox.TabIndex = 5
        Me.FooterGroupBox.TabStop = False
        Me.FooterGroupBox.Text = "GroupBox2"
        '
        'SeparatorGroupBox
        '
        Me.SeparatorGroupBox.Location = New System.Drawing.Point(0, 35)
        Me.SeparatorGroupBox.Name = "grpBox1"
        Me.SeparatorGroupBox.Size = New System.Drawing.Size(314, 2)
        Me.SeparatorGroupBox.TabIndex = 6
        Me.SeparatorGroupBox.TabStop = False
        '
        'frmSession
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(311, 191)
        Me.Controls.Add(Me.SeparatorGroupBox)
        Me.Controls.Add(Me.FooterGroupBox)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.CredentialsPanel)
        Me.Controls.Add(Me.CredentialsGroupBox)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSession"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Server credentials"
        Me.CredentialsPanel.ResumeLayout(False)
        Me.CredentialsPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents CredentialsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents CredentialsPanel As System.Windows.Forms.Panel
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents UserNameLabel As System.Windows.Forms.Label
    Friend WithEvents PasswordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents UserNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents ServerNameLabel As System.Windows.Forms.Label
    Friend WithEvents ServerLabel As System.Windows.Forms.Label
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents FooterGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents SeparatorGroupBox As System.Windows.Forms.GroupBox
End Class
End Namespace
