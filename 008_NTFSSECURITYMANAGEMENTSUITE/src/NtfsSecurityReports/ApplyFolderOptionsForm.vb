Namespace NtfsSecurityReports
''' <summary>
''' The "apply these options to other folders" dialog of the folder-options dialogs: it lists the
''' folders of the wizard's folder grid (gSharedFolderInfo.SourceSharedFoldersDataGridView) and, on
''' OK, puts the checked ones into gSharedFolderInfo.ApplyToSharedFoldersListview (key the folder in
''' lower case, text the folder) for the calling dialog to apply its options to.
''' </summary>
Public Class frmApplyFolderOptions
    Inherits System.Windows.Forms.Form

    Public gSharedFolderInfo As NTFSSecurityManagementSuiteCommon.SharedFolderInfo
    Friend WithEvents FolderList As New CheckedListBox
    Friend WithEvents OKButton As New Button
    Friend WithEvents CloseButton As New Button

    Public Sub New()
        Me.Text = "Apply to Folders"
        Me.ClientSize = New Size(420, 300)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        FolderList.SetBounds(8, 8, 404, 248)
        FolderList.CheckOnClick = True
        OKButton.SetBounds(256, 264, 75, 25)
        OKButton.Text = "&OK"
        CloseButton.SetBounds(337, 264, 75, 25)
        CloseButton.Text = "&Cancel"
        CloseButton.DialogResult = DialogResult.Cancel
        Me.AcceptButton = OKButton
        Me.CancelButton = CloseButton
        Me.Controls.AddRange(New Control() {FolderList, OKButton, CloseButton})
    End Sub

    Private Sub frmApplyFolderOptions_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        FolderList.Items.Clear()
        If gSharedFolderInfo Is Nothing OrElse gSharedFolderInfo.SourceSharedFoldersDataGridView Is Nothing Then Exit Sub
        For Each row As DataGridViewRow In gSharedFolderInfo.SourceSharedFoldersDataGridView.Rows
            ' The link row that adds folders is no folder.
            If row.Cells(0).Value IsNot Nothing AndAlso Not CStr(row.Cells(0).Value).StartsWith("Click here") Then
                FolderList.Items.Add(CStr(row.Cells(0).Value), gSharedFolderInfo.ApplyToSharedFoldersListview IsNot Nothing AndAlso gSharedFolderInfo.ApplyToSharedFoldersListview.Items.ContainsKey(LCase(CStr(row.Cells(0).Value))))
            End If
        Next
    End Sub

    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OKButton.Click
        If gSharedFolderInfo IsNot Nothing AndAlso gSharedFolderInfo.ApplyToSharedFoldersListview IsNot Nothing Then
            For Each strFolder As String In FolderList.CheckedItems
                If Not gSharedFolderInfo.ApplyToSharedFoldersListview.Items.ContainsKey(LCase(strFolder)) Then
                    gSharedFolderInfo.ApplyToSharedFoldersListview.Items.Add(LCase(strFolder), strFolder, "")
                End If
            Next
        End If
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class
End Namespace
