Namespace NtfsSecurityReports
''' <summary>
''' Asks which shares of DomainName a folder or file report (objectType) collects: one UNC path a
''' line. OK hands the list to the report window (ListOfShares); Cancel sets its IsCancelled.
''' </summary>
Public Class ResourceSelectionDialog
    Inherits System.Windows.Forms.Form

    Public objectType As NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum
    Public DomainName As String = ""
    Private WithEvents lblShares As New Label
    Private WithEvents txtShares As New TextBox
    Private WithEvents cmdOK As New Button
    Private WithEvents cmdCancel As New Button

    Public Sub New()
        Me.ClientSize = New Size(420, 260)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        lblShares.SetBounds(8, 8, 404, 16)
        txtShares.Multiline = True
        txtShares.ScrollBars = ScrollBars.Vertical
        txtShares.SetBounds(8, 28, 404, 190)
        cmdOK.Text = "&OK"
        cmdOK.SetBounds(256, 226, 76, 25)
        cmdCancel.Text = "&Cancel"
        cmdCancel.SetBounds(336, 226, 76, 25)
        Me.CancelButton = cmdCancel
        Me.Controls.AddRange(New Control() {lblShares, txtShares, cmdOK, cmdCancel})
    End Sub

    Private Sub ResourceSelectionDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "Select Shares - " & DomainName
        lblShares.Text = "Shared folders to scan for " & IIf(objectType = NTFSSecurityManagementSuiteCommon.mVariables.ObjectTypeEnum.ObjectTypeFiles, "files", "folders") & " (one UNC path a line):"
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim lstShares As New List(Of String)
        For Each strLine As String In txtShares.Lines
            If Trim(strLine) <> "" Then lstShares.Add(Trim(strLine))
        Next
        If lstShares.Count = 0 Then
            MsgBox("Enter at least one shared folder.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            Exit Sub
        End If
        StartupModule.GObj_DataHandler.GFrm.ListOfShares = lstShares
        StartupModule.GObj_DataHandler.GFrm.IsCancelled = False
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        StartupModule.GObj_DataHandler.GFrm.IsCancelled = True
        Me.Close()
    End Sub
End Class
End Namespace
