Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' Shows a task's status file (TaskStatus.txt of its latest export folder) read-only.
''' </summary>
Public Class TaskProgressDialog
    Inherits System.Windows.Forms.Form

    Private _statusFile As String
    Private WithEvents txtStatus As New TextBox
    Private WithEvents cmdClose As New Button

    Public Sub New(ByVal strStatusFile As String)
        _statusFile = strStatusFile
        Me.Text = "Task Status"
        Me.ClientSize = New Size(560, 380)
        Me.StartPosition = FormStartPosition.CenterParent
        txtStatus.Multiline = True
        txtStatus.ReadOnly = True
        txtStatus.ScrollBars = ScrollBars.Both
        txtStatus.SetBounds(8, 8, 544, 330)
        cmdClose.Text = "&Close"
        cmdClose.SetBounds(476, 346, 76, 25)
        Me.CancelButton = cmdClose
        Me.Controls.AddRange(New Control() {txtStatus, cmdClose})
    End Sub

    Private Sub TaskProgressDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            txtStatus.Text = System.IO.File.ReadAllText(_statusFile)
        Catch ex As Exception
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-TaskProgressDialog", "Load")
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
End Namespace
