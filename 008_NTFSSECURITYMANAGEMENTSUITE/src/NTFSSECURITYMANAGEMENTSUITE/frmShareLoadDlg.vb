' A selection dialog that lists domains and their computers, or scan profile computers, in a tree,
' loads each server's shares as child nodes, and reports through DialogResult whether the user
' confirmed a selection. Selection state is held in each node's ImageKey ("checked1" or
' "unchecked1"), and the node's Tag tells the kind of node apart: server, scanserver, the
' "#SHARE#" and "#USER_NAME#" placeholders, and the share or account entries whose tags start with
' "*$^&@". Expanding or clicking a server removes its placeholder and calls
' ProcessManualUserServerInput, which can enumerate shares into the Enumerator database and then
' reads them back through LoadSharestoTreeview and GetDomainNameandCredentials. The same calls
' store a SharedFolderInfo per share in colSharedFoldersInfo. The account loaders run from the
' status updater's ProcessStart event and add nodes through Invoke with the AddNodeToTree
' delegate.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmShareLoadDlg

    ''' <summary>
    ''' Passed as the module argument of every WriteToLog call in this class, so that logged errors
    ''' can be traced to this dialog.
    ''' </summary>
    Public Const MODULE_NAME = "frmShareLoadDlg"

    Dim strSelectedOption As String = String.Empty
    ''' <summary>
    ''' While True, NodeMouseClick returns at once and ignores the click; AfterExpand clears it just
    ''' before it replays a click on a domain node.
    ''' </summary>
    Dim blnLoadTree As Boolean 'flag
    ''' <summary>
    ''' Running tally kept by NodeMouseClick: a leaf node adds one when its Checked property is True
    ''' and subtracts one when it is False.
    ''' </summary>
    Private NCount As Short
    ''' <summary>
    ''' Created on first use by ProcessManualUserServerInput or LoadSharestoTreeview.
    ''' GetDomainNameandCredentials adds one SharedFolderInfo for each new share node, keyed by the
    ''' lowercased share path.
    ''' </summary>
    Public colSharedFoldersInfo As Collection ' to get the folder path and depth while expanding to a level
    ''' <summary>
    ''' Short-lived holder that GetDomainNameandCredentials fills and then clears for each share it
    ''' adds.
    ''' </summary>
    Dim objSharedFolder As SharedFolderInfo

    ''' <summary>
    ''' Both texts are compared with HostOptionCombo.Text to choose the tree source, so they must
    ''' match the combo items exactly; any other text leaves the tree empty.
    ''' </summary>
    Public Const SERVER_PROFILE As String = "Load Shares from Server"
    Public Const SCAN_PROFILE_SERVERS As String = "Load Shares from a Scan Profile (Computers)"

    ''' <summary>
    ''' Declared WithEvents so that objStatusUpdater_ProcessStart receives its ProcessStart event,
    ''' which starts the account loaders.
    ''' </summary>
    Private WithEvents objStatusUpdater As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(True)

    ''' <summary>
    ''' The two account loaders check this before each record and stop reading as soon as it is
    ''' True.
    ''' </summary>
    Dim blnEnumerationAbort As Boolean = False ' To abort user cancelation
    ''' <summary>
    ''' Parent node under which the account loaders add entries; ProcessStart passes it through the
    ''' ReferenceTreeNode property.
    ''' </summary>
    Private objReferenceNode As New TreeNode
    ''' <summary>
    ''' Backing store for the ServerName property. The account queries put "\\" in front of it, so
    ''' it is expected without leading backslashes.
    ''' </summary>
    Dim strPrincipalActiveDirectory As String = String.Empty

    ''' <summary>
    ''' Server whose accounts are loaded. For example, "FS01" is matched against the ServerName
    ''' column value "\\FS01".
    ''' </summary>
    Public Property ServerName() As String
        Get
            Return strPrincipalActiveDirectory
        End Get
        Set(ByVal value As String)
            strPrincipalActiveDirectory = value
        End Set
    End Property
    Public Property ReferenceTreeNode() As TreeNode
        Get
            Return objReferenceNode
        End Get
        Set(ByVal value As TreeNode)
            objReferenceNode = value
        End Set
    End Property

    Public Property SelectedOption() As String
        Get
            Return strSelectedOption
        End Get
        Set(ByVal value As String)
            strSelectedOption = value
        End Set
    End Property


    ''' <summary>
    ''' The dialog closes with OK only if CheckForServerDomainNodeIsSeleted finds a checked server,
    ''' scan server or account/share node; otherwise it stays open and shows a message.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        If CheckForServerDomainNodeIsSeleted() = True Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            MessageBox.Show("Select at least one user/group account.", "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    'Fill the treeview with respective computers.
    Private Sub frmShareLoadDlg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The combo text is set before the AddToolStrip test so that the test and the tree source
        ' agree on the server option.
        Try
            'Set the combobox text to the SERVER_PROFILE
            HostOptionCombo.Text = SERVER_PROFILE
            ' Adding domains is offered only in Active Directory mode and with the server option
            ' chosen.
            If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration And HostOptionCombo.Text = SERVER_PROFILE Then
                AddToolStrip.Enabled = True
            Else
                AddToolStrip.Enabled = False
            End If
            ' Cleared first so that reloading does not append a second copy of the domain nodes.
            tvwUserListServers.Nodes.Clear()
            ' load activedirectory and populates domain names
            Call FillTreeWithDomainsEX(tvwUserListServers, False, False, "computers", False)
            'Enable button when at least one domain present
            OkButton.Enabled = CheckForServerDomainNodeIsSeleted()

        Catch ex As Exception
            ' On failure the error is logged and the dialog stays open with whatever part of the
            ' tree was already loaded.
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmShareLoadDlg_Load")
        End Try
    End Sub

    ' this subroutine will do the functionality of expanding the respective node and collect the shares of the selected node
    Private Sub tvwUserListServers_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwUserListServers.AfterExpand
        Dim strServerName As String
        Dim CurNode As TreeNode = e.Node
        ' Nodes shown with the "net" image are skipped entirely on expand.
        If CurNode.ImageKey = "net" Then Exit Sub
        ' A first child with the "torch" image marks a domain whose computers have not been
        ' fetched yet; FillTreeWithComputersEXForShares fills them in under this node.
        If CurNode.FirstNode.ImageKey = "torch" Then
            My.Forms.MainForm.msg.Text = "Searching servers in '" + CurNode.Text + "' domain..."
            Call FillTreeWithComputersEXForShares(tvwUserListServers, CurNode, False, "unchecked", "", True, False, False)
            ' DoEvents lets the status text repaint while the search runs, before the text is
            ' cleared again.
            System.Windows.Forms.Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""
            ' The condition comes down to CurNode.Checked. When the domain was checked before its
            ' computers were loaded, Checked is flipped and the click handler is replayed, so the
            ' new children get their images from the parent.
            If CurNode.Checked AndAlso (CurNode.Checked Or Not CurNode.Checked) Then
                blnLoadTree = False
                CurNode.Checked = IIf(CurNode.Checked = True, False, True)
                tvwUserListServers_NodeMouseClick(tvwUserListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(CurNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
            End If
        End If


        ' A server whose first child is still the "#SHARE#" placeholder has not loaded its shares;
        ' the placeholder is removed so that only real share nodes remain.
        If CurNode.Tag = "server" And CurNode.FirstNode.Tag = "#SHARE#" Then
            If CurNode.Nodes.ContainsKey("#SHARE#") Then
                CurNode.Nodes("#SHARE#").Remove()
            End If
            My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" + CurNode.Text + "' ..."
            If (CurNode.Tag = "server") Then
                strServerName = CurNode.Text
                CurNode.Expand()
                ' Refresh is True, so CollectShareFoldersWithDictionary always enumerates without
                ' testing the database first. Only the bare node text is passed, so the credential
                ' lookup gets an empty domain.
                Call ProcessManualUserServerInput(strServerName, True, CurNode) ' Use New Function to get all top level Shared Folders
            End If
            System.Windows.Forms.Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""
        End If


        ' Scan profile servers carry a "#USER_NAME#" placeholder instead. No first-child test
        ' guards this block, so every expand enumerates again; share nodes that already exist are
        ' skipped by key in GetDomainNameandCredentials.
        If CurNode.Tag = "scanserver" Then ' since the scan profile does not loads the user workstations
            If CurNode.Nodes.ContainsKey("#USER_NAME#") Then
                CurNode.Nodes("#USER_NAME#").Remove()
            End If
            My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" + CurNode.Text + "' ..."

            If (CurNode.Tag = "scanserver") Then
                CurNode.Expand()
                strServerName = CurNode.Text
                Call ProcessManualUserServerInput(strServerName, True, CurNode) ' Use New Function to get all top level Shared Folders
            End If
            System.Windows.Forms.Application.DoEvents()
            My.Forms.MainForm.msg.Text = ""
        End If


    End Sub

    ' If checked image setup the image
    Private Sub tvwUserListServers_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwUserListServers.NodeMouseClick
        Dim intiNumSelectItemsinServerPath As Short
        Dim CurNode As TreeNode = e.Node

        ' blnLoadTree = flag this flag is used over our whole code.
        ' to indicate if we are checking user load is in progress 
        'This module of code modifies the image when the image is changed

        On Error Resume Next

        ' Together with On Error Resume Next above, this returns early while blnLoadTree is set;
        ' errors further down are suppressed and execution goes on with the following statement.
        If blnLoadTree Then Exit Sub

        ' The node is selected first so that the image swap below, which goes through
        ' SelectedNode, applies to the clicked node.
        tvwUserListServers.SelectedNode = CurNode
        ' The image pair stands in for a checkbox: "unchecked1" and "checked1" swap on each click,
        ' and other images such as domain icons stay as they are.
        ' CheckForServerDomainNodeIsSeleted reads these keys, not the Checked property.
        If CurNode.ImageKey = "unchecked1" Then
            tvwUserListServers.SelectedNode.ImageKey = "checked1"
            tvwUserListServers.SelectedNode.SelectedImageKey = "checked1"
        ElseIf CurNode.ImageKey = "checked1" Then
            tvwUserListServers.SelectedNode.ImageKey = "unchecked1"
            tvwUserListServers.SelectedNode.SelectedImageKey = "unchecked1"
        End If

        ' Shares load on a click only for server nodes, or for scan profile servers that have just
        ' become checked.
        If CurNode.Tag = "server" Or (CurNode.Tag = "scanserver" And CurNode.ImageKey = "checked1") Then

            ' First load for an Active Directory server: both placeholders are removed and refresh
            ' is False, so enumeration runs only when the database has no share status for this
            ' server.
            If CurNode.Tag = "server" And CurNode.FirstNode.Tag = "#SHARE#" Then
                If CurNode.Nodes.ContainsKey("#SHARE#") Then
                    CurNode.Nodes("#SHARE#").Remove()
                End If
                If CurNode.Nodes.ContainsKey("#USER_NAME#") Then
                    CurNode.Nodes("#USER_NAME#").Remove()
                End If
                My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" + CurNode.Text + "' ..."
                ' The server node sits two levels below its domain. For example, grandparent
                ' "CORP" and node "FS01" give "CORP\FS01". CollectShareFoldersWithDictionary
                ' splits this back into server "FS01" and domain "CORP" for the credential lookup.
                ProcessManualUserServerInput(CurNode.Parent.Parent.Text + "\" + CurNode.Text, False, CurNode) ' Use New Function to get all top level Shared Folders
                System.Windows.Forms.Application.DoEvents()
                My.Forms.MainForm.msg.Text = ""
                CurNode.Expand()
            End If


            ' In the scan profile tree the server sits directly under its domain node, so the
            ' parent's text supplies the domain part of the name.
            If CurNode.Tag = "scanserver" And CurNode.FirstNode.Tag = "#USER_NAME#" Then ' since the scan profile does not loads the user workstations
                If CurNode.Nodes.ContainsKey("#SHARE#") Then
                    CurNode.Nodes("#SHARE#").Remove()
                End If
                If CurNode.Nodes.ContainsKey("#USER_NAME#") Then
                    CurNode.Nodes("#USER_NAME#").Remove()
                End If
                My.Forms.MainForm.msg.Text = "Searching shares inWorkstations '" + CurNode.Text + "' ..."
                ProcessManualUserServerInput(CurNode.Parent.Text + "\" + CurNode.Text, False, CurNode) ' Use New Function to get all top level Shared Folders
                System.Windows.Forms.Application.DoEvents()
                My.Forms.MainForm.msg.Text = ""
                CurNode.Expand()
            End If
        End If

        ' Re-evaluated after every click, so OK follows the current set of checked nodes.
        OkButton.Enabled = CheckForServerDomainNodeIsSeleted()


        ' Leaf nodes update their parent's image and the NCount tally, then exit before the child
        ' propagation below.
        If CurNode.GetNodeCount(False) = 0 Then
            SetParentNodeChkImage(CurNode)
            If CurNode.Checked = True Then
                NCount = NCount + 1
            Else
                NCount = NCount - 1
            End If
            Exit Sub
        Else
            ' For server nodes the new state is pushed down one level only: checking marks each
            ' unchecked direct child checked, and unchecking clears each checked one.
            ' Grandchildren keep their images.
            If CurNode.Tag = "server" Or CurNode.Tag = "scanserver" Then
                If CurNode.ImageKey = "checked1" Then
                    Dim dumNode As TreeNode
                    If CurNode.Nodes.Count > 0 Then
                        For Each dumNode In CurNode.Nodes
                            If dumNode.ImageKey = "unchecked1" Then dumNode.ImageKey = "checked1"
                        Next
                    End If

                ElseIf CurNode.ImageKey = "unchecked1" Then
                    Dim dumNode As TreeNode
                    If CurNode.Nodes.Count > 0 Then
                        For Each dumNode In CurNode.Nodes
                            If (dumNode.ImageKey = "checked1") Then dumNode.ImageKey = "unchecked1"
                        Next
                    End If
                End If


            End If
        End If
        'set the image of the parent node. it is used to show the images properly
        If CurNode.Parent IsNot Nothing Then SetParentNodeChkImage(CurNode)
        If CurNode.Checked = True Then
            NCount = NCount + intiNumSelectItemsinServerPath
        Else
            NCount = NCount - intiNumSelectItemsinServerPath
        End If
    End Sub

    ' This function will check at least one or entry is checked then only allow the user to load the report
    Private Function CheckForServerDomainNodeIsSeleted() As Boolean
        ' Depth-first search that uses the function name as its result, which starts False. A node
        ' qualifies when its image is "checked1" and its tag is server, scanserver, scanuserserver
        ' or starts with the "*$^&@" prefix used for share and account entries. The search stops
        ' at the first match.
        For Each CurNode As System.Windows.Forms.TreeNode In tvwUserListServers.Nodes
            Dim NodeTag As String = CStr(CurNode.Tag())
            If CurNode.ImageKey = "checked1" AndAlso (CurNode.Tag = "server" Or CurNode.Tag = "scanserver" Or CurNode.Tag = "scanuserserver" Or NodeTag.StartsWith("*$^&@")) Then
                CheckForServerDomainNodeIsSeleted = True
                Exit For
            Else
                ' Call for child elements 
                Call InnerRecurse(CurNode, CheckForServerDomainNodeIsSeleted)
                If CheckForServerDomainNodeIsSeleted = True Then
                    Exit For
                End If
            End If

        Next
        Return CheckForServerDomainNodeIsSeleted
    End Function

    ''' <summary>
    ''' Applies the same test as its caller to this node, then to each subtree in order. The ByRef
    ''' flag carries a hit back up, so every level stops as soon as one is found.
    ''' </summary>
    Private Sub InnerRecurse(ByVal aNode As System.Windows.Forms.TreeNode, ByRef blnCheck As Boolean)
        Dim CurSubNode As System.Windows.Forms.TreeNode

        Dim NodeTag As String = CStr(aNode.Tag())
        If aNode.ImageKey = "checked1" AndAlso (aNode.Tag = "server" Or aNode.Tag = "scanserver" Or aNode.Tag = "scanuserserver" Or NodeTag.StartsWith("*$^&@")) Then
            blnCheck = True
            Exit Sub
        End If
        For Each CurSubNode In aNode.Nodes
            Call InnerRecurse(CurSubNode, blnCheck)
            If blnCheck = True Then
                Exit Sub
            End If
        Next
    End Sub


    ''' <summary>
    ''' Points the shared data handler at the user/group enumeration tab and gives the Enumerator
    ''' the data handler, connection manager and this window's handle. It then makes sure the
    ''' Enumerator tables exist for the backend and collects accounts with the domain's stored
    ''' credentials.
    ''' </summary>
    Private Sub CollectAllUserAndGroupAccounts(ByVal strServerName As String, ByVal strDomainName As String, ByVal blnIsDatabaseEnumeration As Boolean)
        Dim objUserLookUp As NTFSChangeAuditorAnalyser.Enumerator

        Try
            GObj_DataHandler.GStr_Resource = "Reports"
            GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
            objUserLookUp = New NTFSChangeAuditorAnalyser.Enumerator
            'Passing the data handler object
            objUserLookUp.GObj_DataHandler = GObj_DataHandler
            'Passing the connection manager object
            objUserLookUp.ConnectionMGRObject = gobjConnectionMGR
            objUserLookUp.PermissionsReportFolderNameWindowHandle = Me.Handle.ToInt32

            'Checking the availability of current table(i.e tblStatus)
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then ' Access database operation
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then ' SQL Database operation

                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            Dim strUserName As String = String.Empty
            Dim strPassword As String = String.Empty

            ADConnectionManager.GetUserNamePasswordForDomain(strDomainName, strUserName, strPassword)
            objUserLookUp.CollectUsersAndGroups(strServerName, strDomainName, strUserName, strPassword, blnIsDatabaseEnumeration)

            objUserLookUp = Nothing
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectAllUserAndGroupAccounts")
        End Try
    End Sub

    Public Sub AddAllItems()
        Try
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddAllItems")
        End Try

    End Sub

    ''' <summary>
    ''' Dispatches on the process name. The two account loaders receive the reference node, the
    ''' server name and a database name chosen by backend: the Access database name or the single
    ''' SQL database name. Cancelling is turned off and the progress bar shows a marquee while they
    ''' run.
    ''' </summary>
    Private Sub objStatusUpdater_ProcessStart(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        objStatusUpdater.CanCancel = False
        objStatusUpdater.MarqueeStyle = True
        Try
            Dim strProcessName As String
            strProcessName = e.ProcessName
            If strProcessName = "AddItems" Then
                AddAllItems()
            ElseIf strProcessName = "AddAllDCAccounts" Then
                AddDCAllAccountsListToListView(ReferenceTreeNode, ServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")))
            ElseIf strProcessName = "AddAllWKAccounts" Then
                AddAllWksAccountsListToListView(ReferenceTreeNode, ServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")))
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "objStatusUpdater_ProcessStart")
        End Try
    End Sub

    ''' <summary>
    ''' Copies into tmpListView each account whose text it does not yet hold. A new item created
    ''' from text alone has a single subitem, so the Else branch runs and inserts the account type,
    ''' with its tag, as column 1.
    ''' </summary>
    Private Sub AllSelectedEnumAccounts(ByRef lvuserList As ListView, ByRef tmpListView As ListView)
        Dim lvNewItem As New ListViewItem
        Dim TmpAccountType As String = String.Empty
        Dim tmpAccountName As String = String.Empty
        Try
            For Each lvitem As ListViewItem In lvuserList.Items
                If ListItemPresent(tmpListView, lvitem.Text) = False Then
                    'Adding two items in to the listview 
                    ' first one with Accountname and accounttype
                    ' Second one with Account name and display name
                    lvNewItem = tmpListView.Items.Add(lvitem.Text, lvitem.Text, "")

                    If lvNewItem.SubItems.Count > 2 Then
                        TmpAccountType = lvitem.SubItems(1).Text
                        tmpAccountName = CStr(lvitem.SubItems(1).Tag)
                        lvNewItem.SubItems(0).Text = TmpAccountType
                        lvNewItem.SubItems(0).Tag = tmpAccountName
                    Else
                        Dim lvNewSubItem As New ListViewItem.ListViewSubItem
                        TmpAccountType = lvitem.SubItems(1).Text
                        lvNewSubItem.Text = TmpAccountType
                        lvNewSubItem.Tag = lvitem.SubItems(1).Tag
                        lvNewItem.SubItems.Insert(1, lvNewSubItem)
                    End If
                End If
            Next lvitem
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AllSelectedEnumAccounts")
        End Try
    End Sub
    'Loading accounts From tblDCAllAccounts
    Sub AddDCAllAccountsListToListView(ByVal ReferenceNode As TreeNode, ByRef strServerName As String, ByRef strDBName As String)
        ' Errors are suppressed, so a failed open or a bad field read skips ahead instead of
        ' stopping the load.
        On Error Resume Next
        Dim strQuery As String = String.Empty
        Dim dao1RecordSet As Object
        Dim dao1Connection As Object
        dao1Connection = Nothing
        dao1RecordSet = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' The SQL table name is the GetSQLTablesName prefix plus
            ' "EnumerationtblDCAllAccounts", qualified with the database and the dbo schema so
            ' that it does not depend on the connection's default database.
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & "EnumerationtblDCAllAccounts] where [ServerName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            dao1Connection = CreateObject("ADODB.Connection")
            dao1RecordSet = CreateObject("ADODB.Recordset")
            If ReportHelpers.OpenConnection(dao1Connection, strDBName) Then
                If ReportHelpers.OpenRecordSet(dao1RecordSet, strQuery, dao1Connection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockBatchOptimistic) Then
                    Do While Not dao1RecordSet.EOF
                        If blnEnumerationAbort Then
                            Exit Do
                        End If
                        'To Implement the cancel Enumeration
                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " & dao1RecordSet("Account Name").value.ToString)
                        ' AddressOf AddItem binds to the shared three-argument overload, the one
                        ' that matches AddNodeToTree. Invoke runs it on the form's thread and
                        ' waits for it, so tree nodes are added in record order.
                        Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, dao1RecordSet("Account Name").value.ToString, dao1RecordSet("Account Type").value.ToString)

                        dao1RecordSet.MoveNext()
                    Loop
                End If
            End If
            ' On the Access path the connection is closed even when the recordset could not be
            ' opened. On the SQL path it is closed only after a successful open.
            ReportHelpers.CloseConnection(dao1Connection)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.OpenDBConnectionEx(dao1Connection, strDBName) Then
                If mGlob.OpenRecordsetEx(dao1Connection, dao1RecordSet, strQuery) Then
                    Do While Not dao1RecordSet.EOF
                        If blnEnumerationAbort Then
                            Exit Do
                        End If
                        'To Implement the cancel Enumeration
                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " & dao1RecordSet("Account Name").value.ToString)
                        Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, dao1RecordSet("Account Name").value.ToString, dao1RecordSet("Account Type").value.ToString)

                        dao1RecordSet.MoveNext()
                    Loop
                End If
                ReportHelpers.CloseDBConnectionEx(dao1Connection)
            End If
        End If

    End Sub
    ''' <summary>
    ''' ListView overload: adds an item keyed and labelled by strItem and puts strExplicit in column
    ''' 1, with strInherit as that subitem's tag. A new item has one subitem, so the insert branch
    ''' is the one that normally runs.
    ''' </summary>
    Private Sub AddItem(ByRef lvItemCollection As ListView, ByVal strItem As String, ByVal strExplicit As String, ByVal strInherit As String)
        Dim objItem As ListViewItem
        objItem = lvItemCollection.Items.Add(strItem, strItem, "")
        If objItem.SubItems.Count > 1 Then
            objItem.SubItems(0).Text = strExplicit
            objItem.SubItems(0).Tag = strInherit
        Else
            Dim objSubItem As New ListViewItem.ListViewSubItem
            objSubItem.Text = strExplicit
            objSubItem.Tag = strInherit
            objItem.SubItems.Insert(1, objSubItem)
        End If

    End Sub

    ''' <summary>
    ''' Same flow as AddDCAllAccountsListToListView, but it reads tblAllAccounts, or
    ''' EnumerationtblAllAccounts on SQL Server. The ServerName parameter hides the form property of
    ''' the same name inside this method.
    ''' </summary>
    Public Sub AddAllWksAccountsListToListView(ByVal ReferenceNode As TreeNode, ByRef ServerName As String, ByRef strDBName As String)
        On Error Resume Next
        Dim strQuery As String = String.Empty
        Dim dao1RecordSet As Object
        Dim dao1Connection As Object
        dao1Connection = Nothing
        dao1RecordSet = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]= " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & ServerName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & "EnumerationtblAllAccounts] where [ServerName]= " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & ServerName)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            dao1Connection = CreateObject("ADODB.Connection")
            dao1RecordSet = CreateObject("ADODB.Recordset")
            If ReportHelpers.OpenConnection(dao1Connection, strDBName) Then
                If ReportHelpers.OpenRecordSet(dao1RecordSet, strQuery, dao1Connection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockBatchOptimistic) Then
                    Do While Not dao1RecordSet.EOF
                        If blnEnumerationAbort Then
                            Exit Do
                        End If
                        'To Implement the cancel Enumeration
                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " & dao1RecordSet("Account Name").value.ToString)
                        Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, dao1RecordSet("Account Name").value.ToString, dao1RecordSet("Account Type").value.ToString)

                        dao1RecordSet.MoveNext()
                    Loop
                End If
            End If
            ReportHelpers.CloseConnection(dao1Connection)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.OpenDBConnectionEx(dao1Connection, strDBName) Then
                If mGlob.OpenRecordsetEx(dao1Connection, dao1RecordSet, strQuery) Then
                    Do While Not dao1RecordSet.EOF
                        If blnEnumerationAbort Then
                            Exit Do
                        End If
                        'To Implement the cancel Enumeration
                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " & dao1RecordSet("Account Name").value.ToString)
                        Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, dao1RecordSet("Account Name").value.ToString, dao1RecordSet("Account Type").value.ToString)

                        dao1RecordSet.MoveNext()
                    Loop
                End If
                ReportHelpers.CloseDBConnectionEx(dao1Connection)
            End If
        End If

    End Sub
    Private Sub CollectAllPrincipalAccounts(ByVal strUser As String, ByVal blnIsDatabaseEnumeration As Boolean)
        Dim StringArray() As String = Nothing
        Dim objUserLookUp As NTFSChangeAuditorAnalyser.Enumerator

        Dim i As Short = 0
        Try

            GObj_DataHandler.GStr_Resource = "Power Search"
            GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
            objUserLookUp = New NTFSChangeAuditorAnalyser.Enumerator
            objUserLookUp.GObj_DataHandler = GObj_DataHandler

            i = 0
            ' ReDim with upper bound 1 gives two slots; only index 0 is filled.
            ReDim StringArray(i + 1)
            Dim tmpStrDomainName As String = strUser
            If InStr(tmpStrDomainName, "\") Then tmpStrDomainName = Mid(tmpStrDomainName, InStr(tmpStrDomainName, "\") + 1)
            StringArray(i) = tmpStrDomainName
            'Checking the availability of current table(i.e tblStatus)
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectAllPrincipalAccounts")
        Finally
            objUserLookUp = Nothing
            Erase StringArray
        End Try

    End Sub

    ''' <summary>
    ''' Binds account rows for several servers to a grid. strServerName is inserted as-is inside IN
    ''' (...), so it must already be a comma-separated list of quoted "\\server" values. Rows
    ''' already bound to the grid are merged into the new result, so repeated calls add to what is
    ''' shown.
    ''' </summary>
    Public Sub LoadDCAllAccountsListToListView(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strDBName As String)
        On Error Resume Next
        Dim oleDataadp1 As System.Data.OleDb.OleDbDataAdapter
        Dim dao1Connection As System.Data.OleDb.OleDbConnection
        Dim sqlConnection As System.Data.SqlClient.SqlConnection
        Dim oleDataset As DataSet
        Dim sqlDataadp1 As System.Data.SqlClient.SqlDataAdapter
        Dim strQuery As String = String.Empty
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strQuery = "Select [Account Name],[Account Type],[ServerName] as [Server Name] from [tblDCAllAccounts] where [ServerName] in  (" & strServerName & ")"
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strQuery = "Select [Account Name],[Account Type],[ServerName] as [Server Name]  from [" & strDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & "EnumerationtblDCAllAccounts] where [ServerName] in  (" & strServerName & ")"
        End If
        dao1Connection = Nothing
        oleDataadp1 = Nothing
        sqlConnection = Nothing
        Dim dtalreadyLoaded As New DataTable
        ' An existing DataSource is taken as a DataTable. If it is some other type the cast fails,
        ' the error is suppressed, and the empty new table is kept instead.
        If objgrdview.DataSource IsNot Nothing Then
            dtalreadyLoaded = DirectCast(objgrdview.DataSource, DataTable)
        Else
            objgrdview.DataSource = Nothing
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If ReportHelpers.OpenOLEDBConnection(dao1Connection, strDBName) = True Then
                oleDataadp1 = New System.Data.OleDb.OleDbDataAdapter(strQuery, dao1Connection)
                oleDataset = New DataSet
                oleDataadp1.Fill(oleDataset, "ResultTable")
                ' Merge is used only when earlier rows exist. Without a primary key the old rows
                ' are appended to the fresh query result, so 3 new rows and 2 earlier rows give 5,
                ' duplicates included.
                If dtalreadyLoaded IsNot Nothing And dtalreadyLoaded.Rows.Count > 0 Then
                    oleDataset.Tables("ResultTable").Merge(dtalreadyLoaded)
                End If
                objgrdview.DataSource = oleDataset.Tables("ResultTable")
            End If
            ReportHelpers.CloseOLEDBConnection(dao1Connection)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' The connection is opened without a database name; the query names strDBName itself,
            ' so the table is still found.
            If ReportHelpers.OpenSQLConnection(sqlConnection, "") = True Then
                sqlDataadp1 = New System.Data.SqlClient.SqlDataAdapter(strQuery, sqlConnection)
                oleDataset = New DataSet
                sqlDataadp1.Fill(oleDataset, "ResultTable")
                If dtalreadyLoaded IsNot Nothing And dtalreadyLoaded.Rows.Count > 0 Then
                    oleDataset.Tables("ResultTable").Merge(dtalreadyLoaded)
                End If
                objgrdview.DataSource = oleDataset.Tables("ResultTable")
                sqlDataadp1 = Nothing
            End If
            ReportHelpers.CloseSQLConnection(sqlConnection, False)
        End If
    End Sub

    ' this subroutine will load the respective domains based on the selection option from the combo box
    Private Sub cboHostOption_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HostOptionCombo.SelectedIndexChanged
        Try
            tvwUserListServers.Nodes.Clear()
            If HostOptionCombo.Text = SERVER_PROFILE Then
                ' load active directory and populates domain names
                Call FillTreeWithDomainsEX(tvwUserListServers, False, False, "computers", False)
            ElseIf HostOptionCombo.Text = SCAN_PROFILE_SERVERS Then
                ' load scan profile and populates computer names
                Call FillTreeWithScanProfileComputersWithDomains(tvwUserListServers, False, False, "computers", False, False, False, False, False, False, False)
            End If
            If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration And HostOptionCombo.Text = SERVER_PROFILE Then
                AddToolStrip.Enabled = True
            Else
                AddToolStrip.Enabled = False
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cboHostOption_SelectedIndexChanged")
        End Try

    End Sub

    'To add domain items from the Active directory
    Private Sub tsbAddDomain_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddDomainButton.Click
        If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration And HostOptionCombo.Text = SERVER_PROFILE Then
            Dim strEntry As String = ""
            Dim blnPathChanged As Boolean = False
            ADConnectionManager.GetBindingOptions(strEntry, blnPathChanged, Nothing, True)
            'Fill the Treeview with Active Directory Nodes for respective user
            Call FillTreeWithDomains(tvwUserListServers, False, False, "computers", False)
        End If
    End Sub
    'Add an account node under the reference node
    Public Shared Sub AddItem(ByVal ReferenceNode As TreeNode, ByVal values As String, ByVal Type As String)
        Try
            If ReferenceNode.Nodes.ContainsKey("*$^&@" & values) = False Then
                ReferenceNode.Nodes.Add("*$^&@" & values, values, "unchecked1", "unchecked1")
                ReferenceNode.Nodes("*$^&@" & values).Tag = "*$^&@" & Type
            End If
        Catch ex As Exception
            ' The routine name written to the log here is "AddRow".
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddRow")

        End Try
    End Sub


    ' this procedure is used to find the respective text in the treeview. if the target exists then highlight 

    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FindButton.Click
        ' A blank or whitespace-only search is ignored; otherwise the untrimmed text is searched
        ' for.
        If Not String.IsNullOrEmpty(SearchBox.Text.Trim) Then
            FindTreeViewItem(SearchBox.Text, tvwUserListServers, False)
        End If
    End Sub

    'Find the matching items in the treeview
    Public Function FindTreeViewItem(ByVal strItemText As String, ByRef tvwItem As TreeView, ByVal blnIgnore As Boolean)
        Dim blnItemFound As Boolean = False
        Try
            For Each Node As TreeNode In tvwItem.Nodes
                If Node.ImageKey = "checked1" Or Node.ImageKey = "unchecked1" Then
                    Dim strNode As String
                    strNode = Node.Text
                    If strNode.Contains(strItemText) Or strNode.StartsWith(strItemText) Or String.Equals(Node.Text, strItemText, StringComparison.InvariantCultureIgnoreCase) = True Then
                        Node.BackColor = Color.Yellow
                    Else
                        Node.BackColor = Color.White
                    End If
                End If
                SearchSubNodes(Node, strItemText, blnIgnore)
            Next
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindTreeViewItem")
        End Try
        Return blnItemFound
    End Function


    ''' <summary>
    ''' Applies the same match rule to this node, then recurses in pre-order through every
    ''' descendant.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef Node As TreeNode, ByVal strSearchText As String, ByVal blnIgnore As Boolean)
        Try
            If Node.ImageKey = "checked1" Or Node.ImageKey = "unchecked1" Then
                Dim strNode As String
                strNode = Node.Text
                If strNode.Contains(strSearchText) Or strNode.StartsWith(strSearchText) Or String.Equals(Node.Text, strSearchText, StringComparison.InvariantCultureIgnoreCase) = True Then
                    Node.BackColor = Color.Yellow
                Else
                    Node.BackColor = Color.White
                End If
            End If
            If Node.Nodes.Count > 0 Then
                For Each SubNode As TreeNode In Node.Nodes
                    SearchSubNodes(SubNode, strSearchText, blnIgnore)
                Next
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SearchSubNodes")
        End Try
    End Sub

    ''' <summary>
    ''' Only the search box is emptied; highlights stay until the next search recolours the nodes.
    ''' </summary>
    Private Sub cmdClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ClearButton.Click
        SearchBox.Clear()
    End Sub


    ''' <summary>
    ''' Runs only when the numeric part of ReportHelpers.REPORT_ID is above 220. For example,
    ''' "Report221" gives 221 and the method proceeds, while "Report100" does nothing. A non-numeric
    ''' remainder makes CShort throw, and nothing in this method catches it.
    ''' </summary>
    Public Sub ProcessManualUserServerInput(ByVal strServerName As String, ByVal blnIsRefresh As Boolean, ByVal ReferenceNode As TreeNode)
        'Instantiating the collection of shared folders
        If colSharedFoldersInfo Is Nothing Then colSharedFoldersInfo = New Collection

        Dim varReportID As Int16 = CShort(Replace(ReportHelpers.REPORT_ID, "Report", ""))
        If varReportID > 220 Then

            ' collect the details of windows machines with given server name.
            Dim strServerCollection As New List(Of String)

            Dim DomainInfoDictionary As New Dictionary(Of String, String)
            If strServerCollection.Contains(strServerName) = False Then strServerCollection.Add(strServerName)
            Cursor.Current = Cursors.WaitCursor
            ' Without refresh, enumeration runs only when TestDBForEnumerationRecordsEX reports a
            ' server with no share status record; otherwise the shares already stored are reused.
            ' With refresh, enumeration always runs, with the database-enumeration flag set.
            If blnIsRefresh = False Then
                'Collects Enumerated Details
                If TestDBForEnumerationRecordsEX(strServerCollection, _
                                            "Reports-Enumeration-Shares", _
                                            IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), _
                                            GObj_DataHandler.GetTableResName("Enumerator")) = True Then
                    CollectShareFoldersWithDictionary(strServerCollection, False)
                End If
            Else
                CollectShareFoldersWithDictionary(strServerCollection, True)
            End If

            ' Load the Shared Folders to the Respective Domain
            LoadSharestoTreeview(strServerCollection, ReferenceNode, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), GObj_DataHandler.GetTableResName("Enumerator"), True)
            ' OK is re-evaluated here by IsAnySharedFolderSelectedInTreeview, not by the check the
            ' click handler uses.
            OkButton.Enabled = IsAnySharedFolderSelectedInTreeview(tvwUserListServers)
            Cursor.Current = Cursors.Default
        End If
    End Sub
    ''' <summary>
    ''' Returns True at the first server with no matching tblStatus row, and False when every server
    ''' has one or the list is empty. The report name is the part after the first "-", so
    ''' "Reports-Enumeration-Shares" gives "Enumeration-Shares".
    ''' </summary>
    Private Function TestDBForEnumerationRecordsEX(ByRef listValues As List(Of String), ByRef ReportName As String, ByRef strDbName As String, ByVal tableresname As String) As Boolean

        Dim strQuery As String = String.Empty
        Dim blnIsNoRecord As Boolean = False
        Dim varDomainServerName As String = Mid(ReportName, InStr(ReportName, "-") + 1)
        If listValues.Count > 0 Then

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' On Access the status table is plain "tblStatus" after the prefix; only SQL
                ' Server adds the table resource name.
                tableresname = String.Empty
            End If
            For Each srtNames As String In listValues
                ' "CORP\FS01" gives "FS01". A name without a backslash loses its first character
                ' instead, so "\FS01" also gives "FS01". The Src value searched for is then
                ' "\\FS01".
                If InStr(srtNames, "\") Then srtNames = Mid(srtNames, InStr(srtNames, "\") + 1) Else srtNames = Mid(srtNames, 2)
                strQuery = "Select * from [" & ADConnectionManager.GetSQLTablesName() & tableresname & "tblStatus]where [Src] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & srtNames) & "  And [ReportName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(varDomainServerName)
                If ReportHelpers.HasData(strQuery, strDbName) = False Then
                    blnIsNoRecord = True
                    Exit For
                End If
            Next srtNames
        End If
        Return blnIsNoRecord
    End Function

    ''' <summary>
    ''' Splits each "DOMAIN\server" entry into its server and domain parts, looks up credentials for
    ''' each server, and hands the whole credential list to the Enumerator's folder collection. If
    ''' the list is Nothing, nothing is enumerated.
    ''' </summary>
    Private Sub CollectShareFoldersWithDictionary(ByRef ServerName As List(Of String), ByVal blnIsDatabaseEnumeration As Boolean)
        Dim objScanDriver As NTFSChangeAuditorAnalyser.Enumerator
        Dim strIpServerNames() As String = Nothing
        Dim CredentialsList As New List(Of DomainUserNameandPasswordInfo)
        Dim i As Int32 = 0
        ' Collect the File Permissions 

        GObj_DataHandler.GStr_Resource = "Reports"
        GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        objScanDriver = New NTFSChangeAuditorAnalyser.Enumerator
        objScanDriver.GObj_DataHandler = GObj_DataHandler
        'Initalizing the array with length of entries of collection
        If ServerName IsNot Nothing Then
            If ServerName.Count > 0 Then
                ReDim strIpServerNames(ServerName.Count - 1)
            End If
            ''Adding the items in to the array correspondingly
            For i = 0 To ServerName.Count - 1
                Dim strServerString As String = String.Empty
                strServerString = ServerName.Item(i).ToString
                Dim strFullServerName As String = String.Empty
                strFullServerName = strServerString
                ' "CORP\FS01" yields server "FS01"; a name without a backslash is used whole.
                If InStr(strServerString, "\") Then strServerString = Mid(strServerString, InStr(strServerString, "\") + 1)
                strIpServerNames(i) = strServerString

                Dim strDomainName As String = String.Empty
                ' The domain is the text before the first backslash, "CORP" in the example above;
                ' with no backslash it stays empty.
                If InStr(strFullServerName, "\") Then strDomainName = Mid(strFullServerName, 1, InStr(strFullServerName, "\") - 1)
                Dim objDomainUserNameandPassword As New DomainUserNameandPasswordInfo
                ' Credentials are looked up per server, with this window's handle, so each entry
                ' in CredentialsList lines up with one server in ServerName.
                objDomainUserNameandPassword = GetComputerDomainNameUserNamePasswordList(strServerString, Me.Handle.ToInt32, strDomainName)
                CredentialsList.Add(objDomainUserNameandPassword)
            Next
            'Checking the availability of current table(i.e tblStatus)
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            'Collecting share details
            objScanDriver.CollectFolderWithDictionary(CredentialsList, blnIsDatabaseEnumeration)
        End If
        objScanDriver = Nothing
        Erase strIpServerNames
    End Sub

    ''' <summary>
    ''' Called for each tblShares row: strDomainName receives the DomainName column, strUser the
    ''' ServerName column and strPass the Share Path column. It adds a share node whose text is the
    ''' share path, whose key is the prefix plus the path, and whose Tag is the prefix plus the
    ''' domain name from GetDomainName.
    ''' </summary>
    Private Sub GetDomainNameandCredentials(ByVal strDomainName As String, ByVal strUser As String, ByVal strPass As String, ByRef objTreeNode As TreeNode, ByVal blnRemoveFirstName As Boolean)
        Dim strComputerName As String = String.Empty
        Dim strNetbiosName As String = String.Empty
        Dim blnPresent As Boolean = False
        Dim intFieldCount As Integer = 0

        Try
            strComputerName = GetDomainName(strDomainName, blnRemoveFirstName)
            If strUser.StartsWith("\\") Then
                strNetbiosName = strUser.Remove(0, 2)
            End If

            ' The key test skips share paths already under this node, so repeated loads and
            ' expands do not add duplicate nodes.
            If objTreeNode.Nodes.ContainsKey("*$^&@" & strPass) = False Then
                objTreeNode.Nodes.Add("*$^&@" & strPass, strPass, "unchecked1", "unchecked1")
                objTreeNode.Nodes("*$^&@" & strPass).Tag = "*$^&@" & strComputerName
                objSharedFolder = New SharedFolderInfo
                objSharedFolder.SharedFolderName = strPass
                blnPresent = objSharedFolder.IncludeSubFolders
                intFieldCount = objSharedFolder.SubFolderLevel
                ' Keyed by the lowercased share path so that folder settings can be looked up by
                ' path. Adding a key that is already present raises an error, which the Catch
                ' below logs.
                colSharedFoldersInfo.Add(objSharedFolder, LCase(strPass), , )
                objSharedFolder = Nothing
            End If


        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddSharestoRespectiveDomain")
        End Try


    End Sub

    ''' <summary>
    ''' Builds a comma-separated IN list from the server names: each name after its first backslash,
    ''' prefixed with "\\" and quoted. For example, ["CORP\FS01","CORP\FS02"] gives two quoted
    ''' values, "\\FS01" and "\\FS02", with the trailing comma removed. An empty or missing list
    ''' loads nothing.
    ''' </summary>
    Private Function LoadSharestoTreeview(ByRef DomainCollection As List(Of String), ByVal ObjTreeNodeReference As TreeNode, ByVal strDBName As String, ByVal tableresname As String, ByVal RemoveFirstString As Boolean) As Boolean
        Dim dao1connection As Object, dao1Recordset As Object, strPath As String = String.Empty
        Dim strName As String = String.Empty
        Dim blnIsNoRecord As Boolean = False
        dao1connection = Nothing
        dao1Recordset = Nothing
        Try
            If DomainCollection IsNot Nothing Then
                If DomainCollection.Count > 0 Then
                    For Each srtDomainName As String In DomainCollection
                        strName = srtDomainName
                        If InStr(strName, "\") Then strName = Mid(strName, InStr(strName, "\") + 1)
                        strPath = strPath & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strName) & ","
                    Next
                End If
            End If

            ' Len returns the length, and any non-zero length counts as True, so the query runs
            ' only when at least one name was added.
            If Len(strPath) Then
                If strPath.EndsWith(",") Then strPath = strPath.Remove(Len(strPath) - 1, 1)

                'Initializing the collection object
                'Where this object replied to get DirectoryPath, DomainNamePath 
                'while expanding tvwDomainNamePathData of current treeview into a level. 
                If colSharedFoldersInfo Is Nothing Then colSharedFoldersInfo = New Collection

                ' Access reads plain tblShares; SQL Server reads the GetSQLTablesName prefix plus
                ' the table resource name plus "tblShares".
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    'Opening the connection with backend
                    dao1connection = CreateObject("ADODB.Connection")
                    If ReportHelpers.OpenConnection(dao1connection, strDBName) Then
                        dao1Recordset = CreateObject("ADODB.Recordset")
                        'Getting the records into recordset
                        If ReportHelpers.OpenRecordSet(dao1Recordset, "Select * from [tblShares] where [ServerName] in (" & strPath & ")", dao1connection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly) Then
                            Do While Not dao1Recordset.EOF
                                ' Each share row becomes one child of the reference node;
                                ' GetDomainNameandCredentials skips rows whose share path is
                                ' already present.
                                GetDomainNameandCredentials(dao1Recordset("DomainName").Value, dao1Recordset("ServerName").Value, dao1Recordset("Share Path").Value, ObjTreeNodeReference, RemoveFirstString)

                                dao1Recordset.MoveNext()
                            Loop
                            'Close the recordset
                            ReportHelpers.CloseRecordset(dao1Recordset, True)
                        End If
                        'Close the connection
                        ReportHelpers.CloseConnection(dao1connection)
                    End If
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    If ReportHelpers.OpenDBConnectionEx(dao1connection, strDBName) Then
                        If mGlob.OpenRecordsetEx(dao1connection, dao1Recordset, "Select * from [" & ADConnectionManager.GetSQLTablesName & tableresname & "tblShares] where [ServerName] in (" & strPath & ")") Then
                            Do While Not dao1Recordset.EOF

                                GetDomainNameandCredentials(dao1Recordset("DomainName").Value, dao1Recordset("ServerName").Value, dao1Recordset("Share Path").Value, ObjTreeNodeReference, RemoveFirstString)

                                dao1Recordset.MoveNext()
                            Loop
                            'Close the recordset
                            ReportHelpers.CloseRecordsetEx(dao1Recordset)
                        End If
                        ReportHelpers.CloseDBConnectionEx(dao1connection)
                    End If
                End If
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadSharestoTreeView")
        End Try
    End Function
    ''' <summary>
    ''' Keeps the text before the first backslash and, when asked, drops its first character. For
    ''' example, "ABC\x" gives "ABC", or "BC" with the flag set. An empty name with the flag set
    ''' makes Remove throw; the error is logged and "" is returned.
    ''' </summary>
    Public Function GetDomainName(ByVal strFormattedName As String, ByVal blnRemoveFirstName As Boolean) As String
        Dim strTempName As String = String.Empty
        Try
            strTempName = strFormattedName
            If InStr(strTempName, "\") Then
                strTempName = Mid(strTempName, 1, InStr(strTempName, "\") - 1)
            End If
            If blnRemoveFirstName Then
                strTempName = strTempName.Remove(0, 1)
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, Err.Description, MODULE_NAME, "GetDomianName")
        End Try
        Return strTempName
    End Function

    ''' <summary>
    ''' Signature of the shared three-argument AddItem; the account loaders pass it to Invoke so
    ''' that nodes are added on the form's thread.
    ''' </summary>
    Public Delegate Sub AddNodeToTree(ByVal RefeNode As TreeNode, ByVal values As String, ByVal Type As String)

End Class
End Namespace
