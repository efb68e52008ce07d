Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.Channel
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' Adds an event to a host's data collection settings (Add: the domain and host are typed here,
''' then the event's details in frmAddEventID) or modifies an event of a configured host (Edit:
''' the details dialog only). The change goes into the listener missions list through
''' AlertOperations; _IsSettingsModified tells the caller whether the list changed.
''' </summary>
Public Class frmAddEventInfo
    Inherits System.Windows.Forms.Form

    Friend _IsSettingsModified As Boolean
    Private meAction As AppConstants.EntryAction
    Private mobjEventInfo As EventInfoForAlerts
    Private mlstSettings As List(Of ListenerMissionSettings)
    Private DomainText As New TextBox With {.Left = 100, .Top = 12, .Width = 220}
    Private HostText As New TextBox With {.Left = 100, .Top = 42, .Width = 220}
    Private WithEvents NextActionButton As New Button With {.Left = 164, .Top = 78, .Text = "&Next >"}
    Private CancelActionButton As New Button With {.Left = 245, .Top = 78, .Text = "&Cancel", .DialogResult = DialogResult.Cancel}

    Friend Sub New(ByVal eAction As AppConstants.EntryAction, ByVal objEventInfo As EventInfoForAlerts, ByVal lstSettings As List(Of ListenerMissionSettings))
        Me.New(eAction, String.Empty, String.Empty, objEventInfo, lstSettings)
    End Sub

    Friend Sub New(ByVal eAction As AppConstants.EntryAction, ByVal strDomain As String, ByVal strHost As String, ByVal objEventInfo As EventInfoForAlerts, ByVal lstSettings As List(Of ListenerMissionSettings))
        meAction = eAction
        mobjEventInfo = objEventInfo
        mlstSettings = lstSettings
        Me.Text = "Data Collection Host"
        Me.ClientSize = New System.Drawing.Size(335, 112)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Controls.Add(New Label With {.Left = 10, .Top = 15, .Width = 85, .Text = "Domain Name:"})
        Me.Controls.Add(New Label With {.Left = 10, .Top = 45, .Width = 85, .Text = "Host Name:"})
        Me.Controls.AddRange(New Control() {DomainText, HostText, NextActionButton, CancelActionButton})
        Me.AcceptButton = NextActionButton
        Me.CancelButton = CancelActionButton
        DomainText.Text = strDomain
        HostText.Text = strHost
    End Sub

    Private Sub frmAddEventInfo_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' An edit knows its host: its event's details come at once.
        If meAction <> AppConstants.EntryAction.Add Then ShowEventDetails()
    End Sub

    Private Sub NextActionButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NextActionButton.Click
        If String.IsNullOrEmpty(HostText.Text.Trim()) Then
            MessageBox.Show("'Host Name' field is mandatory.", "NTFS Change Auditor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ShowEventDetails()
    End Sub

    Private Sub ShowEventDetails()
        Dim strHost As String = HostText.Text.Trim()
        Dim objMission As ListenerMissionSettings = mlstSettings.FirstOrDefault(Function(Detail) String.Equals(Detail.HostName, strHost, StringComparison.InvariantCultureIgnoreCase))
        Using dlgEvent As New frmAddEventID(meAction, DomainText.Text.Trim(), strHost, String.Empty, String.Empty, mobjEventInfo)
            dlgEvent.ListenerMissions = mlstSettings
            If objMission IsNot Nothing Then dlgEvent._existingEventIds = objMission.EventIDInfo.Select(Function(Spec) Spec.EventID).ToList()
            If dlgEvent.ShowDialog(Me) <> DialogResult.OK Then
                If meAction <> AppConstants.EntryAction.Add Then Me.Close()
                Exit Sub
            End If
        End Using

        Dim objHost As New Domain
        Dim strUserName As String = ""
        Dim strAuthInfo As String = ""
        ADConnectionManager.GetUserNamePasswordForDomain(DomainText.Text.Trim(), strUserName, strAuthInfo)
        objHost.DomainName = DomainText.Text.Trim()
        objHost.HostName = strHost
        objHost.UserName = strUserName
        objHost.AuthInfo = strAuthInfo
        ' As the settings dialog does: an evaluation keeps the computer limit.
        _IsSettingsModified = AlertOperations.AddOrUpdateOrDeleteAlertSettings(objHost, mobjEventInfo, meAction, strHost, mGlob.gFennodexEvalType = mGlob.FENNODEXEvalType.Evaluation)
        Me.DialogResult = If(_IsSettingsModified, DialogResult.OK, DialogResult.Cancel)
        Me.Close()
    End Sub
End Class
End Namespace
