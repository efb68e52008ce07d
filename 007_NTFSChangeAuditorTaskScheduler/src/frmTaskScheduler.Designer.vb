<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTaskScheduler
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
        Me.CloseBtn = New System.Windows.Forms.Button
        Me.btnOk = New System.Windows.Forms.Button
        Me.txtConfirmPass = New System.Windows.Forms.TextBox
        Me.lblConfirmpass = New System.Windows.Forms.Label
        Me.txtTaskPass = New System.Windows.Forms.TextBox
        Me.lblTaskPassword = New System.Windows.Forms.Label
        Me.lblTaskUserName = New System.Windows.Forms.Label
        Me.txtTaskUsername = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.SuspendLayout()
        '
        'CloseBtn
        '
        Me.CloseBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CloseBtn.Location = New System.Drawing.Point(251, 85)
        Me.CloseBtn.Name = "CloseBtn"
        Me.CloseBtn.Size = New System.Drawing.Size(75, 25)
        Me.CloseBtn.TabIndex = 40
        Me.CloseBtn.Text = "Cancel"
        Me.CloseBtn.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.Enabled = False
        Me.btnOk.Location = New System.Drawing.Point(170, 85)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 25)
        Me.btnOk.TabIndex = 39
        Me.btnOk.Text = "&OK"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'txtConfirmPass
        '
        Me.txtConfirmPass.AcceptsReturn = True
        Me.txtConfirmPass.Location = New System.Drawing.Point(105, 51)
        Me.txtConfirmPass.Name = "txtConfirmPass"
        Me.txtConfirmPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtConfirmPass.Size = New System.Drawing.Size(220, 20)
        Me.txtConfirmPass.TabIndex = 38
        Me.txtConfirmPass.UseSystemPasswordChar = True
        '
        'lblConfirmpass
        '
        Me.lblConfirmpass.AutoSize = True
        Me.lblConfirmpass.Location = New System.Drawing.Point(5, 54)
        Me.lblConfirmpass.Name = "lblConfirmpass"
        Me.lblConfirmpass.Size = New System.Drawing.Size(94, 13)
        Me.lblConfirmpass.TabIndex = 37
        Me.lblConfirmpass.Text = "Confirm Password:"
        '
        'txtTaskPass
        '
        Me.txtTaskPass.AcceptsReturn = True
        Me.txtTaskPass.Location = New System.Drawing.Point(105, 13)
        Me.txtTaskPass.Name = "txtTaskPass"
        Me.txtTaskPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtTaskPass.Size = New System.Drawing.Size(220, 20)
        Me.txtTaskPass.TabIndex = 36
        Me.txtTaskPass.UseSystemPasswordChar = True
        '
        'lblTaskPassword
        '
        Me.lblTaskPassword.AutoSize = True
        Me.lblTaskPassword.Location = New System.Drawing.Point(43, 16)
        Me.lblTaskPassword.Name = "lblTaskPassword"
        Me.lblTaskPassword.Size = New System.Drawing.Size(56, 13)
        Me.lblTaskPassword.TabIndex = 35
        Me.lblTaskPassword.Text = "Password:"
        '
        'lblTaskUserName
        '
        Me.lblTaskUserName.AutoSize = True
        Me.lblTaskUserName.Location = New System.Drawing.Point(22, 100)
        Me.lblTaskUserName.Name = "lblTaskUserName"
        Me.lblTaskUserName.Size = New System.Drawing.Size(63, 13)
        Me.lblTaskUserName.TabIndex = 34
        Me.lblTaskUserName.Text = "User Name:"
        Me.lblTaskUserName.Visible = False
        '
        'txtTaskUsername
        '
        Me.txtTaskUsername.BackColor = System.Drawing.Color.White
        Me.txtTaskUsername.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTaskUsername.Location = New System.Drawing.Point(91, 97)
        Me.txtTaskUsername.Name = "txtTaskUsername"
        Me.txtTaskUsername.Size = New System.Drawing.Size(10, 20)
        Me.txtTaskUsername.TabIndex = 33
        Me.txtTaskUsername.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(2, 79)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(330, 2)
        Me.GroupBox1.TabIndex = 41
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "GroupBox1"
        '
        'frmTaskScheduler
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(331, 114)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.CloseBtn)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.txtConfirmPass)
        Me.Controls.Add(Me.lblConfirmpass)
        Me.Controls.Add(Me.txtTaskPass)
        Me.Controls.Add(Me.lblTaskPassword)
        Me.Controls.Add(Me.lblTaskUserName)
        Me.Controls.Add(Me.txtTaskUsername)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTaskScheduler"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Set Password"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents CloseBtn As System.Windows.Forms.Button
    Private WithEvents btnOk As System.Windows.Forms.Button
    Public WithEvents txtConfirmPass As System.Windows.Forms.TextBox
    Private WithEvents lblConfirmpass As System.Windows.Forms.Label
    Public WithEvents txtTaskPass As System.Windows.Forms.TextBox
    Private WithEvents lblTaskPassword As System.Windows.Forms.Label
    Private WithEvents lblTaskUserName As System.Windows.Forms.Label
    Private WithEvents txtTaskUsername As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
End Class
