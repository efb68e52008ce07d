Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' The account-source dialog the wizards read with GetInputsFromUserListServerSelection: either a
''' domain controller (the first child of the "dc" node of tvwSelected) or a saved scan profile
''' picked in ProfileComboBox ("--Select a Profile--" when none).
''' </summary>
Public Class frmUserListServerSelection
    Inherits System.Windows.Forms.Form

    Friend WithEvents DomainsRadioButton As New RadioButton
    Friend WithEvents ProfileRadioButton As New RadioButton
    Friend WithEvents tvwSelected As New TreeView
    Friend WithEvents ProfileComboBox As New ComboBox
    Private WithEvents cmdOK As New Button
    Private WithEvents cmdCancel As New Button

    Public Sub New()
        Text = "Select Accounts From"
        ClientSize = New Size(360, 300)
        StartPosition = FormStartPosition.CenterParent
        DomainsRadioButton.Text = "&Domain controller" : DomainsRadioButton.SetBounds(10, 10, 200, 20) : DomainsRadioButton.Checked = True
        tvwSelected.SetBounds(10, 35, 340, 150)
        tvwSelected.Nodes.Add("dc", "Domain Controllers")
        ProfileRadioButton.Text = "Scan &profile" : ProfileRadioButton.SetBounds(10, 195, 200, 20)
        ProfileComboBox.SetBounds(10, 220, 340, 20) : ProfileComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        ProfileComboBox.Items.Add("--Select a Profile--") : ProfileComboBox.SelectedIndex = 0
        cmdOK.Text = "OK" : cmdOK.SetBounds(190, 260, 75, 25) : cmdOK.DialogResult = DialogResult.OK
        cmdCancel.Text = "Cancel" : cmdCancel.SetBounds(275, 260, 75, 25) : cmdCancel.DialogResult = DialogResult.Cancel
        Controls.AddRange(New Control() {DomainsRadioButton, tvwSelected, ProfileRadioButton, ProfileComboBox, cmdOK, cmdCancel})
        AcceptButton = cmdOK : CancelButton = cmdCancel
    End Sub
End Class
End Namespace
