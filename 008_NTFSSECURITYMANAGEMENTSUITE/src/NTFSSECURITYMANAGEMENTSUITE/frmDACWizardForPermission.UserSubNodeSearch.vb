' Walks a tree of nodes depth first and gathers what the wizard will act on. Checked nodes whose
' tag begins with a marker prefix are recorded in the shared _checkedSharePaths dictionary, keyed
' by node text, with the account taken from the tag and the parent node's text. A checked node
' tagged "UserList" instead loads saved accounts for that profile into UserGrid. Callers pass the
' root node and read _checkedSharePaths afterwards.
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.NTFSAuditor.Analyser
Imports Pelvera.NTFSManager.DAClibrary
Imports System.Security.AccessControl
Imports Pelvera.Common
Imports System.DirectoryServices
Imports Pelvera.Windows.Application.UI
Imports System.Data.SqlClient

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmDACWizardForPermission
    Inherits System.Windows.Forms.Form

    Public Sub SearchSharesSubNodesUsers1(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Dim strnodeTAG As String = String.Empty
        Dim strServer As String = String.Empty
        Dim blnIsFoundReg As Boolean = False
        Dim intR As Integer = 0
        Dim dtbLicensedUsersAccounts As New Dictionary(Of String, List(Of String))

        Try
            Dim strAccount As String
            ' Only nodes shown as "checked1" and not tagged as a server are considered; otherwise
            ' strnodeTAG stays empty and neither branch below runs.
            If PresentNode IsNot Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strServer = PresentNode.Tag

            End If
            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strnodeTAG = PresentNode.Tag
            End If
            strAccount = strnodeTAG.Replace("*$^&@", "").Trim
            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strnodeTAG) AndAlso strnodeTAG.StartsWith("*$^&@") Then
                ' The first entry for a node text wins; later nodes with the same text are
                ' skipped, including this node when its own recursive call reaches it again.
                If _checkedSharePaths.ContainsKey(PresentNode.Text) = False Then
                    Dim list As New List(Of String)
                    list.Add(strAccount)
                    list.Add(PresentNode.Parent.Text)
                    _checkedSharePaths.Add(PresentNode.Text, list)
                End If
            ElseIf Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strnodeTAG) AndAlso PresentNode.Tag = "UserList" Then
                ' Cancellation skips this loading and all recording, but the recursion below still
                ' walks the subtree.
                Me.objStatusUpdater.OnProcessStatusUpdate("Loading... user and group accounts from scan profiles")
                NtfsSecurityReports.ReportHelpers.GetSavedUserAccounts(PresentNode.Text, dtbLicensedUsersAccounts)
                AddAccountsFromProfile(UserGrid, dtbLicensedUsersAccounts)
            End If
            Dim strTempAccount As String
            If PresentNode.Nodes.Count > 0 Then
                For Each objnode As TreeNode In PresentNode.Nodes
                    If objnode IsNot Nothing Then
                        strServer = String.Empty
                        strServer = objnode.Tag
                        strnodeTAG = String.Empty
                        If objnode.ImageKey = "checked1" And Not (objnode.Tag = "server" Or objnode.Tag = "scanserver") Then
                            strnodeTAG = objnode.Tag
                            strTempAccount = strnodeTAG.Replace("*$^&@", "").Trim

                            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strnodeTAG) AndAlso strnodeTAG.StartsWith("*$^&@") Then
                                If _checkedSharePaths.ContainsKey(objnode.Text) = False Then
                                    Dim list As New List(Of String)
                                    list.Add(strTempAccount)
                                    list.Add(objnode.Parent.Text)
                                    _checkedSharePaths.Add(objnode.Text, list)
                                End If
                            End If
                        End If
                    End If
                    ' Recursion runs for every child whether or not it was checked, so checked
                    ' nodes under unchecked parents are still found.
                    SearchSharesSubNodesUsers1(objnode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            ' Each recursion level has its own handler, so an error in one child's subtree is
            ' logged and the parent's loop moves on to the next sibling.
            WriteToLog(Err.Number, Err.Description, _
                      "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", _
                      "SearchSharesSubNodesUsers1")
        End Try

    End Sub

End Class
End Namespace
