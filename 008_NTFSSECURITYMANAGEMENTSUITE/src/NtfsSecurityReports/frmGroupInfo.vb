Namespace NtfsSecurityReports
''' <summary>
''' Adds an account or group name to the criteria form's account tree (gAcctNamesTree): a node
''' keyed by the lowercased name, tagged as an entry of the custom list.
''' </summary>
Public Class frmGroupInfo
    Inherits System.Windows.Forms.Form

    Public gAcctNamesTree As TreeView
    Private WithEvents lblName As New Label
    Private WithEvents txtName As New TextBox
    Private WithEvents cmdOK As New Button
    Private WithEvents cmdCancel As New Button

    Public Sub New()
        Me.Text = "Add Account"
        Me.ClientSize = New Size(360, 96)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        lblName.Text = "Account or group name (domain\name):"
        lblName.SetBounds(8, 10, 340, 16)
        txtName.SetBounds(8, 30, 344, 20)
        cmdOK.Text = "&OK"
        cmdOK.SetBounds(196, 62, 76, 25)
        cmdCancel.Text = "&Cancel"
        cmdCancel.SetBounds(276, 62, 76, 25)
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdCancel
        Me.Controls.AddRange(New Control() {lblName, txtName, cmdOK, cmdCancel})
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim strName As String = Trim(txtName.Text)
        If strName = "" Then
            MsgBox("Enter an account or group name.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            Exit Sub
        End If
        If Not gAcctNamesTree Is Nothing Then
            If gAcctNamesTree.Nodes.ContainsKey(LCase(strName)) Then
                MsgBox(Quotes(strName) & " is already in the list.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                Exit Sub
            End If
            gAcctNamesTree.Nodes.Add(LCase(strName), strName).Tag = "Custom"
        End If
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
End Class
End Namespace
