Namespace NtfsSecurityReports
''' <summary>
''' Help > Tips: shows the tips of Tips.txt in the program folder (one a line), one at a time.
''' </summary>
Public Class frmTips
    Inherits System.Windows.Forms.Form

    Private WithEvents lblTip As New Label
    Private WithEvents cmdNext As New Button
    Private WithEvents cmdClose As New Button
    Private _tips As New List(Of String)
    Private _tipIndex As Integer = -1

    Public Sub New()
        Me.Text = "Tips"
        Me.ClientSize = New Size(420, 180)
        Me.StartPosition = FormStartPosition.CenterParent
        lblTip.SetBounds(12, 12, 396, 120)
        cmdNext.Text = "&Next Tip"
        cmdNext.SetBounds(250, 146, 76, 25)
        cmdClose.Text = "&Close"
        cmdClose.SetBounds(332, 146, 76, 25)
        Me.CancelButton = cmdClose
        Me.Controls.AddRange(New Control() {lblTip, cmdNext, cmdClose})
    End Sub

    Private Sub frmTips_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strFile As String = System.IO.Path.Combine(Application.StartupPath, "Tips.txt")
        If System.IO.File.Exists(strFile) Then
            For Each strLine As String In System.IO.File.ReadAllLines(strFile)
                If Trim(strLine) <> "" Then _tips.Add(Trim(strLine))
            Next
        End If
        cmdNext.Enabled = _tips.Count > 1
        ShowNextTip()
    End Sub

    Private Sub ShowNextTip()
        If _tips.Count = 0 Then
            lblTip.Text = "No tips are available."
            Exit Sub
        End If
        _tipIndex = (_tipIndex + 1) Mod _tips.Count
        lblTip.Text = _tips(_tipIndex)
    End Sub

    Private Sub cmdNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        ShowNextTip()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
End Namespace
