' Handles the scan-profile tree on the account loading dialog. Expanding a node, clicking it or
' pressing a key all lead into ToggleNodeChecked, which swaps the node's checked1/unchecked1
' image, enables OK only while HasCheckedServerNodes finds a checked server, and keeps
' _checkedNodeCount and the child and parent images in step. A "server" node whose first child
' carries SHARE_TAG, or any "scanserver" node, is loaded by calling Collect for the server and its
' domain, storing ServerName, ReferenceTreeNode and ISScanProfile, and then filling the accounts
' list. The shared flags _isUpdating, _isScanning and KeyboardInputIgnored decide whether a click
' toggles anything. The key and expand handlers drive ToggleNodeChecked through a synthetic click
' argument, with the node's Checked value inverted around the call.
Option Strict Off
Option Explicit On

Namespace NTFSSuiteDomainScanner
Partial Public Class frmAccLoadDlg
    Inherits System.Windows.Forms.Form
#Region " All Private Variable Declaration Part "
#End Region

#Region " All underlying property declarations "
#End Region


#Region " All Form's related events "
    ' <summary>
    ' Occurs when precedure is preparing to traverse
    ' </summary>
    ' <param name="o">an object for Event sender</param>
    ' <param name="as">an object for Event Args</param>
    ' <remarks></remarks>	
    Private Sub LoadNodeAccounts(ByVal o As Object, ByVal [as] As System.Windows.Forms.TreeViewEventArgs) Handles tvwScanProfiles.AfterExpand
        Dim NodeTok As TreeNode = [as].Node
        ' _isUpdating stays True when this handler ends. The next ToggleNodeChecked call on a node
        ' with a checked1 or unchecked1 image then only clears both flags and returns without
        ' toggling.
        _isScanning = False
        _isUpdating = True
        ' Nodes with the "net" image key are neither filled nor loaded on expand.
        If NodeTok.ImageKey = "net" Then
            Exit Sub
        End If
        ' A first child with the "torch" image is the cue to fill this node with
        ' FillTreeWithComputersEXForShares, passing an empty user domain name. DoEvents then lets
        ' the tree process pending messages before the checked state is handled.
        If (NodeTok.FirstNode.ImageKey = "torch") Then
            Dim strUserDomainName As String = String.Empty
            FillTreeWithComputersEXForShares(tvwScanProfiles, NodeTok, False, "unchecked", strUserDomainName, True)
            System.Windows.Forms.Application.DoEvents()
            ' The condition reduces to NodeTok.Checked being True. KeyboardInputIgnored and
            ' _isUpdating are cleared so that ToggleNodeChecked does not return early. Checked is
            ' inverted for the call, so the count sees False, and is then put back to True.
            ' _isUpdating is set again afterwards.
            If (NodeTok.Checked = True) And ((NodeTok.Checked = True) Or (NodeTok.Checked = False)) Then
                KeyboardInputIgnored = False
                NodeTok.Checked = IIf(NodeTok.Checked = True, False, True)
                _isUpdating = False
                ToggleNodeChecked(tvwScanProfiles, New TreeNodeMouseClickEventArgs(NodeTok, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
                _isUpdating = True
                NodeTok.Checked = IIf(NodeTok.Checked = True, False, True)
            End If
        End If
        ' A "server" node whose first child has SHARE_TAG still holds its placeholder. That child
        ' is removed and the accounts for the server are loaded.
        If (NodeTok.Tag = "server") And (NodeTok.FirstNode.Tag = SHARE_TAG) Then
            If (NodeTok.Nodes.ContainsKey(SHARE_TAG)) Then
                NodeTok.Nodes(SHARE_TAG).Remove()
            End If
            If (NodeTok.Tag = "server") Then
                Dim cServer As String = NodeTok.Text
                If (Not NodeTok.Parent Is Nothing) Then

                    ' Under a DC_KEY or WK_KEY group, the domain is the grandparent's text (domain
                    ' node, then group node, then server node). When there is no grandparent,
                    ' Domain stays empty. A parent with any other tag loads nothing here.
                    If (NodeTok.Parent.Tag = DC_KEY) Then


                        If Not NodeTok.Parent.Parent Is Nothing Then
                            Dim Domain As String = String.Empty
                            If Not NodeTok.Parent.Parent Is Nothing Then
                                Domain = NodeTok.Parent.Parent.Text
                            End If
                            ' Collect runs for the server and domain before the shared fields are
                            ' set and the list is filled. Every list fill in this file is preceded
                            ' by Collect.
                            Collect(cServer, Domain, NTFSSecurityManagementSuiteCommon.mGlob.RetrieveDataFromConfiguration, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            ' ServerName, ReferenceTreeNode and ISScanProfile are shared fields
                            ' overwritten on each load, so they describe the node loaded most
                            ' recently.
                            ServerName = cServer
                            ReferenceTreeNode = NodeTok
                            ISScanProfile = False
                            ' The database argument is the ENUMERATION file path when the back end
                            ' is MSAccess, and the SQL database name otherwise. The final argument
                            ' is False, the same value just stored in ISScanProfile.
                            AddAllWksAccountsListToListView(NodeTok, cServer, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath(ENUMERATION, True), NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName), False)
                        Else
                            Dim Domain As String = String.Empty
                            If Not NodeTok.Parent.Parent Is Nothing Then
                                Domain = NodeTok.Parent.Parent.Text()
                            End If
                            Collect(cServer, Domain, NTFSSecurityManagementSuiteCommon.mGlob.RetrieveDataFromConfiguration, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            ServerName = cServer
                            ReferenceTreeNode = NodeTok
                            ISScanProfile = False
                            AddAllWksAccountsListToListView(NodeTok, cServer, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath(ENUMERATION, True), NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName), False)
                        End If
                    ElseIf (NodeTok.Parent.Tag = WK_KEY) Then
                        Dim Domain As String = String.Empty
                        If Not NodeTok.Parent.Parent Is Nothing Then
                            Domain = NodeTok.Parent.Parent.Text()
                        End If
                        Collect(cServer, Domain, NTFSSecurityManagementSuiteCommon.mGlob.RetrieveDataFromConfiguration, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                        ServerName = cServer
                        ReferenceTreeNode = NodeTok
                        ISScanProfile = False
                        AddAllWksAccountsListToListView(NodeTok, cServer, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath(ENUMERATION, True), NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName), False)

                    End If
                End If
            End If
            ' Lets pending window messages run, so the tree can repaint after the list is filled.
            System.Windows.Forms.Application.DoEvents()
        End If
        ' For "scanserver" nodes the USER_TAG child is removed if present. The domain is the
        ' parent's own text, one level up rather than two as for "server" nodes. ISScanProfile and
        ' the final list argument are both True.
        If (NodeTok.Tag = "scanserver") Then
            If (NodeTok.Nodes.ContainsKey(USER_TAG)) Then
                NodeTok.Nodes(USER_TAG).Remove()
            End If
            If (NodeTok.Tag = "scanserver") Then
                Dim cServer As String = NodeTok.Text
                If (Not NodeTok.Parent Is Nothing) Then

                    ' When the parent is tagged DC_KEY, AddDCAllAccountsListToListView fills the
                    ' list. A WK_KEY parent, or one with any other tag, uses
                    ' AddAllWksAccountsListToListView.
                    If (NodeTok.Parent.Tag = DC_KEY) Then
                        If (Not NodeTok.Parent Is Nothing) Then
                            Dim Domain As String = NodeTok.Parent.Text
                            ServerName = cServer
                            Collect(cServer, Domain, NTFSSecurityManagementSuiteCommon.mGlob.RetrieveDataFromConfiguration, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            ReferenceTreeNode = NodeTok
                            ISScanProfile = True
                            AddDCAllAccountsListToListView(NodeTok, cServer, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath(ENUMERATION, True), NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName), True)
                        Else
                            Dim Domain As String = String.Empty
                            If (Not NodeTok.Parent Is Nothing) Then
                                Domain = NodeTok.Parent.Text()
                            End If
                            Collect(cServer, Domain, NTFSSecurityManagementSuiteCommon.mGlob.RetrieveDataFromConfiguration, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            ServerName = cServer
                            ReferenceTreeNode = NodeTok
                            ISScanProfile = True
                            AddAllWksAccountsListToListView(NodeTok, cServer, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath(ENUMERATION, True), NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName), True)

                        End If

                    ElseIf (NodeTok.Parent.Tag = WK_KEY) Then
                        Dim Domain As String = String.Empty
                        If (Not NodeTok.Parent Is Nothing) Then
                            Domain = NodeTok.Parent.Text()
                        End If
                        Collect(cServer, Domain, NTFSSecurityManagementSuiteCommon.mGlob.RetrieveDataFromConfiguration, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                        ServerName = cServer
                        ReferenceTreeNode = NodeTok
                        ISScanProfile = True
                        AddAllWksAccountsListToListView(NodeTok, cServer, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath(ENUMERATION, True), NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName), True)
                    Else
                        Dim Domain As String = String.Empty
                        If (Not NodeTok.Parent Is Nothing) Then
                            Domain = NodeTok.Parent.Text()
                        End If
                        Collect(cServer, Domain, NTFSSecurityManagementSuiteCommon.mGlob.RetrieveDataFromConfiguration, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                        ServerName = cServer
                        ReferenceTreeNode = NodeTok
                        ISScanProfile = True
                        AddAllWksAccountsListToListView(NodeTok, cServer, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath(ENUMERATION, True), NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName), True)

                    End If

                End If
            End If

            System.Windows.Forms.Application.DoEvents()
        End If
        ' A "rootscan" node enumerates users on its server nodes every time it is expanded,
        ' checked or not.
        If (NodeTok.Tag = "rootscan") Then
            Me.TraverseEachServerNodeAndEnumerateUsers(NodeTok)
        End If

    End Sub

    ' <summary>
    ' Occurs when key is pressed during traversing
    ' </summary>
    ' <param name="o">an object for Event sender</param>
    ' <param name="as">an object for Event Args</param>
    ' <remarks></remarks>	
    Private Sub OnScanProfilesKeyDown(ByVal o As Object, ByVal [as] As System.Windows.Forms.KeyEventArgs) Handles tvwScanProfiles.KeyDown
        Try
            ' KeyCode is narrowed to Short. Shift holds the modifier bits of KeyData moved down 16
            ' bits: for example, Shift+A gives 1 and Ctrl+A gives 2.
            Dim KeyCode As Short = [as].KeyCode
            Dim Shift As Short = [as].KeyData \ &H10000
            ' The result is kept in the shared KeyboardInputIgnored field, so it also governs the
            ' mouse handler, since ToggleNodeChecked returns at once while it is True.
            KeyboardInputIgnored = NTFSSecurityManagementSuiteCommon.mGlob.IgnoreKeyboardInputForNodeSelection(KeyCode)
            If KeyboardInputIgnored = True Then
                Exit Sub
            Else

                KeyCode = 0
                ' A key that is not ignored toggles the selected node as a click would. Checked is
                ' inverted only for the duration of the call, so the count moves toward the new
                ' state, and is then restored. With no selected node these lines throw, and the
                ' error is logged below.
                tvwScanProfiles.SelectedNode.Checked = IIf(tvwScanProfiles.SelectedNode.Checked = True, False, True)
                ToggleNodeChecked(tvwScanProfiles, New TreeNodeMouseClickEventArgs(tvwScanProfiles.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
                tvwScanProfiles.SelectedNode.Checked = IIf(tvwScanProfiles.SelectedNode.Checked = True, False, True)
            End If

        Catch ex As Exception
            ' Any failure is written to the log under the handler's name and then swallowed.
            NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "tvwScanProfiles_KeyDown")
            Exit Sub
        End Try
    End Sub

#End Region

#Region " Most of the logic resides here "
    ''' <summary>
    ''' Does the actual toggle, whether from a real click or from the synthetic calls above. The
    ''' sender o is not read; the tree used is always tvwScanProfiles.
    ''' </summary>
    Private Sub ToggleNodeChecked(ByVal o As Object, ByVal [as] As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwScanProfiles.NodeMouseClick
        Dim nodeIncrement As Short
        Dim oItem As TreeNode = [as].Node
        ' From here on, a statement that fails ends the handler and the error is logged. FirstNode
        ' is Nothing on a node without children, so the share check tests it first.
        On Error GoTo ToggleNodeChecked_Error
        ' Nothing changes while the last key pressed was one to ignore.
        If KeyboardInputIgnored = True Then Exit Sub
        ' For a node showing a checkbox image, a pending _isUpdating or _isScanning flag consumes
        ' this call. Both flags are cleared and nothing toggles, so only the following click takes
        ' effect.
        If oItem.ImageKey = "unchecked1" Or oItem.ImageKey = "checked1" Then
            If _isUpdating Then
                _isUpdating = False
                _isScanning = False
                Exit Sub
            ElseIf _isScanning Then
                _isScanning = False
                _isUpdating = False
                Exit Sub
            End If
        End If
        ' The node becomes the selection. ImageKey and SelectedImageKey are swapped together so
        ' the icon stays the same whether or not the node is selected. Nodes with other image keys
        ' keep their images.
        tvwScanProfiles.SelectedNode = oItem
        If oItem.ImageKey = "unchecked1" Then
            tvwScanProfiles.SelectedNode.ImageKey = "checked1"
            tvwScanProfiles.SelectedNode.SelectedImageKey = "checked1"
        ElseIf oItem.ImageKey = "checked1" Then
            tvwScanProfiles.SelectedNode.ImageKey = "unchecked1"
            tvwScanProfiles.SelectedNode.SelectedImageKey = "unchecked1"
        End If
        ' The OK button is recomputed after every toggle.
        cmdOK.Enabled = HasCheckedServerNodes(tvwScanProfiles)


        ' A ROOT_SCAN node enumerates users on its servers only when this toggle has just made it
        ' checked1. Unchecking it does not undo that.
        If (oItem.Tag = ROOT_SCAN) And oItem.ImageKey = "checked1" Then
            TraverseEachServerNodeAndEnumerateUsers(oItem)
        End If

        ' Loads accounts for a "server" node clicked while its SHARE_TAG placeholder is still
        ' first, using the same domain lookup and arguments as on expand. Removing the placeholder
        ' means later clicks skip this block, unless another SHARE_TAG child becomes first.
        If (oItem.Tag = "server") AndAlso (Not oItem.FirstNode Is Nothing) AndAlso (oItem.FirstNode.Tag = SHARE_TAG) Then
            If (oItem.Nodes.ContainsKey(SHARE_TAG)) Then
                oItem.Nodes(SHARE_TAG).Remove()
            End If

            If (oItem.Tag = "server") Then
                Dim cServer As String = oItem.Text
                If (Not oItem.Parent Is Nothing) Then

                    If (oItem.Parent.Tag = DC_KEY) Then
                        If Not oItem.Parent.Parent Is Nothing Then
                            Dim Domain As String = String.Empty
                            If Not oItem.Parent.Parent Is Nothing Then
                                Domain = oItem.Parent.Parent.Text()
                            End If
                            Collect(cServer, Domain, NTFSSecurityManagementSuiteCommon.mGlob.RetrieveDataFromConfiguration, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            ServerName = cServer
                            ReferenceTreeNode = oItem
                            ISScanProfile = False
                            AddAllWksAccountsListToListView(oItem, cServer, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath(ENUMERATION, True), NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName), False)
                        Else
                            Dim Domain As String = String.Empty
                            If Not oItem.Parent.Parent Is Nothing Then
                                Domain = oItem.Parent.Parent.Text()
                            End If
                            Collect(cServer, Domain, NTFSSecurityManagementSuiteCommon.mGlob.RetrieveDataFromConfiguration, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            ServerName = cServer
                            ReferenceTreeNode = oItem
                            ISScanProfile = False
                            AddAllWksAccountsListToListView(oItem, cServer, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath(ENUMERATION, True), NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName), False)
                        End If
                    ElseIf (oItem.Parent.Tag = WK_KEY) Then
                        Dim Domain As String = String.Empty
                        If Not oItem.Parent.Parent Is Nothing Then
                            Domain = oItem.Parent.Parent.Text()
                        End If
                        Collect(cServer, Domain, NTFSSecurityManagementSuiteCommon.mGlob.RetrieveDataFromConfiguration, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                        ServerName = cServer
                        ReferenceTreeNode = oItem
                        ISScanProfile = False
                        AddAllWksAccountsListToListView(oItem, cServer, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath(ENUMERATION, True), NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName), False)
                    End If
                End If
            End If
            System.Windows.Forms.Application.DoEvents()
        End If
        ' A "scanserver" node reloads on every click, not only the first. USER_TAG is removed if
        ' present, and Collect and the list fill run again with ISScanProfile set to True.
        If (oItem.Tag = "scanserver") Then
            If (oItem.Nodes.ContainsKey(USER_TAG)) Then
                oItem.Nodes(USER_TAG).Remove()
            End If
            If (oItem.Tag = "scanserver") Then
                Dim cServer As String = oItem.Text
                If (Not oItem.Parent Is Nothing) Then
                    If (oItem.Parent.Tag = DC_KEY) Then
                        If Not oItem.Parent Is Nothing Then
                            Dim Domain As String = oItem.Parent.Text
                            ServerName = cServer
                            Collect(cServer, Domain, NTFSSecurityManagementSuiteCommon.mGlob.RetrieveDataFromConfiguration, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            ReferenceTreeNode = oItem
                            ISScanProfile = True
                            AddDCAllAccountsListToListView(oItem, cServer, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath(ENUMERATION, True), NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName), True)
                        Else
                            Dim Domain As String = String.Empty
                            If Not oItem.Parent Is Nothing Then
                                Domain = oItem.Parent.Text()
                            End If
                            Collect(cServer, Domain, NTFSSecurityManagementSuiteCommon.mGlob.RetrieveDataFromConfiguration, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            ServerName = cServer
                            ReferenceTreeNode = oItem
                            ISScanProfile = True
                            AddAllWksAccountsListToListView(oItem, cServer, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath(ENUMERATION, True), NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName), True)

                        End If

                    ElseIf (oItem.Parent.Tag = WK_KEY) Then
                        Dim Domain As String = String.Empty
                        If Not oItem.Parent Is Nothing Then
                            Domain = oItem.Parent.Text()
                        End If
                        Collect(cServer, Domain, NTFSSecurityManagementSuiteCommon.mGlob.RetrieveDataFromConfiguration, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                        ServerName = cServer
                        ReferenceTreeNode = oItem
                        ISScanProfile = True
                        AddAllWksAccountsListToListView(oItem, cServer, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath(ENUMERATION, True), NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName), True)


                    Else
                        Dim Domain As String = String.Empty
                        If Not oItem.Parent Is Nothing Then
                            Domain = oItem.Parent.Text()
                        End If
                        Collect(cServer, Domain, NTFSSecurityManagementSuiteCommon.mGlob.RetrieveDataFromConfiguration, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                        ServerName = cServer
                        ReferenceTreeNode = oItem
                        ISScanProfile = True
                        AddAllWksAccountsListToListView(oItem, cServer, IIf(NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = NTFSSecurityManagementSuiteCommon.mGlob.backendDatabase.MSAccess, NTFSSecurityManagementSuiteCommon.mGlob.CurrentPath(ENUMERATION, True), NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLDBName), True)
                    End If
                End If
            End If

            If (oItem.Tag = ROOT_SCAN) Then
                Me.TraverseEachServerNodeAndEnumerateUsers(oItem)
            End If
            System.Windows.Forms.Application.DoEvents()
        End If

        ' GetNodeCount(False) counts only direct children, so a leaf is a node with none. A leaf
        ' refreshes its parent's image and moves _checkedNodeCount by one according to Checked:
        ' for example, 3 becomes 4 when Checked is True. The count follows Checked rather than the
        ' image key, so callers that invert Checked around the call decide the direction.
        If oItem.GetNodeCount(False) = 0 Then
            SetParentNodeChkImage(oItem)
            If oItem.Checked = True Then
                _checkedNodeCount = _checkedNodeCount + 1
            Else
                _checkedNodeCount = _checkedNodeCount - 1
            End If
        Else
            ' For a server or scanserver node with children, the new image is copied to each
            ' direct child showing the opposite checkbox image. Grandchildren and children with
            ' other image keys are left alone, and only ImageKey changes on the children.
            If (oItem.Tag = "server") Or (oItem.Tag = "scanserver") Then
                If (oItem.ImageKey = "checked1") Then
                    If (oItem.Nodes.Count > 0) Then
                        Dim childNode As TreeNode
                        For Each childNode In oItem.Nodes
                            If (childNode.ImageKey = "unchecked1") Then
                                childNode.ImageKey = "checked1"
                            End If
                        Next
                    End If
                ElseIf (oItem.ImageKey = "unchecked1") Then
                    If (oItem.Nodes.Count > 0) Then
                        Dim childNode As TreeNode
                        For Each childNode In oItem.Nodes
                            If (childNode.ImageKey = "checked1") Then
                                childNode.ImageKey = "unchecked1"
                            End If
                        Next
                    End If
                End If
            End If
            ' SetParentNodeChkImage runs after the children are updated, and only when there is a
            ' parent. The leaf branch above calls it without that check.
            If (Not oItem.Parent Is Nothing) Then
                SetParentNodeChkImage(oItem)
            End If

            If oItem.Checked = True Then
                _checkedNodeCount = _checkedNodeCount + nodeIncrement
            Else
                _checkedNodeCount = _checkedNodeCount - nodeIncrement
            End If
        End If
        ' Keeps a successful run from falling into the error handler.
        Exit Sub
ToggleNodeChecked_Error:
        ' Logs Err.Number and Err.Description under this method's name, then ends the method.
        ' Changes made before the failing statement remain, for example a swapped image with no
        ' count update.
        NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ToggleNodeChecked")
    End Sub
#End Region

End Class
End Namespace
