Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSuiteDomainScanner
''' <summary>
''' Asks frmShareProfile's "enumerate shares" for the domain whose shares are listed. The domains
''' come from the directory (ADConnectionManager); SelectedAccountlist stays empty, which the
''' share collection reads as every account.
''' </summary>
Public Class DomainSelectionDialog
    Inherits System.Windows.Forms.Form

    Public gobjReportInfo As SearchInfo
    Public SelectedDomainname As String = "select Domain"
    Public SelectedAccountlist As New List(Of String)

    Private WithEvents cboDomain As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(12, 30), .Size = New Size(300, 21)}
    Private WithEvents cmdOK As New Button With {.Text = "OK", .Location = New Point(156, 66), .DialogResult = DialogResult.OK}
    Private WithEvents cmdCancel As New Button With {.Text = "Cancel", .Location = New Point(237, 66), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        MyBase.New()
        Me.Name = "DomainSelectionDialog"
        Me.Text = "Select Domain"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ClientSize = New Size(324, 101)
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdCancel
        Me.Controls.AddRange(New Control() {New Label With {.Text = "Domain:", .Location = New Point(12, 10), .AutoSize = True}, cboDomain, cmdOK, cmdCancel})
    End Sub

    Private Sub DomainSelectionDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        cboDomain.Items.Add(SelectedDomainname)
        ADConnectionManager.GetDomainsComboAD(cboDomain, True, False, "", False)
        cboDomain.SelectedIndex = 0
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        SelectedDomainname = CStr(cboDomain.SelectedItem)
    End Sub

End Class
End Namespace
