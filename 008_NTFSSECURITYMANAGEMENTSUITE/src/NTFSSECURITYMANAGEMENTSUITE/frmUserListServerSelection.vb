Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' Where the wizards' account lists come from: a domain (the logon domain under the "dc" node of
''' tvwSelected) or a saved profile (ProfileComboBox). The wizards read the choice through
''' GetInputsFromUserListServerSelection.
''' </summary>
Public Class frmUserListServerSelection
    Inherits System.Windows.Forms.Form

    Public WithEvents DomainsRadioButton As New RadioButton
    Public WithEvents ProfileRadioButton As New RadioButton
    Public WithEvents ProfileComboBox As New ComboBox
    Public WithEvents tvwSelected As New TreeView
    Private WithEvents cmdOK As New Button
    Private WithEvents cmdCancel As New Button

    Public Sub New()
        Me.Text = "Select Accounts Source"
        Me.ClientSize = New Size(360, 300)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        DomainsRadioButton.Text = "&Domain:"
        DomainsRadioButton.SetBounds(8, 8, 340, 20)
        DomainsRadioButton.Checked = True
        tvwSelected.SetBounds(26, 30, 326, 170)
        tvwSelected.Nodes.Add("dc", "Domain Controllers")
        ProfileRadioButton.Text = "Saved &profile:"
        ProfileRadioButton.SetBounds(8, 208, 340, 20)
        ProfileComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        ProfileComboBox.SetBounds(26, 232, 326, 21)
        cmdOK.Text = "&OK"
        cmdOK.SetBounds(196, 266, 76, 25)
        cmdCancel.Text = "&Cancel"
        cmdCancel.SetBounds(276, 266, 76, 25)
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdCancel
        Me.Controls.AddRange(New Control() {DomainsRadioButton, tvwSelected, ProfileRadioButton, ProfileComboBox, cmdOK, cmdCancel})
    End Sub

    Private Sub frmUserListServerSelection_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        NtfsSecurityReports.ReportHelpers.LoadSavedAccountProfiles(ProfileComboBox)
        If ProfileComboBox.Items.Count > 0 Then ProfileComboBox.SelectedIndex = 0
        tvwSelected.Nodes("dc").Nodes.Add(Environment.UserDomainName)
        tvwSelected.ExpandAll()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
End Namespace
