' Drives the host-selection form that picks domains, servers, shares or a scan profile for a
' report, and handles its tree events. Load reads the report's stored host input option and sets
' the description, scan option buttons and browser-service notice. The first Activated fills the
' trees and then restores either the saved checked hosts or the saved scan profile. Expanding tree
' nodes fills domains with computers and servers with shares on demand, while key and mouse
' handlers decide whether a node's check is toggled through HandleNodeMouseClick. _hostInputOption
' links these steps: Load sets it, the option buttons overwrite it, and Activated reads it.
Imports NTFSSecurityManagementSuiteCommon
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace NtfsSecurityReports
Partial Friend Class frmEnterpriseWithShares
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Activated fires every time the form regains focus, so _isDomainScanEnabled, cleared in Load
    ''' and set on the first pass, limits tree filling to once per form instance. Any runtime error
    ''' is logged and control resumes at ErrorHandlerExit, so cleanup runs either way.
    ''' </summary>
    Private Sub HandleActivated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        On Error GoTo ErrorHandler
        If _isDomainScanEnabled = False Then
            _isDomainScanEnabled = True
            Me.Refresh()
            MainForm.msg.Text = "Loading available domains..."
            _allowsDomainSelection = gobjReportInfo.AllowDomainSelection
            ' _enumerateNodes is True only when MaximumServerSelection is -1. HandleNodeExpand
            ' uses it to choose "unchecked" or "greencomputer" images for a domain's computers.
            _enumerateNodes = gobjReportInfo.MaximumServerSelection = -1
            optScanOption0.Checked = True


            ' With domain selection on, the trees are built with "unchecked" image keys and OK
            ' becomes the default button; otherwise they use "computers" keys and OK is not the
            ' default.
            If gobjReportInfo.AllowDomainSelection = True Then

                Call ReportHelpers.FillTreeWithScanProfileComputersWithDomains(ReportTreeView, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False, True, False, False, blnNotEnumerateShare, False, False)
                Call LoadShareProfilesTree(ReportTreeView, False)
                Call ReportHelpers.FillTreeWithDomainsEXWithSeperator(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
                VB6.SetDefault(cmdOK, True)
            Else
                Call ReportHelpers.FillTreeWithScanProfileComputersWithDomains(ReportTreeView, gobjReportInfo.LoadOnlyDomain, True, "computers", False, True, False, False, False, False, False)
                Call LoadShareProfilesTree(ReportTreeView, False)
                Call ReportHelpers.FillTreeWithDomainsEXWithSeperator(tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
                VB6.SetDefault(cmdOK, False)
            End If
            If _enumerateNodes = True Then
                tvwEnterprise.HideSelection = False
            Else
                tvwEnterprise.HideSelection = False
            End If
            MainForm.msg.Text = ""
            Dim strReportName As String
            If Not gobjReportInfo.IsSearchReport Then
                ' The report name is the text after the first "|". For example, "Group|Share
                ' Report" has "|" at position 6, so Mid starts at 7 and gives "Share Report". With
                ' no "|", InStr returns 0 and Mid returns the whole name.
                strReportName = Mid(gobjReportInfo.ReportName, InStr(gobjReportInfo.ReportName, "|") + 1)
            Else
                strReportName = gobjReportInfo.TempReportName
            End If

            Call ReportHelpers.LoadSavedProfiles(cboScanProfiles)
            ' The saved selection is restored according to the option that Load read, or that the
            ' option buttons replaced afterward.
            If _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then

                If gobjReportInfo.IsDomainReport Then

                    MainForm.msg.Text = "Loading selected domains..."
                    ApplyHostCheckStates(tvwEnterprise, strReportName, gobjReportInfo.IsStandardReport)
                ElseIf gobjReportInfo.IsSearchReport Then

                    MainForm.msg.Text = "Loading selected servers..."
                    LoadTaskHosts(tvwEnterprise, gobjReportInfo.TempReportName)
                Else
                    MainForm.msg.Text = "Loading selected servers..."

                    ' Permissions reports skip restoring saved check states here.
                    If (Not gobjReportInfo.IsPermissionsReport) Then
                        ApplyHostCheckStates(tvwEnterprise, strReportName, gobjReportInfo.IsStandardReport)
                    End If


                End If
            Else
                If _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile Then
                    ReportHelpers.LoadSelectedScanProfile(_currentProfileName, cboScanProfiles)
                End If
            End If

            MainForm.msg.Text = ""
            ' The tree scrolls back to its first node only when it has more than one node.
            If tvwEnterprise.Nodes.Count > 1 Then

                tvwEnterprise.Nodes(0).EnsureVisible()
            End If


        End If
' Both the normal path and the error path end here. LockWindowUpdate(0) releases any window-update
' lock and the cursor is reset.
ErrorHandlerExit:
        ReportHelpers.LockWindowUpdate(0)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub
ErrorHandler:
        mGlob.WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "Form_Activate")
        Resume ErrorHandlerExit
    End Sub

    Private Sub InitializeScanOptions(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        _isDomainScanEnabled = False
        _isInitializationPending = False
        _isProfileChanged = False
        optScanOption0.Checked = True
        ' Type 1 is a single-server browse, so checkboxes are removed and the 16x16 image list is
        ' used. Types 0 and 2 clear the image list, and any other value leaves the label
        ' unchanged.
        If gobjReportInfo.HostSelectionDescriptionType = 0 Then
            lblDescription.Text = "Select one or more domains. Click on the Apply to Reports button in order to apply the same list of domains for all the selected Reports."
            tvwEnterprise.ImageList = Nothing
        ElseIf gobjReportInfo.HostSelectionDescriptionType = 1 Then
            lblDescription.Text = "Select a server to view available users and groups."
            tvwEnterprise.CheckBoxes = False
            tvwEnterprise.ImageList = MainForm.img16by16
        ElseIf gobjReportInfo.HostSelectionDescriptionType = 2 Then
            lblDescription.Text = ShareBrowseHint
            tvwEnterprise.ImageList = Nothing
        End If

        If gobjReportInfo.IsDomainReport And gobjReportInfo.IsStandardReport Then
            lblDescription.Text = lblDescription.Text + "To generate the report for all servers in a domain, select the domain, or select a set of servers to restrict the domain scan. Or you may select a Scan Profile."
        End If

        If gobjReportInfo.EnableApplyToOption Then
            ' Apply To needs more than one node in the shared reports tree, which is released
            ' again in ReleaseReportsTree.
            cmdApplyTo.Enabled = gobjReportInfo.ReportsTreeview.Nodes.Count > 1
        Else
            cmdApplyTo.Enabled = False
        End If

        Call LayoutScanOptions(gobjReportInfo.IsDomainReport, gobjReportInfo.IsStandardReport, gobjReportInfo.IsPermissionsReport)

        Dim strReportName As String
        If Not gobjReportInfo.IsSearchReport Then
            strReportName = Mid(gobjReportInfo.ReportName, InStr(gobjReportInfo.ReportName, "|") + 1)
        Else
            strReportName = gobjReportInfo.TempReportName
        End If
        ' OperationMode selects the general lookup or the permission-report lookup.
        ' _currentProfileName is passed to both and is the name Activated later gives to
        ' LoadSelectedScanProfile.
        If Not gobjReportInfo.OperationMode Then
            _hostInputOption = ReportHelpers.GetReportHostInputOption(strReportName, String.Empty, True, _currentProfileName, _hostInputDetail)
        Else
            _hostInputOption = ReportHelpers.GetPermissionReportHostInputOption(strReportName, _currentProfileName, _hostInputDetail)
        End If

        ' Any option other than network checks optScanOption1. Checking a button raises
        ' OnScanOptionChanged2, which sets _hostInputOption again from that button's TabIndex.
        If _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork Then
            optScanOption0.Checked = True
        Else
            optScanOption1.Checked = True
        End If
        ' The add strip is shown only in enumeration mode 1 with the network option checked.
        ' OnScanOptionChanged2 applies the same rule.
        If ADConnectionManager.EnumerationMode = 1 And optScanOption0.Checked = True Then
            addstrip.Visible = True
        Else
            addstrip.Visible = False
        End If
        ' Mode 0 lists computers through the browser service, so its notice is shown. Other modes
        ' hide the notice and set a fixed tree height instead.
        If ADConnectionManager.EnumerationMode = 0 Then

            BrowserServiceGroup.Visible = True
            BrowserServiceLabel.Visible = True
            BrowserServiceLabel.Text = "The application displays all computers that are currently active in your network using the browser service. If some computers are missing, your browser service may not be functioning properly. Alternatively, you may use the Active Directory services for computer enumeration. "
        Else
            BrowserServiceGroup.Visible = False
            BrowserServiceLabel.Visible = False
            BrowserServiceGroup.Text = ""
            tvwEnterprise.Height = "280"
        End If

        'Check For Browser

        Dim browserService As New ServiceProcess.ServiceController("Browser")

        ' Reading Status throws InvalidOperationException when the local "Browser" service does
        ' not exist, and that case is logged with the same message as a stopped service. Finally
        ' disposes the controller in every case.
        Try
            If browserService.Status.Equals(ServiceProcess.ServiceControllerStatus.Stopped) Or browserService.Status.Equals(ServiceProcess.ServiceControllerStatus.StopPending) Then
                mGlob.WriteToLog(Err.Number, " Computer Browser Service is not Running ", "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "frmEnterpriseWithShares_Load")
            End If
            browserService.Refresh()
        Catch ex As InvalidOperationException
            mGlob.WriteToLog(Err.Number, " Computer Browser Service is not Running ", "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "frmEnterpriseWithShares_Load")
        Finally
            browserService.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Drops the shared ReportsTreeview reference when the form closes, so gobjReportInfo no longer
    ''' holds this form's tree.
    ''' </summary>
    Private Sub ReleaseReportsTree(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        gobjReportInfo.ReportsTreeview = Nothing
    End Sub

    ''' <summary>
    ''' eventSender is typed Object, so Checked and TabIndex are resolved late at run time. Both
    ''' buttons raise CheckedChanged, and only the newly checked one passes the test. TabIndex
    ''' serves as the input method: 2 enables the profile controls and stores FromScanProfile, and
    ''' any other index is stored in _hostInputOption as is.
    ''' </summary>
    Private Sub OnScanOptionChanged2(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optScanOption1.CheckedChanged, optScanOption0.CheckedChanged
        If eventSender.Checked Then


            Dim intInputMethodIndex As Short
            intInputMethodIndex = eventSender.TabIndex


            tvwEnterprise.Enabled = (intInputMethodIndex = 0)
            tvwEnterprise.Enabled = True
            cboScanProfiles.Enabled = (intInputMethodIndex = 2)
            cmdNewProfile.Enabled = (intInputMethodIndex = 2)
            cmdEditProfile.Enabled = (intInputMethodIndex = 2)

            If intInputMethodIndex = 2 Then
                _hostInputOption = NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromScanProfile
            Else
                _hostInputOption = intInputMethodIndex
            End If


            ' Focus moves only after Activated has filled the trees, which avoids focus changes
            ' while Load sets the initial button.
            If _isDomainScanEnabled = True Then
                If intInputMethodIndex = 0 Then
                    If tvwEnterprise.Enabled = True Then
                        tvwEnterprise.Focus()
                    End If
                ElseIf intInputMethodIndex = 2 Then
                    If cboScanProfiles.Enabled = True Then
                        cboScanProfiles.Focus()
                    End If
                End If
            End If

            Call UpdateScanOptionButtons()

        End If

        ' This runs for both the unchecking and the checking event, so the strip always matches
        ' the final button state.
        If ADConnectionManager.EnumerationMode = 1 And optScanOption0.Checked = True Then
            addstrip.Visible = True
        Else
            addstrip.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Runs after a node collapses: it sets _ignoreNextClick and clears _checkStateChanged.
    ''' Expanding a node imaged "unchecked1" or "checked1" reverses both flags.
    ''' </summary>
    Private Sub HandleTreeBeforeCheck(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterCollapse
        _ignoreNextClick = True
        _checkStateChanged = False

    End Sub

    Private Sub HandleNodeExpand(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterExpand
        Dim thisNode As System.Windows.Forms.TreeNode
        thisNode = eventArgs.Node
        If thisNode.ImageKey = "unchecked1" Or thisNode.ImageKey = "checked1" Then
            _checkStateChanged = True
            _ignoreNextClick = False

        End If
        If thisNode.ImageKey = "net" Then Exit Sub

        ' A first child imaged "torch" marks a domain whose computers have not been loaded yet, so
        ' they are filled on expand.
        If thisNode.FirstNode.ImageKey = "torch" Then
            'This is the Domains

            MainForm.msg.Text = "Searching servers in '" & thisNode.Text & "' domain..."

            If _enumerateNodes Then
                ReportHelpers.FillTreeWithComputersEXForShares(tvwEnterprise, thisNode, False, "unchecked", "", True, False, False)
            Else
                ReportHelpers.FillTreeWithComputersEXForShares(tvwEnterprise, thisNode, True, "greencomputer", "", True, False, False)
            End If

            ' DoEvents lets the status text repaint before it is cleared.
            System.Windows.Forms.Application.DoEvents()
            MainForm.msg.Text = ""

            'This code is for Reverse selection if changed nodes have child nodes.
            If thisNode.Checked AndAlso (thisNode.Checked Or Not thisNode.Checked) Then
                _ignoreNodeSelection = False
                ' Flips the node's check and then runs the same handler a click would, with
                ' MouseButtons.None and _ignoreNodeSelection cleared, so the click logic applies
                ' to the node and its newly filled children.
                thisNode.Checked = IIf(thisNode.Checked, False, True)
                HandleNodeMouseClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(thisNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
            End If

        End If


        ' The placeholder children keyed "#SHARE#" and "#USER_NAME#" are removed before
        ' enumeration, so shares are not listed beside stale placeholders.
        If thisNode.Tag = "server" And thisNode.FirstNode.Tag = "#SHARE#" Then
            'This is Manual Server
            If (thisNode.Nodes.ContainsKey("#SHARE#")) Then 'Remove existing nodes

                thisNode.Nodes("#SHARE#").Remove()
            End If

            If (thisNode.Nodes.ContainsKey("#USER_NAME#")) Then 'Remove existing nodes

                thisNode.Nodes("#USER_NAME#").Remove()
            End If

            MainForm.msg.Text = "Searching shares inWorkstations '" & thisNode.Text & "' ..."
            ' The host path joins the grandparent's text with the node's text. For example, "CORP"
            ' and "FS01" give "CORP\FS01".
            Call ProcessManualUserServerInput(thisNode.Parent.Parent.Text & "\" & thisNode.Text, True, thisNode, False)
            Application.DoEvents()
            MainForm.msg.Text = ""

        End If

        'Server Node
        If thisNode.Tag = "scanserver" Then
            If (thisNode.Nodes.ContainsKey("#SHARE#")) Then 'Remove existing nodes

                thisNode.Nodes("#SHARE#").Remove()
            End If

            If (thisNode.Nodes.ContainsKey("#USER_NAME#")) Then 'Remove existing nodes

                thisNode.Nodes("#USER_NAME#").Remove()
            End If
            ' When blnNotEnumerateShare is True, the placeholders are still removed but no shares
            ' are loaded.
            If blnNotEnumerateShare = False Then

                MainForm.msg.Text = "Searching shares inWorkstations '" & thisNode.Text & "' ..."
                ' Scan-profile servers sit one level below their parent, so the path uses the
                ' parent's text and the last argument is True.
                Call ProcessManualUserServerInput(thisNode.Parent.Text & "\" & thisNode.Text, True, thisNode, True)
                Application.DoEvents()
                MainForm.msg.Text = ""
            End If
        End If

        ' Expanding a checked root scan node enumerates shares for every server node under it.
        If thisNode.Tag = "rootscan" And thisNode.ImageKey = "checked1" Then

            TraverseEachServerNodeAndEnumerateShares(thisNode)

        End If
        ' Every expansion that gets past the "net" check ends with checkboxes off, so check state
        ' is shown through image keys.
        tvwEnterprise.CheckBoxes = False
    End Sub

    Private Sub HandleTreeKeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwEnterprise.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        ' Keys modifier bits are Shift &H10000, Control &H20000 and Alt &H40000, so this division
        ' gives a 1/2/4 shift mask. For example, Ctrl+A has KeyData &H20041, and &H20041 \ &H10000
        ' = 2.
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        _ignoreNodeSelection = ReportHelpers.IgnoreKeyboardInputForNodeSelection(KeyCode)
        If _ignoreNodeSelection = False AndAlso tvwEnterprise.SelectedNode IsNot Nothing Then

            KeyCode = 0
            ' The check is flipped, the click handler runs, and the check is flipped back. Any net
            ' change to Checked therefore comes only from what HandleNodeMouseClick itself does.
            tvwEnterprise.SelectedNode.Checked = IIf(tvwEnterprise.SelectedNode.Checked, False, True)

            Call HandleNodeMouseClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
            tvwEnterprise.SelectedNode.Checked = IIf(tvwEnterprise.SelectedNode.Checked, False, True)
        End If
    End Sub

    Private Sub HandleTreeMouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwEnterprise.MouseDown
        ' MouseButtons.Left is &H100000 and Right is &H200000, so dividing gives the VB6 values 1
        ' and 2. For example, a right click gives &H200000 \ &H100000 = 2.
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim Y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        ' A right press sets _ignoreNodeSelection to True, and any other button sets it to False
        ' before the click is handled.
        _ignoreNodeSelection = (Button = VB6.MouseButtonConstants.RightButton)

    End Sub
End Class
End Namespace
