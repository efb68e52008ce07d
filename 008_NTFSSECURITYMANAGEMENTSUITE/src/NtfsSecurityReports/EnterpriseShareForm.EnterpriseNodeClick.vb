' Runs the report form's tree interactions. A click on a tree node goes through this order:
' dialog-launching action nodes, suppression flags, toggling the check image, removing placeholder
' children, enumerating or resolving on demand, pushing the check state down to children, and
' keeping the running checked count. _ignoreNodeSelection, _checkStateChanged, _ignoreNextClick,
' _checkedCount and blnNotEnumerateShare are shared with other members of the partial class and
' decide which of these steps run. The radio, add-domain and refresh handlers each rebuild
' tvwEnterprise through ReportHelpers.FillTreeWithDomainsEXWithSeperator. The tooltip handlers
' only show fixed help text.
Option Explicit On

Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSuiteDomainScanner

Namespace NtfsSecurityReports
Partial Friend Class frmEnterpriseWithShares
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' For nodes drawn as check boxes, the check state is the ImageKey ("checked1" or
    ''' "unchecked1"), not TreeNode.Checked. The handler flips that key first, and every later test
    ''' of "checked1" sees the new state. OK is re-enabled from the whole tree before the count
    ''' logic runs.
    ''' </summary>
    Private Sub OnEnterpriseNodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles ReportTreeView.NodeMouseClick
        Dim x As Short
        Dim oCurrentNode As TreeNode = e.Node
        ' Under On Error Resume Next, a statement that fails at run time is skipped and the next
        ' one runs. A failed enumeration or lookup therefore does not stop the later toggling and
        ' counting.
        On Error Resume Next
        Dim blnEnumServer As Boolean = False

        ' While another part of the form sets this flag, clicks do nothing at all, not even the
        ' action-node checks.
        If _ignoreNodeSelection = True Then
            Exit Sub
        Else
            'Earlier the the last node of TREE displayed profile options and user where supposed to click on it and directly get into profileconfiguration window without selecting check box.
            'But this change which is done earlier was not so user friendly to the end user.
            'This part of the code is to handle the second requirement of the changes made. i.e. To get the profile configuration window when user clicks on it.
            If oCurrentNode.Text = "Click here to Add Computers in Scan Profiles" Then
                ' The action node only opens the computer profile setup. The exit keeps it from
                ' being toggled or counted like a normal node.
                LoadScanProfileComputers()
                Exit Sub
            Else
                If oCurrentNode.Text = "Click here to Add Shares in Scan Profiles" Then
                    Dim oShareProfile As NTFSSuiteDomainScanner.frmShareProfile
                    Dim PreviousItems As NTFSSuiteDomainScanner.ShareProfileInfo
                    ' PreviousItems goes through ResetPreviousItems before it is handed to the
                    ' dialog.
                    ResetPreviousItems(PreviousItems)
                    oShareProfile = New NTFSSuiteDomainScanner.frmShareProfile(PreviousItems)
                    oShareProfile.ShowDialog()
                    oShareProfile.Dispose()
                    ' Only an OK result reloads the share profile tree and ends the click. On any
                    ' other result, the code falls through and handles the action node like an
                    ' ordinary click.
                    If oShareProfile.DialogResult = Windows.Forms.DialogResult.OK Then
                        MessageBox.Show("Profile created successfully.", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        LoadShareProfilesTree(ReportTreeView, True)
                        Exit Sub
                    End If
                End If
            End If

            ' A check-box click that arrives with either flag set is consumed. Both flags are
            ' cleared and nothing is toggled, so one user action is never applied twice.
            If oCurrentNode.ImageKey = "unchecked1" Or oCurrentNode.ImageKey = "checked1" Then
                If _checkStateChanged = True Then
                    _checkStateChanged = False
                    _ignoreNextClick = False
                    Exit Sub
                ElseIf _ignoreNextClick = True Then
                    _ignoreNextClick = False
                    _checkStateChanged = False
                    Exit Sub
                End If
            End If

            ' Selecting the node first lets the following lines change it through
            ' ReportTreeView.SelectedNode.
            ReportTreeView.SelectedNode = oCurrentNode

            If oCurrentNode.ImageKey = "unchecked1" Then
                ReportTreeView.SelectedNode.ImageKey = "checked1"
                ReportTreeView.SelectedNode.SelectedImageKey = "checked1"
            ElseIf oCurrentNode.ImageKey = "checked1" Then
                ReportTreeView.SelectedNode.ImageKey = "unchecked1"
                ReportTreeView.SelectedNode.SelectedImageKey = "unchecked1"
            End If

            ' A "#FOLDER#" first child is a placeholder. It is removed on the first click, so a
            ' later click finds no placeholder and removes nothing.
            If oCurrentNode.Tag = "ShareList" And oCurrentNode.FirstNode.Tag = "#FOLDER#" Then
                If oCurrentNode.Nodes.ContainsKey("#FOLDER#") Then oCurrentNode.Nodes.Item("#FOLDER#").Remove()
            End If

            ' "profilename" takes part only when this click has just checked it, because the image
            ' was toggled above.
            If oCurrentNode.Tag = "server" Or oCurrentNode.Tag = "scanserver" Or oCurrentNode.Tag = "domainname" Or (oCurrentNode.Tag = "profilename" And oCurrentNode.ImageKey = "checked1") Then
                ' The "#SHARE#" placeholder marks a server whose shares have not been loaded.
                ' Removing both placeholders before enumerating means the expensive load happens
                ' once per node.
                If oCurrentNode.Tag = "server" AndAlso oCurrentNode.FirstNode IsNot Nothing AndAlso oCurrentNode.FirstNode.Tag = "#SHARE#" Then
                    If oCurrentNode.Nodes.ContainsKey("#SHARE#") Then oCurrentNode.Nodes.Item("#SHARE#").Remove()
                    If oCurrentNode.Nodes.ContainsKey("#USER_NAME#") Then oCurrentNode.Nodes.Item("#USER_NAME#").Remove()
                    ' Enumeration runs when share enumeration is not disabled, or always when the
                    ' great-grandparent is the "Domains" node. The name passed on uses the
                    ' grandparent as prefix: a grandparent "CORP" and a node "FS01" give
                    ' "CORP\FS01".
                    blnEnumServer = (blnNotEnumerateShare = False) OrElse (oCurrentNode.Parent.Parent.Parent.Text = "Domains")
                    If blnEnumServer Then
                        My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" & oCurrentNode.Text & "' ..."
                        ProcessManualUserServerInput(oCurrentNode.Parent.Parent.Text & "\" & oCurrentNode.Text, True, oCurrentNode, False)
                        ' DoEvents lets the status text and new child nodes paint before the
                        ' message is cleared.
                        System.Windows.Forms.Application.DoEvents()
                        My.Forms.MainForm.msg.Text = ""
                    End If
                ElseIf (oCurrentNode.Tag = "domainname" Or oCurrentNode.Tag = "profilename") And blnNotEnumerateShare = True Then
                    If oCurrentNode.Tag = "profilename" Then
                        For Each subnode As TreeNode In oCurrentNode.Nodes
                            For Each subnode2 As TreeNode In subnode.Nodes
                                NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(subnode2.Name, Nothing, Nothing, True, CInt(Me.Handle.ToInt32), "", "", Nothing)
                            Next
                        Next
                    ElseIf oCurrentNode.Tag = "domainname" Then
                        For Each subnode As TreeNode In oCurrentNode.Nodes
                            NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(subnode.Name, Nothing, Nothing, True, CInt(Me.Handle.ToInt32), "", "", Nothing)
                        Next
                    Else
                        NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(oCurrentNode.Name, Nothing, Nothing, True, CInt(Me.Handle.ToInt32), "", "", Nothing)
                    End If
                End If
                ' A scanserver is keyed by a "#USER_NAME#" first child. Unlike a server, its
                ' prefix is the direct parent's text, and it passes True as the last argument.
                If oCurrentNode.Tag = "scanserver" AndAlso oCurrentNode.FirstNode IsNot Nothing AndAlso oCurrentNode.FirstNode.Tag = "#USER_NAME#" Then
                    If oCurrentNode.Nodes.ContainsKey("#SHARE#") Then oCurrentNode.Nodes.Item("#SHARE#").Remove()
                    If oCurrentNode.Nodes.ContainsKey("#USER_NAME#") Then oCurrentNode.Nodes.Item("#USER_NAME#").Remove()
                    If blnNotEnumerateShare = False Then
                        My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" & oCurrentNode.Text & "' ..."
                        ProcessManualUserServerInput(oCurrentNode.Parent.Text & "\" & oCurrentNode.Text, True, oCurrentNode, True)
                        System.Windows.Forms.Application.DoEvents()
                        My.Forms.MainForm.msg.Text = ""
                    Else
                        ' When enumeration is disabled, only the node's own name is resolved, and
                        ' its placeholders are still removed.
                        NTFSSecurityManagementSuiteCommon.mGlob.GetComputerDomainName(oCurrentNode.Name, Nothing, Nothing, True, CInt(Me.Handle.ToInt32), "", "", Nothing)
                    End If
                End If
            End If
            ' Checking a "rootscan" node starts enumeration for each server beneath it. Unchecking
            ' it does nothing here.
            If oCurrentNode.Tag = "rootscan" And oCurrentNode.ImageKey = "checked1" Then
                TraverseEachServerNodeAndEnumerateShares(oCurrentNode)
            End If
            ' OK depends on whether any node in the tree qualifies as checked, not only the
            ' clicked one.
            cmdOK.Enabled = HasCheckedNodeWithTag(ReportTreeView)
            ' Nodes without any check image, and not tagged DC, WKC or scanserver, only adjust the
            ' count and stop. A "greencomputer" node resets the count to 1; any other such node
            ' lowers it by one.
            If (oCurrentNode.ImageKey <> "unchecked" And oCurrentNode.ImageKey <> "checked" And oCurrentNode.Tag <> "DC" And oCurrentNode.Tag <> "WKC" And oCurrentNode.Tag <> "scanserver" And oCurrentNode.ImageKey <> "unchecked1" And oCurrentNode.ImageKey <> "checked1") Then
                If oCurrentNode.ImageKey = "greencomputer" Then
                    _checkedCount = 1
                Else
                    _checkedCount -= 1S
                End If
                Exit Sub
            Else
                ' Leaf nodes can update their parent's image, when domain selection is allowed.
                ' They count by TreeNode.Checked and stop, because there are no children to
                ' cascade to.
                If oCurrentNode.GetNodeCount(False) = 0 Then
                    If gobjReportInfo.AllowDomainSelection Then
                        ReportHelpers.SetParentNodeChkImage(oCurrentNode)
                    End If
                    If oCurrentNode.Checked Then
                        _checkedCount += 1S
                    Else
                        _checkedCount -= 1S
                    End If
                    Exit Sub
                End If
                ' The new check image is copied down to the children, and for profiles to the
                ' grandchildren too. Only keys of the opposite check state are replaced, so
                ' children with other image keys keep them.
                If gobjReportInfo.AllowDomainSelection Then
                    If oCurrentNode.Tag = "server" Or oCurrentNode.Tag = "scanserver" Or oCurrentNode.Tag = "domainname" Then
                        If oCurrentNode.ImageKey = "checked1" Then
                            If oCurrentNode.Nodes.Count > 0 Then
                                For Each usernode As TreeNode In oCurrentNode.Nodes
                                    If usernode.ImageKey = "unchecked1" Then usernode.ImageKey = "checked1"
                                Next
                            End If
                        ElseIf oCurrentNode.ImageKey = "unchecked1" Then
                            If oCurrentNode.Nodes.Count > 0 Then
                                For Each usernode As TreeNode In oCurrentNode.Nodes
                                    If usernode.ImageKey = "checked1" Then usernode.ImageKey = "unchecked1"
                                Next
                            End If
                        End If
                    ElseIf oCurrentNode.Tag = "profilename" Then
                        If oCurrentNode.ImageKey = "checked1" Then
                            If oCurrentNode.Nodes.Count > 0 Then
                                For Each node As TreeNode In oCurrentNode.Nodes
                                    If node.ImageKey = "unchecked1" Then node.ImageKey = "checked1"
                                    For Each nextnode As TreeNode In node.Nodes
                                        If nextnode.ImageKey = "unchecked1" Then nextnode.ImageKey = "checked1"
                                    Next
                                Next
                            End If
                        ElseIf oCurrentNode.ImageKey = "unchecked1" Then
                            If oCurrentNode.Nodes.Count > 0 Then
                                For Each node As TreeNode In oCurrentNode.Nodes
                                    If node.ImageKey = "checked1" Then node.ImageKey = "unchecked1"
                                    For Each nextnode As TreeNode In node.Nodes
                                        If nextnode.ImageKey = "checked1" Then nextnode.ImageKey = "unchecked1"
                                    Next
                                Next
                            End If
                        End If
                    End If
                End If
            End If

            If oCurrentNode.Checked = True Then
                _checkedCount = CShort(_checkedCount + x)
            Else
                _checkedCount = CShort(_checkedCount - x)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both radio buttons share this handler. The tree is cleared and the enumeration mode set
    ''' before the refill. The scan-choice boxes and ApplyButton are usable only in profile mode.
    ''' </summary>
    Private Sub OnNetBrowserCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ScanProfileRadio.CheckedChanged, ScanOptionRadio.CheckedChanged
        Try
            tvwEnterprise.Nodes.Clear()
            If ScanOptionRadio.Checked = True Then
                ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION
                ScanNoneCheck.Enabled = False
                ScanSelectedCheck.Enabled = False
                ScanAllCheck.Enabled = False
                ApplyButton.Enabled = False
            ElseIf ScanProfileRadio.Checked = True Then
                ScanNoneCheck.Enabled = True
                ScanSelectedCheck.Enabled = True
                ScanAllCheck.Enabled = True
                ApplyButton.Enabled = True
                ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration
            End If

            ReportHelpers.FillTreeWithDomainsEXWithSeperator(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
            ' With an empty tree, TopNode is Nothing. The exception this raises is caught and
            ' logged, and the handler returns.
            tvwEnterprise.TopNode.Expand()

            Exit Sub

        Catch ex As Exception
            ' Errors are logged by Err number and description under a fixed module and routine
            ' name, and are not shown to the user.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "optNetBrowser_CheckedChanged")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Opens the shared enumeration form in mode 0 as an add-domain prompt. On OK, the
    ''' configuration form's PermissionsGrid is reloaded from the stored connections. The tree is
    ''' refilled on every outcome, without being cleared first.
    ''' </summary>
    Private Sub OnAddDomainsClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ApplyButton.Click
        Try
            Dim objConnection As New NTFSSecurityManagementSuiteCommon.frmEnumeration

            objConnection.Text = "Add domain"
            objConnection.lblDescription.Text = "The Domain name will be used to retrieve computers present in a domain. Enter domain name and user account to connect to the domain."
            objConnection.lblDomainName.Text = "Enter Domain Name: "
            ' The relabelled prompt is moved to a fixed point on the dialog.
            objConnection.lblDomainName.Location = New System.Drawing.Point(25, 64)

            objConnection.OperationMode = 0
            If objConnection.ShowDialog() = Windows.Forms.DialogResult.OK Then
                With My.Forms.frmConfigurationSettings
                    ADConnectionManager.LoadExistingConnection(.PermissionsGrid)
                End With
            End If
            objConnection.Dispose()
            ReportHelpers.FillTreeWithDomainsEXWithSeperator(tvwEnterprise, False, False, "unchecked", False)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "btnAddDomains_Click")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Clears and rebuilds the tree with "computers" as the image key. The argument for loading
    ''' only the domain is always False here.
    ''' </summary>
    Private Sub OnRefreshClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Try
            tvwEnterprise.Nodes.Clear()
            ReportHelpers.FillTreeWithDomainsEXWithSeperator(tvwEnterprise, False, False, "computers", False)
            tvwEnterprise.TopNode.Expand()
            Exit Sub
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "btnRefresh_Click")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' The click and hover handlers for SelectButton show the same network-browsing help, and those
    ''' for HelpButton show the same directory help. Each handler resets every ToolTip1 setting
    ''' before showing its text, so any of them can run first.
    ''' </summary>
    Private Sub ShowNetworkBrowserTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectButton.Click
        With ToolTip1
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = System.Drawing.Color.AliceBlue
            .Show("Uses Windows Network API to enumerate computers in a domain.This displays all" & vbCrLf & "the computers that are currently active in your Network. This option may be used if" & vbCrLf & "you have a small network for faster enumeration of computers.", SelectButton)
        End With
    End Sub

    Private Sub ShowDirectoryBrowserTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles HelpButton.Click
        With ToolTip1
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = System.Drawing.Color.AliceBlue
            .Show("Queries your Directory Server to enumerate its computers. This option requires" & vbCrLf & " Domain Administrator privilege to connect to your domain controller.", HelpButton)
        End With
    End Sub

    Private Sub ShowNetworkBrowserTipOnEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectButton.MouseHover
        With ToolTip1
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = System.Drawing.Color.AliceBlue
            .Show("Uses Windows Network API to enumerate computers in a domain.This displays all" & vbCrLf & "the computers that are currently active in your Network. This option may be used if" & vbCrLf & "you have a small network for faster enumeration of computers.", SelectButton)
        End With
    End Sub

    Private Sub ShowDirectoryBrowserTipOnEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles HelpButton.MouseHover
        With ToolTip1
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = System.Drawing.Color.AliceBlue
            .Show("Queries your Directory Server to enumerate its computers. This option requires" & vbCrLf & " Domain Administrator privilege to connect to your domain controller.", HelpButton)
        End With
    End Sub
End Class
End Namespace
