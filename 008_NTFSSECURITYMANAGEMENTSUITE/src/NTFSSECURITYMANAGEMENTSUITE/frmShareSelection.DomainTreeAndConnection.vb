' Runs a dialog for connecting to a file server or domain, then browsing and selecting domains,
' computers and shares in tree views. ConnectToServerWithUpdater reads the server, user and
' password from the form's controls and binds through ADConnectionManager. It then records a
' profile, makes sure the settings XML exists, and saves the connection to the connection table
' before closing with OK. The tree handlers share three flags (_afterExpandFlag, _beforeCheckFlag,
' _ignoreKeyboardSelection) so that expand, collapse, right-click and ignored keys do not toggle a
' node. A node's visible check state is its "checked1"/"unchecked1" ImageKey, not its Checked
' property. Expanding or clicking a node fills in its computers or shares only when it is expanded
' or clicked.
Imports System.IO
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSuiteDomainScanner
Imports NtfsSecurityReports
Imports Microsoft.VisualBasic.Compatibility

Namespace NTFSSECURITYMANAGEMENTSUITE
    Partial Public Class frmShareSelection
        Inherits System.Windows.Forms.Form

#Region " Global variables declared"
#End Region

#Region " viewer flag"
#End Region

#Region " Connect Exist Domain"

        ''' <summary>
        ''' Closes the form with DialogResult.OK only when the bind, the settings file check and
        ''' SaveInConnectionTable all return True; otherwise the form stays open for another try.
        ''' Exceptions are logged and not rethrown.
        ''' </summary>
        Public Sub ConnectToServerWithUpdater()
            Dim strServerName As String = String.Empty
            ' intPort and blnIsConOther are never changed here, so every save passes port 0 and
            ' False.
            Dim intPort As Integer = 0
            Dim blnIsConOther As Boolean = False
            Dim strUserName As String = String.Empty
            Dim blnIsDefault As Boolean = False
            Dim blnIsCurrentUser As Boolean = False
            Dim strState As String = String.Empty
            Dim strPassword As String = String.Empty
            Dim strDomainName As String = String.Empty
            ' Passed to MakeBindingForFileServer and afterwards used as DomainName and as the
            ' connected name stored in the connection table.
            Dim strConnectedName As String = String.Empty
            ' connects to the server and saves the connection details
            Try
                Updater.OnProcessStatusUpdate("Initializing connection...")
                Updater.OnProcessStatusUpdate("Validating...")

                strServerName = DomainComboBox.Text.Trim

                ' When IncludeHiddenCheck is ticked, the current Windows user is bound with
                ' default credentials; otherwise the typed user name and password are used.
                If IncludeHiddenCheck.Checked = True Then
                    blnIsDefault = True
                    strUserName = My.User.Name
                    blnIsCurrentUser = True
                Else
                    blnIsDefault = False
                    strUserName = ServerComboBox.Text.Trim.ToString
                    blnIsCurrentUser = False
                End If
                strState = "Not Connected"
                If blnIsDefault = True Then
                    ' In default mode the password is taken from the process's default network
                    ' credential, not from PathTextBox.
                    strPassword = System.Net.CredentialCache.DefaultNetworkCredentials.Password
                Else
                    strPassword = PathTextBox.Text.Trim
                End If
                Updater.OnProcessStatusUpdate("Contacting server:" & Space(1) & strServerName)
                ' Nothing below this runs unless the bind reports success, so a failed bind leaves
                ' _connectionEstablished2 and DomainName untouched.
                If (ADConnectionManager.MakeBindingForFileServer(strServerName, strUserName, strPassword, blnIsDefault, Updater.UpdaterUI, strConnectedName) = True) Then
                    _connectionEstablished2 = True
                    DomainName = strConnectedName
                    strState = "Connected"

                    ' An empty password always adds the profile. A non-empty one adds it only when
                    ' a profile for that user already exists. In both cases the server's
                    ' temp-table entry is removed.
                    If String.IsNullOrEmpty(strPassword) = True Then
                        ProfileManagment.AddProfile(strUserName, strPassword)
                        ADConnectionManager.RemoveEntryFromTempTable(strServerName)
                    ElseIf String.IsNullOrEmpty(strPassword) = False Then
                        If ProfileManagment.IsProfileExists(strUserName) = True Then
                            ProfileManagment.AddProfile(strUserName, strPassword)
                            ADConnectionManager.RemoveEntryFromTempTable(strServerName)
                        End If
                    End If
                    Updater.OnProcessStatusUpdate("Saving connection details....")
                    ' Proceeds only if ConnectionDetails.xml under the Settings folder already
                    ' exists or could be created.
                    If CheckAndCreateConnectionSettings(Path.Combine(CurrentPath("Settings", True), "ConnectionDetails.xml"), strServerName, intPort, blnIsDefault, strUserName, blnIsConOther, strState) = True Then
                        Dim blnIsEdit As Boolean = False

                        If Not ConnectInfo Is Nothing Then
                            If ConnectInfo.OperationMode = 1 Then
                                blnIsEdit = True
                            End If
                        End If

                        ' The password is saved together with the connection row. Only after that
                        ' save succeeds is the XML rewritten and the dialog closed.
                        If ADConnectionManager.SaveInConnectionTable(Updater.UpdaterUI, strServerName, strConnectedName, intPort, blnIsDefault, strUserName, blnIsConOther, strState, strPassword, True, True) = True Then
                            WriteExistingConnection(Path.Combine(CurrentPath("Settings", True), "ConnectionDetails.xml"))
                            Me.DialogResult = System.Windows.Forms.DialogResult.OK
                            Me.Close()

                        End If

                    End If

                End If
            Catch ex As Exception
                ' Err.Number and Err.Description describe the exception just caught.
                WriteToLog(Err.Number, Err.Description, Me.MODULE_NAME, "ConnectToServerWithUpdater")
            End Try
        End Sub

        ''' <summary>
        ''' Returns True when the file already exists, or when it was missing and the empty
        ''' CONNECTIONPROFILE data set was written to it. Returns False only if that write throws.
        ''' An existing file is never overwritten.
        ''' </summary>
        Private Function CheckAndCreateConnectionSettings(ByVal strFilepath As String, ByVal strServerName As String, ByVal intPort As Integer, ByVal blnIsConnectedOther As Boolean, ByVal strUserName As String, ByVal blnIsDefault As Boolean, ByVal strState As String) As Boolean ' check and create New Settings File that stores the connection details
            Dim objDataSet As DataSet
            Dim blnSaveConnectionDetails As Boolean
            objDataSet = New DataSet("CONNECTIONPROFILE")

            blnSaveConnectionDetails = False
            Try
                If File.Exists(strFilepath) = False Then
                    objDataSet.WriteXml(strFilepath)
                    blnSaveConnectionDetails = True

                Else
                    blnSaveConnectionDetails = True
                End If
            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, Me.MODULE_NAME, "CheckandCreateConnectionSettings")
            Finally
                ' Runs whether or not the write failed, so the data set reference is always
                ' dropped before returning.
                objDataSet = Nothing
            End Try
            Return blnSaveConnectionDetails
        End Function

#End Region

#Region " selecting in combo click event"
        ''' <summary>
        ''' Fills the credential controls from the stored binding of the chosen server. When
        ''' AllSharesRadio is selected, it then starts browsing at once through
        ''' BrowseAndSelectClick.
        ''' </summary>
        Private Sub OnServerNameSelectedIndexChanged(sender As Object, e As EventArgs) Handles DomainComboBox.SelectedIndexChanged
            Dim blnIsDefault As Boolean
            Dim strPwd As String
            Dim strUser As String
            Dim strCurSelServerName As String
            Try
                ' With SelectedIndex -1 this indexer throws, and the Catch logs it before any
                ' control is changed.
                strCurSelServerName = DomainComboBox.Items(DomainComboBox.SelectedIndex).ToString()
                Me.Cursor = Cursors.WaitCursor

                ' The user, password and default flag read back here are copied straight into the
                ' text boxes and checkbox, so the connect path later reads them back from the same
                ' controls.
                ADConnectionManager.GetBindingCredentials(strCurSelServerName, strUser, strPwd, blnIsDefault)
                IncludeHiddenCheck.Checked = blnIsDefault
                ServerComboBox.Text = strUser
                PathTextBox.Text = strPwd

                Me.Cursor = Cursors.Default

                If AllSharesRadio.Checked = True Then
                    BrowseAndSelectClick(sender, e)
                End If
            Catch ex As Exception
                WriteToLog(Err.Number, ex.Message, MODULE_NAME, "CboServerName_SelectedIndexChanged")
            End Try
        End Sub

        Private Sub UpdateConnectButtonState(sender As Object, e As EventArgs) Handles DomainComboBox.TextChanged
            ' Enables Connect only when the trimmed server text is non-empty. For example, "   "
            ' trims to length 0 (False), and "srv1" has length 4 (True).
            ConfirmButton.Enabled = CBool(Len(Trim(DomainComboBox.Text)))
        End Sub
#End Region

#Region " enumerate AD event on button click"
        ''' <summary>
        ''' Rebuilds PermissionTree from scratch with the "computers" image key and opens its first
        ''' node.
        ''' </summary>
        Private Sub LoadDomainTree(sender As Object, e As EventArgs) Handles SaveButton.Click
            ' enumerates the selected domain
            PermissionTree.Nodes.Clear()
            Try
                ' The LoadOnlyDomain setting from gobjReportInfo decides what
                ' FillTreeWithDomainsEXWithSeperator loads.
                FillTreeWithDomainsEXWithSeperator(PermissionTree, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
                ' Uses the VB6 compatibility helper to clear ConfirmButton's default-button
                ' status, so Enter does not trigger it.
                VB6.SetDefault(ConfirmButton, False)


                ' If the fill produced no nodes, Item(0) throws and the empty Catch silently
                ' ignores it.
                PermissionTree.Nodes.Item(0).Expand()

            Catch ex As Exception

            End Try

        End Sub
#End Region

#Region "Clear Internal structure"
        ''' <summary>
        ''' ByRef so that a Nothing argument is replaced by a new ShareProfileInfo the caller
        ''' receives. An existing object is reset in place.
        ''' </summary>
        Public Sub ResetPreviousItems(ByRef objUserProfileInfoObject As ShareProfileInfo)
            ' clears all
            Try
                If IsNothing(objUserProfileInfoObject) = True Then
                    objUserProfileInfoObject = New ShareProfileInfo
                End If
                With objUserProfileInfoObject
                    .OperationMode = 0
                    .ProfileName = String.Empty
                    .ErrorLogFile = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
                    .AppPath = CurrentPath("", False)
                    ' DatabasePath depends on the back end: the local SavedShareProfile.dat file
                    ' for MS Access, otherwise the SQL database name. MDBDatabasePath below always
                    ' points at the .dat file, whatever the back end.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        .DatabasePath = Path.Combine(CurrentPath("", False), "SavedShareProfile.dat")
                    Else
                        .DatabasePath = ADConnectionManager.GetSQLDBName()
                    End If
                    .MDBDatabasePath = Path.Combine(CurrentPath("", False), "SavedShareProfile.dat")
                End With
            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, Me.MODULE_NAME, "ResetPreviousItems")
            End Try
        End Sub
#End Region


#Region " node mouse click event"
        ''' <summary>
        ''' The button is enabled only while at least one node in ResultTree is checked.
        ''' </summary>
        Private Sub OnTreeViewNodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles ResultTree.NodeMouseClick
            ' enables the connect button when nodes are selected
            ConfirmButton.Enabled = HasCheckedNodes(Me.ResultTree)
        End Sub
#End Region


#Region " after collapse event of tree"
        ''' <summary>
        ''' Despite its name, this handles AfterCollapse. It arms _beforeCheckFlag for any collapsed
        ''' node, and the next ToggleNodeCheckState call on a check-image node consumes the flag and
        ''' exits without toggling.
        ''' </summary>
        Private Sub OnTreeViewBeforeCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles PermissionTree.AfterCollapse ' stops the select node to be unchecked
            ' after the node after collapse
            _beforeCheckFlag = True
            ' Clearing the expand flag keeps the two flags exclusive, so only one early exit is
            ' pending at a time.
            _afterExpandFlag = False
        End Sub
#End Region

#Region " after expand event of tree"
        ''' <summary>
        ''' Fills an expanded node's contents when they are not yet loaded: computers when its first
        ''' child has the "torch" image, shares when it is a server node whose first child is tagged
        ''' "#SHARE#".
        ''' </summary>
        Private Sub OnDomainTreeAfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles PermissionTree.AfterExpand ' enumerates the computers and shares of the expanded node
            Dim tn As System.Windows.Forms.TreeNode = e.Node
            Try

                ' Only check-image nodes arm the expand flag. This way, a click on such a node's
                ' expander does not also toggle its check image.
                If (tn.ImageKey = "unchecked1" Or tn.ImageKey = "checked1") Then
                    _afterExpandFlag = True
                    _beforeCheckFlag = False
                End If


                ' Nodes with the "net" image are left as they are on expand.
                If tn.ImageKey = "net" Then
                Else
                    ' A first child with the "torch" image marks a node whose computers have not
                    ' been enumerated yet. FillTreeWithComputersEXForShares is asked to fill it
                    ' using the "greencomputer" image.
                    If tn.FirstNode.ImageKey = "torch" Then
                        My.Forms.MainForm.msg.Text = "Searching servers in '" & tn.Text & "' domain..."
                        FillTreeWithComputersEXForShares(PermissionTree, tn, False, "greencomputer", "", True, False, False)
                        ' Processes pending window messages after the fill, just before the status
                        ' text is cleared.
                        Application.DoEvents()
                        My.Forms.MainForm.msg.Text = ""
                    End If

                    ' The "#SHARE#" and "#USER_NAME#" marker children are removed before the
                    ' shares are loaded, so they never remain beside the real share nodes.
                    If (tn.Tag = "server") And (tn.FirstNode.Tag = "#SHARE#") Then
                        If tn.Nodes.ContainsKey("#SHARE#") Then
                            tn.Nodes.Item("#SHARE#").Remove()
                        End If

                        If tn.Nodes.ContainsKey("#USER_NAME#") Then
                            tn.Nodes.Item("#USER_NAME#").Remove()
                        End If

                        My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" & tn.Text & "' ..."
                        ' The share lookup key is the grandparent's text and the server name
                        ' joined by a backslash. For example, a grandparent "DOMAIN1" and a server
                        ' "SRV01" give "DOMAIN1\SRV01".
                        ProcessManualUserServerInput(tn.Parent.Parent.Text & "\" & tn.Text, True, tn, False)
                        Application.DoEvents()
                        My.Forms.MainForm.msg.Text = ""

                    End If
                End If
            Catch ex As Exception
                WriteToLog(Err.Number, ex.Message, Me.MODULE_NAME, "tvwSharesDomain_AfterExpand")
            End Try
        End Sub
#End Region

#Region " enable and disable select node with key"
        ''' <summary>
        ''' Lets an accepted key toggle the selected node like a mouse click, through
        ''' ToggleNodeCheckState.
        ''' </summary>
        Private Sub OnTreeViewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles PermissionTree.KeyDown ' disables the keydown event
            Dim vbKey As Short = e.KeyCode
            Dim shift As Short = e.KeyData \ &H10000
            ' The result also gates ToggleNodeCheckState: when the key is to be ignored, the flag
            ' stays True and the next node click exits early.
            _ignoreKeyboardSelection = ReportHelpers.IgnoreKeyboardInputForNodeSelection(vbKey)
            If _ignoreKeyboardSelection = False AndAlso PermissionTree.SelectedNode IsNot Nothing Then
                vbKey = 0
                ' Checked is flipped before the synthetic click and flipped back after it. The net
                ' Checked value is unchanged, and only the ImageKey-based check state toggles.
                PermissionTree.SelectedNode.Checked = IIf(PermissionTree.SelectedNode.Checked = True, False, True)
                ToggleNodeCheckState(PermissionTree, New TreeNodeMouseClickEventArgs(PermissionTree.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
                PermissionTree.SelectedNode.Checked = IIf(PermissionTree.SelectedNode.Checked = True, False, True)
            End If
        End Sub
#End Region

#Region " disabling mouse down "
        ''' <summary>
        ''' Runs before NodeMouseClick and sets the shared ignore flag for the click that follows.
        ''' </summary>
        Private Sub OnTreeViewMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PermissionTree.MouseDown ' disables the mouse down event
            ' MouseButtons values divided by &H100000 give Left 1, Right 2 and Middle 4. For
            ' example, &H200000 \ &H100000 = 2 for the right button.
            Dim Button As Short = e.Button \ &H100000
            Dim Shift As Short = Control.ModifierKeys \ &H10000
            Dim x As Single = VB6.PixelsToTwipsX(e.X)
            Dim y As Single = VB6.PixelsToTwipsY(e.Y)

            ' disables the mouse button 2 event calls
            _ignoreKeyboardSelection = (Button = 2)
        End Sub
#End Region

#Region " node mouse Click event"
        ''' <summary>
        ''' Toggles the clicked node's check image, loads a server's shares when needed, updates
        ''' ConfirmButton, and pushes the new image down to child nodes. Both mouse clicks and the
        ''' synthetic calls from OnTreeViewKeyDown come through here.
        ''' </summary>
        Private Sub ToggleNodeCheckState(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles PermissionTree.NodeMouseClick
            ' handles the selected node click appeareance and forecolor change
            ' and selects child nodes if in the radio button with child nodes is checked
            Dim tn As System.Windows.Forms.TreeNode = e.Node

            ' With Resume Next, a failing statement, such as reaching a missing parent in the
            ' Parent chain, is skipped and the handler carries on with the next line.
            On Error Resume Next
            Dim blnIsScanProfileSelected As Boolean = False
            If _ignoreKeyboardSelection = True Then
                Exit Sub
            End If

            ' A pending expand or collapse flag means this click landed on the expander, so the
            ' flags are cleared and the check image stays as it is.
            If (tn.ImageKey = "unchecked1" Or tn.ImageKey = "checked1") Then
                If _afterExpandFlag = True Then
                    _afterExpandFlag = False
                    _beforeCheckFlag = False
                    Exit Sub
                End If
                If _beforeCheckFlag = True Then
                    _beforeCheckFlag = False
                    _afterExpandFlag = False
                    Exit Sub
                End If
            End If
            Me.PermissionTree.SelectedNode = tn

            ' Only the two check images toggle; nodes with any other image keep it.
            If (tn.ImageKey = "unchecked1") Then
                tn.ImageKey = "checked1"
                tn.SelectedImageKey = "checked1"
            ElseIf (tn.ImageKey = "checked1") Then
                tn.ImageKey = "unchecked1"
                tn.SelectedImageKey = "unchecked1"
            End If
            ' A profile node loads shares here only when it has just become checked.
            If (tn.Tag = "server" Or tn.Tag = "scanserver" Or tn.Tag = "domainname") Or (tn.Tag = "profilename" And tn.ImageKey = "checked1") Then
                If (tn.Tag = "server") And (tn.FirstNode.Tag = "#SHARE#") Then
                    If tn.Nodes.ContainsKey("#SHARE#") Then
                        tn.Nodes.Item("#SHARE#").Remove()
                    End If

                    If tn.Nodes.ContainsKey("#USER_NAME#") Then
                        tn.Nodes.Item("#USER_NAME#").Remove()
                    End If


                    ' Shares are loaded on click only for servers three levels below a node whose
                    ' text is "Domains". Other server nodes wait for expansion.
                    If tn.Parent.Parent.Parent.Text = "Domains" Then

                        My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" & tn.Text & "' ..."
                        Me.Cursor = Cursors.WaitCursor
                        ProcessManualUserServerInput(tn.Parent.Parent.Text & "\" & tn.Text, True, tn, False)
                        Me.Cursor = Cursors.Default
                        Application.DoEvents()
                        My.Forms.MainForm.msg.Text = ""

                    End If
                End If
            End If
            ' Evaluated after the image toggle, so the button reflects the state the click just
            ' produced.
            ConfirmButton.Enabled = HasCheckedServerNodes(Me.PermissionTree)
            ' A leaf is passed to SetParentNodeChkImage. A node with children copies its new image
            ' to its children instead.
            If tn.GetNodeCount(False) = 0 Then
                SetParentNodeChkImage(tn)

            Else
                Dim tnChild As System.Windows.Forms.TreeNode
                ' For server, scan-server and domain nodes only the direct children are updated,
                ' and only their ImageKey, not SelectedImageKey.
                If (tn.Tag = "server" Or tn.Tag = "scanserver" Or tn.Tag = "domainname") Then
                    If tn.ImageKey = "checked1" Then
                        If tn.Nodes.Count > 0 Then
                            For Each tnChild In tn.Nodes
                                If tnChild.ImageKey = "unchecked1" Then tnChild.ImageKey = "checked1"

                            Next

                        End If
                    ElseIf tn.ImageKey = "unchecked1" Then
                        If tn.Nodes.Count > 0 Then
                            For Each tnChild In tn.Nodes
                                If tnChild.ImageKey = "checked1" Then tnChild.ImageKey = "unchecked1"
                            Next
                        End If
                    End If
                ElseIf tn.Tag = "profilename" Then
                    If tn.ImageKey = "checked1" Then
                        If tn.Nodes.Count > 0 Then
                            Dim tnChild1, tnChild2 As System.Windows.Forms.TreeNode
                            For Each tnChild1 In tn.Nodes
                                If tnChild1.ImageKey = "unchecked1" Then tnChild1.ImageKey = "checked1"
                                For Each tnChild2 In tnChild1.Nodes
                                    If tnChild2.ImageKey = "unchecked1" Then tnChild2.ImageKey = "checked1"
                                Next
                            Next

                        End If
                    ElseIf tn.ImageKey = "unchecked1" Then
                        If tn.Nodes.Count > 0 Then
                            Dim tnChild1, tnChild2 As System.Windows.Forms.TreeNode
                            For Each tnChild1 In tn.Nodes
                                If tnChild1.ImageKey = "checked1" Then tnChild1.ImageKey = "unchecked1"

                                For Each tnChild2 In tnChild1.Nodes
                                    If tnChild2.ImageKey = "checked1" Then tnChild2.ImageKey = "unchecked1"
                                Next
                            Next
                        End If
                    End If
                End If
            End If

        End Sub
#End Region


#Region " initiating selected treenodes"
        ''' <summary>
        ''' Returns True as soon as a top-level node is checked with one of the listed tags or a tag
        ''' starting with the listed prefix. Other top-level nodes are searched through
        ''' HasCheckedShareNode, which is expected to set blnTrue for its subtree.
        ''' </summary>
        Private Function HasCheckedServerNodes(ByVal trvNode As TreeView) As Boolean
            ' loops through the tree view and returns true if a checked node is found
            Dim blnTrue As Boolean
            For Each tn As System.Windows.Forms.TreeNode In trvNode.Nodes
                Dim tntag As String = CStr(tn.Tag)
                ' AndAlso short-circuits, so the tag tests run only for nodes showing the
                ' "checked1" image.
                If (tn.ImageKey = "checked1" AndAlso (tn.Tag = "server" Or tn.Tag = "scanserver" Or tn.Tag = "domainname" Or tn.Tag = "profilename" Or tn.Tag = "ShareList" Or tn.Tag = "rootscan" Or tntag.StartsWith("*$^&@"))) Then
                    blnTrue = True
                    Exit For
                Else
                    HasCheckedShareNode(tn, blnTrue)
                    If blnTrue = True Then Exit For
                End If
            Next
            ' Returns False for an empty tree, because blnTrue keeps its default value.
            Return blnTrue

        End Function
#End Region

#Region " rescanning and updating Scan Profile Structure"
        ''' <summary>
        ''' Opens the scan profile manager and then rebuilds the computer list under the
        ''' "SCANROOTSlash" node of FavoritesTree.
        ''' </summary>
        Private Sub LoadScanProfileTree()
            ' updates the computer node in 'Scan Profile' Tab
            Dim blnFolderExists As Boolean
            Dim enmDialogResult As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogResultEnum
            Try
                blnFolderExists = InvokeScanProfileMgr(NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogStyleEnum.spDialogStyleClose, enmDialogResult, Nothing, "IsMissing", "IsMissing")

                'rescanning the computers for Scan Profile
                FavoritesTree.Nodes.Item("SCANROOTSlash").Nodes.Clear()
                ' The fill runs only after the manager dialog returns, so the tree shows any
                ' changes made in that dialog.
                FillTreeWithScanProfileComputersWithDomains(FavoritesTree, False, False, "unchecked", False, True, False, False, False, True, False)
            Catch ex As Exception
                WriteToLog(Err.Number, ex.Message, Me.MODULE_NAME, "ScanProfileComputer")
            End Try
        End Sub
#End Region

#Region " other UI events"
        ''' <summary>"Browse Network domains to select Servers and Shares": index 2, the domain tree.</summary>
        Private Sub OnNoOperation(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BackButton.Click, PauseButton.Click
            ShowSharesOption(2, FooterPanel, BackButton, PauseButton)
        End Sub

        ''' <summary>
        ''' Each tick moves OptionsPanel's height toward its target; _isPanelExpanding picks the
        ''' direction.
        ''' </summary>
        Private Sub OnPanelSlideTimerTick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PollTimer.Tick ' used to create cute effect of connection panel collapse
            If _isPanelExpanding Then

                ' Expanding adds 15 per tick. From 26 the height reaches 281 and then 296, and on
                ' the next tick it stops and snaps back to 261.
                If (OptionsPanel.Height < 284) Then
                    OptionsPanel.Height = OptionsPanel.Height + 15
                Else
                    PollTimer.Stop()
                    OptionsPanel.Height = 261
                End If
            Else
                ' Collapsing subtracts 40 per tick. From 261 it goes 221, 181, 141, 101, 61 and
                ' 21, and then stops and is set to 26.
                If (OptionsPanel.Height > 26) Then
                    OptionsPanel.Height = OptionsPanel.Height - 40
                Else
                    PollTimer.Stop()
                    OptionsPanel.Height = 26
                End If
            End If
        End Sub

        ''' <summary>
        ''' Switching radios raises CheckedChanged on both buttons, so the tree is cleared and
        ''' refilled once for each event.
        ''' </summary>
        Private Sub OnEnumerationModeCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LocalOnlyRadio.CheckedChanged, RemoteOnlyRadio.CheckedChanged
            ' switches the enumeration mode and reloads the domain tree
            Try
                PermissionTree.Nodes.Clear()
                ' Remote mode sets EnumerationMode 0 and disables the option checkboxes and
                ' ResetButton. Local mode enables them, loads their values from
                ' ADConnectionManager and sets EnumerationMode 1.
                If RemoteOnlyRadio.Checked = True Then
                    ADConnectionManager.EnumerationMode = 0
                    RecursiveCheck.Enabled = False
                    ShowSystemCheck.Enabled = False
                    ReadOnlyCheck.Enabled = False
                    ResetButton.Enabled = False
                ElseIf LocalOnlyRadio.Checked = True Then
                    RecursiveCheck.Enabled = True
                    ShowSystemCheck.Enabled = True
                    ReadOnlyCheck.Enabled = True
                    ResetButton.Enabled = True
                    RecursiveCheck.Checked = ADConnectionManager.IsADWorkstations
                    ShowSystemCheck.Checked = ADConnectionManager.IsADServers
                    ReadOnlyCheck.Checked = ADConnectionManager.IsADDomainControllers
                    ADConnectionManager.EnumerationMode = 1
                End If
                FillTreeWithDomainsEXWithSeperator(PermissionTree, False, False, "computers", False)
                ' TopNode is Nothing if the fill added no nodes. The resulting exception is logged
                ' by the Catch.
                PermissionTree.TopNode.Expand()
            Catch ex As Exception
                WriteToLog(Err.Number, ex.Message, Me.MODULE_NAME, "rdoAD_CheckedChanged")
            End Try
        End Sub

        ''' <summary>
        ''' Although wired to ResetButton, this opens frmEnumeration set up as an "Add domain"
        ''' dialog. ResetButton is enabled only in local enumeration mode.
        ''' </summary>
        Private Sub OnAddDomainButtonClick(ByVal sender As System.Object, ByVal e As EventArgs) Handles ResetButton.Click
            Try
                Dim objEnumerationForm As frmEnumeration
                objEnumerationForm = New frmEnumeration
                With objEnumerationForm
                    .Text = "Add domain"
                    .lblDomainName.Text = "Domain Name:"
                    .lblDomainName.Location = New Point(25, 64)
                    .txtDomainName.Width = 170
                    .txtDomainName.Location = New Point(104, 61)
                    ' OperationMode 0 is set explicitly for the dialog; ResetPreviousItems uses
                    ' the same value when it resets a profile.
                    .OperationMode = 0
                End With
                If objEnumerationForm.ShowDialog() = DialogResult.OK Then

                    ' Only after the dialog returns OK are the stored connections reloaded into
                    ' frmConfigurationSettings' grid and the domain tree refilled, using the
                    ' "unchecked" image key.
                    ADConnectionManager.LoadExistingConnection(frmConfigurationSettings.PermissionsGrid)
                    FillTreeWithDomainsEXWithSeperator(PermissionTree, False, False, "unchecked", False)
                End If
            Catch ex As Exception
                WriteToLog(Err.Number, ex.Message, Me.MODULE_NAME, "btnAddDomain_Click")
            End Try
        End Sub

#End Region


#Region "Tooltip for scan profile treeview"

        ''' <summary>
        ''' Shows a hand cursor only over the node whose text is exactly "Add new profile"; every
        ''' other node gets the default cursor.
        ''' </summary>
        Private Sub OnScanProfileNodeMouseHover(sender As Object, e As TreeNodeMouseHoverEventArgs) Handles FavoritesTree.NodeMouseHover
            Try
                If (e.Node.Text = "Add new profile") Then
                    FavoritesTree.Cursor = Cursors.Hand
                Else
                    FavoritesTree.Cursor = Cursors.Default
                End If
            Catch ex As Exception
                WriteToLog(Err.Number, Err.Description, Me.MODULE_NAME, "tvwScanProfiles_NodeMouseHover")
            End Try
        End Sub

#End Region

    End Class

End Namespace
