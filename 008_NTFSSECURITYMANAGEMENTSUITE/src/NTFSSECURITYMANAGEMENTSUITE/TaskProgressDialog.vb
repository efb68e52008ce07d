Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' The status of a scheduled task's last run: the task status file the runner wrote into the
''' task's latest export folder (TaskStatus.txt), read-only.
''' </summary>
Public Class TaskProgressDialog
    Inherits System.Windows.Forms.Form

    Private txtStatus As New TextBox
    Private cmdOK As New Button

    Public Sub New(ByVal strStatusFile As String)
        Text = "Task Status"
        ClientSize = New Size(520, 380)
        StartPosition = FormStartPosition.CenterParent
        txtStatus.Multiline = True
        txtStatus.ReadOnly = True
        txtStatus.ScrollBars = ScrollBars.Both
        txtStatus.Dock = DockStyle.Fill
        txtStatus.Text = System.IO.File.ReadAllText(strStatusFile)
        cmdOK.Text = "OK"
        cmdOK.Dock = DockStyle.Bottom
        cmdOK.DialogResult = DialogResult.OK
        Controls.Add(txtStatus)
        Controls.Add(cmdOK)
        AcceptButton = cmdOK
    End Sub
End Class

End Namespace
