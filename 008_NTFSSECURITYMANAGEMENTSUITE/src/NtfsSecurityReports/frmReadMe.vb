Namespace NtfsSecurityReports
''' <summary>
''' Help > Read Me: shows ReadMe.txt from the program folder in a read-only box.
''' </summary>
Public Class frmReadMe
    Inherits System.Windows.Forms.Form

    Private WithEvents txtReadMe As New TextBox
    Private WithEvents cmdClose As New Button

    Public Sub New()
        Me.Text = "Read Me"
        Me.ClientSize = New Size(560, 420)
        Me.StartPosition = FormStartPosition.CenterParent
        txtReadMe.Multiline = True
        txtReadMe.ReadOnly = True
        txtReadMe.ScrollBars = ScrollBars.Both
        txtReadMe.SetBounds(8, 8, 544, 368)
        cmdClose.Text = "&Close"
        cmdClose.SetBounds(476, 386, 76, 25)
        Me.CancelButton = cmdClose
        Me.Controls.AddRange(New Control() {txtReadMe, cmdClose})
    End Sub

    Private Sub frmReadMe_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strFile As String = System.IO.Path.Combine(Application.StartupPath, "ReadMe.txt")
        If System.IO.File.Exists(strFile) Then
            txtReadMe.Text = System.IO.File.ReadAllText(strFile)
        Else
            txtReadMe.Text = "The file " & Quotes(strFile) & " was not found."
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
End Namespace
