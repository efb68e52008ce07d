' Partial form code for choosing a scan profile: it searches a tree for a checked node, enables
' the cancel button from the profile selection, and opens the scan-profile dialog to edit the
' selected profile or to create a new one. Both dialog handlers pass the combo box and the
' selected item's text to a shared report helper, and log any exception through mGlob.
Imports NTFSSecurityManagementSuiteCommon
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace NTFSSECURITYMANAGEMENTSUITE

Partial Public Class frmBRWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Depth-first search over the node and its descendants. found is ByRef and is only ever set to
    ''' True, so the caller must pass False.
    ''' </summary>
    Private Sub HasCheckedNode(ByVal node As TreeNode, ByRef found As Boolean)
        If node.ImageKey = "checked1" AndAlso Not (node.ImageKey = "domainerror" Or node.ImageKey = "computererror") Then
            found = True : Exit Sub
        End If

        Dim childNode As TreeNode
        For Each childNode In node.Nodes
            HasCheckedNode(childNode, found)
            ' Stops visiting siblings once any descendant has set found.
            If (found) Then Exit Sub
        Next
    End Sub
    ''' <summary>
    ''' Acts only when optDomServers2 is checked and the list has items. Otherwise the button keeps
    ''' its current state. With no item selected no profile is chosen, so the button is disabled.
    ''' </summary>
    Private Sub UpdateCancelButtonState(ByVal sender As Object, ByVal e As System.EventArgs)
        If optDomServers2.Checked = True Then
            If (ProfileComboBox.Items.Count > 0) Then
                ' The placeholder text and an empty string also count as no selection.
                If (ProfileComboBox.SelectedItem IsNot Nothing AndAlso ProfileComboBox.SelectedItem.ToString <> "--Select a Profile--" AndAlso ProfileComboBox.SelectedItem.ToString <> "") Then
                    cmdCancel.Enabled = True
                Else
                    cmdCancel.Enabled = False
                End If
            End If
        End If
    End Sub
    Private Sub EditProfile(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ActionButton.Click
        Dim profileName As String = String.Empty
        Dim returnValue As String = String.Empty
        Try
            ' Items whose item data is -1 cannot be edited, and nothing happens when there is no
            ' selection.
            If (ProfileComboBox.Items.Count > 0 AndAlso ProfileComboBox.SelectedIndex >= 0 AndAlso VB6.Support.GetItemData(ProfileComboBox, ProfileComboBox.SelectedIndex) <> -1) Then
                profileName = VB6.Support.GetItemString(ProfileComboBox, ProfileComboBox.SelectedIndex)
                Call NtfsSecurityReports.ReportHelpers.InvokeScanProfileDialog(ProfileComboBox, profileName, NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionEditExisting, returnValue, 1)
            End If
        Catch ex As Exception
            ' Err reflects the caught exception, so its number and description are logged under
            ' this form and handler name.
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizard", "Editprofile_Click")
        End Try
    End Sub
    Private Sub CreateProfile(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SecondActionButton.Click
        Dim profileName As String = String.Empty
        Dim returnValue As String = String.Empty
        Try
            ' Unlike editing, the item data is not checked, so any selected item's text is passed
            ' as the name for a new profile.
            If (ProfileComboBox.Items.Count > 0 AndAlso ProfileComboBox.SelectedIndex >= 0) Then
                profileName = VB6.Support.GetItemString(ProfileComboBox, ProfileComboBox.SelectedIndex)
                Call NtfsSecurityReports.ReportHelpers.InvokeScanProfileDialog(ProfileComboBox, profileName, NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileCreationDispositionEnum.spDispositionCreateNew, returnValue, 1)
            End If
        Catch ex As Exception
            ' Uses a different log tag from editing, so the two handlers' failures can be told
            ' apart.
            Call mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizard", "Newprofile_Click_1")
        End Try
    End Sub
End Class
End Namespace
