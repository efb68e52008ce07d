' Handles clicks and hovers on the form's two trees. A click on an enterprise tree node first
' checks the pending-check and busy flags. It then selects the node and enumerates shares for
' server nodes that still hold placeholder children. It starts a share scan from a scan root,
' enables OK only for share nodes, and adjusts the form-level _checkedNodeCount. Hovering over the
' report tree only changes the cursor.
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmCompareShares
    Inherits System.Windows.Forms.Form


    Private Sub HandleNodeMouseClick2(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwEnterprise.NodeMouseClick
        Dim objNode As TreeNode
        Dim intNodeCheckCount As Short

        objNode = e.Node

        ' With this in effect, a failing statement does not end the handler; execution carries on
        ' with the next statement.
        On Error Resume Next


        ' While a host check is pending, clicks are ignored entirely, before the node is even
        ' selected.
        If _hostCheckPending Then
            Exit Sub
        End If

        If objNode.ImageKey = "Shares" Then
            ' For a share node, a click that arrives while a check change is pending or the form
            ' is busy is consumed. Both flags are cleared so that the next click is processed, and
            ' the node is not selected.
            If _isCheckChangePending Then
                _isCheckChangePending = False
                _isBusy = False
                Exit Sub
            End If
            If _isBusy Then
                _isBusy = False
                _isCheckChangePending = False
                Exit Sub
            End If
        End If

        tvwEnterprise.SelectedNode = objNode

        ' Reassigning the same key also sets SelectedImageKey, so the selected node keeps its own
        ' icon instead of the tree's default selected image.
        If objNode.ImageKey = "Shares" Then
            tvwEnterprise.SelectedNode.ImageKey = "Shares"
            tvwEnterprise.SelectedNode.SelectedImageKey = "Shares"
        End If
        If objNode.ImageKey = "File" Then
            tvwEnterprise.SelectedNode.ImageKey = "File"
            tvwEnterprise.SelectedNode.SelectedImageKey = "File"
        End If
        If objNode.ImageKey = "Folder" Then
            tvwEnterprise.SelectedNode.ImageKey = "Folder"
            tvwEnterprise.SelectedNode.SelectedImageKey = "Folder"
        End If

        ' A scan server qualifies only when it shows the checked1 image; a plain server node
        ' qualifies whatever its image.
        If objNode.Tag = "server" Or (objNode.Tag = "scanserver" And objNode.ImageKey = "checked1") Then

            ' A placeholder first child marks a server whose shares have not yet been fetched.
            ' Both placeholders are removed before enumeration so they do not appear next to the
            ' real shares.
            If objNode.Tag = "server" AndAlso objNode.Nodes.Count > 0 AndAlso objNode.FirstNode.Tag = "#SHARE#" Then
                If objNode.Nodes.ContainsKey("#SHARE#") Then objNode.Nodes.Item("#SHARE#").Remove()
                If objNode.Nodes.ContainsKey("#USER_NAME#") Then objNode.Nodes.Item("#USER_NAME#").Remove()
                My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" & objNode.Text & "' ..."
                ' The path is the grandparent's text plus the node's text, for example 'CORP' and
                ' 'SRV1' give 'CORP\SRV1'. If the node has no grandparent, the error is skipped
                ' under Resume Next and the message is still cleared.
                ProcessManualUserServerInput(objNode.Parent.Parent.Text & "\" & objNode.Text, True, objNode, False)
                ' DoEvents lets the form repaint the status text before it is cleared.
                Application.DoEvents()
                My.Forms.MainForm.msg.Text = ""
            End If

            If objNode.Tag = "scanserver" AndAlso objNode.Nodes.Count > 0 AndAlso objNode.FirstNode.Tag = "#USER_NAME#" Then
                If objNode.Nodes.ContainsKey("#SHARE#") Then objNode.Nodes.Item("#SHARE#").Remove()
                If objNode.Nodes.ContainsKey("#USER_NAME#") Then objNode.Nodes.Item("#USER_NAME#").Remove()
                My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" & objNode.Text & "' ..."
                ' Scan servers prefix only their parent's text, and the final argument is True
                ' instead of False.
                ProcessManualUserServerInput(objNode.Parent.Text & "\" & objNode.Text, True, objNode, True)
                Application.DoEvents()
                My.Forms.MainForm.msg.Text = ""
            End If

        End If

        If objNode.Tag = "rootscan" And objNode.ImageKey = "Shares" Then
            TraverseEachServerNodeAndEnumerateShares(objNode)

        End If

        ' OK is enabled only while the clicked node shows the share image.
        If objNode.ImageKey = "Shares" Then
            cmdOK.Enabled = True
        Else
            cmdOK.Enabled = False
        End If

        ' Nodes other than shares, DC, WKC or scan servers adjust the count and stop here. A green
        ' computer resets the count to 1, and anything else decrements it, so 3 becomes 2.
        If objNode.ImageKey <> "Shares" And objNode.Tag <> "DC" And objNode.Tag <> "WKC" And objNode.Tag <> "scanserver" Then
            If objNode.ImageKey = "greencomputer" Then
                _checkedNodeCount = 1
            Else
                _checkedNodeCount = _checkedNodeCount - 1
            End If
            Exit Sub

        ElseIf objNode.GetNodeCount(False) = 0 Then
            ' A leaf node adds or removes one according to its check state.
            If objNode.Checked Then
                _checkedNodeCount = _checkedNodeCount + 1
            Else
                _checkedNodeCount = _checkedNodeCount - 1
            End If
            Exit Sub
        End If

        ' Checking whether selected domain Server from Options. 
        ' If Yes, we do not increment Report Count depend upon server.
        If gobjReportInfo.AllowDomainSelection Then

            ' Only nodes with children reach this point. A server showing the share image passes
            ' that image key on to each child node.
            If objNode.Tag = "server" Or objNode.Tag = "scanserver" Then

                If objNode.ImageKey = "Shares" Then
                    If objNode.Nodes.Count > 0 Then
                        Dim trnChildNode As TreeNode
                        For Each trnChildNode In objNode.Nodes
                            trnChildNode.ImageKey = "Shares"
                        Next
                    End If
                End If

            End If
        End If

        If (objNode.Checked = True) Then
            _checkedNodeCount = CShort(_checkedNodeCount + intNodeCheckCount)
        Else
            _checkedNodeCount = CShort(_checkedNodeCount - intNodeCheckCount)
        End If

    End Sub

    Private Sub HandleNodeMouseHover(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseHoverEventArgs) Handles ReportTree.NodeMouseHover

        Try

            ' Only the node whose text is exactly 'Add new profile' gets a hand cursor; every
            ' other node resets it to the default.
            If e.Node.Text = "Add new profile" Then
                ReportTree.Cursor = Cursors.Hand
            Else
                ReportTree.Cursor = Cursors.Default
            End If
        Catch ex As Exception
            ' Failures are logged with the error number and description instead of being shown.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "tvwScanProfiles_NodeMouseHover")
        End Try

    End Sub

End Class
End Namespace
