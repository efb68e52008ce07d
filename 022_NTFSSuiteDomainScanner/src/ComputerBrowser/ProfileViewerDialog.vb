Namespace ComputerBrowser
''' <summary>Read-only view of a computer scan profile: its domains and computers.</summary>
Public Class ProfileViewerDialog
    Inherits System.Windows.Forms.Form

    Public Property ProfileObject As NTFSSuiteDomainScanner.ScanProfile
    Public Property ProfileName As String = String.Empty
    Public Property AppPath As String = String.Empty
    Public Property ErrorLogFileName As String = String.Empty

    Private grdComputers As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Private WithEvents cmdClose As New Button With {.Text = "Close", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.Cancel}

    Public Sub New()
        MyBase.New()
        Me.Name = "ProfileViewerDialog"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(420, 320)
        Me.CancelButton = cmdClose
        grdComputers.Columns.Add("colDomain", "Domain")
        grdComputers.Columns.Add("colComputer", "Computer")
        Me.Controls.Add(grdComputers)
        Me.Controls.Add(cmdClose)
    End Sub

    Private Sub ProfileViewerDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Me.Text = "Preview - " & ProfileName
        Dim varDomains As Object = Nothing
        Dim varCount As Object = Nothing
        If ProfileObject Is Nothing OrElse Not ProfileObject.GetProfileDomainList(ProfileName, varDomains, varCount) OrElse varDomains Is Nothing Then Exit Sub
        For Each strDomain As String In varDomains
            Dim varComputers As Object = Nothing
            If ProfileObject.GetProfileComputerList(ProfileName, strDomain, varComputers, varCount) AndAlso varComputers IsNot Nothing Then
                For Each strComputer As String In varComputers
                    grdComputers.Rows.Add(strDomain, strComputer)
                Next
            End If
        Next
    End Sub

End Class
End Namespace
