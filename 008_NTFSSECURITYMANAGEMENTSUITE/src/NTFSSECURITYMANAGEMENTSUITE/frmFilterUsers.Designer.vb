Namespace NTFSSECURITYMANAGEMENTSUITE
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFilterUsers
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
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Frame3 = New System.Windows.Forms.GroupBox()
        Me.ChkExpiredAcc = New System.Windows.Forms.CheckBox()
        Me.ChkDisabledAcc = New System.Windows.Forms.CheckBox()
        Me.ChkUnknownAcc = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.BtnAdd = New System.Windows.Forms.Button()
        Me.LstAccounts = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.BtnOK = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.Frame3)
        Me.Panel2.Controls.Add(Me.ChkExpiredAcc)
        Me.Panel2.Controls.Add(Me.ChkDisabledAcc)
        Me.Panel2.Controls.Add(Me.ChkUnknownAcc)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.BtnAdd)
        Me.Panel2.Controls.Add(Me.LstAccounts)
        Me.Panel2.Controls.Add(Me.BtnCancel)
        Me.Panel2.Controls.Add(Me.BtnOK)
        Me.Panel2.Location = New System.Drawing.Point(2, 2)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(350, 329)
        Me.Panel2.TabIndex = 21
        '
        'Frame3
        '
        Me.Frame3.BackColor = System.Drawing.SystemColors.Control
        Me.Frame3.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame3.Location = New System.Drawing.Point(-1, 295)
        Me.Frame3.Name = "Frame3"
        Me.Frame3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame3.Size = New System.Drawing.Size(360, 2)
        Me.Frame3.TabIndex = 87
        Me.Frame3.TabStop = False
        '
        'ChkExpiredAcc
        '
        Me.ChkExpiredAcc.AutoSize = True
        Me.ChkExpiredAcc.Location = New System.Drawing.Point(18, 69)
        Me.ChkExpiredAcc.Name = "ChkExpiredAcc"
        Me.ChkExpiredAcc.Size = New System.Drawing.Size(109, 17)
        Me.ChkExpiredAcc.TabIndex = 18
        Me.ChkExpiredAcc.Text = "Expired Accounts"
        Me.ChkExpiredAcc.UseVisualStyleBackColor = True
        '
        'ChkDisabledAcc
        '
        Me.ChkDisabledAcc.AutoSize = True
        Me.ChkDisabledAcc.Location = New System.Drawing.Point(18, 46)
        Me.ChkDisabledAcc.Name = "ChkDisabledAcc"
        Me.ChkDisabledAcc.Size = New System.Drawing.Size(115, 17)
        Me.ChkDisabledAcc.TabIndex = 17
        Me.ChkDisabledAcc.Text = "Disabled Accounts"
        Me.ChkDisabledAcc.UseVisualStyleBackColor = True
        '
        'ChkUnknownAcc
        '
        Me.ChkUnknownAcc.AutoSize = True
        Me.ChkUnknownAcc.Location = New System.Drawing.Point(18, 26)
        Me.ChkUnknownAcc.Name = "ChkUnknownAcc"
        Me.ChkUnknownAcc.Size = New System.Drawing.Size(120, 17)
        Me.ChkUnknownAcc.TabIndex = 16
        Me.ChkUnknownAcc.Text = "Unknown Accounts"
        Me.ChkUnknownAcc.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(157, 13)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "Exclude the following accounts:"
        '
        'BtnAdd
        '
        Me.BtnAdd.Location = New System.Drawing.Point(317, 135)
        Me.BtnAdd.Name = "btnAdd"
        Me.BtnAdd.Size = New System.Drawing.Size(27, 23)
        Me.BtnAdd.TabIndex = 14
        Me.BtnAdd.Text = "..."
        Me.BtnAdd.UseVisualStyleBackColor = True
        '
        'LstAccounts
        '
        Me.LstAccounts.CheckBoxes = True
        Me.LstAccounts.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.LstAccounts.Location = New System.Drawing.Point(12, 112)
        Me.LstAccounts.Name = "lstAccounts"
        Me.LstAccounts.Size = New System.Drawing.Size(300, 177)
        Me.LstAccounts.TabIndex = 13
        Me.LstAccounts.UseCompatibleStateImageBehavior = False
        Me.LstAccounts.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Accounts"
        Me.ColumnHeader1.Width = 265
        '
        'BtnCancel
        '
        Me.BtnCancel.Location = New System.Drawing.Point(272, 301)
        Me.BtnCancel.Name = "btnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(75, 23)
        Me.BtnCancel.TabIndex = 12
        Me.BtnCancel.Text = "&Cancel"
        Me.BtnCancel.UseVisualStyleBackColor = True
        '
        'BtnOK
        '
        Me.BtnOK.Location = New System.Drawing.Point(194, 301)
        Me.BtnOK.Name = "btnOK"
        Me.BtnOK.Size = New System.Drawing.Size(75, 23)
        Me.BtnOK.TabIndex = 8
        Me.BtnOK.Text = "&OK"
        Me.BtnOK.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 92)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(103, 13)
        Me.Label2.TabIndex = 90
        Me.Label2.Text = "Additional accounts:"
        '
        'frmFilterUsers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(354, 332)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFilterUsers"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Exclude Accounts"
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BtnAdd As System.Windows.Forms.Button
    Friend WithEvents LstAccounts As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ChkExpiredAcc As System.Windows.Forms.CheckBox
    Friend WithEvents ChkDisabledAcc As System.Windows.Forms.CheckBox
    Friend WithEvents ChkUnknownAcc As System.Windows.Forms.CheckBox
    Public WithEvents Frame3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
End Namespace
