' Backs the button handlers and Active Directory option checkboxes of the account-load dialog,
' which switches between a network-browsing tree panel and a scan-profiles tree panel. Each
' panel's tree is filled on the first click of its button, guarded by the _isSearching and
' _isLoadingProfiles flags; Refresh refills the network tree on demand. The enumeration mode and
' AD flags read from saved settings preset the option controls, and the checkbox handlers keep at
' least one AD computer type selected by falling back to Servers. OK is enabled only while the
' visible tree has checked server nodes.
Namespace NTFSSuiteDomainScanner
Partial Public Class frmAccLoadDlg
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Opens the shared enumeration dialog relabelled for adding a domain, and on OK rebuilds the
    ''' domain tree so the new domain appears.
    ''' </summary>
    Private Sub OnAddDomainClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddDomains.Click
        ''Used for adding domains
        Dim frmEnum As New NTFSSecurityManagementSuiteCommon.frmEnumeration
        frmEnum.Text = "Add domain"
        frmEnum.lblDomainName.Text = "Domain Name:"
        ' Places the label at the left and widens the text box to its right.
        frmEnum.lblDomainName.Location = New System.Drawing.Point(25, 64)
        frmEnum.txtDomainName.Width = 170
        frmEnum.txtDomainName.Location = New System.Drawing.Point(104, 61)
        frmEnum.OperationMode = 0
        If frmEnum.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ''Add all the domains to the tree
            FillTreeWithDomainsEXWithSeperator(tvwUserListServers, False, False, "unchecked", False)
        End If
        ' A form shown with ShowDialog is not disposed when it closes, so it is released here
        ' explicitly.
        frmEnum.Dispose()
    End Sub
    Private Sub OnNetworkSharesClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNetworkShares.Click
        'this loads Network browsing treeview
        Try
            ' Records which panel is active and highlights this button while greying out the
            ' scan-profiles button.
            SelectedButtonIndex = 0
            Me.cmdNetworkShares.BackColor = System.Drawing.SystemColors.Highlight
            Me.cmdNetworkShares.ForeColor = System.Drawing.SystemColors.HighlightText
            Me.cmdScanProfiles.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
            Me.cmdScanProfiles.ForeColor = System.Drawing.SystemColors.ControlText
            Call NTFSSecurityManagementSuiteCommon.mGlob.SetToolBarButtonsImage(tbrTools, ImgChecklist)
            ' The tree is built only on the first visit; later clicks just swap panels and keep
            ' the user's checks.
            If _isSearching = False Then
                'get enumeration settings
                NTFSSecurityManagementSuiteCommon.mGlob.GetEnumSettings()
                ' Network-browser mode selects the browse option; any other mode selects AD and
                ' copies the saved computer-type flags into the checkboxes.
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.EnumerationMode = NTFSSecurityManagementSuiteCommon.mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
                    Me.optNetBrowser.Checked = True
                Else
                    Me.chkADDomainControllers.Checked = NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsADDomainControllers
                    Me.chkADServers.Checked = NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsADServers
                    Me.chkADWorkstations.Checked = NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsADWorkstations
                    Me.optAD.Checked = True
                    ' If the saved settings have all three AD types off, Servers is checked so at
                    ' least one type is always requested.
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsADDomainControllers = False And NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsADServers = False And NTFSSecurityManagementSuiteCommon.ADConnectionManager.IsADWorkstations = False Then
                        Me.chkADServers.Checked = True
                    End If
                End If
                ' Set before the fill, so if filling throws, later clicks will not retry and only
                ' Refresh rebuilds the tree.
                _isSearching = True
                'Add all the domains to the tree 
                Me.FillTreeWithDomainsEXWithSeperator(tvwUserListServers, False, False, "computers", False)
            End If
            Me.pnlDomains.Visible = True
            Me.pnlScanProfiles.Visible = False
            ' OK is enabled only when the network tree holds at least one checked server node.
            Me.cmdOK.Enabled = (HasCheckedServerNodes(tvwUserListServers))
        Catch ex As Exception
            ' Failures are logged with the handler name rather than shown to the user.
            Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "cmdNetworkShares_Click")
        End Try

    End Sub
    Private Sub OnScanProfilesClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdScanProfiles.Click
        'this loads scan profiles
        Try
            SelectedButtonIndex = 1
            Me.cmdScanProfiles.BackColor = System.Drawing.SystemColors.Highlight
            Me.cmdScanProfiles.ForeColor = System.Drawing.SystemColors.HighlightText
            Me.cmdNetworkShares.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
            Me.cmdNetworkShares.ForeColor = System.Drawing.SystemColors.ControlText

            ' Profiles load once; unlike the network panel, the flag is set after the fill, so a
            ' fill that throws is retried on the next click.
            If _isLoadingProfiles = False Then
                'load AD members
                Me.FillTreeWithScanProfileComputersWithDomains(tvwScanProfiles, False, False, "computers", True, True)
                _isLoadingProfiles = True
            End If
            Me.pnlDomains.Visible = False
            Me.pnlScanProfiles.Visible = True
            ' OK follows the checked state of the profiles tree while this panel is visible.
            Me.cmdOK.Enabled = (HasCheckedServerNodes(tvwScanProfiles))
        Catch ex As Exception
            Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "cmdScanProfiles_Click")
        End Try
    End Sub

    Private Sub ConfirmWorkstationsSelection()
        ' Only a newly checked Workstations box asks for confirmation; answering No unchecks it
        ' again, undoing the click.
        If chkADWorkstations.Checked = True Then
            Dim ret
            ret = MessageBox.Show("Please note that it might take long time to enumerate workstations from the Active Directory depending on your network." & vbCrLf _
                   & "Are you sure you want to select this enumerate workstations option?", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If ret = MsgBoxResult.Yes Then
                Me.chkADWorkstations.Checked = True
            Else
                Me.chkADWorkstations.Checked = False
            End If
        End If
    End Sub
    Private Sub EnsureAnyAdOptionChecked()
        If Me.chkADDomainControllers.Checked = False And Me.chkADServers.Checked = False And Me.chkADWorkstations.Checked = False Then
            Dim ret
            ' An Exclamation message box offers only an OK button, so the reply is Ok and Servers
            ' is turned back on.
            ret = MsgBox("Select at least one option. By default, the 'Servers' option will be enabled under Active Directory Services option.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
            If ret = MsgBoxResult.Ok Then
                Me.chkADServers.Checked = True
            End If
        End If
    End Sub
    Private Sub RequireServersWhenDcAndWorkstationsUnchecked()
        ' Servers is not tested here because the only caller checks it first.
        If Me.chkADDomainControllers.Checked = False And Me.chkADWorkstations.Checked = False Then
            Dim ret
            ret = MsgBox("Select at least one option. By default, the 'Servers' option will be enabled under Active Directory Services option.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
            If ret = MsgBoxResult.Ok Then
                Me.chkADServers.Checked = True
            End If
        End If
    End Sub

    Private Sub ValidateAdOptionSelection()
        If Me.chkADWorkstations.Checked = False And Me.chkADDomainControllers.Checked = False And Me.chkADServers.Checked = False Then
            Dim ret
            ret = MsgBox("Select at least one option. By default, the 'Servers' option will be enabled under Active Directory Services option.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
            If ret = MsgBoxResult.Ok Then
                Me.chkADServers.Checked = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Example: with only Workstations checked, the user clicks it off (no prompt), Servers is
    ''' unchecked and so are Domain Controllers and Workstations, so the warning appears and Servers
    ''' is checked. Declining the workstation prompt leads to the same result.
    ''' </summary>
    Private Sub OnAdWorkstationsCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkADWorkstations.Click
        ConfirmWorkstationsSelection()
        If Me.chkADServers.Checked = False Then
            RequireServersWhenDcAndWorkstationsUnchecked()
        End If
    End Sub
    ''' <summary>
    ''' Unchecking the last remaining AD type triggers the warning and forces Servers back on.
    ''' </summary>
    Private Sub OnAdServersCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkADDomainControllers.Click
        EnsureAnyAdOptionChecked()
    End Sub
    ''' <summary>
    ''' Same all-three check as the other AD checkbox, so no click can leave every type unchecked.
    ''' </summary>
    Private Sub OnAdDomainControllersCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkADServers.Click
        EnsureAnyAdOptionChecked()
    End Sub

    ''' <summary>
    ''' Clicking the help button next to the network-browse option shows the same info tip that
    ''' hovering shows, anchored to that button.
    ''' </summary>
    Private Sub ShowBrowseToolTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        With ToolTip1
            ' Active is set each time so the shared tooltip works even if it was switched off
            ' elsewhere.
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show("Uses Windows Network API to enumerate computers in a domain.This displays all" & vbCrLf _
                  & "the computers that are currently active in your Network. This option may be used if" & vbCrLf _
                   & "you have a small network for faster enumeration of computers.", Me.btnBrowse)
        End With
    End Sub
    ''' <summary>
    ''' Clicking the help button next to the AD option shows its info tip, which notes that domain
    ''' administrator rights are needed.
    ''' </summary>
    Private Sub ShowAdToolTip(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAD.Click
        With ToolTip1
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show("Queries your Directory Server to enumerate its computers. This option requires" & vbCrLf & _
                  " Domain Administrator privilege to connect to your domain controller.", Me.btnAD)
        End With
    End Sub

    ''' <summary>
    ''' Hover shows the same text as the click handler, so both ways of asking for help agree.
    ''' </summary>
    Private Sub ShowBrowseToolTipOnHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBrowse.MouseHover
        With ToolTip1
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show("Uses Windows Network API to enumerate computers in a domain.This displays all" & vbCrLf _
                  & "the computers that are currently active in your Network. This option may be used if" & vbCrLf _
                   & "you have a small network for faster enumeration of computers.", Me.btnBrowse)
        End With
    End Sub
    ''' <summary>
    ''' Hover counterpart of the AD tip, with identical settings and text.
    ''' </summary>
    Private Sub ShowAdToolTipOnHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAD.MouseHover
        With ToolTip1
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show("Queries your Directory Server to enumerate its computers. This option requires" & vbCrLf & _
                  " Domain Administrator privilege to connect to your domain controller.", Me.btnAD)
        End With
    End Sub

    ''' <summary>
    ''' Unlike the first-visit fill, Refresh always discards the current network tree and rebuilds
    ''' it, so user checks are lost.
    ''' </summary>
    Private Sub OnRefreshClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefresh.Click
        'to refresh the treeview
        Try
            'remove the current computers
            Me.tvwUserListServers.Nodes.Clear()

            'refill the treeview with computers
            Me.FillTreeWithDomainsEXWithSeperator(tvwUserListServers, False, False, "computers", False)
            ' Expands the first root node; if the fill added no nodes this throws and the catch
            ' only logs it.
            Me.tvwUserListServers.Nodes(0).Expand()

        Catch Excep As Exception
            Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdRefresh_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Signature for a callback that adds a node under a given parent node, with text, a type
    ''' string and a flag marking the scan-profiles tree.
    ''' </summary>
    Public Delegate Sub AddNodeToTree(ByVal RefeNode As System.Windows.Forms.TreeNode, ByVal values As String, ByVal Type As String, ByVal isProfile As Boolean)

End Class
End Namespace
