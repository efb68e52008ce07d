Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' Add or edit one connection profile of the settings screen: user name, password (typed twice)
''' and description. OK closes with DialogResult.OK once the name is given and both passwords
''' match; when editing (IsEdit) the user name stays as it is.
''' </summary>
Public Class frmNewUserProfile
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtUserName As New TextBox
    Friend WithEvents txtPassword As New TextBox
    Friend WithEvents txtxConfirmPassword As New TextBox
    Friend WithEvents txtDescription As New TextBox
    Friend WithEvents cmdOK As New Button
    Friend WithEvents cmdCancel As New Button

    Public Property IsEdit As Boolean

    Public Sub New()
        Dim strLabels() As String = {"User name (DOMAIN\user):", "Password:", "Confirm password:", "Description:"}
        Dim txtBoxes() As TextBox = {txtUserName, txtPassword, txtxConfirmPassword, txtDescription}
        Text = "User Connection Profile"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False : MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(380, 190)
        For i As Integer = 0 To 3
            Controls.Add(New Label With {.Text = strLabels(i), .Location = New Point(10, 14 + i * 32), .AutoSize = True})
            txtBoxes(i).Location = New Point(140, 10 + i * 32)
            txtBoxes(i).Width = 225
            Controls.Add(txtBoxes(i))
        Next
        txtPassword.UseSystemPasswordChar = True
        txtxConfirmPassword.UseSystemPasswordChar = True
        cmdOK.Text = "OK" : cmdOK.Location = New Point(209, 152)
        cmdCancel.Text = "Cancel" : cmdCancel.Location = New Point(290, 152)
        cmdCancel.DialogResult = DialogResult.Cancel
        Controls.Add(cmdOK) : Controls.Add(cmdCancel)
        AcceptButton = cmdOK : CancelButton = cmdCancel
    End Sub

    Private Sub frmNewUserProfile_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        txtUserName.ReadOnly = IsEdit
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        If txtUserName.Text.Trim() = String.Empty Then
            MsgBox("Enter the user name.", MsgBoxStyle.Exclamation, Text)
            txtUserName.Focus()
        ElseIf txtPassword.Text <> txtxConfirmPassword.Text Then
            MsgBox("The passwords do not match.", MsgBoxStyle.Exclamation, Text)
            txtxConfirmPassword.Focus()
        Else
            DialogResult = DialogResult.OK
        End If
    End Sub

End Class
End Namespace
