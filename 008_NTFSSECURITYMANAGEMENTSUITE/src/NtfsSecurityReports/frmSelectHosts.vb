Namespace NtfsSecurityReports
''' <summary>
''' Chooses the hosts a domain report collects from: all servers, or the computers of a saved
''' scan profile. The choice goes to the report window (ScanOption 0 = all, 1 = profile;
''' ScanProfileName); Cancel sets the window's IsCancelled, so nothing is collected.
''' </summary>
Public Class frmSelectHosts
    Inherits System.Windows.Forms.Form

    Private WithEvents optAllServers As New RadioButton
    Private WithEvents optScanProfile As New RadioButton
    Private WithEvents cboScanProfiles As New ComboBox
    Private WithEvents cmdOK As New Button
    Private WithEvents cmdCancel As New Button

    Public Sub New()
        Me.Text = "Select Hosts"
        Me.ClientSize = New Size(330, 124)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        optAllServers.Text = "&All servers"
        optAllServers.SetBounds(8, 8, 300, 20)
        optAllServers.Checked = True
        optScanProfile.Text = "Select Scan &Profile:"
        optScanProfile.SetBounds(8, 34, 300, 20)
        cboScanProfiles.DropDownStyle = ComboBoxStyle.DropDownList
        cboScanProfiles.SetBounds(26, 58, 296, 21)
        cboScanProfiles.Enabled = False
        cmdOK.Text = "&OK"
        cmdOK.SetBounds(166, 90, 76, 25)
        cmdCancel.Text = "&Cancel"
        cmdCancel.SetBounds(246, 90, 76, 25)
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdCancel
        Me.Controls.AddRange(New Control() {optAllServers, optScanProfile, cboScanProfiles, cmdOK, cmdCancel})
    End Sub

    Private Sub frmSelectHosts_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadSavedProfiles(cboScanProfiles)
        If cboScanProfiles.Items.Count > 0 Then cboScanProfiles.SelectedIndex = 0
    End Sub

    Private Sub optScanProfile_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optScanProfile.CheckedChanged
        cboScanProfiles.Enabled = optScanProfile.Checked
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If optScanProfile.Checked And (cboScanProfiles.SelectedIndex <= 0) Then
            MsgBox("Select a scan profile.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            Exit Sub
        End If
        With StartupModule.GObj_DataHandler.GFrm
            .ScanOption = IIf(optScanProfile.Checked, 1, 0)
            .ScanProfileName = IIf(optScanProfile.Checked, cboScanProfiles.Text, "")
            .IsCancelled = False
        End With
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        StartupModule.GObj_DataHandler.GFrm.IsCancelled = True
        Me.Close()
    End Sub
End Class
End Namespace
