' Lets the user add file servers to the connection list, either by typing a server name and
' credentials or by ticking computers in a domain tree, and shows the configured servers in
' FolderTree. A typed server is validated first, then bound through the Updater's "MakeConnection"
' process; on success it is saved to the connection table and ConnectionDetails.xml. Ticked domain
' computers are gathered by their "checked1" image key and saved in one pass, along with the
' enumeration settings. ADConnectionManager holds the shared state: the enumeration mode, the AD
' computer-type filters and ConnectionTable. Both paths end by rebuilding FolderTree from that
' table.
Imports System.Net
Imports NTFSSecurityManagementSuiteCommon
Imports Pelvera.Windows.Application.UI

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmModifyPermissions
    Inherits System.Windows.Forms.Form

#Region " Private Methods "

    Private Sub OnEnumerationTabSelected(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileServerTabs.SelectedIndexChanged
        ' Index 1 is the enumeration tab; saved enumeration settings are loaded before the
        ' controls are set from ADConnectionManager.
        If FileServerTabs.SelectedIndex = 1 Then
            mGlob.GetEnumSettings()
            If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
                ' Setting Checked raises CheckedChanged when the value changes, which already runs
                ' ReloadDomainTree, so the tree can be rebuilt twice here.
                NetBrowserOptionButton.Checked = True
                ReloadDomainTree(sender, e)
            Else
                AdDomainControllersCheckBox.Checked = ADConnectionManager.IsADDomainControllers
                AdServersCheckBox.Checked = ADConnectionManager.IsADServers
                AdWorkstationsCheckBox.Checked = ADConnectionManager.IsADWorkstations
                AdOptionButton.Checked = True
                ' With all three AD filters off, servers are ticked by default so the AD tree has
                ' at least one computer type to list.
                If Not ADConnectionManager.IsADDomainControllers And Not ADConnectionManager.IsADServers And Not ADConnectionManager.IsADWorkstations Then AdServersCheckBox.Checked = True
                ReloadDomainTree(sender, e)
            End If
            ' Toolbar images are applied after the tree reload so they are in place whichever mode
            ' branch ran.
            NtfsSecurityReports.ReportHelpers.SetToolBarButtonsImage(ToolsTreeStrip, IconImageList)
        End If
    End Sub


    ''' <summary>
    ''' Handles both option buttons, so one switch raises two events, one for each button; only the
    ''' button now checked picks the branch, and the tree is cleared and refilled each time.
    ''' </summary>
    Private Sub ReloadDomainTree(ByVal sender As Object, ByVal e As EventArgs) Handles AdOptionButton.CheckedChanged, NetBrowserOptionButton.CheckedChanged
        Try
            SharesTreeView.Nodes.Clear()
            If NetBrowserOptionButton.Checked = True Then
                ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION
                AdDomainControllersCheckBox.Enabled = False
                AdServersCheckBox.Enabled = False
                AdWorkstationsCheckBox.Enabled = False
                ' Net-browser mode does not use the AD computer-type filters or adding domains, so
                ' those controls are disabled.
                AddDomainsButton.Enabled = False
            ElseIf AdOptionButton.Checked = True Then
                AdDomainControllersCheckBox.Enabled = True
                AdServersCheckBox.Enabled = True
                AdWorkstationsCheckBox.Enabled = True
                AddDomainsButton.Enabled = True
                ' The filter boxes are refreshed from ADConnectionManager before the mode is set,
                ' so they show the stored filters rather than stale ticks.
                AdWorkstationsCheckBox.Checked = ADConnectionManager.IsADWorkstations
                AdServersCheckBox.Checked = ADConnectionManager.IsADServers
                AdDomainControllersCheckBox.Checked = ADConnectionManager.IsADDomainControllers
                ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration
            End If
            NtfsSecurityReports.ReportHelpers.FillTreeWithDomainsEXWithSeperator(SharesTreeView, False, False, "computers", False)
            ' TopNode is expanded so the first domain shows its children, or its placeholder,
            ' straight away.
            SharesTreeView.TopNode.Expand()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "optNetBrowser_CheckedChanged")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Any exception from validation or from starting the process is swallowed here without
    ''' logging.
    ''' </summary>
    Private Sub OnConnectClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddServerButton.Click
        Try
            If ValidateServerInput() = True Then
                ' The work runs through the Updater; its ProcessStart event reaches
                ' OnProcessStarted, which dispatches on the name "MakeConnection".
                Updater.StartProcess(Nothing, "MakeConnection", Nothing)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when a server name is present and ValidateContextDetails also passes; the
    ''' False default stands if an exception is logged.
    ''' </summary>
    Private Function ValidateServerInput() As Boolean
        ValidateServerInput = False
        Try
            If String.IsNullOrEmpty(ServerNameTextBox.Text.Trim.ToString) Then
                MessageBox.Show("Enter a server name.", "Pelvera NTFS Security Management Suite.", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Else
                ValidateServerInput = True
            End If
            ' ValidateContextDetails shows its own warnings, so a False result here just returns
            ' with no further message.
            If ValidateContextDetails() = True Then
                ValidateServerInput = True
            Else
                Return False
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateConnectionDetails")
        End Try
    End Function

    ''' <summary>
    ''' Marquee progress is turned on before dispatch because the connection step has no measurable
    ''' progress.
    ''' </summary>
    Private Sub OnProcessStarted(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles Updater.ProcessStart
        Updater.MarqueeStyle = True
        Updater.ShowProgressBar = True
        Select Case e.ProcessName
            Case "MakeConnection"
                ConnectToServerWithUpdater()
        End Select
    End Sub

    ''' <summary>
    ''' Reads the server name and credentials from the form, binds to the server and, only when
    ''' binding succeeds, stores the profile, writes the connection to the table and XML, and
    ''' rebuilds FolderTree. A failed bind saves nothing and leaves FolderTree as it was.
    ''' </summary>
    Public Sub ConnectToServerWithUpdater()

        Dim FileSrvName As String = String.Empty
        Dim Isauthcaated As Integer = 0
        Dim IsUseNTLM As Boolean = False
        Dim CurrContext As String = String.Empty
        Dim ConStatus As Boolean = False
        Dim ServerStatus As String = String.Empty
        Dim IsCurrentUser As Boolean = False
        Dim ConPwd As String = String.Empty
        Dim Desc As String = String.Empty
        Dim OSType As String = String.Empty
        Try
            Updater.OnProcessStatusUpdate("Initializing connection...")
            Updater.OnProcessStatusUpdate("Validating...")
            FileSrvName = ServerNameTextBox.Text.Trim
            ' With "current user" ticked, NTLM is used and the context is the signed-in Windows
            ' account; otherwise the typed account and password are used.
            If CurrentUserCheckBox.Checked = True Then
                IsUseNTLM = True
                CurrContext = My.User.Name
                IsCurrentUser = True
            Else
                IsUseNTLM = False
                CurrContext = UserNameComboBox.Text.Trim.ToString
                IsCurrentUser = False
            End If
            ServerStatus = "Not Connected"
            If IsUseNTLM Then
                ' For NTLM the password comes from the process's default network credentials
                ' rather than the password box.
                ConPwd = CredentialCache.DefaultNetworkCredentials.Password
            Else
                ConPwd = PasswordTextBox.Text.Trim
            End If
            Updater.OnProcessStatusUpdate("Contacting server:" & Space(1) & FileSrvName)
            ' MakeBindingForFileServer fills OSType through its last argument; that value is saved
            ' with the connection below.
            If ADConnectionManager.MakeBindingForFileServer(FileSrvName, CurrContext, ConPwd, IsUseNTLM, Updater.UpdaterUI, OSType) = True Then
                ServerStatus = "Connected"
                ' An empty password always adds a profile for the context. A non-empty one only
                ' updates a profile that already exists. Either way the server's temp-table entry
                ' is removed only when a profile was written.
                If String.IsNullOrEmpty(ConPwd) Then
                    ProfileManagment.AddProfile(CurrContext, ConPwd)
                    ADConnectionManager.RemoveEntryFromTempTable(FileSrvName)
                ElseIf Not String.IsNullOrEmpty(ConPwd) Then
                    If ProfileManagment.IsProfileExists(CurrContext) Then
                        ProfileManagment.AddProfile(CurrContext, ConPwd)
                        ADConnectionManager.RemoveEntryFromTempTable(FileSrvName)
                    End If
                End If
                Updater.OnProcessStatusUpdate("Saving connection details....")
                ' The settings file must exist before the connection is saved;
                ' EnsureConnectionSettingsFile creates an empty one on first use.
                If EnsureConnectionSettingsFile(IO.Path.Combine(mGlob.CurrentPath1("Settings", True), "ConnectionDetails.xml"), FileSrvName, Isauthcaated, IsUseNTLM, CurrContext, ConStatus, ServerStatus) = True Then
                    If ADConnectionManager.SaveInConnectionTable(Updater.UpdaterUI, FileSrvName, OSType, Isauthcaated, IsUseNTLM, CurrContext, ConStatus, ServerStatus, ConPwd, False, True) = True Then
                        ' The connection table is written back to ConnectionDetails.xml only after
                        ' the save into the table reports success.
                        NtfsSecurityReports.StartupModule.WriteExistingConnection(IO.Path.Combine(mGlob.CurrentPath1("Settings", True), "ConnectionDetails.xml"))
                    End If
                End If
                ' FolderTree is rebuilt from ConnectionTable so the new server appears at once.
                FillFileServerNodes(FolderTree)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToServerWithUpdater")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when "current user" is ticked. Otherwise the account name must be non-empty and
    ''' pass IsValidAccountName, and the password must be non-empty. Each failure shows a warning
    ''' and returns False.
    ''' </summary>
    Public Function ValidateContextDetails() As Boolean
        ValidateContextDetails = False
        Try
            If CurrentUserCheckBox.Checked = False Then
                If String.IsNullOrEmpty(UserNameComboBox.Text.Trim.ToString) = True Then
                    MessageBox.Show("Enter a valid user name in domain\username format.", "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                ElseIf mGlob.IsValidAccountName(UserNameComboBox.Text.Trim.ToString) Then
                    ' Set to True before the password check; the empty-password branch returns
                    ' False explicitly, so this value only stands when a password is present.
                    ValidateContextDetails = True
                    If String.IsNullOrEmpty(PasswordTextBox.Text.Trim.ToString) = True Then
                        MessageBox.Show("Password field cannot be empty.", "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return False
                    Else
                        ValidateContextDetails = True
                    End If
                Else
                    ValidateContextDetails = False
                    MessageBox.Show("Enter a valid user name in domain\username format.", "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Function
                End If
            Else
                ValidateContextDetails = True
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateContextDetails")

        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the "Configured File Servers" branch from the rows of ConnectionTable whose
    ''' IsServer is True; rows with a null IsServer are skipped. ClearNodes does not affect what
    ''' this code does. Exceptions are logged and leave the tree partly filled.
    ''' </summary>
    Private Sub FillFileServerNodes(ByRef InputTree As TreeView, Optional ByVal ClearNodes As Boolean = False)
        Dim ObjTopNode As New TreeNode
        Dim prevnode As New TreeNode
        Dim Inputtreeview As TreeView = InputTree
        Try
            Inputtreeview.ImageList = My.Forms.MainForm.img16by16

            ' The root node is created once and reused, and its children are cleared on every
            ' call, so repeated calls do not duplicate servers.
            If Not Inputtreeview.Nodes.ContainsKey("Configured File Servers") Then
                Inputtreeview.Nodes.Add("Configured File Servers", "Configured Servers", "net", "net")
                Inputtreeview.Nodes("Configured File Servers").NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)
            End If
            Inputtreeview.Nodes("Configured File Servers").Nodes.Clear()

            For Each objDr As DataRow In ADConnectionManager.ConnectionTable.Rows
                If Not IsDBNull(objDr("IsServer")) Then
                    If objDr("IsServer") = True Then
                        ' This method is also called at the end of ConnectToServerWithUpdater,
                        ' which runs from the Updater's process event, so tree changes are
                        ' marshalled when the caller is not the tree's thread.
                        If Inputtreeview.InvokeRequired Then
                            ' Off the UI thread, each row is added through Invoke by
                            ' AddServerToTreeView instead of the inline code below.
                            Inputtreeview.Invoke(New MethodInvoker(Sub() AddServerToTreeView(objDr, Inputtreeview)))
                        Else
                            ' Added under the key "D" + forest + "\" + server, then renamed to the
                            ' forest name alone. For forest "ForestA" and server "SRV1", the key
                            ' "DForestA\SRV1" becomes "ForestA", so nodes are later found by
                            ' forest.
                            prevnode = Inputtreeview.Nodes("Configured File Servers").Nodes.Add("D" & objDr("Forest Name").ToString() & "\" & objDr(0).ToString, objDr(0).ToString, "greencomputers", "greencomputers")
                            prevnode.Name = objDr("Forest Name").ToString()
                            prevnode.Tag = "Configured Server"
                            If Not prevnode.Nodes.ContainsKey("#SHARE#") Then
                                ' A "#SHARE#" placeholder child gives the server node an expand
                                ' marker, with "Searching for shares" as its text.
                                prevnode.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                prevnode.Nodes("#SHARE#").ImageKey = "#SHARE#"
                            End If
                        End If
                    End If
                End If
            Next

            ' Checks the first root node, which is the configured-servers node when it was the
            ' first added. With no servers, a blue underlined "Click here to add servers" link
            ' node is shown instead.
            If Inputtreeview.Nodes(0).Nodes.Count = 0 Then
                Inputtreeview.Nodes("Configured File Servers").Nodes.Add("Click here to add servers", "Click here to add servers")
                Inputtreeview.Nodes("Configured File Servers").Nodes(0).ForeColor = Color.Blue
                Inputtreeview.Nodes("Configured File Servers").Nodes(0).NodeFont = New Font("Microsoft Sans Serif", 8, FontStyle.Underline)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "FillFileServerIntoTreeview")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the file already exists or an empty "CONNECTIONPROFILE" dataset was just
    ''' written to that path; returns False only when the write throws. An existing file is never
    ''' overwritten.
    ''' </summary>
    Private Function EnsureConnectionSettingsFile(ByVal ConnectionPath As String, ByVal SvrName As String, ByVal Isauthcaated As Integer, ByVal blnUseNTLMAuthAccount As Boolean, ByVal CurrUserName As String, ByVal ConStatus As Boolean, ByVal ServerState As String) As Boolean
        Dim DS As New DataSet("CONNECTIONPROFILE")
        EnsureConnectionSettingsFile = False
        Try
            If Not IO.File.Exists(ConnectionPath) Then
                DS.WriteXml(ConnectionPath)
                EnsureConnectionSettingsFile = True
            Else
                EnsureConnectionSettingsFile = True
                Exit Function
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckandCreateConnectionSettings")
        Finally
            DS = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Runs on AfterExpand; root nodes with the "net" image are skipped. A first child with the
    ''' "torch" image marks a domain whose computers are not loaded yet.
    ''' </summary>
    Private Sub OnDomainNodeSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles SharesTreeView.AfterExpand
        Dim tnode As TreeNode
        tnode = e.Node
        If tnode.ImageKey = "net" Then Exit Sub
        If tnode.FirstNode.ImageKey = "torch" Then
            My.Forms.MainForm.msg.Text = "Searching servers in '" & tnode.Text & "' domain..."
            ' Computers are added with the "unchecked1" image, which is the selection state read
            ' by CollectCheckedServers.
            NtfsSecurityReports.ReportHelpers.FillTreeWithComputers(SharesTreeView, tnode, False, "unchecked1", "", True)
            ' DoEvents lets the status text repaint before it is cleared.
            Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Lets the keyboard toggle selection in the same way as a mouse click, unless
    ''' IgnoreKeyboardInputForNodeSelection returns True for the key.
    ''' </summary>
    Private Sub OnTreeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SharesTreeView.KeyDown
        Try
            Dim KeyCode As Int16 = e.KeyCode
            Dim Shift As Int16 = e.KeyData \ &H10000
            _checkToggleGuard = NtfsSecurityReports.ReportHelpers.IgnoreKeyboardInputForNodeSelection(KeyCode)
            If _checkToggleGuard = False Then
                KeyCode = 0
                ' Checked is flipped, the click handler toggles the image key, and Checked is
                ' flipped back; the box state ends unchanged and only the "checked1"/"unchecked1"
                ' image changes.
                SharesTreeView.SelectedNode.Checked = IIf(SharesTreeView.SelectedNode.Checked = True, False, True)
                OnNodeMouseClick(SharesTreeView, New System.Windows.Forms.TreeNodeMouseClickEventArgs(SharesTreeView.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
                SharesTreeView.SelectedNode.Checked = IIf(SharesTreeView.SelectedNode.Checked = True, False, True)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "tvwShares_KeyDown")
        End Try
    End Sub

    ''' <summary>
    ''' Selection state is kept in the image key rather than TreeNode.Checked. Nodes with any other
    ''' image, such as domain nodes, are left alone.
    ''' </summary>
    Private Sub OnNodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles SharesTreeView.NodeMouseClick
        Dim NodeClick As TreeNode
        NodeClick = e.Node
        Try
            If NodeClick.ImageKey = "unchecked1" Then
                NodeClick.ImageKey = "checked1"
                NodeClick.SelectedImageKey = "checked1"
                ' Exit Sub stops the next check from turning the node straight back to
                ' "unchecked1".
                Exit Sub
            End If
            If NodeClick.ImageKey = "checked1" Then
                NodeClick.ImageKey = "unchecked1"
                NodeClick.SelectedImageKey = "unchecked1"
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "tvwShares_NodeMouseClick")
        End Try
    End Sub

    ''' <summary>
    ''' Saves every ticked computer as a connected server, using the credentials stored for its
    ''' domain. It then stores the enumeration mode and AD filters, writes ConnectionDetails.xml and
    ''' rebuilds FolderTree.
    ''' </summary>
    Private Sub OnSaveSelectedServersClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DomainServerButton.Click
        Dim Upddict As New Dictionary(Of String, String)
        Dim DomainSid As String = ""
        Dim UserName As String = ""
        Dim ServerStatus As String = ""
        Try
            Cursor.Current = Cursors.WaitCursor
            CollectCheckedServers(SharesTreeView, Upddict)
            If Upddict.Count = 0 Then
                MessageBox.Show("Select atleast one server", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            Else
                For Each DomainPair As KeyValuePair(Of String, String) In Upddict
                    ' DomainSid and UserName are filled by reference for the domain in
                    ' DomainPair.Value, and they are reused across loop iterations.
                    ADConnectionManager.GetUserNamePasswordForDomain(DomainPair.Value, DomainSid, UserName)
                    ServerStatus = "Connected"
                    ' The server name, domain name, SID and user name go in the second, third,
                    ' sixth and ninth positions. The tenth flag is True here, where a typed server
                    ' passes False.
                    ADConnectionManager.SaveInConnectionTable(Updater.UpdaterUI, DomainPair.Key, DomainPair.Value, 0, True, DomainSid, True, ServerStatus, UserName, True, True)
                Next
                ' The mode is taken from the option buttons at save time, so a mode switch that
                ' was not saved elsewhere is stored here.
                If NetBrowserOptionButton.Checked = True Then
                    ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION
                ElseIf AdOptionButton.Checked = True Then
                    ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration
                End If
                ' The mode and the three AD computer-type flags are persisted in
                ' SQLServerDetails.xml so OnEnumerationTabSelected can restore them.
                mGlob.CheckandCreateDatabaseSettings(IO.Path.Combine(mGlob.CurrentPath1("Settings", True), "SQLServerDetails.xml"), "MDB", False, "", "", ADConnectionManager.EnumerationMode, False, ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate, "ShowAll", ADConnectionManager.IsADDomainControllers, ADConnectionManager.IsADServers, ADConnectionManager.IsADWorkstations, True)
                NtfsSecurityReports.StartupModule.WriteExistingConnection(IO.Path.Combine(mGlob.CurrentPath1("Settings", True), "ConnectionDetails.xml"))
                FillFileServerNodes(FolderTree)
                Cursor.Current = Cursors.Default
                Exit Sub
            End If

        Catch ex As Exception
            Cursor.Current = Cursors.Default
            mGlob.WriteToLog(Err.Number, ex.Message, MODULE_NAME, "btnDomainServer_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Fills SelectedServers with server text mapped to the text of the node two levels above, the
    ''' domain. For a domain "DOM1" with a ticked "SRV1" two levels down, the entry is SRV1 → DOM1.
    ''' </summary>
    Private Sub CollectCheckedServers(ByVal InputTreeView As TreeView, ByRef SelectedServers As Dictionary(Of String, String))
        Dim IsChecked As Boolean
        Dim NodeTag As String
        Try
            ' Each root is checked here and again as the first node in CollectCheckedNodes;
            ' ContainsKey keeps the second visit from adding a duplicate key.
            For Each ParentNode In InputTreeView.Nodes
                NodeTag = CStr(ParentNode.Tag)
                If ParentNode.ImageKey = "checked1" Then
                    If Not SelectedServers.ContainsKey(ParentNode.Text) Then
                        SelectedServers.Add(ParentNode.Text, ParentNode.Parent.Parent.Text)
                    End If
                    IsChecked = True
                End If
                ' A ticked node with fewer than two ancestors throws on Parent.Parent. The empty
                ' catch ends the walk and keeps the entries gathered so far.
                CollectCheckedNodes(ParentNode, IsChecked, SelectedServers)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first walk that adds every node with the "checked1" image. When two servers share a
    ''' name, only the first found is kept.
    ''' </summary>
    Private Sub CollectCheckedNodes(ByVal CurrentNode As TreeNode, ByRef IsChecked As Boolean, ByRef SelectedServers As Dictionary(Of String, String))
        Dim ChildNode As TreeNode
        Dim NodeTag As String = CStr(CurrentNode.Tag)
        If CurrentNode.ImageKey = "checked1" Then
            If Not SelectedServers.ContainsKey(CurrentNode.Text) Then
                SelectedServers.Add(CurrentNode.Text, CurrentNode.Parent.Parent.Text)
            End If
            IsChecked = True
        End If
        For Each ChildNode In CurrentNode.Nodes
            CollectCheckedNodes(ChildNode, IsChecked, SelectedServers)
        Next
    End Sub

    Private Sub HideActionPane(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClosePictureBox.Click
        _isActionPaneVisible = False
        fraActionPane.Visible = False
        ' AddServerPanel widens to the toolstrip width to use the space the hidden pane leaves.
        AddServerPanel.Width = ActionToolStrip.Width
    End Sub

    Private Sub OnRefreshClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Refresh.Click
        Try
            ' Same rebuild as ReloadDomainTree, but it leaves the enumeration mode and filter
            ' controls unchanged.
            SharesTreeView.Nodes.Clear()
            NtfsSecurityReports.ReportHelpers.FillTreeWithDomainsEXWithSeperator(SharesTreeView, False, False, "computers", False)
            SharesTreeView.TopNode.Expand()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "btnRefresh_Click")
        End Try
    End Sub

    Private Sub OnAddDomainClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddDomainsButton.Click
        Dim objEn As frmEnumeration
        Try
            objEn = New frmEnumeration
            objEn.Text = "Add domain"
            objEn.lblDescription.Text = "The Domain name will be used to retrieve computers present in a domain. Enter domain name and user account to connect to the domain."
            objEn.lblDomainName.Text = "       Domain Name: "
            objEn.lblDomainName.Location = New Point(EvalRestrictionvalue, 64)
            objEn.OperationMode = frmEnumeration.Mode.Create
            ' On OK, connections are reloaded into the grid of the configuration settings form's
            ' default instance. The domain tree is then refilled with "unchecked" images and is
            ' not cleared first.
            If objEn.ShowDialog = Windows.Forms.DialogResult.OK Then
                With frmConfigurationSettings
                    ADConnectionManager.LoadExistingConnection(.PermissionsGrid)
                End With
                NtfsSecurityReports.ReportHelpers.FillTreeWithDomainsEXWithSeperator(SharesTreeView, False, False, "unchecked", False)
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "btnAddDomains_Click")
        End Try
    End Sub

    Private Sub OnTreeMouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles FolderTree.MouseLeave
        Try
            ' Restores the default cursor when the pointer leaves FolderTree, undoing the hand
            ' cursor set in OnTreeMouseMove.
            FolderTree.Cursor = Cursors.Default
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "tvwEnterprise_MouseLeave")
        End Try
    End Sub

    Private Sub OnTreeMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FolderTree.MouseMove
        Try
            ' Reads the second root node; when FolderTree has fewer than two roots, the index
            ' throws, the catch logs it and the cursor stays as it was.
            If FolderTree.Nodes(1).Text = "Add new profile" Then
                FolderTree.Cursor = Cursors.Hand
            Else
                FolderTree.Cursor = Cursors.Default
            End If
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "tvwEnterprise_MouseMove")
        End Try
    End Sub

    ''' <summary>Adds a configured server row under "Configured File Servers" (key = forest name, with a placeholder child for its shares); run through Invoke from other threads.</summary>
    Private Sub AddServerToTreeView(ByVal objDr As DataRow, ByVal Inputtreeview As TreeView)
        Dim prevnode As TreeNode = Inputtreeview.Nodes("Configured File Servers").Nodes.Add("D" & objDr("Forest Name").ToString() & "\" & objDr(0).ToString, objDr(0).ToString, "greencomputers", "greencomputers")
        prevnode.Name = objDr("Forest Name").ToString()
        prevnode.Tag = "Configured Server"
        If Not prevnode.Nodes.ContainsKey("#SHARE#") Then
            prevnode.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
            prevnode.Nodes("#SHARE#").ImageKey = "#SHARE#"
        End If
    End Sub
End Class
End Namespace
