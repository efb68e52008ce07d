Namespace NtfsSecurityReports
''' <summary>
''' A message window: the text, a warning icon when asked, and an optional caption (the product
''' caption when empty).
''' </summary>
Public Class MessageDialog
    Inherits System.Windows.Forms.Form

    Private WithEvents picIcon As New PictureBox
    Private WithEvents lblMessage As New Label
    Private WithEvents cmdOK As New Button

    Public Sub New(ByVal strMessage As String, ByVal blnIsWarning As Boolean, ByVal strCaption As String)
        Me.Text = IIf(strCaption = "", mVariables.GStr_MsgCap, strCaption)
        Me.ClientSize = New Size(400, 120)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        picIcon.SetBounds(12, 12, 32, 32)
        If blnIsWarning Then picIcon.Image = SystemIcons.Warning.ToBitmap() Else picIcon.Image = SystemIcons.Information.ToBitmap()
        lblMessage.Text = strMessage
        lblMessage.SetBounds(56, 12, 332, 64)
        cmdOK.Text = "&OK"
        cmdOK.SetBounds(312, 86, 76, 25)
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdOK
        Me.Controls.AddRange(New Control() {picIcon, lblMessage, cmdOK})
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub
End Class
End Namespace
