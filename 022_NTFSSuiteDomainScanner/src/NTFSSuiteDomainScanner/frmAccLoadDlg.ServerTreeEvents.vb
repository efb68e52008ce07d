' Handles keyboard and mouse events on the dialog's server tree: it toggles the
' "checked1"/"unchecked1" images on nodes, loads accounts for the server node that was clicked,
' and keeps the OK button in step with the tree. A key press becomes a synthetic node click, so
' both input paths run through HandleNodeMouseClick. For "server" nodes, ServerName,
' ReferenceTreeNode and ISScanProfile are set before objStatusUpdater.StartProcess, and
' HandleProcessStart reads those form fields when the process fires. For "scanserver" nodes, the
' list view is filled directly. The form-level flags KeyboardInputIgnored, _isUpdating and
' _isScanning decide whether a click is acted on at all.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Pelvera.Windows.Application.UI
Imports NTFSSecurityManagementSuiteCommon
Namespace NTFSSuiteDomainScanner
Partial Public Class frmAccLoadDlg
    Inherits System.Windows.Forms.Form

#Region "Status Updater Code for this form"

#End Region

#Region "UserControl Events"
    Private Sub HandleTreeKeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwUserListServers.KeyDown
        Try
            Dim KeyCode As Short = eventArgs.KeyCode
            Dim Shift As Short = eventArgs.KeyData \ &H10000
            ' The result is stored on the form rather than in a local. HandleNodeMouseClick checks
            ' KeyboardInputIgnored first and returns when it is True, so an ignored key also
            ' suppresses later mouse clicks until the next key press resets it.
            KeyboardInputIgnored = mGlob.IgnoreKeyboardInputForNodeSelection(KeyCode)
            If Not KeyboardInputIgnored Then
                KeyCode = 0
                ' The click handler adjusts _checkedNodeCount from the node's Checked value.
                ' Checked is therefore inverted for the length of the synthetic click and restored
                ' right after it, leaving the image key as the only lasting change.
                tvwUserListServers.SelectedNode.Checked = IIf(tvwUserListServers.SelectedNode.Checked = True, False, True)
                ' The event args carry only the selected node. With Option Strict Off, the Nothing
                ' values become the default button and zero coordinates. If no node is selected,
                ' the resulting exception goes to the Catch and is logged.
                HandleNodeMouseClick(tvwUserListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwUserListServers.SelectedNode, Nothing, Nothing, Nothing, Nothing))
                tvwUserListServers.SelectedNode.Checked = IIf(tvwUserListServers.SelectedNode.Checked = True, False, True)
            End If
            Exit Sub
        Catch excep As Exception
            Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, excep.Message, MODULE_NAME, "tvwUserListServers_KeyDown")
        End Try
    End Sub

    Private Sub HandleNodeMouseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwUserListServers.NodeMouseClick
        Dim KeyCode As Short
        Dim objNodeClicked As System.Windows.Forms.TreeNode = eventArgs.Node
        ' With On Error Resume Next, any failing statement is skipped and the handler carries on.
        ' A node with no Parent or a missing child, for example, does not stop the cursor from
        ' being restored at the end.
        On Error Resume Next

        '' Return if Ctrl Key is pressed
        If KeyboardInputIgnored Then Exit Sub
        ' Only nodes showing a check image look at the update and scan flags. If either flag is
        ' set, both are cleared and this single click is ignored, so the next click on such a node
        ' is processed normally.
        If objNodeClicked.ImageKey = "unchecked1" Or objNodeClicked.ImageKey = "checked1" Then
            '' Return if this event is just a result raised by the _NodeCheck Event 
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
        Me.Cursor = Cursors.WaitCursor
        tvwUserListServers.SelectedNode = objNodeClicked
        ' The image key flips between the two check images. A node with any other image key keeps
        ' it, but it still goes through the tag-based loading below.
        If objNodeClicked.ImageKey = "unchecked1" Then
            tvwUserListServers.SelectedNode.ImageKey = "checked1"
            tvwUserListServers.SelectedNode.SelectedImageKey = "checked1"
        ElseIf objNodeClicked.ImageKey = "checked1" Then
            tvwUserListServers.SelectedNode.ImageKey = "unchecked1"
            tvwUserListServers.SelectedNode.SelectedImageKey = "unchecked1"
        End If
        ' A ROOT_SCAN node is traversed only when the click has just made it checked. Unchecking
        ' it does not enumerate anything.
        If objNodeClicked.Tag = ROOT_SCAN And objNodeClicked.ImageKey = "checked1" Then
            TraverseEachServerNodeAndEnumerateUsers(objNodeClicked)
        End If
        ' A server node whose first child is tagged SHARE_TAG has not been loaded yet. The child
        ' keyed SHARE_TAG is removed before loading so the placeholder does not stay next to the
        ' real entries.
        If objNodeClicked.Tag = "server" AndAlso objNodeClicked.FirstNode IsNot Nothing AndAlso objNodeClicked.FirstNode.Tag = SHARE_TAG Then
            If objNodeClicked.Nodes.ContainsKey(SHARE_TAG) Then objNodeClicked.Nodes(SHARE_TAG).Remove()
            If objNodeClicked.Tag = "server" Then

                Dim strObjectName As String
                Dim strDomainName As String
                strObjectName = objNodeClicked.Text
                If Not objNodeClicked.Parent Is Nothing Then
                    ' The domain name comes from the grandparent's text, so the expected layout is
                    ' domain > DC_KEY/WK_KEY/SC_KEY group > server. If the grandparent is missing,
                    ' the domain passed on is an empty string.
                    If objNodeClicked.Parent.Tag = DC_KEY Then
                        If Not objNodeClicked.Parent.Parent Is Nothing Then
                            strDomainName = String.Empty
                            If Not objNodeClicked.Parent.Parent Is Nothing Then strDomainName = objNodeClicked.Parent.Parent.Text
                            ' Collect runs with the configuration data and a log path before the
                            ' background load starts. The three fields assigned next are the only
                            ' way HandleProcessStart learns which node and server to fill. Every
                            ' parent group here, DC_KEY included, starts the "AddAllWKAccounts"
                            ' process.
                            Call Collect(strObjectName, strDomainName, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            ServerName = strObjectName
                            ReferenceTreeNode = objNodeClicked
                            ISScanProfile = False
                            objStatusUpdater.StartProcess(Me, "AddAllWKAccounts", Nothing)
                        Else
                            strDomainName = String.Empty
                            If Not objNodeClicked.Parent.Parent Is Nothing Then strDomainName = objNodeClicked.Parent.Parent.Text
                            Call Collect(strObjectName, strDomainName, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            ServerName = strObjectName
                            ReferenceTreeNode = objNodeClicked
                            ISScanProfile = False
                            objStatusUpdater.StartProcess(Me, "AddAllWKAccounts", Nothing)
                        End If
                    ElseIf objNodeClicked.Parent.Tag = WK_KEY Then
                        strDomainName = String.Empty
                        If Not objNodeClicked.Parent.Parent Is Nothing Then strDomainName = objNodeClicked.Parent.Parent.Text
                        Call Collect(strObjectName, strDomainName, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                        ServerName = strObjectName
                        ReferenceTreeNode = objNodeClicked
                        ISScanProfile = False
                        objStatusUpdater.StartProcess(Me, "AddAllWKAccounts", Nothing)
                    ElseIf objNodeClicked.Parent.Tag = SC_KEY Then
                        strDomainName = String.Empty
                        If Not objNodeClicked.Parent.Parent Is Nothing Then strDomainName = objNodeClicked.Parent.Parent.Text
                        Call Collect(strObjectName, strDomainName, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                        ServerName = strObjectName
                        ReferenceTreeNode = objNodeClicked
                        ISScanProfile = False
                        objStatusUpdater.StartProcess(Me, "AddAllWKAccounts", Nothing)
                    End If
                End If

            End If
            ' DoEvents lets the tree repaint and handle pending messages while the status updater
            ' is working.
            System.Windows.Forms.Application.DoEvents()
        End If

        ' Scan-profile server nodes are loaded synchronously, with ISScanProfile True. Here the
        ' domain name is the direct parent's text, not the grandparent's, so one level less
        ' nesting is expected than for "server" nodes.
        If objNodeClicked.Tag = "scanserver" Then
            If objNodeClicked.Nodes.ContainsKey(USER_TAG) Then objNodeClicked.Nodes(USER_TAG).Remove()
            If objNodeClicked.Tag = "scanserver" Then
                Dim strObjectName2 As String
                Dim strDomainName As String
                strObjectName2 = objNodeClicked.Text
                If Not objNodeClicked.Parent Is Nothing Then
                    If objNodeClicked.Parent.Tag = DC_KEY Then
                        If Not objNodeClicked.Parent Is Nothing Then
                            strDomainName = objNodeClicked.Parent.Text
                            ServerName = strObjectName2
                            Call Collect(strObjectName2, strDomainName, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            ReferenceTreeNode = objNodeClicked
                            ISScanProfile = True
                            ' A node under DC_KEY gets the domain-controller account list. Every
                            ' other parent uses the workstation list. The database argument is the
                            ' enumeration file path when the back end is Microsoft Access, and the
                            ' SQL database name otherwise.
                            AddDCAllAccountsListToListView(objNodeClicked, strObjectName2, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName)), True)
                        Else
                            strDomainName = String.Empty
                            If Not objNodeClicked.Parent Is Nothing Then strDomainName = objNodeClicked.Parent.Text
                            Call Collect(strObjectName2, strDomainName, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            ServerName = strObjectName2
                            ReferenceTreeNode = objNodeClicked
                            ISScanProfile = True
                            AddAllWksAccountsListToListView(objNodeClicked, strObjectName2, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName)), True)
                        End If
                    ElseIf objNodeClicked.Parent.Tag = WK_KEY Then
                        strDomainName = String.Empty
                        If Not objNodeClicked.Parent Is Nothing Then strDomainName = objNodeClicked.Parent.Text
                        Call Collect(strObjectName2, strDomainName, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                        ServerName = strObjectName2
                        ReferenceTreeNode = objNodeClicked
                        ISScanProfile = True
                        AddAllWksAccountsListToListView(objNodeClicked, strObjectName2, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName)), True)
                    Else
                        strDomainName = String.Empty
                        If Not objNodeClicked.Parent Is Nothing Then strDomainName = objNodeClicked.Parent.Text
                        Call Collect(strObjectName2, strDomainName, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                        ServerName = strObjectName2
                        ReferenceTreeNode = objNodeClicked
                        ISScanProfile = True
                        AddAllWksAccountsListToListView(objNodeClicked, strObjectName2, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName)), True)
                    End If
                End If
            End If
            If objNodeClicked.Tag = ROOT_SCAN Then TraverseEachServerNodeAndEnumerateUsers(objNodeClicked)
            System.Windows.Forms.Application.DoEvents()
        End If
        ' OK is enabled only while some node anywhere in the tree is checked and has one of the
        ' qualifying tags tested in HasCheckedServerNodes.
        cmdOK.Enabled = HasCheckedServerNodes(tvwUserListServers)
        ' A leaf node changes the count by exactly one. For example, checking a leaf when
        ' _checkedNodeCount is 3 makes it 4, and unchecking it goes back to 3.
        ' SetParentNodeChkImage receives the leaf itself.
        If objNodeClicked.GetNodeCount(False) = 0 Then
            SetParentNodeChkImage(objNodeClicked)
            If objNodeClicked.Checked = True Then
                _checkedNodeCount = _checkedNodeCount + 1
            Else
                _checkedNodeCount = _checkedNodeCount - 1
            End If
        Else
            Dim objChildNode As System.Windows.Forms.TreeNode
            Dim objChildNode2 As System.Windows.Forms.TreeNode
            ' The server's new check image is copied to its direct children only. Grandchildren
            ' keep their images.
            If objNodeClicked.Tag = "server" Or objNodeClicked.Tag = "scanserver" Then
                If objNodeClicked.ImageKey = "checked1" Then
                    For Each objChildNode In objNodeClicked.Nodes
                        If objChildNode.ImageKey = "unchecked1" Then objChildNode.ImageKey = "checked1"
                    Next objChildNode
                ElseIf objNodeClicked.ImageKey = "unchecked1" Then
                    For Each objChildNode2 In objNodeClicked.Nodes
                        If objChildNode2.ImageKey = "checked1" Then objChildNode2.ImageKey = "unchecked1"
                    Next objChildNode2
                End If
            End If
            If objNodeClicked.Parent IsNot Nothing Then SetParentNodeChkImage(objNodeClicked)
            If objNodeClicked.Checked = True Then
                _checkedNodeCount = _checkedNodeCount + KeyCode
            Else
                _checkedNodeCount = _checkedNodeCount - KeyCode
            End If
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Walks the top-level nodes depth-first and returns True at the first node that has the
    ''' "checked1" image and a qualifying tag. A qualifying tag is "server", "scanserver",
    ''' ROOT_SCAN, "scanuserserver", "UserList", or any tag starting with the "*$^&amp;@" prefix.
    ''' With no top-level nodes, the result stays False.
    ''' </summary>
    Private Function HasCheckedServerNodes(ByRef objTreeView As TreeView) As Boolean
        Dim objNode As TreeNode
        Dim strTag As String
        For Each objNode In objTreeView.Nodes
            strTag = objNode.Tag
            If objNode.ImageKey = "checked1" Then
                If objNode.Tag = "server" Or objNode.Tag = "scanserver" Or objNode.Tag = ROOT_SCAN Or objNode.Tag = "scanuserserver" Or objNode.Tag = "UserList" Or strTag.StartsWith("*$^&@") Then
                    HasCheckedServerNodes = True
                    Exit For
                End If
            End If
            ' The recursive scan tests this top-level node again and then its whole subtree. The
            ' function's own return value is passed ByRef so the recursion can set it directly.
            ScanNodesForCheckedServer(objNode, HasCheckedServerNodes)
            If HasCheckedServerNodes = True Then
                Exit For
            End If
        Next objNode
    End Function

    ''' <summary>
    ''' Shares a single ByRef flag across the whole recursion. Once any call sets it to True, each
    ''' caller up the chain stops iterating its remaining children.
    ''' </summary>
    Private Sub ScanNodesForCheckedServer(ByVal objNode As System.Windows.Forms.TreeNode, ByRef blnStatus As Boolean)
        Dim objChildNode As System.Windows.Forms.TreeNode
        Dim strTag As String
        ' Tag is read into a String through late binding because Option Strict is Off. The string
        ' is used only for the prefix test.
        strTag = objNode.Tag
        If objNode.ImageKey = "checked1" Then
            If objNode.Tag = "server" Or objNode.Tag = "scanserver" Or objNode.Tag = ROOT_SCAN Or objNode.Tag = "scanuserserver" Or objNode.Tag = "UserList" Or strTag.StartsWith("*$^&@") Then
                blnStatus = True
                Exit Sub
            End If
        End If
        For Each objChildNode In objNode.Nodes
            ScanNodesForCheckedServer(objChildNode, blnStatus)
            If blnStatus = True Then
                Exit Sub
            End If
        Next objChildNode
    End Sub

    Public Sub ProcessManualUserServerInput(ByVal strServerName As String, ByVal blnIsRefresh As Boolean, ByVal ReferenceNode As TreeNode)
        Dim str As String
        str = Replace("Report255", "Report", "")
        Dim intNoOfSpace As Short = CShort(str)
        If intNoOfSpace > 220 Then
            Dim arr As New List(Of String)
            If Not arr.Contains(strServerName) Then
                arr.Add(strServerName)
            End If
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End If
    End Sub

    Public Sub AddAllItems()
        Try

        Catch excep As Exception
            Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddAllItems")
        End Try
    End Sub


    ''' <summary>
    ''' Runs when objStatusUpdater starts a named process. Cancelling is turned off and a marquee
    ''' bar is shown because the loads report no progress. The process name decides which list to
    ''' fill, using the ServerName, ReferenceTreeNode and ISScanProfile values that the click
    ''' handler stored before calling StartProcess. An unknown name does nothing.
    ''' </summary>
    Private Sub HandleProcessStart(ByVal sender As Object, ByVal e As ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        objStatusUpdater.CanCancel = False
        objStatusUpdater.MarqueeStyle = True
        Try
            Select Case e.ProcessName
                Case "AddItems"
                    AddAllItems()
                Case "AddAllDCAccounts"
                    ' The database source is chosen here in the same way as in the click handler:
                    ' an enumeration file path for an Access back end, and the SQL database name
                    ' otherwise.
                    AddDCAllAccountsListToListView(ReferenceTreeNode, ServerName, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName)), ISScanProfile)
                Case "AddAllWKAccounts"
                    AddAllWksAccountsListToListView(ReferenceTreeNode, ServerName, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName)), ISScanProfile)
            End Select
        Catch excep As Exception
            Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "objStatusUpdater_ProcessStart")
        End Try

    End Sub
    ''' <summary>
    ''' Copies into lvwTo each item of lvwFrom whose text ListItemPresent does not find there. This
    ''' means a text already present, or repeated in the source, is added only once. Each copy keeps
    ''' the source's second column text and tag.
    ''' </summary>
    Private Sub MergeListViewItems(ByRef lvwFrom As System.Windows.Forms.ListView, ByRef lvwTo As System.Windows.Forms.ListView)
        Dim lvItem As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem
        Dim strServerData As String
        Dim strTagData As String
        strServerData = String.Empty
        strTagData = String.Empty
        Try
            For Each lvFromItem As ListViewItem In lvwFrom.Items
                If ListItemPresent(lvwTo, lvFromItem.Text) = False Then
                    ' The new item uses the text as both its key and its display text, with no
                    ' image key. A freshly added ListViewItem has only one sub-item, the item text
                    ' itself, so the Else branch below normally runs.
                    lvItem = lvwTo.Items.Add(lvFromItem.Text, lvFromItem.Text, "")
                    If lvItem.SubItems.Count > 2 Then
                        strServerData = lvFromItem.SubItems(1).Text
                        strTagData = lvFromItem.SubItems(1).Tag
                        lvItem.SubItems(0).Text = strServerData
                        lvItem.SubItems(0).Tag = strTagData
                    Else
                        Dim lvSubItem As New ListViewItem.ListViewSubItem
                        strServerData = lvFromItem.SubItems(1).Text
                        lvSubItem.Text = strServerData
                        lvSubItem.Tag = lvFromItem.SubItems(1).Tag
                        ' The copied column goes in at index 1, right after the item's own text,
                        ' to match the source layout. If a source item has fewer than two
                        ' sub-items, reading SubItems(1) throws, the merge stops there, and the
                        ' error is logged under the label "AllSelectedEnumAccounts".
                        lvItem.SubItems.Insert(1, lvSubItem)
                    End If
                End If
            Next
        Catch excep As Exception
            Call NTFSSecurityManagementSuiteCommon.mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AllSelectedEnumAccounts")
        End Try
    End Sub


#End Region

End Class
End Namespace
