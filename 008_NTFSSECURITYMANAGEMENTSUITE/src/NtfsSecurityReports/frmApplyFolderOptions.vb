Namespace NtfsSecurityReports
''' <summary>
''' Picks the other shared folders the folder options also apply to: the folders of the source
''' grid with check boxes; OK adds the checked ones to gSharedFolderInfo's apply-to list (keyed
''' by the lowercased name, as the folder options form keys it).
''' </summary>
Public Class frmApplyFolderOptions
    Inherits System.Windows.Forms.Form

    Public gSharedFolderInfo As NTFSSecurityManagementSuiteCommon.SharedFolderInfo
    Private WithEvents lvwFolders As New ListView
    Private WithEvents cmdOK As New Button
    Private WithEvents cmdCancel As New Button

    Public Sub New()
        Me.Text = "Apply Folder Options To"
        Me.ClientSize = New Size(420, 320)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        lvwFolders.CheckBoxes = True
        lvwFolders.View = View.List
        lvwFolders.SetBounds(8, 8, 404, 270)
        cmdOK.Text = "&OK"
        cmdOK.SetBounds(256, 286, 76, 25)
        cmdCancel.Text = "&Cancel"
        cmdCancel.SetBounds(336, 286, 76, 25)
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdCancel
        Me.Controls.AddRange(New Control() {lvwFolders, cmdOK, cmdCancel})
    End Sub

    Private Sub frmApplyFolderOptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lvwFolders.Items.Clear()
        If gSharedFolderInfo Is Nothing OrElse gSharedFolderInfo.SourceSharedFoldersDataGridView Is Nothing Then Exit Sub
        For Each row As DataGridViewRow In gSharedFolderInfo.SourceSharedFoldersDataGridView.Rows
            Dim strName As String = CStr(row.Cells(0).Value & "")
            If strName <> "" And Not lvwFolders.Items.ContainsKey(LCase(strName)) Then
                lvwFolders.Items.Add(LCase(strName), strName, "").Checked = (LCase(strName) = LCase(gSharedFolderInfo.SharedFolderName))
            End If
        Next
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim objApplyTo As ListView = gSharedFolderInfo.ApplyToSharedFoldersListview
        If Not objApplyTo Is Nothing Then
            objApplyTo.Items.Clear()
            For Each objItem As ListViewItem In lvwFolders.CheckedItems
                objApplyTo.Items.Add(objItem.Name, objItem.Text, "")
            Next
        End If
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub
End Class
End Namespace
