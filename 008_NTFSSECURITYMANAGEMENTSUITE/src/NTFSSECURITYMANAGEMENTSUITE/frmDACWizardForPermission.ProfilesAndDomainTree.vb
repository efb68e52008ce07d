' Manages saved-profile selection, share loading and a domain/server check tree for the permission
' wizard form. Choosing a saved account profile fills UserGrid straight away. Choosing a share
' profile stores its shares in _profileShares and starts the "AddProfileShares" process.
' AddSharesFromProfile checks each share's UNC path, domain and reachability before adding a row.
' The tree handlers share _isArrowKeyNavigation and the running counters _domainCount,
' _serverCount and _checkedTotalCount, so key, mouse and click handlers must keep them in step.
' GetSelectedServersInTreeView and GetSelectedServerinSubNodes then collect the checked server
' nodes.
Imports System.ComponentModel
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility
Imports Pelvera.Windows.Application.UI
Imports NTFSSecurityManagementSuiteCommon

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmDACWizardForPermission
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Removes every selected item, then reselects a neighbour of the last removed index. For
    ''' example, removing index 3 from five items leaves four, and index 2 (the previous item)
    ''' becomes selected; removing index 0 selects the new first item.
    ''' </summary>
    Public Sub RemoveListItem(ByRef lvFolder As ListView)
        ' Stays 0 when nothing was selected, so the first remaining item gets selected in that
        ' case.
        Dim intSelectIndex As Integer = 0
        Try
            If lvFolder.SelectedItems.Count > 0 Then
                For Each itmX As ListViewItem In lvFolder.SelectedItems
                    intSelectIndex = itmX.Index
                    lvFolder.Items.Remove(itmX)
                Next
            End If
            If lvFolder.Items.Count > 0 Then
                If intSelectIndex <> -1 Then
                    If intSelectIndex > lvFolder.Items.Count Then
                        lvFolder.Items(intSelectIndex).Selected = True
                    ElseIf intSelectIndex > 0 Then
                        lvFolder.Items(intSelectIndex - 1).Selected = True
                    ElseIf intSelectIndex = 0 Then
                        lvFolder.Items(0).Selected = True
                    Else
                        lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                    End If
                Else
                    lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
                End If
            End If
            ' The edit button follows FolderGrid's row count, not the list passed in, so callers
            ' must keep both in step.
            _cmdEditSecurity.Enabled = (FolderGrid.Rows.Count > 0)
        Catch exp As Exception
            mGlob.WriteToLog(ERR.Number, ERR.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "RemoveListItem")
            ' After an error the last remaining item is selected so the list still has a
            ' selection.
            If lvFolder.Items.Count > 0 Then
                lvFolder.Items(lvFolder.Items.Count - 1).Selected = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same removal as RemoveListItem but leaves no item selected afterwards.
    ''' </summary>
    Public Sub RemoveListItem_rt(ByRef lvFolder As ListView)
        Try
            If lvFolder.SelectedItems.Count > 0 Then
                For Each itmX As ListViewItem In lvFolder.SelectedItems
                    lvFolder.Items.Remove(itmX)
                Next
            End If
            _cmdEditSecurity.Enabled = (FolderGrid.Rows.Count > 0)
        Catch exp As Exception
            mGlob.WriteToLog(ERR.Number, ERR.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "RemoveListItem")
        End Try
    End Sub

    ''' <summary>
    ''' The placeholder entry and empty text load nothing, but the account buttons are refreshed
    ''' either way.
    ''' </summary>
    Private Sub OnSavedProfileSelected(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmbTargetType.SelectedIndexChanged
        Dim dctUserAccounts As New Dictionary(Of String, List(Of String))
        Try
            If CmbTargetType.Items.Count > 0 AndAlso (CmbTargetType.Text.ToString <> "--Select a Profile--" And CmbTargetType.Text.ToString <> "") Then
                ' The helper fills dctUserAccounts for the named profile, and
                ' AddAccountsFromProfile then copies it into UserGrid.
                NtfsSecurityReports.ReportHelpers.GetSavedUserAccounts(CmbTargetType.Text, dctUserAccounts)
                Call AddAccountsFromProfile(UserGrid, dctUserAccounts)
            End If
            UpdateAccountListButtons()
        Catch exp As Exception
            mGlob.WriteToLog(ERR.Number, ERR.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "cboSavedUserProfiiles")
        End Try
    End Sub

    Private Sub OnCreateProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        NtfsSecurityReports.ReportHelpers.CreateAccountProfile(CmbTargetType)
    End Sub

    Private Sub OnEditProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim strProfileName As String = String.Empty
        Dim strServer As String = String.Empty
        Try
            ' Entries whose item data is -1 are not editable profiles and are skipped, as is an
            ' empty or unselected combo.
            If CmbTargetType.Items.Count > 0 AndAlso CmbTargetType.SelectedIndex >= 0 AndAlso VB6.GetItemData(CmbTargetType, CmbTargetType.SelectedIndex) <> -1 Then
                strProfileName = VB6.GetItemString(CmbTargetType, CmbTargetType.SelectedIndex)
                NtfsSecurityReports.ReportHelpers.EditAccountProfile(strProfileName)
            End If
        Catch exp As Exception
            mGlob.WriteToLog(ERR.Number, ERR.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "cmdEditUserProf_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Wired to the _cmdMoveDown click; it shows the profile tip for CmbTargetType.
    ''' </summary>
    Private Sub ShowSavedProfileTip(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _cmdMoveDown.Click
        NtfsSecurityReports.ReportHelpers.ShowTipForUserProfile(ToolTipFolder, CmbTargetType, CmbTargetType)
    End Sub

    ''' <summary>
    ''' Wired to the _cmdCancelScan click; it shows the profile tip for CmbInheritance.
    ''' </summary>
    Private Sub ShowShareProfileTip(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _cmdCancelScan.Click
        NtfsSecurityReports.ReportHelpers.ShowTipForUserProfile(ToolTipFolder, CmbInheritance, CmbInheritance)
    End Sub

    Private Sub OnSavedShareProfileSelected(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmbInheritance.SelectedIndexChanged
        Dim dctUserAccounts As New List(Of ShareDomainWrapper)
        Try
            If CmbInheritance.Items.Count > 0 AndAlso CmbInheritance.Text.ToString <> "--Select a Profile--" AndAlso CmbInheritance.Text.ToString <> "" Then
                NtfsSecurityReports.ReportHelpers.GetSavedShareFolders(CmbInheritance.Text, dctUserAccounts)
                ' The loaded list is kept in _profileShares because StartProcess receives no share
                ' data, only the process name.
                _profileShares = dctUserAccounts
                objStatusUpdater.StartProcess(Nothing, "AddProfileShares", Nothing)
            End If
            ' Runs even when the placeholder is chosen, so the share buttons always reflect the
            ' current grid.
            UpdateShareButtonStates()
        Catch exp As Exception
            mGlob.WriteToLog(ERR.Number, ERR.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "cboSavedUserProfiiles")
        End Try
    End Sub

    ''' <summary>
    ''' Each profile entry is validated in turn. A failure shows a message and moves to the next
    ''' entry, so one bad share does not stop the rest. An unexpected exception is logged and ends
    ''' the loop.
    ''' </summary>
    Public Sub AddSharesFromProfile(ByRef objListView As DataGridView, ByVal dctUserAccounts As List(Of ShareDomainWrapper))
        Dim strServer As String = String.Empty
        Dim strDomainName As String = String.Empty
        Dim strClassName As String = String.Empty
        Dim thisDomainEntry As Object = Nothing
        Dim strErrorMsg As String = String.Empty
        Dim strUserName As String
        Try
            If dctUserAccounts.Count > 0 Then
                For Each objDomain In dctUserAccounts
                    objStatusUpdater.OnProcessStatusUpdate("Loading shares from the Scan profile")
                    strUserName = objDomain.SharePath
                    ' Drops one trailing backslash, e.g. "\\srv\share\" becomes "\\srv\share", so
                    ' duplicate checks and path tests see one form.
                    If Strings.Right(strUserName, 1) = "\" Then strUserName = Mid(strUserName, 1, Len(strUserName) - 1)
                    If NtfsSecurityReports.ReportHelpers.IsValidUNCPath(strUserName) = False Then
                        MsgBox("The share/folder UNC path " + Chr(34) + strUserName + Chr(34) + " is incorrect.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                    Else
                        ' Shares already present in FolderGrid are skipped silently, with no
                        ' message.
                        If NtfsSecurityReports.ReportHelpers.ListItemPresentBR(FolderGrid, strUserName) = False Then
                            If GB_FullVersion = False Then
                                If mGlob.GetComputerNameFromUncPath(strUserName, strServer) = True Then
                                    ' When GB_FullVersion is False, the server's domain is
                                    ' resolved here before the general check below.
                                    If mGlob.GetComputerDomainName(strServer, Nothing, Nothing, True, Me.Handle.ToInt32, strDomainName, strClassName, thisDomainEntry) Then
                                        If mGlob.ISEmpty(strDomainName) Then
                                            MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                            CmbInheritance.Text = "--Select a Profile--"
                                            ' On a failed lookup the share combo is reset to the
                                            ' placeholder and the entry is skipped.
                                            Continue For
                                        End If
                                    Else
                                        strErrorMsg = "An unknown error occurred."
                                        If Not IsNothing(thisDomainEntry) Then
                                            ' When the lookup fails it may return an entry whose
                                            ' second element holds the error text, which replaces
                                            ' the generic message.
                                            strErrorMsg = thisDomainEntry(1)
                                            thisDomainEntry = Nothing
                                        End If
                                        MsgBox("Unable to determine domain name to which the computer belongs." + vbNewLine + vbNewLine + "The following error occurred while connecting to " & Trim(strServer) & ":" & vbNewLine & strErrorMsg, MsgBoxStyle.Exclamation, GStr_MsgCap)
                                        CmbInheritance.Text = "--Select a Profile--"
                                        Continue For
                                    End If
                                End If
                            End If
                            ' Resolves the server from the UNC path and requires a non-empty
                            ' domain before the share can be added.
                            If mGlob.GetComputerNameFromUncPath(strUserName, strServer) = True Then
                                If mGlob.GetComputerDomainName(strServer, Nothing, Nothing, True, Me.Handle.ToInt32, strDomainName, strClassName, thisDomainEntry) Then
                                    If mGlob.ISEmpty(strDomainName) Then
                                        MsgBox("Unable to determine the domain to which the computer belongs.", MsgBoxStyle.Exclamation, GStr_MsgCap)
                                        CmbInheritance.Text = "--Select a Profile--"
                                        Continue For
                                    End If
                                Else
                                    strErrorMsg = "An unknown error occurred."
                                    If Not IsNothing(thisDomainEntry) Then
                                        strErrorMsg = thisDomainEntry(1)
                                        thisDomainEntry = Nothing
                                    End If
                                    MsgBox("Unable to determine domain name to which the computer belongs." + vbNewLine + vbNewLine + "The following error occurred while connecting to " & Trim(strServer) & ":" & vbNewLine & strErrorMsg, MsgBoxStyle.Exclamation, GStr_MsgCap)
                                    CmbInheritance.Text = "--Select a Profile--"
                                    Continue For
                                End If
                            End If
                            ' The collection is created lazily on the first share that passes the
                            ' domain checks.
                            If _sharedFoldersCollection Is Nothing Then _sharedFoldersCollection = New Collection()
                            ' The path must exist as a directory or a file; otherwise the entry is
                            ' reported and skipped.
                            If Not Directory.Exists(strUserName) And Not File.Exists(strUserName) Then
                                MsgBox("Unable to access " + Chr(34) + strUserName + Chr(34), MsgBoxStyle.Exclamation, GStr_MsgCap) : Continue For
                            End If
                            ' The row is tagged with the domain stored in the profile, not the
                            ' domain resolved above.
                            Call AddSharedFolderRow(objListView, strUserName, _sharedFoldersCollection, objDomain.DomainName)
                        End If
                    End If
                Next
            End If
        Catch exp As Exception
            mGlob.WriteToLog(ERR.Number, ERR.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "AddSharesFromProfile")
        End Try
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' Share profiles are loaded before the base OnLoad, so Load event handlers already see a
        ' filled combo.
        Call NtfsSecurityReports.ReportHelpers.LoadSavedShareProfiles(CmbInheritance)
        MyBase.OnLoad(e)
    End Sub

    Private Sub OnServerTreeAfterCheck(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwDomServers.AfterCheck
        ' The cancel button is enabled only while at least one node in the tree is checked.
        cmdCancel.Enabled = HasCheckedNode(tvwDomServers)
    End Sub

    Private Sub OnDomainTreeExpanded(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwDomServers.AfterExpand
        Dim thisNode As TreeNode
        thisNode = eventArgs.Node
        ' A first child with image key "torch" marks a domain whose computers are not loaded yet,
        ' so each domain is searched only once.
        If thisNode.FirstNode.ImageKey = "torch" Then
            My.Forms.MainForm.msg.Text = "Searching servers in '" & thisNode.Text & "' domain..."
            Call NtfsSecurityReports.ReportHelpers.FillTreeWithComputersEX(tvwDomServers, thisNode, False, "unchecked", "", True)
            ' Pending messages are pumped so the filled tree is drawn before the status text is
            ' cleared.
            System.Windows.Forms.Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""
        End If
    End Sub

    Private Sub OnTreeKeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwDomServers.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        '*** Process any form-level key options designed for the CheckBox/tvw control
        Select Case KeyCode
            '*** Flag the keyboard actions that move the highlight
            '*** through the TreeView
            Case System.Windows.Forms.Keys.Left, System.Windows.Forms.Keys.Right, System.Windows.Forms.Keys.Down, System.Windows.Forms.Keys.Up, System.Windows.Forms.Keys.Home, System.Windows.Forms.Keys.End
                ' Navigation keys set this flag so the next NodeMouseClick handler call returns at
                ' once instead of toggling counts.
                _isArrowKeyNavigation = True
            Case Else
                _isArrowKeyNavigation = False
        End Select
    End Sub

    Private Sub OnTreeKeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles tvwDomServers.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        '*** If SPACE or ENTER pressed then validate the existing node
        If KeyAscii = 13 Or KeyAscii = 32 Then
            Dim blnIsSpace As Boolean = (KeyAscii = 32)
            KeyAscii = 0
            _isArrowKeyNavigation = False
            ' Space replays a click on the selected node. The flag is cleared first so
            ' the click handler does not exit early.
            If blnIsSpace Then Call OnTreeNodeMouseClick(tvwDomServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwDomServers.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub OnTreeMouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwDomServers.MouseDown
        ' MouseButtons values divided by &H100000 give 1 for Left and 2 for Right, so
        ' _isInitialized is True only for a right-button press.
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim Y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        _isInitialized = (Button = 2)
    End Sub

    ''' <summary>
    ''' Keeps the domain, server and total check counters in step with a toggled node. Leaf nodes
    ''' change the server count, and parent nodes change the domain count plus one server per
    ''' affected child.
    ''' </summary>
    Private Sub OnTreeNodeMouseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwDomServers.NodeMouseClick
        Dim UpdateVal As Short

        '*** Process the sending node
        Dim SelNode As TreeNode
        SelNode = eventArgs.Node

        '*** If an action from the keyboard then the
        '*** mouse click procedure should not process validation,
        '*** and the keydown and keyup events should fire instead
        If _isArrowKeyNavigation Then _isArrowKeyNavigation = False : Exit Sub
        ' Real mouse clicks count only when they hit the check box (state image). The Space-key
        ' replay passes MouseButtons.None, so it skips this test.
        If eventArgs.Button <> System.Windows.Forms.MouseButtons.None AndAlso tvwDomServers.HitTest(eventArgs.Location).Location <> System.Windows.Forms.TreeViewHitTestLocations.StateImage Then Exit Sub

        '*** Temporarily expand and collapse checked nodes to remove flicker
        If SelNode.Checked And Not SelNode.IsExpanded Then
            SelNode.Expand()
            SelNode.Collapse(False)
        End If

        '*** Process the sending node's children if present
        If SelNode.GetNodeCount(False) = 0 And (Not SelNode.Parent Is Nothing) Then
            ' The parent's state is captured before SetParentNode so a change caused by this child
            ' can be detected below.
            Dim parentpreviousState As CheckState = SelNode.Parent.Checked
            _serverCount = _serverCount + IIf(SelNode.Checked, 1, -1)

            '*** Reset parent, grandparent, etc.
            Call NtfsSecurityReports.ReportHelpers.SetParentNode(SelNode)
            ' If the parent flipped, e.g. became checked because its last child was checked,
            ' UpdateVal is 1 and _domainCount rises by one.
            If parentpreviousState <> SelNode.Parent.Checked Then
                UpdateVal = IIf(SelNode.Parent.Checked, 1, -1)
                _domainCount = _domainCount + UpdateVal
            End If
        Else
            '*** process child count...
            _domainCount = _domainCount + IIf(SelNode.Checked, 1, -1)
            ' SetChildNodes applies the state to the children, and its return value scales the
            ' change. If it returns 3 for a newly checked domain, _domainCount rises by 1 and
            ' _serverCount by 3.
            UpdateVal = IIf(SelNode.Checked, 1, -1) * NtfsSecurityReports.ReportHelpers.SetChildNodes(SelNode, SelNode.Checked)
            _serverCount = _serverCount + UpdateVal
        End If
        ' The last-checked counts are copied before the clamping below, so they can hold negative
        ' values.
        _lastCheckedDomainCount = _domainCount
        _lastCheckedServerCount = _serverCount

        ' A negative counter is clamped to zero and the total is reset with it.
        If _domainCount < 0 Then _domainCount = 0 : _checkedTotalCount = 0
        If _serverCount < 0 Then _serverCount = 0 : _checkedTotalCount = 0

        ' The total adds ±1 for the node itself plus UpdateVal. Checking a domain that returns 3
        ' adds 4, and checking a leaf whose parent stays the same adds 1.
        _checkedTotalCount = _checkedTotalCount + IIf(SelNode.Checked, 1, -1) + UpdateVal
        If _checkedTotalCount < 0 Then _checkedTotalCount = 0
        cmdCancel.Enabled = HasCheckedNode(tvwDomServers)
    End Sub

    ''' -------------------------------------------------------
    ''' Project    : NTFSSecurityManagementSuite
    ''' Procedure  : GetSelectedServersInTreeView
    ''' Description: Get the selected servers in treeview.
    ''' --------------------------------------------------------
    ''' <param name="tvwReference">TVW servers</param>
    ''' <param name="varServer">Variant server array.</param>

    ''' --------------------------------------------------------
    Public Sub GetSelectedServersInTreeView(ByRef tvwReference As TreeNode, ByRef varServer As Dictionary(Of String, String))
        Try
            If tvwReference.Nodes.Count > 0 Then
                For Each tvwRoot As TreeNode In tvwReference.Nodes
                    If tvwRoot.Checked = True And tvwRoot.ImageKey <> "domainerror" Then
                        If tvwRoot.Tag = "server" Then
                            If Not varServer.ContainsKey("\\" & tvwRoot.Text) Then
                                ' Server nodes must sit two levels below another node; otherwise
                                ' Parent.Parent fails and the exception is logged.
                                varServer.Add("\\" & tvwRoot.Text, tvwRoot.Parent.Parent.Text)
                            End If
                        End If
                    End If
                    ' The recursive call checks tvwRoot again, and the ContainsKey guard keeps
                    ' that from adding a duplicate key.
                    GetSelectedServerinSubNodes(tvwRoot, varServer)
                Next
            End If
        Catch exp As Exception
            mGlob.WriteToLog(ERR.Number, ERR.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "GetSelectedServersInTreeView")
        End Try
    End Sub

    ''' -------------------------------------------------------
    ''' Project    : NTFSSecurityManagementSuite
    ''' Procedure  : GetSelectedServerinSubNodes
    ''' Description: Get the selected servers in sub nodes.
    ''' --------------------------------------------------------
    ''' <param name="tvwChildReference">TVW servers</param>
    ''' <param name="varServer">Variant server array</param>

    ''' --------------------------------------------------------
    Public Sub GetSelectedServerinSubNodes(ByRef tvwChildReference As TreeNode, ByRef varServer As Dictionary(Of String, String))
        Try
            If tvwChildReference.Checked = True And tvwChildReference.ImageKey <> "domainerror" Then
                If tvwChildReference.Tag = "server" Then
                    If Not varServer.ContainsKey("\\" & tvwChildReference.Text) Then
                        varServer.Add("\\" & tvwChildReference.Text, tvwChildReference.Parent.Parent.Text)
                    End If
                End If
            End If
            If tvwChildReference.Nodes.Count > 0 Then
                For Each objChildNode As TreeNode In tvwChildReference.Nodes
                    GetSelectedServerinSubNodes(objChildNode, varServer)
                Next
            End If
        Catch exp As Exception
            mGlob.WriteToLog(ERR.Number, ERR.Description, "NTFSSecurityManagementSuite-Main-frmBRWizardForPermission", "GetSelectedServerinSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' The domain tree is filled in one of two modes depending on _searchInfo.AllowDomainSelection.
    ''' With selection allowed, nodes start "unchecked" and cmdOK becomes the default button;
    ''' otherwise nodes use "computers" mode and cmdOK is not the default.
    ''' </summary>
    Private Sub PopulateDomainTree(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ActionButton.Click
        Dim strDefaultDomain As String = ""
        Dim blnAuthReq As Boolean = False
        ADConnectionManager.GetBindingOptions(strDefaultDomain, blnAuthReq, Nothing, True)
        If _searchInfo.AllowDomainSelection = True Then
            Call NtfsSecurityReports.ReportHelpers.FillTreeWithDomainsEX(tvwDomServers, _searchInfo.LoadOnlyDomain, False, "unchecked", False)
            VB6.SetDefault(cmdOK, True)
        Else
            Call NtfsSecurityReports.ReportHelpers.FillTreeWithDomainsEX(tvwDomServers, _searchInfo.LoadOnlyDomain, False, "computers", False)
            VB6.SetDefault(cmdOK, False)
        End If
    End Sub

End Class
End Namespace
