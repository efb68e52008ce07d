' Drives the share-comparison form's two trees and its Active Directory enumeration options.
' Expanding a tvwEnterprise node, or clicking a ReportTree node, fills computers and shares on
' demand: for server nodes the "#SHARE#" and "#USER_NAME#" placeholder children are removed and
' ProcessManualUserServerInput is called. The flags _isBusy, _isCheckChangePending and
' _hostCheckPending are shared between the expand/collapse handlers and the click handler, so that
' one click following an expand or collapse is absorbed. The radio buttons and the three check
' boxes copy their state into ADConnectionManager's shared EnumerationMode, IsADDomainControllers,
' IsADServers and IsADWorkstations. The validation routines fall back to Servers whenever none of
' the three is checked.
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.ADServices
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManagerUser
Imports NtfsSecurityReports
Imports Pelvera.DirectoryServices
Imports Pelvera.DirectoryServices.Extensions


Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmCompareShares
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles ReportTree clicks. It ignores or absorbs the click when a flag says so, and sends
    ''' "Add new profile" nodes to the matching dialog. For server nodes it enumerates shares,
    ''' enables cmdOK only for share nodes, and adjusts _checkedNodeCount.
    ''' </summary>
    Private Sub HandleNodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles ReportTree.NodeMouseClick

        Dim nodeCheck As TreeNode = e.Node
        Dim selectedScanCount As Short

        On Error Resume Next

        ' While a host check is pending, the click is ignored entirely; the AfterExpand handler
        ' clears this flag when it toggles a node's check.
        If _hostCheckPending Then
            Exit Sub
        End If

        ' For share nodes, a pending check change or busy flag set by the expand/collapse handlers
        ' absorbs exactly this one click. Both flags are reset, so the next click is processed
        ' normally.
        If nodeCheck.ImageKey = "Shares" Then
            If _isCheckChangePending Then
                _isCheckChangePending = False
                _isBusy = False
                Exit Sub
            End If
            If _isBusy Then
                '1773-  When we check the node from keyboard while focused in share node having same text
                _isBusy = False
                _isCheckChangePending = False
                Exit Sub
            End If

        End If

        ' The "Add new profile" entry under the Share branch opens the share profile editor with
        ' freshly reset settings. On OK, the saved share profiles are reloaded into ReportTree.
        If nodeCheck.Text = "Add new profile" And nodeCheck.Tag = "Share" Then
            Dim frmShareProfileEdit As NTFSSuiteDomainScanner.frmShareProfile
            Dim objNTFSSuiteSettings As NTFSSuiteDomainScanner.ShareProfileInfo

            ResetPreviousItems(objNTFSSuiteSettings)

            frmShareProfileEdit = New NTFSSuiteDomainScanner.frmShareProfile(objNTFSSuiteSettings)
            frmShareProfileEdit.ShowDialog()
            If frmShareProfileEdit.DialogResult = Windows.Forms.DialogResult.OK Then
                MessageBox.Show("Profile created successfully.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                LoadSavedShareProfiles(Me.ReportTree, True)
            End If
            ' Dispose is needed because a form shown with ShowDialog is not disposed when it
            ' closes.
            frmShareProfileEdit.Dispose()
            Exit Sub

        End If

        ' The "Add new profile" entry under the File Server Profile branch opens the scan profile
        ' manager and rebuilds the computer list instead.
        If nodeCheck.Text = "Add new profile" And nodeCheck.Tag = "File Server Profile" Then
            ReloadScanProfileComputers()
            Exit Sub

        End If

        ' Selects the clicked node first, so the SelectedNode references below act on it.
        Me.ReportTree.SelectedNode = nodeCheck

        ' Setting SelectedImageKey to the same key as ImageKey keeps the icon unchanged while the
        ' node is selected.
        If nodeCheck.ImageKey = "Shares" Then
            Me.ReportTree.SelectedNode.ImageKey = "Shares"
            Me.ReportTree.SelectedNode.SelectedImageKey = "Shares"
        End If

        If nodeCheck.ImageKey = "File" Then
            Me.ReportTree.SelectedNode.ImageKey = "File"
            Me.ReportTree.SelectedNode.SelectedImageKey = "File"
        End If

        If nodeCheck.ImageKey = "Folder" Then
            Me.ReportTree.SelectedNode.ImageKey = "Folder"
            Me.ReportTree.SelectedNode.SelectedImageKey = "Folder"
        End If

        ' Server nodes, and scan-profile servers shown as checked, get their shares enumerated on
        ' click. This only happens while their first child is still a placeholder.
        If nodeCheck.Tag = "server" Or (nodeCheck.Tag = "scanserver" And nodeCheck.ImageKey = "checked1") Then

            ' A "server" node's lookup path uses its grandparent's text. For example, grandparent
            ' "CORP" and node "FS01" give "CORP\FS01". The final False marks it as a
            ' non-scan-profile server.
            If nodeCheck.Tag = "server" AndAlso nodeCheck.FirstNode IsNot Nothing AndAlso nodeCheck.FirstNode.Tag = "#SHARE#" Then
                ' Both placeholders are removed before enumerating, so they are not left beside
                ' the real share nodes. The ContainsKey test matters because Item returns Nothing
                ' for a missing key.
                If nodeCheck.Nodes.ContainsKey("#SHARE#") Then
                    nodeCheck.Nodes.Item("#SHARE#").Remove()
                End If

                If nodeCheck.Nodes.ContainsKey("#USER_NAME#") Then
                    nodeCheck.Nodes.Item("#USER_NAME#").Remove()
                End If

                My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" + nodeCheck.Text + "' ..."
                ProcessManualUserServerInput(nodeCheck.Parent.Parent.Text & "\" & nodeCheck.Text, True, nodeCheck, False)
                ' DoEvents lets pending paint messages run before the status text is cleared.
                Application.DoEvents()
                My.Forms.MainForm.msg.Text = ""
            End If

            ' Scan-profile servers sit directly under their parent, so only one level is used for
            ' the path, and True selects the scan-profile variant.
            If nodeCheck.Tag = "scanserver" AndAlso nodeCheck.FirstNode IsNot Nothing AndAlso nodeCheck.FirstNode.Tag = "#USER_NAME#" Then
                If nodeCheck.Nodes.ContainsKey("#SHARE#") Then
                    nodeCheck.Nodes.Item("#SHARE#").Remove()
                End If

                If nodeCheck.Nodes.ContainsKey("#USER_NAME#") Then
                    nodeCheck.Nodes.Item("#USER_NAME#").Remove()
                End If

                My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" + nodeCheck.Text + "' ..."
                ProcessManualUserServerInput(nodeCheck.Parent.Text & "\" & nodeCheck.Text, True, nodeCheck, True)
                Application.DoEvents()
                My.Forms.MainForm.msg.Text = ""
            End If

        End If

        ' A root scan node showing the Shares image enumerates shares for every server beneath it.
        If nodeCheck.Tag = "rootscan" And nodeCheck.ImageKey = "Shares" Then
            Me.TraverseEachServerNodeAndEnumerateShares(nodeCheck)
        End If

        ' OK is enabled only when the clicked node is itself a share.
        If nodeCheck.ImageKey = "Shares" Then
            Me.cmdOK.Enabled = True
        Else
            Me.cmdOK.Enabled = False
        End If


        ' Non-share nodes other than the DC, WKC and scanserver tags skip the rest. A
        ' greencomputer node resets the count to 1; anything else decrements it.
        If Not nodeCheck.ImageKey = "Shares" And nodeCheck.Tag <> "DC" And nodeCheck.Tag <> "WKC" And nodeCheck.Tag <> "scanserver" Then

            If nodeCheck.ImageKey = "greencomputer" Then
                _checkedNodeCount = 1
            Else
                _checkedNodeCount -= 1
            End If
            GoTo 1
        End If

        ' A leaf node counts itself by its checked state: +1 when checked, -1 when not.
        If nodeCheck.GetNodeCount(False) = 0 Then
            If nodeCheck.Checked Then
                _checkedNodeCount += 1
            Else
                _checkedNodeCount -= 1

            End If
            GoTo 1
        End If

        ' When domain selection is allowed, all children of a server's share node take the Shares
        ' image key as well.
        If gobjReportInfo.AllowDomainSelection Then
            If nodeCheck.Tag = "server" Or nodeCheck.Tag = "scanserver" Then
                If nodeCheck.ImageKey = "Shares" Then
                    If nodeCheck.Nodes.Count > 0 Then

                        Dim childNode As System.Windows.Forms.TreeNode

                        For Each childNode In nodeCheck.Nodes
                            childNode.ImageKey = "Shares"
                        Next
                    End If

                End If
            End If
        End If

        If nodeCheck.Checked Then
            _checkedNodeCount += selectedScanCount
        Else
            _checkedNodeCount -= selectedScanCount
        End If
1:

    End Sub
    ''' <summary>
    ''' Runs on either radio button's CheckedChanged, and each run rebuilds tvwEnterprise from
    ''' scratch. Enterprise mode selects network enumeration and disables the three AD check boxes
    ''' and Browse. Reports mode enables them and restores their state from ADConnectionManager.
    ''' </summary>
    Private Sub OnActiveDirectoryModeChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ReportsOption.CheckedChanged, EnterpriseOption.CheckedChanged
        Try

            Me.tvwEnterprise.Nodes.Clear()

            If EnterpriseOption.Checked Then
                ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION

                FilterCheck.Enabled = False
                RecurseCheck.Enabled = False
                SelectAllCheck.Enabled = False
                BrowseButton.Enabled = False

            ElseIf ReportsOption.Checked Then

                FilterCheck.Enabled = True
                RecurseCheck.Enabled = True
                SelectAllCheck.Enabled = True
                BrowseButton.Enabled = True

                ' Setting these boxes fires their CheckedChanged handlers, which write the same
                ' values back to ADConnectionManager, so the restore leaves the shared state
                ' unchanged.
                SelectAllCheck.Checked = ADConnectionManager.IsADWorkstations
                RecurseCheck.Checked = ADConnectionManager.IsADServers
                FilterCheck.Checked = ADConnectionManager.IsADDomainControllers

                ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration

            End If


            ReportHelpers.FillTreeWithDomainsEXWithSeperator(Me.tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
            ' Expects the fill to produce at least one root node; otherwise Item(0) throws and the
            ' Catch logs it.
            Me.tvwEnterprise.Nodes.Item(0).Expand()

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "optAD_CheckedChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Copies the box's state into IsADDomainControllers for the enumeration to read.
    ''' </summary>
    Private Sub OnDomainControllersCheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles FilterCheck.CheckedChanged

        Try
            If FilterCheck.Checked = True Then
                ADConnectionManager.IsADDomainControllers = True
            Else
                ADConnectionManager.IsADDomainControllers = False
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "chkADDomainControllers_CheckedChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Copies RecurseCheck into IsADServers.
    ''' </summary>
    Private Sub OnServersCheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RecurseCheck.CheckedChanged
        If RecurseCheck.Checked = True Then
            ADConnectionManager.IsADServers = True
        Else
            ADConnectionManager.IsADServers = False
        End If
    End Sub

    ''' <summary>
    ''' Copies SelectAllCheck into IsADWorkstations.
    ''' </summary>
    Private Sub OnWorkstationsCheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SelectAllCheck.CheckedChanged
        If SelectAllCheck.Checked = True Then
            ADConnectionManager.IsADWorkstations = True
        Else
            ADConnectionManager.IsADWorkstations = False
        End If
    End Sub
    ''' <summary>
    ''' On hover, explains network-API enumeration beside ExitButton; ShowNetworkApiTipOnClick shows
    ''' the same text on click.
    ''' </summary>
    Private Sub ShowNetworkApiTip(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ExitButton.MouseHover
        With ToolTip1
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show("Uses Windows Network API to enumerate computers in a domain.This displays all" & vbCrLf & "the computers that are currently active in your Network. This option may be used if" & vbCrLf & "you have a small network for faster enumeration of computers.", Me.ExitButton)
        End With
    End Sub

    ''' <summary>
    ''' On hover, explains directory-server enumeration beside HelpButton;
    ''' ShowDirectoryServerTipOnClick shows the same text on click.
    ''' </summary>
    Private Sub ShowDirectoryServerTip(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles HelpButton.MouseHover
        With ToolTip1
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show("Queries your Directory Server to enumerate its computers. This option requires" & vbCrLf & " Domain Administrator privilege to connect to your domain controller.", Me.HelpButton)
        End With
    End Sub

    ''' <summary>
    ''' Highlights ClearButton as selected (index 0) and shows TreePanel. The first time only, while
    ''' _isCancelled is False, it loads toolbar images, reads the enumeration settings, restores the
    ''' options and fills tvwEnterprise. Later clicks just switch panels.
    ''' </summary>
    Private Sub ShowNetworkShares(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ClearButton.Click
        Try

            SelectedButtonIndex = 0
            Me.ClearButton.BackColor = System.Drawing.SystemColors.Highlight
            Me.ClearButton.ForeColor = System.Drawing.SystemColors.HighlightText

            Me.RefreshButton.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
            Me.RefreshButton.ForeColor = System.Drawing.SystemColors.ControlText

            If _isCancelled = False Then
                ReportHelpers.SetToolBarButtonsImage(tbrTools, IconList)
                GetEnumSettings()

                ' Checking a radio button here fires OnActiveDirectoryModeChanged, which also
                ' rebuilds tvwEnterprise.
                If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
                    EnterpriseOption.Checked = True

                Else
                    FilterCheck.Checked = ADConnectionManager.IsADDomainControllers
                    RecurseCheck.Checked = ADConnectionManager.IsADServers
                    SelectAllCheck.Checked = ADConnectionManager.IsADWorkstations
                    ReportsOption.Checked = True
                    ' With no AD category enabled, Servers becomes the default, as in the
                    ' validation routines.
                    If ADConnectionManager.IsADDomainControllers = False And ADConnectionManager.IsADServers = False And ADConnectionManager.IsADWorkstations = False Then
                        RecurseCheck.Checked = True
                    End If
                End If

                Me.tvwEnterprise.ImageList = MainForm.img16by16
                ReportHelpers.FillTreeWithDomainsEXWithSeperator(Me.tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)

                ' Marks the one-time setup as done, so repeated clicks do not refill the tree.
                _isCancelled = True

            End If

            Me.EnterprisePanel.Visible = False
            Me.TreePanel.Visible = True


            ' OK depends on whether the tree already contains a shares node.
            Me.cmdOK.Enabled = Me.HasSharesNode(tvwEnterprise)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "btnNetworkShares_Click")
        End Try

    End Sub
    ''' <summary>
    ''' Highlights RefreshButton (index 1) and shows EnterprisePanel. ReportTree is filled with
    ''' scan-profile computers and saved share profiles only once, gated by _hasPendingChanges. On
    ''' any failure the panel still switches, but OK stays disabled.
    ''' </summary>
    Private Sub ShowScanProfiles(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RefreshButton.Click
        Try
            SelectedButtonIndex = 1
            Me.ClearButton.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
            Me.ClearButton.ForeColor = System.Drawing.SystemColors.ControlText

            Me.RefreshButton.BackColor = System.Drawing.SystemColors.Highlight
            Me.RefreshButton.ForeColor = System.Drawing.SystemColors.HighlightText
            If _hasPendingChanges = False Then
                ReportHelpers.FillTreeWithScanProfileComputersWithDomains(Me.ReportTree, gobjReportInfo.LoadOnlyDomain, False, "computers", False, True, True, False, False, False, False)
                Me.LoadSavedShareProfiles(Me.ReportTree, False)
                _hasPendingChanges = True
            End If
            Me.EnterprisePanel.Visible = True
            Me.TreePanel.Visible = False
            Me.cmdOK.Enabled = Me.HasSharesNode(ReportTree)
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "btnScanProfiles_Click")
            Me.EnterprisePanel.Visible = True
            Me.TreePanel.Visible = False
            Me.cmdOK.Enabled = False
        End Try
    End Sub
    ''' <summary>
    ''' Opens the scan profile manager with a close-style dialog and ignores its result. It then
    ''' clears the children of the "SCANROOTSlash" node and refills them, so edits made in the
    ''' manager appear.
    ''' </summary>
    Private Sub ReloadScanProfileComputers()
        Try
            Dim retval As Boolean
            Dim objeventargs As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogResultEnum
            retval = ReportHelpers.InvokeScanProfileMgr(NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogStyleEnum.spDialogStyleClose, objeventargs, Nothing, "IsMissing", "IsMissing")
            Me.ReportTree.Nodes.Item("SCANROOTSlash").Nodes.Clear()
            ReportHelpers.FillTreeWithScanProfileComputersWithDomains(Me.ReportTree, gobjReportInfo.LoadOnlyDomain, False, "computers", False, True, True, False, False, False, True)
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "ScanProfilesComputer")
        End Try
    End Sub
    ''' <summary>
    ''' After workstations are checked, asks for confirmation because enumeration can be slow.
    ''' Answering No unchecks the box, and its CheckedChanged handler then clears IsADWorkstations.
    ''' </summary>
    Private Sub ConfirmWorkstationsOption()

        Try
            If SelectAllCheck.Checked = True Then
                Dim msgresult As System.Windows.Forms.DialogResult
                msgresult = MessageBox.Show("Please note that it might take long time to enumerate workstations from the Active Directory depending on your network." + vbCrLf + "Are you sure you want to select this enumerate workstations option?", mVariables.GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If msgresult = Windows.Forms.DialogResult.Yes Then
                    SelectAllCheck.Checked = True
                Else
                    SelectAllCheck.Checked = False
                End If
            End If


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "AlertMessage")
        End Try

    End Sub

    ''' <summary>
    ''' If none of the three categories is checked, warns the user and re-checks Servers, so at
    ''' least one always remains selected.
    ''' </summary>
    Private Sub ValidateDomainControllersSelection()
        Try
            If FilterCheck.Checked = False And RecurseCheck.Checked = False And SelectAllCheck.Checked = False Then
                Dim result As MsgBoxResult
                result = MsgBox("Select at least one option. By default, the 'Servers' option will be enabled under Active Directory Services option.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                If result = vbOK Then

                    RecurseCheck.Checked = True
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "AlertADDomainControllers")
        End Try

    End Sub
    ''' <summary>
    ''' Same at-least-one rule, applied after the Servers box is clicked.
    ''' </summary>
    Private Sub ValidateServersSelection()
        Try
            If FilterCheck.Checked = False And RecurseCheck.Checked = False And SelectAllCheck.Checked = False Then
                Dim result As MsgBoxResult
                result = MsgBox("Select at least one option. By default, the 'Servers' option will be enabled under Active Directory Services option.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                If result = vbOK Then

                    RecurseCheck.Checked = True
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "AlertADServers")
        End Try

    End Sub
    ''' <summary>
    ''' Same at-least-one rule, applied from the workstations side.
    ''' </summary>
    Private Sub ValidateWorkstationsSelection()
        Try
            If SelectAllCheck.Checked = False And FilterCheck.Checked = False And RecurseCheck.Checked = False Then
                Dim result As MsgBoxResult
                result = MsgBox("Select at least one option. By default, the 'Servers' option will be enabled under Active Directory Services option.", MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
                If result = vbOK Then

                    RecurseCheck.Checked = True
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "AlertADWorkstations")
        End Try

    End Sub
    ''' <summary>
    ''' Click is raised after a CheckBox toggles, so Checked already holds the new value. The
    ''' confirmation runs first, then the at-least-one rule if Servers is off.
    ''' </summary>
    Private Sub ValidateAdOptions(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SelectAllCheck.Click
        Try
            ConfirmWorkstationsOption()
            If RecurseCheck.Checked = False Then
                ValidateServersSelection()

            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Applies the at-least-one rule after the domain controllers box is clicked.
    ''' </summary>
    Private Sub CheckDomainControllersOption(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles FilterCheck.Click
        Try
            Call ValidateDomainControllersSelection()
        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Unchecking Servers when it is the last option checked makes the validation re-check it.
    ''' </summary>
    Private Sub CheckServersOption(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RecurseCheck.Click
        ValidateServersSelection()
    End Sub
    Private Sub ShowNetworkApiTipOnClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ExitButton.Click

        With ToolTip1
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show("Uses Windows Network API to enumerate computers in a domain.This displays all" & vbCrLf & "the computers that are currently active in your Network. This option may be used if" & vbCrLf & "you have a small network for faster enumeration of computers.", Me.ExitButton)
        End With

    End Sub

    Private Sub ShowDirectoryServerTipOnClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles HelpButton.Click
        With ToolTip1
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show("Queries your Directory Server to enumerate its computers. This option requires" & vbCrLf & " Domain Administrator privilege to connect to your domain controller.", Me.HelpButton)
        End With

    End Sub

    ''' <summary>
    ''' Clears and refills tvwEnterprise with domains, then expands the first root, which must
    ''' exist.
    ''' </summary>
    Private Sub ReloadDomainTree(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RefreshToolButton.Click
        Me.tvwEnterprise.Nodes.Clear()
        ReportHelpers.FillTreeWithDomainsEXWithSeperator(Me.tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
        Me.tvwEnterprise.Nodes.Item(0).Expand()
    End Sub
    ''' <summary>
    ''' Sets _isBusy after a collapse, so the next share-node click in HandleNodeMouseClick is
    ''' absorbed.
    ''' </summary>
    Private Sub OnEnterpriseTreeAfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterCollapse
        _isBusy = True
        _isCheckChangePending = False
    End Sub
    ''' <summary>
    ''' Fills nodes lazily on expand: domain computers when a "torch" placeholder is present, shares
    ''' for server nodes, and all servers under a checked root scan node.
    ''' </summary>
    Private Sub OnEnterpriseTreeAfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterExpand
        Dim nodeThis As TreeNode = e.Node

        ' Expanding a node with a check image sets _isCheckChangePending, so the click that
        ' follows is absorbed.
        If nodeThis.ImageKey = "unchecked1" Or nodeThis.ImageKey = "checked1" Then
            _isCheckChangePending = True
            _isBusy = False
        End If


        ' "net" nodes have nothing to load on expand.
        If nodeThis.ImageKey = "net" Then
            Exit Sub
        End If

        ' A "torch" first child marks a domain whose computers are not loaded yet; _fillUnchecked
        ' chooses the image style for the new computer nodes.
        If nodeThis.FirstNode.ImageKey = "torch" Then
            My.Forms.MainForm.msg.Text = "Searching servers in '" + nodeThis.Text + "' domain..."

            If _fillUnchecked Then
                ReportHelpers.FillTreeWithComputersEXForShares(Me.tvwEnterprise, nodeThis, False, "unchecked", "", True, True, False)
            Else
                ReportHelpers.FillTreeWithComputersEXForShares(Me.tvwEnterprise, nodeThis, True, "greencomputer", "", True, True, False)
            End If
            Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""

            If nodeThis.Checked AndAlso (nodeThis.Checked = True Or nodeThis.Checked = False) Then

                _hostCheckPending = False
                nodeThis.Checked = IIf(nodeThis.Checked = True, False, True)

            End If

        End If

        ' Same share enumeration as on click for a "server" node: its grandparent's text forms the
        ' path.
        If nodeThis.Tag = "server" And nodeThis.FirstNode.Tag = "#SHARE#" Then
            If nodeThis.Nodes.ContainsKey("#SHARE#") Then
                nodeThis.Nodes.Item("#SHARE#").Remove()
            End If

            If nodeThis.Nodes.ContainsKey("#USER_NAME#") Then
                nodeThis.Nodes.Item("#USER_NAME#").Remove()
            End If

            My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" + nodeThis.Text + "' ..."
            ProcessManualUserServerInput(nodeThis.Parent.Parent.Text & "\" & nodeThis.Text, True, nodeThis, False)
            Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""
        End If

        ' Scan-profile servers always lose their placeholders on expand, even when share
        ' enumeration is suppressed below.
        If nodeThis.Tag = "scanserver" Then
            If nodeThis.Nodes.ContainsKey("#SHARE#") Then
                nodeThis.Nodes.Item("#SHARE#").Remove()
            End If

            If nodeThis.Nodes.ContainsKey("#USER_NAME#") Then
                nodeThis.Nodes.Item("#USER_NAME#").Remove()
            End If

            ' When blnNotEnumerateShare is set, the placeholders are removed but no shares are
            ' added.
            If Not blnNotEnumerateShare Then
                My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" + nodeThis.Text + "' ..."
                ProcessManualUserServerInput(nodeThis.Parent.Text & "\" & nodeThis.Text, True, nodeThis, True)
                Application.DoEvents()
                My.Forms.MainForm.msg.Text = ""
            End If

        End If

        ' Expanding a checked root scan node enumerates shares for every server beneath it.
        If nodeThis.Tag = "rootscan" And nodeThis.ImageKey = "checked1" Then
            Me.TraverseEachServerNodeAndEnumerateShares(nodeThis)
        End If

        ' Check boxes are switched off after every expand; check state is shown through image keys
        ' instead.
        Me.tvwEnterprise.CheckBoxes = False

    End Sub

End Class
End Namespace
