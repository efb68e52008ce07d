Namespace NTFSSECURITYMANAGEMENTSUITE
''' <summary>
''' The configuration wizard of the first run: it explains the settings to make and opens the
''' configuration settings (back-end database, enumeration mode, alerts) from its Configure
''' button.
''' </summary>
Public Class frmStartupWizard
    Inherits System.Windows.Forms.Form

    Private _isFirstRun As Boolean
    Private WithEvents lblInfo As New Label
    Private WithEvents cmdConfigure As New Button
    Private WithEvents cmdClose As New Button

    Public Sub New(ByVal blnIsFirstRun As Boolean)
        _isFirstRun = blnIsFirstRun
        Me.Text = "Configuration Wizard"
        Me.ClientSize = New Size(420, 150)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        lblInfo.Text = IIf(blnIsFirstRun, "Welcome. ", "") & "Choose the database where reports and tasks are stored, how domains and computers are enumerated and the alert settings. Click Configure to open the configuration settings."
        lblInfo.SetBounds(12, 12, 396, 90)
        cmdConfigure.Text = "&Configure..."
        cmdConfigure.SetBounds(236, 116, 92, 25)
        cmdClose.Text = "&Close"
        cmdClose.SetBounds(332, 116, 76, 25)
        Me.AcceptButton = cmdConfigure
        Me.CancelButton = cmdClose
        Me.Controls.AddRange(New Control() {lblInfo, cmdConfigure, cmdClose})
    End Sub

    Private Sub cmdConfigure_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdConfigure.Click
        My.Forms.frmConfigurationSettings.ShowDialog()
        My.Forms.frmConfigurationSettings = Nothing
        Me.Close()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
End Class
End Namespace
