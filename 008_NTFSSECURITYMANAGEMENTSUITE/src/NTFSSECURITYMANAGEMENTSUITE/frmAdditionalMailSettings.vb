Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' The Power Export forms' additional e-mail settings: the subject of the mail that carries the
''' exported reports (the export page's "Additional E-mail Settings..." button opens it).
''' </summary>
Public Class frmAdditionalMailSettings
    Inherits System.Windows.Forms.Form

    Friend lblMailSubject As New Label
    Friend txtMailSubject As New TextBox
    Private cmdOK As New Button

    Public Sub New()
        Text = "Additional E-mail Settings"
        ClientSize = New Size(420, 90)
        StartPosition = FormStartPosition.CenterParent
        lblMailSubject.Text = "&Subject:"
        lblMailSubject.SetBounds(10, 15, 60, 20)
        txtMailSubject.SetBounds(75, 12, 330, 20)
        cmdOK.Text = "OK"
        cmdOK.SetBounds(330, 50, 75, 25)
        cmdOK.DialogResult = DialogResult.OK
        Controls.AddRange(New Control() {lblMailSubject, txtMailSubject, cmdOK})
        AcceptButton = cmdOK
    End Sub
End Class
End Namespace
