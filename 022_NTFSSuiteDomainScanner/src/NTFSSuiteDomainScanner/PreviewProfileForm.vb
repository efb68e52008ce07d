Namespace NTFSSuiteDomainScanner
''' <summary>Read-only list of a saved user/group scan profile's accounts.</summary>
Public Class PreviewProfileForm
    Inherits System.Windows.Forms.Form

    Private grdAccounts As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Private WithEvents cmdClose As New Button With {.Text = "Close", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.Cancel}

    Public Sub New()
        MyBase.New()
        Me.Name = "PreviewProfileForm"
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(480, 320)
        Me.CancelButton = cmdClose
        grdAccounts.Columns.Add("colAccount", "Account Name")
        grdAccounts.Columns.Add("colType", "Account Type")
        Me.Controls.Add(grdAccounts)
        Me.Controls.Add(cmdClose)
    End Sub

    Public Sub LoadSelectedUserAccounts(ByVal dctAccounts As Dictionary(Of String, List(Of String)), ByVal strProfileName As String)
        grdAccounts.Rows.Clear()
        For Each objPair As KeyValuePair(Of String, List(Of String)) In dctAccounts
            grdAccounts.Rows.Add(objPair.Key, If(objPair.Value.Count > 0, objPair.Value(0), String.Empty))
        Next
    End Sub

End Class
End Namespace
