' Builds and drives the share-selection tree of a partial form class. Saved share profiles load as
' children of a "SCAN SHARE" root, and nodes tagged "scanserver" are enumerated for shares through
' ProcessManualUserServerInput. AddShareToRespectiveDomain places a share under a node and records
' it in colSharedFoldersInfo. The click handler keeps the check state in the image keys
' "unchecked1" and "checked1", toggling them and pushing them down to child nodes. The form fields
' _checkClickPending and _expandClickPending, set by the expand and collapse handlers, let
' NodeMouseClick drop a click that only opened or closed a node, and _ignoreKeyboardSelection
' carries a one-shot signal into the same handler.
Imports Pelvera.NTFSManager.Collector
Imports Pelvera.NTFSManager.Analyser
Imports Pelvera.NTFSManager.Analyser.ShareAnalyser

Imports System.Management
Imports System.ServiceProcess
Imports System.IO

Imports System.Security.Permissions
Imports System.Security.AccessControl
Imports System.Security
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager


Imports NTFSSECURITYMANAGEMENTSUITE.mdiARK
Imports NTFSSuiteDomainScanner

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmShareSelection
    Inherits Form

    ''' <summary>
    ''' Adds one share under pTreeNode and registers a fresh SharedFolderInfo for it. The child's
    ''' key and its Tag both carry the "*$^&amp;@" prefix: the key with the share name, the Tag with
    ''' the domain part of strUNCPath. HasCheckedShareNode recognises share nodes by that Tag
    ''' prefix. A repeated call for a share already under the node changes nothing, so no second
    ''' SharedFolderInfo is made. Errors are logged, not raised.
    ''' </summary>
    Private Sub AddShareToRespectiveDomain(ByVal strUNCPath As String, ByVal MachineName As String, ByVal SharedFolderName As String, ByRef pTreeNode As TreeNode, ByVal blnRemoveFirstName As Boolean, ByVal blnScanDomainuser As Boolean)
        Dim strDomainName As String = String.Empty
        Dim strFriendlyMachineName As String = String.Empty
        Dim blnIncludeSubFolders As Boolean = False
        Dim intSubFolderLevel As Integer = 0

        Try
            strDomainName = GetDomianName(strUNCPath, blnRemoveFirstName)

            If MachineName.StartsWith("\\") Then
                strFriendlyMachineName = MachineName.Remove(0, 2)
            End If

            ' TreeNodeCollection key lookup ignores case, so "Data" and "DATA" count as the same
            ' share here; the collection key below is lowercased as well.
            If pTreeNode.Nodes.ContainsKey("*$^&@" & SharedFolderName) = False Then
                pTreeNode.Nodes.Add("*$^&@" & SharedFolderName, SharedFolderName, "unchecked1", "unchecked1")
                pTreeNode.Nodes.Item("*$^&@" & SharedFolderName).Tag = "*$^&@" & strDomainName

                ' _currentSharedFolder is a form field used as a temporary. It is set back to
                ' Nothing once the object is stored, so it holds Nothing after each call that
                ' reaches this block.
                _currentSharedFolder = New SharedFolderInfo
                _currentSharedFolder.SharedFolderName = SharedFolderName
                blnIncludeSubFolders = _currentSharedFolder.IncludeSubFolders
                intSubFolderLevel = _currentSharedFolder.SubFolderLevel
                ' The entry is keyed by the lowercased share name, e.g. "Data" is stored under
                ' "data".
                Me.colSharedFoldersInfo.Add(_currentSharedFolder, LCase(SharedFolderName))
                _currentSharedFolder = Nothing
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddSharestoRespectiveDomain")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the text before the first backslash, or the whole string if there is none, then
    ''' drops the first character when blnRemoveFirstName is True. InStr is 1-based and returns 0
    ''' when not found. For "CORP\PC1", InStr gives 5 and Mid(…, 1, 4) yields "CORP"; with the flag
    ''' set the result is "ORP". A leading backslash gives InStr 1 and an empty result. If Remove
    ''' then fails on the empty value, the error is logged and the empty string is returned.
    ''' </summary>
    Public Function GetDomianName(ByVal strFormattedName As String, ByVal blnRemoveFirstName As Boolean) As String
        Dim strDomainName As String = String.Empty

        Try
            strDomainName = strFormattedName

            If InStr(strDomainName, "\") <> 0 Then
                strDomainName = Mid(strDomainName, 1, InStr(strDomainName, "\") - 1)
            End If
            If blnRemoveFirstName Then
                strDomainName = strDomainName.Remove(0, 1)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetDomianName")
        End Try

        Return strDomainName
    End Function

    ''' <summary>
    ''' Builds the "SCAN SHARE" root of myTreeView from the names GetSavedShareProfiles puts into
    ''' strProfiles, followed by an "Add new profile" link whose key and Tag are "Share". When the
    ''' lookup returns False, a root holding only the link is added. When it succeeds with no
    ''' profiles, nothing is added. With blnReload the root's children are cleared first, which
    ''' needs the root to exist already. The wait cursor is restored in Finally on every path.
    ''' </summary>
    Private Sub LoadExistingShareProfiles(ByRef myTreeView As TreeView, Optional ByVal blnReload As Boolean = False)

        Dim strProfiles As New List(Of String)
        Dim intCount As Integer = 0
        Dim profileNode As TreeNode
        Dim TotalRows As Long = 0

        Cursor.Current = Cursors.WaitCursor

        Try

            If blnReload Then myTreeView.Nodes.Item("SCAN SHARE").Nodes.Clear()

            If NtfsSecurityReports.ReportHelpers.GetSavedShareProfiles(strProfiles) Then

                If strProfiles.Count > 0 Then

                    ' The root is created only on first load; a reload reuses it with its children
                    ' cleared above.
                    If myTreeView.Nodes.ContainsKey("SCAN SHARE") = False Then
                        myTreeView.Nodes.Add("SCAN SHARE", "Scan Profiles (Shares)")
                        myTreeView.Nodes.Item("SCAN SHARE").ImageKey = "dots"
                        myTreeView.Nodes.Item("SCAN SHARE").SelectedImageKey = "dots"
                        myTreeView.Nodes.Item("SCAN SHARE").NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                        ' The trailing spaces widen the label text. A TreeView measures labels
                        ' with its own font, so bold NodeFont text can otherwise be clipped.
                        myTreeView.Nodes.Item("SCAN SHARE").Text = myTreeView.Nodes.Item("SCAN SHARE").Text & "     "
                    End If

                    For Each profileName As String In strProfiles
                        If myTreeView.Nodes.ContainsKey("SCAN SHARE") Then
                            ' Every profile node gets the same key "ShareList", which
                            ' TreeNodeCollection allows. Profiles differ only by text, and the Tag
                            ' "ShareList" is what the click and check-search code test.
                            profileNode = myTreeView.Nodes.Item("SCAN SHARE").Nodes.Add("ShareList", profileName)
                            profileNode.Tag = "ShareList"
                            profileNode.ImageKey = "unchecked1"
                            profileNode.SelectedImageKey = "unchecked1"
                        End If
                    Next

                    ' The link is added after the loop, so it sits below the profile list and is
                    ' reached by its "Share" key.
                    myTreeView.Nodes.Item("SCAN SHARE").Nodes.Add("Share", "Add new profile")
                    myTreeView.Nodes.Item("SCAN SHARE").Nodes.Item("Share").ForeColor = System.Drawing.Color.Blue
                    myTreeView.Nodes.Item("SCAN SHARE").Nodes.Item("Share").NodeFont = New Font("Tahoma", 8, FontStyle.Underline)
                    myTreeView.Nodes.Item("SCAN SHARE").Nodes.Item("Share").Tag = "Share"
                    myTreeView.Nodes.Item("SCAN SHARE").Nodes.Item("Share").ImageKey = "dots"
                    myTreeView.Nodes.Item("SCAN SHARE").Nodes.Item("Share").SelectedImageKey = "dots"
                End If
            Else
                ' This branch adds the root without a ContainsKey test.
                profileNode = myTreeView.Nodes.Add("SCAN SHARE", "Scan Profiles (Shares)")
                profileNode.ImageKey = "dots"
                profileNode.SelectedImageKey = "dots"
                profileNode.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                profileNode.Text = profileNode.Text & "     "
                ' This later assignment replaces the Tahoma bold font set above with a bold form
                ' of the default control font.
                profileNode.NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
                profileNode.Nodes.Add("Share", "Add new profile").ForeColor = System.Drawing.Color.Blue
                profileNode.Nodes.Item("Share").NodeFont = New Font("Tahoma", 8, FontStyle.Underline)
                profileNode.Nodes.Item("Share").Tag = "Share"
                profileNode.Nodes.Item("Share").ImageKey = "dots"
                profileNode.Nodes.Item("Share").SelectedImageKey = "dots"
            End If

            ' The expansion targets FavoritesTree by name, so it applies when FavoritesTree is the
            ' tree passed in.
            If FavoritesTree.Nodes.ContainsKey("SCAN SHARE") Then
                FavoritesTree.Nodes.Item("SCAN SHARE").Expand()
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadExitingshareprofilesEnterprise")
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Visits every node under RootNode and enumerates shares for those tagged "scanserver". Direct
    ''' children are handled here, and each child's subtree is handed to
    ''' TraverseSubNodeAndEnumerateShares. The path passed on is the parent's text, a backslash,
    ''' then the node's text, e.g. parent "CORP" and node "PC1" give "CORP\PC1".
    ''' </summary>
    Public Sub TraverseEachServerNodeAndEnumerateShares(ByRef RootNode As TreeNode)
        Dim eachSubNode As TreeNode
        Try
            If RootNode.Nodes.Count > 0 Then
                For Each eachSubNode In RootNode.Nodes
                    If eachSubNode.Tag = "scanserver" Then
                        ' The "#SHARE#" and "#USER_NAME#" placeholder children are removed before
                        ' the node is handed to ProcessManualUserServerInput.
                        If eachSubNode.Nodes.ContainsKey("#SHARE#") Then
                            eachSubNode.Nodes.Item("#SHARE#").Remove()
                        End If
                        If eachSubNode.Nodes.ContainsKey("#USER_NAME#") Then
                            eachSubNode.Nodes.Item("#USER_NAME#").Remove()
                        End If
                        My.Forms.MainForm.msg.Text = "Searching shares in" & "Workstations " & "'" & eachSubNode.Text & "' ..."
                        ProcessManualUserServerInput(eachSubNode.Parent.Text & "\" & eachSubNode.Text, True, eachSubNode, True)
                        ' DoEvents processes pending window messages so the status text set above
                        ' can paint before it is cleared.
                        Application.DoEvents()
                        My.Forms.MainForm.msg.Text = ""
                    End If
                    TraverseSubNodeAndEnumerateShares(eachSubNode)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadSharesToTreeView")
        End Try
    End Sub

    ''' <summary>
    ''' Recursive, node-before-children version of the same step with no error handling of its own.
    ''' An exception reaches the caller, which for TraverseEachServerNodeAndEnumerateShares is its
    ''' Catch. The child list is read after enumeration, so whatever children the node has at that
    ''' point are visited.
    ''' </summary>
    Public Sub TraverseSubNodeAndEnumerateShares(ByRef SubNode As TreeNode)
        Dim eachSubNode As TreeNode
        If SubNode.Tag = "scanserver" Then
            If SubNode.Nodes.ContainsKey("#SHARE#") Then
                SubNode.Nodes.Item("#SHARE#").Remove()
            End If
            If SubNode.Nodes.ContainsKey("#USER_NAME#") Then
                SubNode.Nodes.Item("#USER_NAME#").Remove()
            End If
            My.Forms.MainForm.msg.Text = "Searching shares in" & "Workstations " & "'" & SubNode.Text & "' ..."
            ProcessManualUserServerInput(SubNode.Parent.Text & "\" & SubNode.Text, True, SubNode, True)
            Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""
        End If
        If SubNode.Nodes.Count > 0 Then
            For Each eachSubNode In SubNode.Nodes
                TraverseSubNodeAndEnumerateShares(eachSubNode)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Depth-first search for any node whose image is "checked1" and whose Tag marks a server,
    ''' domain, profile, share list, root scan or share. The method only ever sets blnTypeFound to
    ''' True, so the caller must start it as False. Each level exits as soon as the flag is set,
    ''' stopping the whole search at the first hit.
    ''' </summary>
    Private Sub HasCheckedShareNode(ByVal eachNode As TreeNode, ByRef blnTypeFound As Boolean)
        Dim eachSubNode As TreeNode
        Dim NodeTagValue As String = CType(eachNode.Tag, String)

        If eachNode.ImageKey = "checked1" Then
            ' Share nodes from AddShareToRespectiveDomain carry a Tag beginning with "*$^&@",
            ' matched here alongside the fixed tag names.
            If (eachNode.Tag = "server" Or eachNode.Tag = "scanserver" Or eachNode.Tag = "domainname" Or _
                        eachNode.Tag = "profilename" Or eachNode.Tag = "ShareList" Or eachNode.Tag = "rootscan") Or _
                NodeTagValue.StartsWith("*$^&@") = True Then

                blnTypeFound = True
                Exit Sub
            End If
        End If
        'Sub nodes
        For Each eachSubNode In eachNode.Nodes
            HasCheckedShareNode(eachSubNode, blnTypeFound)
            If blnTypeFound = True Then
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Refills PathTextBox whenever the selection changes. A name known to ProfileManagment gets
    ''' the value GetPasswordForProfile returns. Any other name is treated as a domain user and
    ''' looked up in ADConnectionManager.TempProfileTable. The box is cleared first, so a failed
    ''' lookup leaves it empty.
    ''' </summary>
    Private Sub OnUserNameSelectedIndexChanged(sender As Object, e As EventArgs) Handles ServerComboBox.SelectedIndexChanged
        Dim DrRow As DataRow = Nothing
        Try
            If ServerComboBox.Items.Count > 0 Then
                PathTextBox.Clear()
                If Not String.IsNullOrEmpty(ServerComboBox.Text.ToString) Then
                    ' user selected
                    If ProfileManagment.IsProfileExists(ServerComboBox.Text.ToString) Then
                        PathTextBox.Text = ProfileManagment.GetPasswordForProfile(ServerComboBox.Text.ToString)
                    Else
                        ' its domain user
                        If ADConnectionManager.TempProfileTable.Rows.Count > 0 Then

                            If ConnectInfo IsNot Nothing Then
                                If ConnectInfo.OperationMode = 1 Then
                                    ' The row is found by ConnectInfo.DomainName, not by the
                                    ' selected text, and only when OperationMode is 1.
                                    ' DataRowCollection.Find needs the table to have a primary
                                    ' key.
                                    DrRow = ADConnectionManager.TempProfileTable.Rows.Find(ConnectInfo.DomainName)
                                End If
                            End If


                            If DrRow IsNot Nothing Then
                                ' Column index 2 of the matched row is shown; with no match DrRow
                                ' stays Nothing and the box stays empty.
                                PathTextBox.Text = DrRow.Item(2).ToString()
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cboUserName_SelectedIndexChanged")
        End Try
    End Sub

    Private Sub UpdateCredentialFieldsState(sender As Object, e As EventArgs) Handles IncludeHiddenCheck.CheckedChanged
        If IncludeHiddenCheck.Checked = False Then
            ServerComboBox.Enabled = True
            PathTextBox.Enabled = True
        Else
            ServerComboBox.Enabled = False
            PathTextBox.Enabled = False
        End If
    End Sub

    ''' <summary>"Scan Profiles": index 3, the share profiles, listed when the panel first opens.</summary>
    Private Sub HandleNoOp(sender As Object, e As EventArgs) Handles StartButton.Click, RetryButton.Click
        ShowSharesOption(3, SearchPanel, StartButton, RetryButton)
        ' Profiles load only while FavoritesTree has no root nodes, so a second click does not add
        ' a second set.
        If FavoritesTree.Nodes.Count = 0 Then LoadExistingShareProfiles(FavoritesTree)
    End Sub
    ''' <summary>
    ''' Runs after a node collapses. Setting _expandClickPending makes the next NodeMouseClick on a
    ''' checkbox-image node return without toggling, because the click on the collapse glyph also
    ''' raises NodeMouseClick.
    ''' </summary>
    Private Sub OnScanProfilesBeforeExpand(sender As Object, e As TreeViewEventArgs) Handles FavoritesTree.AfterCollapse

        _checkClickPending = False
        _expandClickPending = True

    End Sub

    Private Sub OnScanProfilesAfterExpand(sender As Object, e As TreeViewEventArgs) Handles FavoritesTree.AfterExpand
        Dim myNode As TreeNode
        myNode = e.Node

        Try
            ' Expanding a checkbox-image node arms _checkClickPending, so the NodeMouseClick from
            ' the same click is dropped instead of toggling the node.
            If myNode.ImageKey = "unchecked1" Or _
                myNode.ImageKey = "checked1" Then
                _checkClickPending = True
                _expandClickPending = False
            End If

            ' Nodes with the "net" image stop here, before enumeration and before ConfirmButton is
            ' updated.
            If myNode.ImageKey = "net" Then
                Exit Sub
            End If

            If myNode.Tag = "scanserver" Then
                If myNode.Nodes.ContainsKey("#SHARE#") Then
                    myNode.Nodes.Item("#SHARE#").Remove()
                End If
                If myNode.Nodes.ContainsKey("#USER_NAME#") Then
                    myNode.Nodes.Item("#USER_NAME#").Remove()
                End If

                ' The placeholders are removed even when blnNotEnumerateShare skips enumeration.
                If blnNotEnumerateShare = False Then
                    My.Forms.MainForm.msg.Text = "Searching shares in" & "Workstations " & "'" & myNode.Text & "' ..."
                    ProcessManualUserServerInput(myNode.Parent.Text & "\" & myNode.Text, True, myNode, True)
                    Application.DoEvents()
                    My.Forms.MainForm.msg.Text = ""
                End If
            End If

            ConfirmButton.Enabled = HasCheckedServerNodes(FavoritesTree)
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "tvwScanProfiles_AfterExpand")
        End Try
    End Sub

    ''' <summary>
    ''' Turns a key press into a simulated node click. IgnoreKeyboardInputForNodeSelection decides
    ''' from the key code whether the key counts. When it does, the click handler runs for the
    ''' selected node with MouseButtons.None. When it does not, _ignoreKeyboardSelection stays True
    ''' and the next NodeMouseClick returns at once and resets it. A pending expand or collapse flag
    ''' can still drop the simulated click.
    ''' </summary>
    Private Sub OnScanProfilesKeyDown(sender As Object, e As KeyEventArgs) Handles FavoritesTree.KeyDown
        Try
            Dim KeyCode As Short = CShort(e.KeyCode)
            Dim Shift As Short = CShort((e.KeyData \ &H10000))

            _ignoreKeyboardSelection = NtfsSecurityReports.ReportHelpers.IgnoreKeyboardInputForNodeSelection(KeyCode)

            If _ignoreKeyboardSelection = False Then
                KeyCode = 0
                ' Checked is flipped before the simulated click and flipped back after, so its
                ' value ends as it started; the handler itself works on image keys.
                FavoritesTree.SelectedNode.Checked = IIf(FavoritesTree.SelectedNode.Checked, False, True)
                OnScanProfilesNodeMouseClick(FavoritesTree, New System.Windows.Forms.TreeNodeMouseClickEventArgs(FavoritesTree.SelectedNode, Windows.Forms.MouseButtons.None, 0, 0, 0))
                FavoritesTree.SelectedNode.Checked = IIf(FavoritesTree.SelectedNode.Checked, False, True)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "tvwScanProfiles_KeyDown")
        End Try
    End Sub
    Private Sub OnScanProfilesMouseLeave(sender As Object, e As EventArgs) Handles FavoritesTree.MouseLeave
        Try
            Me.FavoritesTree.Cursor = Cursors.Default
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "tvwScanProfiles_MouseLeave")
        End Try
    End Sub

    Private Sub OnScanProfilesMouseMove(sender As Object, e As MouseEventArgs) Handles FavoritesTree.MouseMove
        Try
            ' The cursor depends on the text of the second root node, index 1, rather than on the
            ' node under the pointer.
            If FavoritesTree.Nodes(1).Text = "Add new profile" Then
                Me.FavoritesTree.Cursor = Cursors.Hand
            Else
                Me.FavoritesTree.Cursor = Cursors.Default
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "tvwScanProfiles_MouseMove")
        End Try
    End Sub
    ''' <summary>
    ''' Central click handler. It opens the profile dialog for the "Add new profile" links and drops
    ''' clicks that only expanded or collapsed a node. It toggles the clicked node between
    ''' "unchecked1" and "checked1", may enumerate or authenticate a server node, refreshes
    ''' ConfirmButton and pushes the new state to child nodes.
    ''' </summary>
    Private Sub OnScanProfilesNodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles FavoritesTree.NodeMouseClick
        Dim TVClickedNode As TreeNode
        TVClickedNode = e.Node
        ' With On Error Resume Next a failing statement is skipped and execution goes on, so
        ' errors such as FirstNode being Nothing on a leaf do not end the handler.
        On Error Resume Next
        Dim blnFormOpened As Boolean = False
        Dim ScanServerNode As TreeNode
        Dim myChildNode As TreeNode
        Dim ProfileChildNode As TreeNode

        ' A pending keyboard signal consumes this one click.
        If _ignoreKeyboardSelection Then _ignoreKeyboardSelection = False : Exit Sub

        ' The "Share" link opens frmShareProfile modally on ShareProfObject after
        ' ResetPreviousItems clears it. On OK the profile tree is rebuilt with blnReload True and
        ' the handler ends. Otherwise processing continues below.
        If (TVClickedNode.Text = "Add new profile" And TVClickedNode.Tag = "Share") Then
            Dim FrmShareProf As frmShareProfile
            Call ResetPreviousItems(ShareProfObject)
            FrmShareProf = New frmShareProfile(ShareProfObject)
            FrmShareProf.ShowDialog()
            FrmShareProf.Dispose()
            If FrmShareProf.DialogResult = Windows.Forms.DialogResult.OK Then
                MessageBox.Show("Profile created successfully.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                LoadExistingShareProfiles(FavoritesTree, True)
                Exit Sub
            End If
        End If

        ' The file-server link rebuilds through LoadScanProfileTree instead of toggling anything.
        If TVClickedNode.Text = "Add new profile" And TVClickedNode.Tag = "File Server Profile" Then
            LoadScanProfileTree()
            Exit Sub
        End If
        ' A click that coincides with an expand or collapse clears both flags and is ignored, so
        ' opening a node never also changes its check state.
        If TVClickedNode.ImageKey = "unchecked1" Or TVClickedNode.ImageKey = "checked1" Then
            If _checkClickPending Then
                _checkClickPending = False
                _expandClickPending = False
                Exit Sub
            End If
            If _expandClickPending Then
                _expandClickPending = False
                _checkClickPending = False
                Exit Sub
            End If

        End If

        FavoritesTree.SelectedNode = TVClickedNode

        ' Image keys hold the check state: "unchecked1" becomes "checked1" and the reverse. Other
        ' images, such as "dots", are left as they are.
        If TVClickedNode.ImageKey = "unchecked1" Then
            FavoritesTree.SelectedNode.ImageKey = "checked1"
            FavoritesTree.SelectedNode.SelectedImageKey = "checked1"
        ElseIf TVClickedNode.ImageKey = "checked1" Then
            FavoritesTree.SelectedNode.ImageKey = "unchecked1"
            FavoritesTree.SelectedNode.SelectedImageKey = "unchecked1"
        End If

        ' A share-list node whose first child is the "#FOLDER#" placeholder loses that placeholder
        ' on click.
        If TVClickedNode.Tag = "ShareList" And TVClickedNode.FirstNode.Tag = "#FOLDER#" Then
            If TVClickedNode.Nodes.ContainsKey("#FOLDER#") Then TVClickedNode.Nodes.Item("#FOLDER#").Remove()
        End If

        ' In VB, And binds tighter than Or, so the "checked1" test applies only to "profilename".
        ' Nodes tagged "server", "scanserver" or "domainname" enter whatever their image.
        If TVClickedNode.Tag = "server" Or TVClickedNode.Tag = "scanserver" Or TVClickedNode.Tag = "domainname" Or TVClickedNode.Tag = "profilename" And TVClickedNode.ImageKey = "checked1" Then
            ' Only a scanserver node whose first child carries the "#USER_NAME#" tag is handled.
            ' Once the placeholders are removed below, later clicks on the same node skip this
            ' block.
            If TVClickedNode.Tag = "scanserver" And TVClickedNode.FirstNode.Tag = "#USER_NAME#" Then
                If TVClickedNode.Nodes.ContainsKey("#SHARE#") Then
                    TVClickedNode.Nodes.Item("#SHARE#").Remove()
                End If
                If TVClickedNode.Nodes.ContainsKey("#USER_NAME#") Then
                    TVClickedNode.Nodes.Item("#USER_NAME#").Remove()
                End If
                If blnNotEnumerateShare = False Then
                    My.Forms.MainForm.msg.Text = "Searching shares in" & "Workstations " & "'" & TVClickedNode.Text & "' ..."
                    Cursor = Cursors.WaitCursor
                    ProcessManualUserServerInput(TVClickedNode.Parent.Text & "\" & TVClickedNode.Text, True, TVClickedNode, True)
                    Cursor = Cursors.Default
                    Application.DoEvents()
                    My.Forms.MainForm.msg.Text = ""
                Else
                    Dim RetStruct As New DomainUserNameandPasswordInfo
                    ' With enumeration turned off, the stored credentials for this computer and
                    ' its parent domain are fetched and tried through GetNetBiosDomainName.
                    RetStruct = NtfsSecurityReports.ReportHelpers.GetComputerDomainNameUserNamePasswordList(TVClickedNode.Text, Me.Handle.ToInt32, TVClickedNode.Parent.Text)
                    Dim blnretValue As Boolean
                    blnretValue = Utilities.GetNetBiosDomainName(TVClickedNode.Text, RetStruct.UserName, RetStruct.Password, "", True, Nothing, "")
                    ' If that attempt fails, frmSession asks for a session to the server. Cancel
                    ' ends the handler before ConfirmButton and the child states are updated.
                    If blnretValue = False Then
                        With frmSession
                            .ServerNameLabel.Text = TVClickedNode.Text
                            Dim result = .ShowDialog
                            If result = Windows.Forms.DialogResult.Cancel Then
                                Exit Sub
                            End If
                        End With
                    End If
                End If
            End If
        End If

        ' ConfirmButton is usable only while HasCheckedServerNodes finds a checked node in the
        ' tree.
        ConfirmButton.Enabled = HasCheckedServerNodes(FavoritesTree)

        'IF CHILD NODES ARE THERE THEN CHECK OR UNCHECK THEM
        If TVClickedNode.GetNodeCount(False) = 0 Then
            ' A leaf's new state is passed to SetParentNodeChkImage for its parent.
            NtfsSecurityReports.ReportHelpers.SetParentNodeChkImage(TVClickedNode)
        Else
            'IF SERVER OR DOMAIN NAME IS CHECKED THEN ALL THE CHILD NODES MUST BE CHECKED
            If TVClickedNode.Tag = "server" Or TVClickedNode.Tag = "scanserver" Or TVClickedNode.Tag = "domainname" Then
                ' For server, scanserver and domain nodes the new state is copied to direct
                ' children only. A node tagged "ShareList" or any other tag not named here leaves
                ' its children unchanged.
                If TVClickedNode.ImageKey = "checked1" Then
                    If TVClickedNode.Nodes.Count > 0 Then
                        For Each ScanServerNode In TVClickedNode.Nodes
                            If ScanServerNode.ImageKey = "unchecked1" Then
                                ScanServerNode.ImageKey = "checked1"
                            End If
                        Next
                    End If

                ElseIf TVClickedNode.ImageKey = "unchecked1" Then
                    If TVClickedNode.Nodes.Count > 0 Then
                        For Each ScanServerNode In TVClickedNode.Nodes
                            If ScanServerNode.ImageKey = "checked1" Then
                                ScanServerNode.ImageKey = "unchecked1"
                            End If
                        Next
                    End If
                End If

            ElseIf TVClickedNode.Tag = "profilename" Then

                ' For a profile node the state reaches two levels, its children and their
                ' children, e.g. a profile, its servers, then each server's shares.
                If TVClickedNode.ImageKey = "checked1" Then
                    If TVClickedNode.Nodes.Count > 0 Then
                        For Each myChildNode In TVClickedNode.Nodes
                            If myChildNode.ImageKey = "unchecked1" Then
                                myChildNode.ImageKey = "checked1"
                            End If

                            For Each ProfileChildNode In myChildNode.Nodes
                                If ProfileChildNode.ImageKey = "unchecked1" Then
                                    ProfileChildNode.ImageKey = "checked1"
                                End If
                            Next
                        Next
                    End If

                ElseIf TVClickedNode.ImageKey = "unchecked1" Then
                    If TVClickedNode.Nodes.Count > 0 Then
                        For Each myChildNode In TVClickedNode.Nodes
                            If myChildNode.ImageKey = "checked1" Then
                                myChildNode.ImageKey = "unchecked1"
                            End If

                            For Each ProfileChildNode In myChildNode.Nodes
                                If ProfileChildNode.ImageKey = "checked1" Then
                                    ProfileChildNode.ImageKey = "unchecked1"
                                End If
                            Next
                        Next
                    End If

                End If
            End If
        End If
    End Sub
End Class
End Namespace
