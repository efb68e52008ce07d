' Handles clicks in an enterprise tree whose nodes carry string Tags (such as "server",
' "scanserver", "domainname", "profilename", "rootscan") and use the image keys
' "checked1"/"unchecked1" as their checkbox state. A click flips that image and removes
' placeholder child nodes. For server-type nodes it then either enumerates shares through
' ProcessManualUserServerInput or resolves names through mGlob.GetComputerDomainName, depending on
' blnNotEnumerateShare. Next it pushes the new image down to child nodes, refreshes cmdOK and
' adjusts _checkedCount. The fields _ignoreNodeSelection, _checkStateChanged and _ignoreNextClick
' are shared with other handlers so they can swallow a click, and the two lookup helpers replay a
' click on a top-level node through this same handler.
Imports Pelvera.DirectoryServices
Imports Pelvera.Windows.Management
Imports Pelvera.Windows.Application
Namespace NtfsSecurityReports
Partial Friend Class frmEnterpriseWithShares
    Inherits System.Windows.Forms.Form

    Private Sub HandleNodeMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwEnterprise.NodeMouseClick
        Dim tvwNode As TreeNode = e.Node
        Dim intNodeCount As Short

        ' Runtime errors do not stop the handler; execution continues with the following
        ' statement, so a failed lookup or enumeration still lets the rest of the click logic run.
        On Error Resume Next

        Dim blnIsNodeBeingChecked As Boolean
        blnIsNodeBeingChecked = False

        If _ignoreNodeSelection Then Exit Sub

        ' For checkbox-image nodes, a pending _checkStateChanged or _ignoreNextClick consumes
        ' exactly this one click: both flags are cleared and nothing else changes, so the image is
        ' not flipped twice.
        If tvwNode.ImageKey = "unchecked1" Or tvwNode.ImageKey = "checked1" Then
            If _checkStateChanged Then
                _checkStateChanged = False
                _ignoreNextClick = False
                Exit Sub
            ElseIf _ignoreNextClick Then
                _ignoreNextClick = False
                _checkStateChanged = False
                Exit Sub
            End If
        End If

        ' Selecting first makes SelectedNode the clicked node, which the image swaps below write
        ' through.
        tvwEnterprise.SelectedNode = tvwNode

        ' Flips the checkbox image, so every later test of "checked1" sees the state after this
        ' click.
        If tvwNode.ImageKey = "unchecked1" Then
            tvwEnterprise.SelectedNode.ImageKey = "checked1"
            tvwEnterprise.SelectedNode.SelectedImageKey = "checked1"
        ElseIf tvwNode.ImageKey = "checked1" Then
            tvwEnterprise.SelectedNode.ImageKey = "unchecked1"
            tvwEnterprise.SelectedNode.SelectedImageKey = "unchecked1"
        End If

        ' A share list whose first child is the "#FOLDER#" placeholder loses it on its first
        ' click; later clicks no longer find that key.
        If tvwNode.Tag = "ShareList" And tvwNode.FirstNode.Tag = "#FOLDER#" Then
            If tvwNode.Nodes.ContainsKey("#FOLDER#") Then
                tvwNode.Nodes.Item("#FOLDER#").Remove()
            End If
        End If

        Dim objSubNode As TreeNode
        Dim objSubSubNode As TreeNode

        ' A profile node takes part only when this click has just checked it, because the image
        ' was already flipped above.
        If tvwNode.Tag = "server" Or tvwNode.Tag = "scanserver" Or tvwNode.Tag = "domainname" Or (tvwNode.Tag = "profilename" And tvwNode.ImageKey = "checked1") Then

            Dim ObjSubSubNode1 As TreeNode

            ' A "#SHARE#" placeholder as first child marks a server not yet enumerated; removing
            ' both placeholders before enumerating means shares are fetched only on that first
            ' click.
            If tvwNode.Tag = "server" AndAlso tvwNode.FirstNode IsNot Nothing AndAlso tvwNode.FirstNode.Tag = "#SHARE#" Then

                If tvwNode.Nodes.ContainsKey("#SHARE#") Then
                    tvwNode.Nodes.Item("#SHARE#").Remove()
                End If

                If tvwNode.Nodes.ContainsKey("#USER_NAME#") Then
                    tvwNode.Nodes.Item("#USER_NAME#").Remove()
                End If

                ' Shares are enumerated when blnNotEnumerateShare is False, or when the node sits
                ' three levels below a node titled "Domains".
                If Not blnNotEnumerateShare OrElse (tvwNode.Parent IsNot Nothing AndAlso tvwNode.Parent.Parent IsNot Nothing AndAlso tvwNode.Parent.Parent.Parent IsNot Nothing AndAlso tvwNode.Parent.Parent.Parent.Text = "Domains") Then
                    MainForm.msg.Text = "Searching shares inWorkstations '" & tvwNode.Text & "' ..."
                    ' The target is grandparent text plus server text, e.g. "CORP" and "FS01" give
                    ' "CORP\FS01"; the scan-server branch below uses the parent's text instead and
                    ' passes True as the last argument.
                    ProcessManualUserServerInput(tvwNode.Parent.Parent.Text & "\" & tvwNode.Text, True, tvwNode, False)
                    ' DoEvents lets pending window messages run before the status label is
                    ' cleared.
                    Application.DoEvents()
                    MainForm.msg.Text = ""
                End If
            ElseIf (tvwNode.Tag = "domainname" Or tvwNode.Tag = "profilename") And blnNotEnumerateShare Then
                ' For a profile each grandchild is resolved, and for a domain each direct child;
                ' the node Name (its key), not its Text, is passed.
                If tvwNode.Tag = "profilename" Then
                    For Each objSubNode In tvwNode.Nodes
                        For Each ObjSubSubNode1 In objSubNode.Nodes
                            NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(ObjSubSubNode1.Name, Nothing, Nothing, True, Me.Handle.ToInt32(), "", "", Nothing)
                        Next
                    Next
                ElseIf tvwNode.Tag = "domainname" Then
                    For Each objSubNode In tvwNode.Nodes
                        NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(objSubNode.Name, Nothing, Nothing, True, Me.Handle.ToInt32(), "", "", Nothing)
                    Next
                Else
                    NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(tvwNode.Name, Nothing, Nothing, True, Me.Handle.ToInt32(), "", "", Nothing)
                End If
            End If

            ' A scan server is recognised by a "#USER_NAME#" first child and otherwise follows the
            ' same remove-then-enumerate pattern, falling back to name resolution when enumeration
            ' is turned off.
            If tvwNode.Tag = "scanserver" AndAlso tvwNode.FirstNode IsNot Nothing AndAlso tvwNode.FirstNode.Tag = "#USER_NAME#" Then

                If tvwNode.Nodes.ContainsKey("#SHARE#") Then
                    tvwNode.Nodes.Item("#SHARE#").Remove()
                End If

                If tvwNode.Nodes.ContainsKey("#USER_NAME#") Then
                    tvwNode.Nodes.Item("#USER_NAME#").Remove()
                End If

                If Not blnNotEnumerateShare Then
                    MainForm.msg.Text = "Searching shares inWorkstations '" & tvwNode.Text & "' ..."
                    ProcessManualUserServerInput(tvwNode.Parent.Text & "\" & tvwNode.Text, True, tvwNode, True)
                    Application.DoEvents()
                    MainForm.msg.Text = ""
                Else
                    NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(tvwNode.Name, Nothing, Nothing, True, Me.Handle.ToInt32(), "", "", Nothing)
                End If
            End If
        End If

        ' A root-scan node enumerates shares for every server below it, but only on the click that
        ' checks it.
        If tvwNode.Tag = "rootscan" And tvwNode.ImageKey = "checked1" Then
            TraverseEachServerNodeAndEnumerateShares(tvwNode)
        End If

        ' OK stays enabled only while the tree, after this click, holds a checked node that
        ' HasCheckedNodeWithTag accepts.
        cmdOK.Enabled = HasCheckedNodeWithTag(tvwEnterprise)

        ' Nodes without any checkbox image that are not DC, WKC or scan servers end here: a
        ' "greencomputer" node resets the counter to 1 and any other decrements it.
        If tvwNode.ImageKey <> "unchecked" And tvwNode.ImageKey <> "checked" And tvwNode.Tag <> "DC" And tvwNode.Tag <> "WKC" And tvwNode.Tag <> "scanserver" And tvwNode.ImageKey <> "unchecked1" And tvwNode.ImageKey <> "checked1" Then
            If tvwNode.ImageKey = "greencomputer" Then
                _checkedCount = 1
            Else
                _checkedCount = _checkedCount - 1
            End If

            Exit Sub
        End If

        ' For a leaf, the parent's image is refreshed when domain selection is allowed, and the
        ' node's Checked property, not its image key, decides whether the counter goes up or down.
        If tvwNode.GetNodeCount(False) = 0 Then
            If gobjReportInfo.AllowDomainSelection Then
                ReportHelpers.SetParentNodeChkImage(tvwNode)
            End If
            If tvwNode.Checked Then
                _checkedCount = _checkedCount + 1
            Else
                _checkedCount = _checkedCount - 1
            End If
            Exit Sub
        End If

        ' Propagation reaches one level for server, scan-server and domain nodes and two levels
        ' for profiles; only children showing the opposite image are changed.
        If gobjReportInfo.AllowDomainSelection Then
            If tvwNode.Tag = "server" Or tvwNode.Tag = "scanserver" Or tvwNode.Tag = "domainname" Then
                If tvwNode.ImageKey = "checked1" Then
                    If tvwNode.Nodes.Count > 0 Then

                        For Each objSubNode In tvwNode.Nodes
                            If objSubNode.ImageKey = "unchecked1" Then
                                objSubNode.ImageKey = "checked1"
                            End If
                        Next
                    End If
                ElseIf tvwNode.ImageKey = "unchecked1" Then
                    If tvwNode.Nodes.Count > 0 Then

                        For Each objSubNode In tvwNode.Nodes
                            If objSubNode.ImageKey = "checked1" Then
                                objSubNode.ImageKey = "unchecked1"
                            End If
                        Next
                    End If
                End If
            ElseIf tvwNode.Tag = "profilename" Then
                If tvwNode.ImageKey = "checked1" Then
                    If tvwNode.Nodes.Count > 0 Then
                        For Each objSubNode In tvwNode.Nodes
                            If objSubNode.ImageKey = "unchecked1" Then
                                objSubNode.ImageKey = "checked1"
                            End If
                            For Each objSubSubNode In objSubNode.Nodes
                                If objSubSubNode.ImageKey = "unchecked1" Then
                                    objSubSubNode.ImageKey = "checked1"
                                End If
                            Next
                        Next
                    End If
                ElseIf tvwNode.ImageKey = "unchecked1" Then
                    If tvwNode.Nodes.Count > 0 Then
                        For Each objSubNode In tvwNode.Nodes
                            If objSubNode.ImageKey = "checked1" Then
                                objSubNode.ImageKey = "unchecked1"
                            End If
                            For Each objSubSubNode In objSubNode.Nodes
                                If objSubSubNode.ImageKey = "checked1" Then
                                    objSubSubNode.ImageKey = "unchecked1"
                                End If
                            Next
                        Next
                    End If
                End If
            End If
        End If

        If tvwNode.Checked Then
            _checkedCount = _checkedCount + intNodeCount
        Else
            _checkedCount = _checkedCount - intNodeCount
        End If

    End Sub

    ''' <summary>
    ''' Walks the top-level nodes from the first via NextNode and acts on the first whose Text
    ''' matches; the tree must have at least one root node, because Item(0) is read without a check.
    ''' </summary>
    Private Sub ExpandNodeByText(ByRef server As String, Optional ByRef blnOnlyExpand As Boolean = False)
        Dim IsNodeFound As Boolean
        Dim objSubNode As TreeNode

        objSubNode = tvwEnterprise.Nodes.Item(0)
        IsNodeFound = True

        Do While IsNodeFound And Not (objSubNode Is Nothing)
            If objSubNode.Text = server Then
                If Not blnOnlyExpand Then
                    objSubNode.Expand()
                Else
                    ' Setting False then True leaves the node checked whether or not it was
                    ' before.
                    objSubNode.Checked = False
                    objSubNode.Checked = True
                    ' Replays a click with no mouse button and zero coordinates, so the share and
                    ' domain logic runs as if the user had clicked; this also flips the node's
                    ' checkbox image.
                    Call HandleNodeMouseClick(tvwEnterprise, New TreeNodeMouseClickEventArgs(objSubNode, MouseButtons.None, 0, 0, 0))
                End If
                IsNodeFound = False
            End If
            objSubNode = objSubNode.NextNode
        Loop
    End Sub

    ''' <summary>
    ''' Same search as ExpandNodeByText, except that the non-replay branch also marks the matched
    ''' node as checked after expanding it.
    ''' </summary>
    Private Sub CheckNodeByText(ByRef server As String, Optional ByRef blnOnlyExpand As Boolean = False)
        Dim IsNodeFound As Boolean
        Dim objSubNode As TreeNode

        objSubNode = tvwEnterprise.Nodes.Item(0)
        IsNodeFound = True

        Do While IsNodeFound And Not (objSubNode Is Nothing)
            If objSubNode.Text = server Then
                If Not blnOnlyExpand Then
                    objSubNode.Expand()
                    objSubNode.Checked = True
                Else
                    objSubNode.Checked = False
                    objSubNode.Checked = True
                    Call HandleNodeMouseClick(tvwEnterprise, New TreeNodeMouseClickEventArgs(objSubNode, MouseButtons.None, 0, 0, 0))
                End If
                IsNodeFound = False
            End If
            objSubNode = objSubNode.NextNode
        Loop
    End Sub

End Class
End Namespace
