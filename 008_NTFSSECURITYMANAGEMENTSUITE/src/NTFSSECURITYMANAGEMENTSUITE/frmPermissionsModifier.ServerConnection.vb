' Lets the user choose domain computers or name a file server with credentials, record those
' connections, and show the configured servers in a tree. The account radios rebuild
' EnterpriseTree and load the three computer-kind check boxes from ADConnectionManager flags,
' which the check box handlers keep in sync. Clicking a node swaps its image key between
' "unchecked1" and "checked1", and CollectCheckedServers later reads those keys to build the
' server-to-domain list that is saved. A direct connection runs through Updater: the Connect
' button validates input and starts the "MakeConnection" process, and the ProcessStart handler
' runs ConnectToServerWithUpdater. Both save paths rewrite ConnectionDetails.xml and end with
' FillFileServerTree rebuilding FolderTree.
#Region "Imports"

Imports NTFSSECURITYMANAGEMENTSUITE.NTFSSuiteDomainScanner
Imports System.ServiceModel
Imports System.Xml
Imports System.Net
Imports NTFSSECURITYMANAGEMENTSUITE.NTFSSecurityManagementSuiteCommon
Imports Pelvera.NTFSSuite.Ribbon
Imports Pelvera.NTFSManager.Collector.NTFSAPI
Imports Pelvera.Windows.Application.UI
#End Region

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPermissionsModifier
    Inherits System.Windows.Forms.Form

#Region "CONSTANTS, DECLARATIONS"

#End Region

#Region "ActionPane style resize"

#End Region

#Region "UI CONTROLS"

#End Region

#Region "CONNECTION MESSAGE BOX EVENTS"

    ''' <summary>
    ''' Both radios share this handler, so one switch can raise it more than once. Because the tree
    ''' is cleared before it is refilled, a repeated run rebuilds the same tree instead of adding
    ''' duplicate domain nodes.
    ''' </summary>
    Private Sub OnNetBrowserCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UserAccountRadio.CheckedChanged, GroupAccountRadio.CheckedChanged
        Try
            EnterpriseTree.Nodes.Clear()

            ' Group mode disables the computer-kind check boxes and the add-domain button. User
            ' mode enables them and loads them from the stored ADConnectionManager flags, then
            ' sets the enumeration mode.
            If GroupAccountRadio.Checked = True Then
                ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION
                AllowCheckBox.Enabled = False
                DenyCheckBox.Enabled = False
                InheritCheckBox.Enabled = False
                ApplyButton2.Enabled = False
            ElseIf UserAccountRadio.Checked = True Then
                AllowCheckBox.Enabled = True
                DenyCheckBox.Enabled = True
                InheritCheckBox.Enabled = True
                ApplyButton2.Enabled = True
                ' Setting Checked raises the check box handlers below. They write the same values
                ' back, so loading the boxes leaves the flags unchanged.
                InheritCheckBox.Checked = ADConnectionManager.IsADWorkstations
                DenyCheckBox.Checked = ADConnectionManager.IsADServers
                AllowCheckBox.Checked = ADConnectionManager.IsADDomainControllers
                ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration
            End If

            ' TopNode is Nothing if the helper adds no nodes. In that case Expand throws and the
            ' Catch only logs the error.
            NtfsSecurityReports.ReportHelpers.FillTreeWithDomainsEXWithSeperator(EnterpriseTree, False, False, "computers", False)
            EnterpriseTree.TopNode.Expand()
        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "optNetBrowser_CheckedChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Copies AllowCheckBox into IsADDomainControllers. The save-servers handler later writes this
    ''' flag to SQLServerDetails.xml.
    ''' </summary>
    Private Sub OnDomainControllersCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AllowCheckBox.CheckedChanged
        If AllowCheckBox.Checked = True Then
            ADConnectionManager.IsADDomainControllers = True
        Else
            ADConnectionManager.IsADDomainControllers = False
        End If
    End Sub

    ''' <summary>
    ''' Copies DenyCheckBox into IsADServers, which is saved together with the other two
    ''' computer-kind flags.
    ''' </summary>
    Private Sub OnServersCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DenyCheckBox.CheckedChanged
        If DenyCheckBox.Checked = True Then
            ADConnectionManager.IsADServers = True
        Else
            ADConnectionManager.IsADServers = False
        End If
    End Sub

    ''' <summary>
    ''' Copies InheritCheckBox into IsADWorkstations, which is also loaded back into the box when
    ''' user mode is selected.
    ''' </summary>
    Private Sub OnWorkstationsCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InheritCheckBox.CheckedChanged
        If InheritCheckBox.Checked = True Then
            ADConnectionManager.IsADWorkstations = True
        Else
            ADConnectionManager.IsADWorkstations = False
        End If
    End Sub

    ''' <summary>
    ''' When checked, the connection uses the current Windows user. The account and password boxes
    ''' are disabled because ConnectToServerWithUpdater ignores them in that mode and
    ''' ValidateContextDetails skips their checks.
    ''' </summary>
    Private Sub OnUseCurrentUserCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnableCheckBox.CheckedChanged
        If EnableCheckBox.Checked = False Then
            DomainCombo.Enabled = True
            FilterTextBox.Enabled = True
        Else
            DomainCombo.Enabled = False
            FilterTextBox.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Validation runs before the process starts, so its message boxes appear on the form's thread.
    ''' Any exception from validation or from starting the process is discarded without logging.
    ''' </summary>
    Private Sub OnConnectClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyButton.Click
        Try
            If ValidateConnectionInput() = True Then
                Updater.StartProcess(Nothing, "MakeConnection", Nothing)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Switches Updater to marquee progress and then dispatches on the process name. Only
    ''' "MakeConnection" does work here, and it must match the string passed to StartProcess
    ''' exactly.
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
    ''' Making ConnectToServerWithUpdater to the server.
    ''' </summary>
    Public Sub ConnectToServerWithUpdater()
        ' bHasStoredCredentials is never set to True in this method, so both the settings call and
        ' the connection table receive False for it.
        Dim vsServerName As String = String.Empty
        Dim iMode As Integer = 0 '(Connection to a server)
        Dim bIsCurrentUser As Boolean = False
        Dim vsUserName As String = String.Empty
        Dim bHasStoredCredentials As Boolean = False
        Dim vsStatus As String = String.Empty
        Dim bIsCredentials As Boolean = False
        Dim sPassword As String = String.Empty
        Dim strFormatedInfo As String = String.Empty

        Try
            Updater.OnProcessStatusUpdate("Initializing connection...")
            Updater.OnProcessStatusUpdate("Validating...")
            vsServerName = SearchTextBox.Text.Trim()
            ' Current-user mode takes the account name from My.User. Otherwise the typed account
            ' text is used.
            If EnableCheckBox.Checked = True Then
                bIsCurrentUser = True
                vsUserName = My.User.Name
                bIsCredentials = True
            Else
                bIsCurrentUser = False
                vsUserName = DomainCombo.Text.Trim.ToString()
                bIsCredentials = False
            End If

            ' vsStatus changes to "Connected" only after a successful bind. Failure exits before
            ' anything is saved, so a saved row always carries "Connected".
            vsStatus = "Not Connected"
            If bIsCurrentUser = True Then
                ' DefaultNetworkCredentials returns an empty password string, so in current-user
                ' mode sPassword is empty and the empty-password branch below runs.
                sPassword = CredentialCache.DefaultNetworkCredentials.Password
            Else
                sPassword = FilterTextBox.Text.Trim()
            End If
            Updater.OnProcessStatusUpdate("Contacting server:" & Space(1) & vsServerName)
            ' strFormatedInfo is passed to the bind call and later to SaveInConnectionTable. A
            ' False result skips all saving and tree refresh.
            If (ADConnectionManager.MakeBindingForFileServer(vsServerName, vsUserName, sPassword, bIsCurrentUser, Updater.UpdaterUI, strFormatedInfo) = True) Then
                vsStatus = "Connected"
                ' An empty password (current-user mode, since validation rejects an empty typed
                ' password) always adds a profile. A non-empty password updates a profile only if
                ' one already exists for that user. In both cases the server's temp-table entry is
                ' removed.
                If String.IsNullOrEmpty(sPassword) Then
                    ProfileManagment.AddProfile(vsUserName, sPassword)
                    ADConnectionManager.RemoveEntryFromTempTable(vsServerName)
                ElseIf Not String.IsNullOrEmpty(sPassword) Then
                    If ProfileManagment.IsProfileExists(vsUserName) Then
                        ProfileManagment.AddProfile(vsUserName, sPassword)
                        ADConnectionManager.RemoveEntryFromTempTable(vsServerName)
                    End If
                End If
                Updater.OnProcessStatusUpdate("Saving connection details....")

                ' EnsureConnectionSettingsFile returns False only if creating the file throws. The
                ' settings path is built separately here and in the next call, so both must name
                ' the same file.
                If EnsureConnectionSettingsFile(System.IO.Path.Combine(mGlob.CurrentPath1("Settings", True), "ConnectionDetails.xml"), vsServerName, iMode, bIsCurrentUser, vsUserName, bHasStoredCredentials, vsStatus) = True Then
                    ' ConnectionDetails.xml is rewritten only after SaveInConnectionTable reports
                    ' that the row was stored.
                    If (ADConnectionManager.SaveInConnectionTable(Updater.UpdaterUI, vsServerName, strFormatedInfo, iMode, bIsCurrentUser, vsUserName, bHasStoredCredentials, vsStatus, sPassword, False, True) = True) Then
                        NtfsSecurityReports.StartupModule.WriteExistingConnection(System.IO.Path.Combine(mGlob.CurrentPath1("Settings", True), "ConnectionDetails.xml"))
                    End If
                End If
                ' The tree is refreshed after every successful bind, even if the save steps above
                ' returned False.
                FillFileServerTree(FolderTree, False)
            Else
                Exit Sub
            End If
        Catch ex As Exception
            ' Errors are only logged, with no message box, so the user sees only the Updater
            ' status text.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ConnectToServerWithUpdater")
        End Try
    End Sub

    ''' <summary>
    ''' Makes sure the connection settings file exists. A missing file is written from an empty
    ''' DataSet named CONNECTIONPROFILE, so the file holds just that root element.
    ''' </summary>
    Private Function EnsureConnectionSettingsFile(ByVal vsFilePath As String, ByVal vsServerName As String, ByVal iMode As Integer, ByVal bEnumerationMode As Boolean, ByVal vsUserName As String, ByVal bIsCredentials As Boolean, ByVal vsStatus As String) As Boolean
        Dim xmlDocument As DataSet = New DataSet("CONNECTIONPROFILE")
        Dim bCreateConnSettingsFile As Boolean = False
        Try
            ' An existing file is left untouched and still counts as success, so existing
            ' connections are never overwritten here.
            If System.IO.File.Exists(vsFilePath) = False Then
                xmlDocument.WriteXml(vsFilePath)
                bCreateConnSettingsFile = True
            Else
                bCreateConnSettingsFile = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CheckandCreateConnectionSettings")
        Finally
            xmlDocument = Nothing
        End Try
        Return bCreateConnSettingsFile
    End Function

    ''' <summary>
    ''' The server name is checked first, then the credentials. The first failure shows its message
    ''' and returns False, because Exit Function returns the value set just before it.
    ''' </summary>
    Private Function ValidateConnectionInput() As Boolean
        Dim bValidateConnection As Boolean = False
        Try
            If String.IsNullOrEmpty(SearchTextBox.Text.Trim.ToString()) Then
                MessageBox.Show("Enter a server name.", "Pelvera NTFS Security Management Suite.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                bValidateConnection = False
                Exit Function
            Else
                bValidateConnection = True
            End If
            If ValidateContextDetails() = True Then
                bValidateConnection = True
            Else
                bValidateConnection = False
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateConnectionDetails")
        End Try
        Return bValidateConnection
    End Function
    Public Function ValidateContextDetails() As Boolean
        Dim bContextValid As Boolean = False
        Try
            If EnableCheckBox.Checked = False Then
                'If the current option is not checked then
                If String.IsNullOrEmpty(DomainCombo.Text.Trim.ToString()) Then
                    MessageBox.Show("Enter a valid user name in domain\username format.", "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    bContextValid = False
                    Exit Function
                Else
                    ' bContextValid is set True as soon as the name passes, and the password check
                    ' can still reset it.
                    If IsValidAccountName(DomainCombo.Text.Trim.ToString) = True Then
                        bContextValid = True
                        If String.IsNullOrEmpty(FilterTextBox.Text.Trim.ToString()) Then
                            MessageBox.Show("Password field cannot be empty.", "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            bContextValid = False
                            Exit Function
                        Else
                            bContextValid = True
                        End If
                    Else
                        bContextValid = False
                        MessageBox.Show("Enter a valid user name in domain\username format.", "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Function
                    End If
                End If
            Else
                bContextValid = True
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ValidateContextDetails")
        End Try
        Return bContextValid
    End Function

    ''' <summary>
    ''' The ByRef parameter is only read and never reassigned. The tree is cleared or created under
    ''' one root, and each connection table row whose IsServer is True becomes a child node.
    ''' </summary>
    Private Sub FillFileServerTree(ByRef objTreeViewControl As TreeView, Optional ByVal IsRebindLazyListView As Boolean = False)
        Dim ServerNode As New TreeNode
        Dim ServerTree As TreeView = objTreeViewControl
        Try
            'Fill Configured File servers list
            ServerTree.ImageList = My.Forms.MainForm.img16by16
            ' The first call adds a bold root node. Later calls clear its children, so a refresh
            ' does not duplicate server nodes.
            If ServerTree.Nodes.ContainsKey("Configured File Servers") = False Then
                ServerTree.Nodes.Add("Configured File Servers", "Configured Servers", "net", "net")
                ServerTree.Nodes("Configured File Servers").NodeFont = New Font(DefaultFont, FontStyle.Bold)
            Else
                'clear all configured file servers before filling the list.
                ServerTree.Nodes("Configured File Servers").Nodes.Clear()
            End If

            ' get the list of file servers from the existing connection table
            For Each ConfigRow As DataRow In ADConnectionManager.ConnectionTable.Rows
                ' Checking for DBNull first avoids a cast failure when a row has no IsServer
                ' value.
                If (Not IsDBNull(ConfigRow("IsServer"))) AndAlso ConfigRow("IsServer") = True Then
                    'Add file servers into the tree node under the configured servers
                    If ServerTree.InvokeRequired Then
                        ' Invoke runs the node creation on the tree's own thread when the call
                        ' comes from another thread. The body is the same as the direct branch
                        ' below.
                        ServerTree.Invoke(New MethodInvoker(Sub()
                                                                ' Add sets the node key to "D", the forest name, "\"
                                                                ' and the first column. The next line replaces Name
                                                                ' with the forest name, and later key lookups on
                                                                ' this collection match that Name.
                                                                ServerNode = ServerTree.Nodes("Configured File Servers").Nodes.Add("D" & ConfigRow("Forest Name").ToString & "\" & ConfigRow(0).ToString, ConfigRow(0).ToString, "greencomputers", "greencomputers")
                                                                ServerNode.Name = ConfigRow("Forest Name").ToString
                                                                ServerNode.Tag = "Configured Server"
                                                                ' A new node has no children, so the "#SHARE#"
                                                                ' placeholder is always added. It gives the server
                                                                ' node an expand glyph before any shares are loaded.
                                                                If Not ServerNode.Nodes.ContainsKey("#SHARE#") Then
                                                                    ServerNode.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                                                                    ServerNode.Nodes("#SHARE#").ImageKey = "#SHARE#"
                                                                End If
                                                            End Sub))
                    Else
                        'Add file servers into the tree node under the configured servers
                        ServerNode = ServerTree.Nodes("Configured File Servers").Nodes.Add("D" & ConfigRow("Forest Name").ToString & "\" & ConfigRow(0).ToString, ConfigRow(0).ToString, "greencomputers", "greencomputers")
                        ServerNode.Name = ConfigRow("Forest Name").ToString
                        ServerNode.Tag = "Configured Server"
                        If Not ServerNode.Nodes.ContainsKey("#SHARE#") Then
                            ServerNode.Nodes.Add("#SHARE#", "Searching for shares").Tag = "#SHARE#"
                            ServerNode.Nodes("#SHARE#").ImageKey = "#SHARE#"
                        End If
                    End If
                End If
            Next

            ' Nodes(0) is treated as the configured-servers root, which holds when that root is
            ' the tree's first node. With no server rows, a single blue underlined "Click here to
            ' add servers" child is added.
            If ServerTree.Nodes(0).Nodes.Count = 0 Then
                ServerTree.Nodes("Configured File Servers").Nodes.Add("Click here to add servers", "Click here to add servers")
                ServerTree.Nodes("Configured File Servers").Nodes(0).ForeColor = Color.Blue
                ServerTree.Nodes("Configured File Servers").Nodes(0).NodeFont = New Font("Microsoft Sans Serif", 8, FontStyle.Underline)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "FillFileServerIntoTreeview")
        End Try
    End Sub

#End Region

#Region "UI Resize Event Handlers"


    ''' <summary>
    ''' Hides or shows the action pane and keeps _actionPaneVisible in step with it. A pane
    ''' collapsed to width 0 is reopened at 300, and the detail panel always grows by 300 when the
    ''' pane is shown.
    ''' </summary>
    Private Sub OnToggleActionPaneClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tlpShowActionFrame.Click
        Try
            If _actionPaneVisible = True Then
                _actionPaneVisible = False
                fraActionPane.Visible = False
                DetailPanel.Width = ActionToolStrip.Width
            Else
                _actionPaneVisible = True
                fraActionPane.Visible = True
                If (fraActionPane.Width = 0) Then
                    fraActionPane.Width = 300
                End If
                DetailPanel.Width = ActionToolStrip.Width + 300
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "tlpShowActionFrame_Click")
        End Try
    End Sub
#End Region

#Region "NODE NAVIGATION EVENT HANDLERS"
    ''' <summary>
    ''' Saves every checked computer with its domain's credentials. It then persists the enumeration
    ''' mode and computer-kind flags to SQLServerDetails.xml, rewrites the connection file and
    ''' rebuilds the server tree.
    ''' </summary>
    Private Sub OnSaveDomainServersClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BrowseButton.Click
        Dim sSelectedDomainList As Dictionary(Of String, String) = New Dictionary(Of String, String)
        Dim stDomain As String = ""
        Dim strShareName As String = ""
        Dim strStatus As String = ""

        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            CollectCheckedServers(EnterpriseTree, sSelectedDomainList)
            If sSelectedDomainList.Count = 0 Then
                MessageBox.Show("Select atleast one server", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            Else
                For Each serverDomain As KeyValuePair(Of String, String) In sSelectedDomainList
                    ' The two strings filled for the domain are passed to SaveInConnectionTable
                    ' where the connect path passes the user name and the password. Every server
                    ' is saved with mode 0 and status "Connected".
                    ADConnectionManager.GetUserNamePasswordForDomain(serverDomain.Value, stDomain, strShareName)
                    strStatus = "Connected"
                    ADConnectionManager.SaveInConnectionTable(Updater.UpdaterUI, serverDomain.Key, serverDomain.Value, 0, True, stDomain, True, strStatus, strShareName, True, True)

                Next
            End If
            ' The mode is taken again from the radios so the settings file records the current
            ' selection.
            If GroupAccountRadio.Checked = True Then
                ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION
            ElseIf UserAccountRadio.Checked = True Then
                ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration
            End If
            ' Passes the current ADConnectionManager values, including the last-logon filter and
            ' the three computer-kind flags, so the stored settings match the form.
            mGlob.CheckandCreateDatabaseSettings(System.IO.Path.Combine(mGlob.CurrentPath1("Settings", True), "SQLServerDetails.xml"), "MDB", False, "", "", ADConnectionManager.EnumerationMode, False, ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate, "ShowAll", ADConnectionManager.IsADDomainControllers, ADConnectionManager.IsADServers, ADConnectionManager.IsADWorkstations, True)
            NtfsSecurityReports.StartupModule.WriteExistingConnection(System.IO.Path.Combine(mGlob.CurrentPath1("Settings", True), "ConnectionDetails.xml"))
            FillFileServerTree(FolderTree, False)
            System.Windows.Forms.Cursor.Current = Cursors.Default
        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = Cursors.Default
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "btnDomainServer_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Maps the text of each node whose image key is "checked1" to the text of that node's
    ''' grandparent. A checked node less than two levels deep has no grandparent, so the exception
    ''' ends the walk silently.
    ''' </summary>
    Private Sub CollectCheckedServers(ByVal objTreeViewControl As TreeView, ByRef fullServernames As Dictionary(Of String, String))
        Dim bIsChecked As Boolean
        Try
            For Each _currentNode In objTreeViewControl.Nodes
                Dim sTag As String = _currentNode.Tag
                'prepare the column collection based on the tags of the selected nodes
                If _currentNode.ImageKey = "checked1" Then
                    ' Each top-level node is tested here and again in the recursive call, and
                    ' ContainsKey stops the second add. Computers with the same name keep the
                    ' domain found first.
                    If fullServernames.ContainsKey(_currentNode.Text) = False Then
                        fullServernames.Add(_currentNode.Text, _currentNode.Parent.Parent.Text)
                    End If
                    bIsChecked = True
                End If
                CollectCheckedServersRecursive(_currentNode, bIsChecked, fullServernames)
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Depth-first walk with the same "checked1" test, applied to each node and then to all of its
    ''' descendants.
    ''' </summary>
    Private Sub CollectCheckedServersRecursive(ByVal tNodeParam As TreeNode, ByRef bIsChecked As Boolean, ByRef fullServernames As Dictionary(Of String, String))
        Dim sTag As String
        Dim tNode As TreeNode
        sTag = tNodeParam.Tag
        'prepare the column collection based on the tags of the selected nodes
        If tNodeParam.ImageKey = "checked1" Then
            If fullServernames.ContainsKey(tNodeParam.Text) = False Then
                fullServernames.Add(tNodeParam.Text, tNodeParam.Parent.Parent.Text)
            End If
            bIsChecked = True
        End If
        For Each tNode In tNodeParam.Nodes
            CollectCheckedServersRecursive(tNode, bIsChecked, fullServernames)
        Next
    End Sub

    ''' <summary>
    ''' Uses the same hide steps as the toggle, so the next toggle click shows the pane again.
    ''' </summary>
    Private Sub HideActionPane(ByVal sender As Object, ByVal e As System.EventArgs) Handles HelpPictureBox.Click
        _actionPaneVisible = False
        fraActionPane.Visible = False
        DetailPanel.Width = ActionToolStrip.Width
    End Sub

    ''' <summary>
    ''' Runs after a node expands. "net" nodes are skipped. A node whose first child has the "torch"
    ''' image key is filled with computers, each added with the "unchecked1" key.
    ''' </summary>
    Private Sub OnNodeBeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles EnterpriseTree.AfterExpand
        Dim nTemp As TreeNode = e.Node

        If nTemp.ImageKey = "net" Then
            Exit Sub
        Else
            If nTemp.FirstNode.ImageKey = "torch" Then
                My.Forms.MainForm.msg.Text = "Searching servers in '" & nTemp.Text & "' domain..."
                NtfsSecurityReports.ReportHelpers.FillTreeWithComputers(EnterpriseTree, nTemp, False, "unchecked1", "", True)
                ' Pumps pending messages before the status label is cleared.
                System.Windows.Forms.Application.DoEvents()
                My.Forms.MainForm.msg.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' When the helper does not ignore the key, Checked is flipped, a synthetic click toggles the
    ''' image key, and Checked is flipped back. For example, Checked False becomes True, the click
    ''' turns "unchecked1" into "checked1", and Checked returns to False, so only the image key
    ''' changes.
    ''' </summary>
    Private Sub OnTreeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles EnterpriseTree.KeyDown
        Try
            Dim KeyCode As Short = CShort(e.KeyCode)
            _ignoreKeyboardInput = NtfsSecurityReports.ReportHelpers.IgnoreKeyboardInputForNodeSelection(KeyCode)

            If _ignoreKeyboardInput = False Then
                KeyCode = 0
                EnterpriseTree.SelectedNode.Checked = IIf(EnterpriseTree.SelectedNode.Checked = False, True, False)
                OnTreeNodeMouseClick(EnterpriseTree, New TreeNodeMouseClickEventArgs(EnterpriseTree.SelectedNode, MouseButtons.None, 0, 0, 0))
                EnterpriseTree.SelectedNode.Checked = IIf(EnterpriseTree.SelectedNode.Checked = False, True, False)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "tvwShares_KeyDown")
        End Try

    End Sub

    ''' <summary>
    ''' Only nodes with one of the two check image keys change. Domain and separator nodes keep
    ''' their images and so can never be collected as servers.
    ''' </summary>
    Private Sub OnTreeNodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles EnterpriseTree.NodeMouseClick
        Dim tNode As TreeNode = e.Node
        Try
            If tNode.ImageKey = "unchecked1" Then
                tNode.ImageKey = "checked1"
                tNode.SelectedImageKey = "checked1"
            Else
                If tNode.ImageKey = "checked1" Then
                    tNode.ImageKey = "unchecked1"
                    tNode.SelectedImageKey = "unchecked1"
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "tvwShares_NodeMouseClick")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the enumeration form in Create mode. On OK, the saved connections are reloaded into
    ''' frmConfigurationSettings.PermissionsGrid and the domain tree is refilled using "unchecked".
    ''' </summary>
    Private Sub OnAddDomainClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ApplyButton2.Click
        Dim objfrmEnumerate As NTFSSecurityManagementSuiteCommon.frmEnumeration = New NTFSSecurityManagementSuiteCommon.frmEnumeration
        objfrmEnumerate.Text = "Add domain"
        objfrmEnumerate.lblDescription.Text = "The Domain name will be used to retrieve computers present in a domain. " & _
                                              "Enter domain name and user account to connect to the domain."
        objfrmEnumerate.lblDomainName.Text = "       Domain Name: "
        objfrmEnumerate.lblDomainName.Location = New Point(EvalRestrictionvalue, 64)
        objfrmEnumerate.OperationMode = NTFSSecurityManagementSuiteCommon.frmEnumeration.Mode.Create
        If objfrmEnumerate.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ADConnectionManager.LoadExistingConnection(frmConfigurationSettings.PermissionsGrid)
            NtfsSecurityReports.ReportHelpers.FillTreeWithDomainsEXWithSeperator(EnterpriseTree, False, False, "unchecked", False)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the domain tree the same way as the radio handler, but leaves the enumeration mode
    ''' and check boxes unchanged.
    ''' </summary>
    Private Sub OnRefreshClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Refresh.Click
        Try
            EnterpriseTree.Nodes.Clear()
            NtfsSecurityReports.ReportHelpers.FillTreeWithDomainsEXWithSeperator(EnterpriseTree, False, False, "computers", False)
            EnterpriseTree.TopNode.Expand()
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "btnRefresh_Click")
        End Try
    End Sub
#End Region

#Region "Reset Previous Items"

    ''' <summary>
    ''' These are presetings that are to be done before execution of the module resulting in setting the 
    ''' default settings.
    ''' </summary>
    Public Sub ResetPreviousItems(ByRef objUserProfileInfoObject As NTFSSuiteDomainScanner.ShareProfileInfo)
        ' The parameter is ByRef, so passing Nothing gives the caller a new instance. Every field
        ' is then reset to its default.
        Try
            If IsNothing(objUserProfileInfoObject) Then
                objUserProfileInfoObject = New NTFSSuiteDomainScanner.ShareProfileInfo
            End If
            objUserProfileInfoObject.OperationMode = 0
            objUserProfileInfoObject.ProfileName = String.Empty
            objUserProfileInfoObject.ErrorLogFile = mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            objUserProfileInfoObject.AppPath = mGlob.CurrentPath("", False)
            ' For the MS Access back end, DatabasePath is the local "SavedShareProfile.dat" file;
            ' otherwise it is the SQL database name. MDBDatabasePath always points to the local
            ' file.
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                objUserProfileInfoObject.DatabasePath = System.IO.Path.Combine(mGlob.CurrentPath("", False), "SavedShareProfile.dat")
            Else
                objUserProfileInfoObject.DatabasePath = ADConnectionManager.GetSQLDBName()
            End If
            objUserProfileInfoObject.MDBDatabasePath = System.IO.Path.Combine(mGlob.CurrentPath("", False), "SavedShareProfile.dat")
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ResetPreviousItems")
        End Try
    End Sub

#End Region

End Class
End Namespace
