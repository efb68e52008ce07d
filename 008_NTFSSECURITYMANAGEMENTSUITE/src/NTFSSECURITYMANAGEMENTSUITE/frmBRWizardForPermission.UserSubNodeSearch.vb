' Walks a TreeView subtree depth-first and records checked nodes whose Tag starts with the fixed
' marker "*$^&@" into the shared _accountsByServer dictionary. Each entry is keyed by the node's
' Text and holds the Tag with the marker removed, followed by the parent node's text. A checked
' node tagged "UserList" is handled differently: its saved user accounts are loaded and added to
' grdSelectedAccounts, with progress reported through objStatusUpdater. Nodes tagged "server" or
' "scanserver" are never recorded, but their children are still visited.
#Region "Imports Specification"
Imports NTFSSecurityManagementSuiteCommon.mGlob
#End Region


Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmBRWizardForPermission
    Inherits System.Windows.Forms.Form


#Region "Global Variables Declaration"

#End Region


#Region "Functions"

    ''' <summary>
    ''' When blnIsCancelled is set, nothing is recorded or loaded, but the whole subtree is still
    ''' traversed.
    ''' </summary>
    Public Sub SearchSharesSubNodesUsers1(ByRef PresentNode As TreeNode, ByVal blnIsCancelled As Boolean, ByVal blnCollect As Boolean)
        Try
            Dim strSelectedServerOrShare As String = String.Empty
            Dim strSelectedServeOrShareValue As String = String.Empty
            Dim blnIsShareSelected As Boolean = False
            Dim intIcon As Integer = 0
            Dim lstAccount As Dictionary(Of String, List(Of String)) = New Dictionary(Of String, List(Of String))
            If Not PresentNode Is Nothing And PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strSelectedServerOrShare = PresentNode.Tag
            End If
            ' Only a checked node that is not a server-level node yields a value, so the checks
            ' below see an empty string for every other node.
            If PresentNode.ImageKey = "checked1" And Not (PresentNode.Tag = "server" Or PresentNode.Tag = "scanserver") Then
                strSelectedServeOrShareValue = PresentNode.Tag
            End If

            ' Replace removes every occurrence of the marker, not only the leading one. For
            ' example, a Tag of the marker followed by " X " becomes "X".
            Dim strValueTrimmed As String = strSelectedServeOrShareValue.Replace("*$^&@", "").Trim()
            If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strSelectedServeOrShareValue) AndAlso strSelectedServeOrShareValue.StartsWith("*$^&@") Then
                ' The first node seen with a given Text wins, and later nodes with the same Text
                ' are ignored.
                If Not _accountsByServer.ContainsKey(PresentNode.Text) Then
                    Dim aData As List(Of String) = New List(Of String)
                    aData.Add(strValueTrimmed)
                    ' The list layout is index 0 for the trimmed value and index 1 for the parent
                    ' node's text.
                    aData.Add(PresentNode.Parent.Text)
                    _accountsByServer.Add(PresentNode.Text, aData)
                End If
            ElseIf Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strSelectedServeOrShareValue) AndAlso PresentNode.Tag = "UserList" Then
                objStatusUpdater.OnProcessStatusUpdate("Loading... user and group accounts from scan profiles")
                ' Fills lstAccount for the scan profile named by the node's text, then merges it
                ' into the grid.
                NtfsSecurityReports.ReportHelpers.GetSavedUserAccounts(PresentNode.Text, lstAccount)
                AddAccountsFromProfile(grdSelectedAccounts, lstAccount)
            End If

            If PresentNode.Nodes.Count > 0 Then
                For Each aNode As TreeNode In PresentNode.Nodes
                    If Not aNode Is Nothing Then
                        strSelectedServerOrShare = String.Empty
                        strSelectedServerOrShare = aNode.Tag
                        strSelectedServeOrShareValue = String.Empty
                        If aNode.ImageKey = "checked1" And Not (aNode.Tag = "server" Or aNode.Tag = "scanserver") Then
                            strSelectedServeOrShareValue = aNode.Tag
                        End If

                        Dim strValueTrimmed1 As String = strSelectedServeOrShareValue.Replace("*$^&@", "").Trim()
                        ' Each child is tested here and again as PresentNode in its own recursive
                        ' call. The ContainsKey check makes the second test add nothing.
                        If Not blnIsCancelled AndAlso Not String.IsNullOrEmpty(strSelectedServeOrShareValue) AndAlso strSelectedServeOrShareValue.StartsWith("*$^&@") Then
                            If Not _accountsByServer.ContainsKey(aNode.Text) Then
                                Dim aData As List(Of String) = New List(Of String)
                                aData.Add(strValueTrimmed1)
                                aData.Add(aNode.Parent.Text)
                                _accountsByServer.Add(aNode.Text, aData)
                            End If
                        End If

                    End If
                    ' Each level has its own Try, so an error inside a child's subtree is logged
                    ' there. The loop then continues with the next sibling.
                    SearchSharesSubNodesUsers1(aNode, blnIsCancelled, blnCollect)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "SearchSharesSubNodesUsers1")
        End Try
    End Sub

#End Region

End Class
End Namespace
