Namespace NtfsSecurityReports
''' <summary>
''' The scheduled task's run-as account: user name and password (typed twice) written into the
''' task settings the wizard hands over in m_TaskPWD.
''' </summary>
Friend Class frmPassword
    Inherits System.Windows.Forms.Form

    Public m_TaskPWD As ReportSettings
    Private WithEvents lblUser As New Label
    Private WithEvents txtUser As New TextBox
    Private WithEvents lblPassword As New Label
    Private WithEvents txtPassword As New TextBox
    Private WithEvents lblConfirm As New Label
    Private WithEvents txtConfirm As New TextBox
    Private WithEvents cmdOK As New Button
    Private WithEvents cmdCancel As New Button

    Public Sub New()
        Me.Text = "Set Account Information"
        Me.ClientSize = New Size(330, 140)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.Manual
        lblUser.Text = "Run as:"
        lblUser.SetBounds(8, 12, 100, 16)
        txtUser.SetBounds(112, 10, 210, 20)
        lblPassword.Text = "Password:"
        lblPassword.SetBounds(8, 40, 100, 16)
        txtPassword.SetBounds(112, 38, 210, 20)
        txtPassword.UseSystemPasswordChar = True
        lblConfirm.Text = "Confirm password:"
        lblConfirm.SetBounds(8, 68, 100, 16)
        txtConfirm.SetBounds(112, 66, 210, 20)
        txtConfirm.UseSystemPasswordChar = True
        cmdOK.Text = "&OK"
        cmdOK.SetBounds(166, 104, 76, 25)
        cmdCancel.Text = "&Cancel"
        cmdCancel.SetBounds(246, 104, 76, 25)
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdCancel
        Me.Controls.AddRange(New Control() {lblUser, txtUser, lblPassword, txtPassword, lblConfirm, txtConfirm, cmdOK, cmdCancel})
    End Sub

    Private Sub frmPassword_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not m_TaskPWD Is Nothing Then
            txtUser.Text = m_TaskPWD.m_strRunAs
            txtPassword.Text = m_TaskPWD.m_strPassword
            txtConfirm.Text = m_TaskPWD.m_strPassword
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If Trim(txtUser.Text) = "" Then
            MsgBox("Enter the account the task runs as.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            Exit Sub
        End If
        If txtPassword.Text <> txtConfirm.Text Then
            MsgBox("The passwords do not match.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            Exit Sub
        End If
        If Not m_TaskPWD Is Nothing Then
            m_TaskPWD.m_strRunAs = Trim(txtUser.Text)
            m_TaskPWD.m_strPassword = txtPassword.Text
        End If
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
End Class
End Namespace
