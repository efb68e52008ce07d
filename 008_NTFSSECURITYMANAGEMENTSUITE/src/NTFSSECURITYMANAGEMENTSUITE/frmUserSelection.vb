Imports NTFSSecurityManagementSuiteCommon.mGlob
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports Pelvera.Windows.Application.UI
Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmUserSelection

    ''' <summary>
    ''' File name handed to CurrentPath to build the path of the Access enumeration database.
    ''' Collect writes into that file, and the "AddAllWKAccounts" process reads it back when the
    ''' Access back end is in use.
    ''' </summary>
    Public Const ENUMERATION As String = "Enumeration.ark"
    ''' <summary>
    ''' Instruction texts for the three selection modes: manual entry, scan profiles and domain
    ''' browsing.
    ''' </summary>
    Public Const MANUAL_ACCOUNTS As String = "Enter the names of users and/or groups in " & _
                              "the format given below and press the Enter Key or click ‘Add’ to add user or group " & _
                              "accounts to the list."
    
    Public Const SCAN_PROFILE As String = "View and select Accounts available from the Scan Profiles displayed below." & _
                           " A Scan Profile is a predefined list of Servers, Shares or Accounts. If you do not have any predefined list" & _
                           " of Servers and Accounts, Click the link ‘Add new profile’ option to configure a profile. You may use the Scan" & _
                           " profiles to set up your favorite list of Servers and Accounts for repeated use later."


    Public Const DOMAIN As String = "You may browse and enumerate domain or local accounts from your network. You will need to" & _
                   " select the appropriate enumeration method to list all available domains and servers and then drill down to view the list of available" & _
                   " User or Group accounts."

    '-------------------------Constant------------------------------------------------
    Public Const MODULE_NAME As String = "frmUserSelection"

    '-----------------------End-------------------------------------------------------

    '-------------------------Declarations----------------------------------------
    Dim CurSelection As String = String.Empty
    ''' <summary>
    ''' Set by the KeyDown handlers from IgnoreKeyboardInputForNodeSelection. While it is True, both
    ''' NodeMouseClick handlers return at once, and it keeps its last value until the next key
    ''' press.
    ''' </summary>
    Dim mKeyDown As Boolean
    ''' <summary>
    ''' Running count of leaf selections. It goes up or down by one on each handled click on a leaf
    ''' node, following the node's Checked property rather than its image key.
    ''' </summary>
    Dim NoOfSelectedNodes As Short
    ''' <summary>
    ''' Set True on collapse and False on expand. A following click on a node with a check image
    ''' sees it, clears it and returns without toggling the check.
    ''' </summary>
    Private bIsProfile As Boolean
    ''' <summary>
    ''' Set True by AfterExpand. The next NodeMouseClick on a node with a check image clears it and
    ''' returns without toggling, because the click that opened the node is also reported as a node
    ''' click.
    ''' </summary>
    Dim mMouseClick_CheckNode As Boolean 'true if checknode here
    ''' <summary>
    ''' Runs named processes through StartProcess. The ProcessStart handler below picks the work by
    ''' that name, so the names passed to StartProcess must match its Case labels exactly.
    ''' </summary>
    Private WithEvents objStatusUpdater As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(True)
    ''' <summary>
    ''' Read by the account-loading loops, which stop adding nodes when it is True.
    ''' </summary>
    Dim IsUserCancelled As Boolean = False
    ''' <summary>
    ''' Backing field of ISScanProfile. The scan-profile tree sets it True and the domain tree sets
    ''' it False.
    ''' </summary>
    Dim IsScanProfileAccountCollection As Boolean = False
    ''' <summary>
    ''' Backing field of ReferenceTreeNode.
    ''' </summary>
    Private objTreeNode As New TreeNode
    ''' <summary>
    ''' Backing field of ServerName. The traversal methods read it directly as the server to
    ''' enumerate, so it must already hold a server name before they run.
    ''' </summary>
    Private strServerName As String = String.Empty
    ''' <summary>
    ''' Node that the ProcessStart handler fills with accounts. It must be assigned before
    ''' StartProcess is called, because the handler only reads the field.
    ''' </summary>
    Private ReferenceNode As TreeNode
    ''' <summary>
    ''' Guards the first fill of the domain tree in cmdNetworkUsers_Click. Load resets it to False.
    ''' </summary>
    Dim UsersDomainLoaded As Boolean
    ''' <summary>
    ''' Guards the first fill of the scan-profile tree in cmdScanProfiles_Click, so later visits
    ''' keep existing nodes and their check images.
    ''' </summary>
    Dim IsRefresh As Boolean
    ''' <summary>
    ''' Signature used with Invoke so that AddItem adds tree nodes on the thread that owns the
    ''' form's controls.
    ''' </summary>
    Public Delegate Sub AddNodeToTree(ByVal RefeNode As TreeNode, ByVal values As String, ByVal Type As String, ByVal isProfile As Boolean)

    ''' <summary>
    ''' Server whose accounts are being loaded. The ProcessStart handler passes it to the list
    ''' methods, which build the "\\server" filter from it.
    ''' </summary>
    Public Property ServerName() As String
        Get
            Return strServerName
        End Get
        Set(ByVal value As String)
            strServerName = value
        End Set
    End Property
    ''' <summary>
    ''' Set together with the private ReferenceNode field on every load. The ProcessStart handler
    ''' reads ReferenceNode, not this property.
    ''' </summary>
    Public Property ReferenceTreeNode() As TreeNode
        Get
            Return objTreeNode
        End Get
        Set(ByVal Value As TreeNode)
            objTreeNode = Value
        End Set
    End Property


    Public Property ISScanProfile() As Boolean
        Get
            Return IsScanProfileAccountCollection
        End Get
        Set(ByVal value As Boolean)
            IsScanProfileAccountCollection = value
        End Set
    End Property

    ''' <summary>
    ''' Wraps CurSelection. It is kept apart from SelectedValue, which is the value btnOK_Click
    ''' switches on.
    ''' </summary>
    Public Property SelectedOption() As String
        Get
            Return CurSelection
        End Get
        Set(ByVal Value As String)
            CurSelection = Value
        End Set
    End Property

    ''' <summary>
    ''' InitializeComponent creates the designer controls. It must run before Load, because the Load
    ''' handler and the mode buttons use the grid, panels and trees at once.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Caption of the mode button clicked last. btnOK_Click compares it with exact caption strings,
    ''' including the '&amp;' accelerator marks, so changing a button's text changes which
    ''' validation runs.
    ''' </summary>
    Public Property SelectedValue() As String
    ''' <summary>
    ''' Index of the active mode: 0 for manual entry, 1 for network browsing and 2 for scan
    ''' profiles, as set by the three mode-button handlers.
    ''' </summary>
    Public Property SelectedButtonIndex() As Integer


    ' Handles the case when the form is Loaded
    ' @param e Event data.
    '---------------------------------------------------------------------------------------'
    Private Sub frmUserSelection_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Both flags start False so the domain tree and the scan-profile tree are filled lazily,
        ' on the first visit to each mode.
        UsersDomainLoaded = False
        IsRefresh = False
        ' Builds the grid columns before the manual panel is shown. cmdAdd_Click writes to cells 0
        ' and 1 and relies on these columns being there.
        SetgridStructure()

        ' Runs the manual-mode handler directly, so the dialog opens on the manual panel with that
        ' button highlighted and OK enabled.
        cmdManualUsers_Click(sender, e)

    End Sub


    ''' <summary>
    ''' NodeMouseClick is also raised by the click on the expand/collapse glyph, so this flag makes
    ''' that same click leave the check image alone.
    ''' </summary>
    Private Sub tvwusrdomain_AfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles UserDomainTree.AfterCollapse
        bIsProfile = True
        mMouseClick_CheckNode = False
    End Sub

    ''' <summary>
    ''' Loads child nodes on demand when a node is opened: first computers for a domain that still
    ''' has a placeholder child, then accounts for a server that still has its share placeholder.
    ''' </summary>
    Private Sub tvwusrdomain_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles UserDomainTree.AfterExpand
        Dim objNode As TreeNode = e.Node

        bIsProfile = False
        mMouseClick_CheckNode = True
        ' Nodes with the "net" image are grouping nodes, so no loading happens for them.
        If objNode.ImageKey = "net" Then Exit Sub
        ' A first child with the "torch" image marks a domain whose computers have not yet been
        ' loaded. FillTreeWithComputersEXForShares fills them under objNode while the status text
        ' shows the search.
        If objNode.FirstNode.ImageKey = "torch" Then
            MainForm.msg.Text = "Searching servers in '" & objNode.Text & "' domain..."
            Call FillTreeWithComputersEXForShares(UserDomainTree, objNode, False, "unchecked", "", True, False, False)
            Application.DoEvents()
            MainForm.msg.Text = ""
        End If

        ' A server whose first child is tagged "#SHARE#" has not had its accounts loaded. Removing
        ' that placeholder means that the next expand or click on the same server skips this
        ' block.
        If (objNode.Tag = "server" And objNode.FirstNode.Tag = "#SHARE#") Then
            If objNode.Nodes.ContainsKey("#SHARE#") = True Then
                objNode.Nodes.Item("#SHARE#").Remove()
            End If
            MainForm.msg.Text = "Searching users inWorkstations '" & objNode.Text & "' ..."

            If objNode.Tag = "server" Then
                Dim ServerName As String = objNode.Text
                If Not objNode.Parent Is Nothing Then
                    ' The parent's tag picks the collection path. "DC" uses Collect and the
                    ' background "AddAllWKAccounts" process; "WKC" and "SERVER" use
                    ' CollectAllWorkstationAccounts and add the accounts right here. For example,
                    ' a node "srv1" under a "DC" folder under domain "CORP" leads to
                    ' Collect("srv1", "CORP", ...).
                    If objNode.Parent.Tag = "DC" Then
                        Dim DCName As String = String.Empty
                        If Not objNode.Parent.Parent Is Nothing Then
                            DCName = objNode.Parent.Parent.Text
                            ' ServerName and ReferenceNode must both be set before StartProcess,
                            ' because the ProcessStart handler reads them to know which server to
                            ' query and which node to fill.
                            Me.ServerName = ServerName
                            Call Collect(ServerName, DCName, RetrieveDataFromConfiguration(), CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            Me.ReferenceTreeNode = objNode
                            ReferenceNode = objNode
                            Me.ISScanProfile = False
                            ' This process reads from the same store that Collect wrote to: the
                            ' Access file named by ENUMERATION, or the SQL database from
                            ' ADConnectionManager.
                            objStatusUpdater.StartProcess(Me, "AddAllWKAccounts", Nothing)
                        Else
                            ' DomainName stays empty on this path. If the lookup by that empty
                            ' domain name yields no user name or password, Collect retries the
                            ' lookup with the server name.
                            Dim DomainName As String = String.Empty
                            If Not objNode.Parent.Parent Is Nothing Then
                                DomainName = objNode.Parent.Parent.Text
                            End If
                            Call Collect(ServerName, DomainName, RetrieveDataFromConfiguration(), CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            Me.ServerName = ServerName
                            Me.ReferenceTreeNode = objNode
                            ReferenceNode = objNode
                            Me.ISScanProfile = False
                            objStatusUpdater.StartProcess(Me, "AddAllWKAccounts", Nothing)
                        End If
                    ElseIf objNode.Parent.Tag = "WKC" Then
                        Dim DomainName As String = String.Empty
                        If Not objNode.Parent.Parent Is Nothing Then
                            DomainName = objNode.Parent.Parent.Text
                        End If
                        ' Collection finishes before the list call below, so the database holds
                        ' this server's rows by the time they are read.
                        CollectAllWorkstationAccounts(DomainName, ServerName, False)
                        Me.ServerName = ServerName
                        Me.ReferenceTreeNode = objNode
                        ReferenceNode = objNode
                        Me.ISScanProfile = False
                        ' IIf picks the Access or the SQL Server Enumerator database name. Both
                        ' arguments are evaluated before the choice, so both DbName and
                        ' SingleSQLDbName are called.
                        Call AddAllWksAccountsListToListView(objNode, ServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), False)
                    ElseIf objNode.Parent.Tag = "SERVER" Then
                        Dim DomainName As String = String.Empty
                        If Not objNode.Parent.Parent Is Nothing Then
                            DomainName = objNode.Parent.Parent.Text
                        End If
                        CollectAllWorkstationAccounts(DomainName, ServerName, False)
                        Me.ServerName = ServerName
                        Me.ReferenceTreeNode = objNode
                        ReferenceNode = objNode
                        Me.ISScanProfile = False
                        Call AddAllWksAccountsListToListView(objNode, ServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), False)
                    End If
                End If
            End If
            ' Pumps pending messages so the status text is painted before it is cleared.
            Application.DoEvents()

            MainForm.msg.Text = ""
        End If

    End Sub

    Private Sub tvwusrdomain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UserDomainTree.KeyDown
        Try
            Dim KeyCode As Short = e.KeyCode
            ' hState holds the high word of KeyData, the modifier keys.
            Dim hState As Short = e.KeyData \ &H10000
            ' When the helper returns False the key is taken as a toggle. When it returns True,
            ' mKeyDown also makes the mouse-click handler ignore clicks until the next key press.
            mKeyDown = IgnoreKeyboardInputForNodeSelection(KeyCode)
            If mKeyDown = False Then
                KeyCode = 0
                ' Checked is flipped, the click handler runs, and Checked is flipped back, so the
                ' handler's counter reads the new state while the node keeps its old Checked
                ' value. For example, Checked False becomes True during the call, the counter goes
                ' up by one, and Checked then returns to False.
                UserDomainTree.SelectedNode.Checked = IIf(UserDomainTree.SelectedNode.Checked = True, False, True)
                ' Synthetic click with no mouse button and zero coordinates. mKeyDown is False on
                ' this path, so the handler goes on past its keyboard guard.
                Call tvwusrdomain_NodeMouseClick(UserDomainTree, New System.Windows.Forms.TreeNodeMouseClickEventArgs(UserDomainTree.SelectedNode, Windows.Forms.MouseButtons.None, 0, 0, 0))
                UserDomainTree.SelectedNode.Checked = IIf(UserDomainTree.SelectedNode.Checked = True, False, True)
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, ex.Message, MODULE_NAME, "tvwusrdomain_KeyDown")
        End Try
    End Sub


    Private Sub tvwusrdomain_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles UserDomainTree.NodeMouseClick
        Dim selectedNode As TreeNode = e.Node
        ' Errors are skipped statement by statement, so the OK-button update and cursor reset
        ' still run when one step fails, for example a FirstNode access on a node with no
        ' children.
        On Error Resume Next
        If mKeyDown = True Then Exit Sub
        ' Only nodes with a check image can have their click swallowed. Other nodes always go on
        ' to the loading and propagation logic below.
        If selectedNode.ImageKey = "unchecked1" Or _
           selectedNode.ImageKey = "checked1" Then
            ' This is the click that caused the expansion, so the flags are cleared and the check
            ' image is left as it was.
            If mMouseClick_CheckNode = True Then
                mMouseClick_CheckNode = False
                bIsProfile = False
                Exit Sub
            ElseIf bIsProfile = True Then
                bIsProfile = False
                mMouseClick_CheckNode = False
                Exit Sub
            End If
        End If

        ' Selecting the node first makes the following SelectedNode references point to the
        ' clicked node.
        UserDomainTree.SelectedNode = selectedNode
        ' Toggles between the two check images. Nodes with any other image key keep it.
        If selectedNode.ImageKey = "unchecked1" Then
            UserDomainTree.SelectedNode.ImageKey = "checked1"
            UserDomainTree.SelectedNode.SelectedImageKey = "checked1"
        ElseIf selectedNode.ImageKey = "checked1" Then
            UserDomainTree.SelectedNode.ImageKey = "unchecked1"
            UserDomainTree.SelectedNode.SelectedImageKey = "unchecked1"
        End If
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        ' Same lazy account load as in AfterExpand. Whichever of the two events reaches a server
        ' first removes the "#SHARE#" placeholder, so the load happens only once per server.
        If (selectedNode.Tag = "server" And selectedNode.FirstNode.Tag = "#SHARE#") Then
            If selectedNode.Nodes.ContainsKey("#SHARE#") = True Then
                selectedNode.Nodes.Item("#SHARE#").Remove()
            End If
            MainForm.msg.Text = "Searching users/groups inWorkstations '" & selectedNode.Text & "' ..."

            If selectedNode.Tag = "server" Then
                Dim ServerName As String = selectedNode.Text
                If Not selectedNode.Parent Is Nothing Then
                    If selectedNode.Parent.Tag = "DC" Then
                        Dim DCName As String = String.Empty
                        If Not selectedNode.Parent.Parent Is Nothing Then
                            DCName = selectedNode.Parent.Parent.Text
                            Me.ServerName = ServerName
                            Call Collect(ServerName, DCName, RetrieveDataFromConfiguration(), CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            Me.ReferenceTreeNode = selectedNode
                            ISScanProfile = False
                            ReferenceNode = selectedNode
                            objStatusUpdater.StartProcess(Me, "AddAllWKAccounts", Nothing)
                        Else
                            Dim DomainName As String = String.Empty
                            If Not selectedNode.Parent.Parent Is Nothing Then
                                DomainName = selectedNode.Parent.Parent.Text
                            End If
                            Call Collect(ServerName, DomainName, RetrieveDataFromConfiguration(), CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            Me.ServerName = ServerName
                            Me.ReferenceTreeNode = selectedNode
                            Me.ISScanProfile = False
                            ReferenceNode = selectedNode
                            objStatusUpdater.StartProcess(Me, "AddAllWKAccounts", Nothing)
                        End If
                    ElseIf selectedNode.Parent.Tag = "WKC" Then
                        Dim DomainName As String = String.Empty
                        If Not selectedNode.Parent.Parent Is Nothing Then
                            DomainName = selectedNode.Parent.Parent.Text
                        End If
                        CollectAllWorkstationAccounts(DomainName, ServerName, False)
                        Me.ServerName = ServerName
                        Me.ReferenceTreeNode = selectedNode
                        Me.ISScanProfile = False
                        AddAllWksAccountsListToListView(selectedNode, ServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), False)
                    ElseIf selectedNode.Parent.Tag = "SERVER" Then
                        Dim DomainName As String = String.Empty
                        If Not selectedNode.Parent.Parent Is Nothing Then
                            DomainName = selectedNode.Parent.Parent.Text
                        End If
                        CollectAllWorkstationAccounts(DomainName, ServerName, False)
                        Me.ServerName = ServerName
                        Me.ReferenceTreeNode = selectedNode
                        Me.ISScanProfile = False
                        AddAllWksAccountsListToListView(selectedNode, ServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), False)
                    End If
                End If
            End If
            Application.DoEvents()

            MainForm.msg.Text = ""
        End If
        ' OK is enabled only while some qualifying node anywhere in this tree shows the checked
        ' image.
        OkButton.Enabled = CheckIfAtleastOneNodeIsChecked(UserDomainTree)
        Me.Cursor = System.Windows.Forms.Cursors.Default

        ' A leaf node updates its parent's image through SetParentNodeChkImage and adjusts the
        ' selection count from Checked.
        If selectedNode.GetNodeCount(False) = 0 Then
            SetParentNodeChkImage(selectedNode)
            If selectedNode.Checked = True Then
                NoOfSelectedNodes = NoOfSelectedNodes + 1
            Else
                NoOfSelectedNodes = NoOfSelectedNodes - 1
            End If
        Else
            ' A server node pushes its new image key down to its direct children only. Deeper
            ' levels keep their images.
            If selectedNode.Tag = "server" Or selectedNode.Tag = "scanserver" Then
                If selectedNode.ImageKey = "checked1" Then
                    If selectedNode.Nodes.Count > 0 Then
                        For Each _node As TreeNode In selectedNode.Nodes
                            If _node.ImageKey = "unchecked1" Then
                                _node.ImageKey = "checked1"
                            End If
                        Next
                    End If
                ElseIf selectedNode.ImageKey = "unchecked1" Then
                    If selectedNode.Nodes.Count > 0 Then
                        For Each _node As TreeNode In selectedNode.Nodes
                            If _node.ImageKey = "checked1" Then
                                _node.ImageKey = "unchecked1"
                            End If
                        Next
                    End If
                End If
            End If

            ' Root nodes have no parent to update, so SetParentNodeChkImage runs only for nested
            ' nodes.
            If selectedNode.Parent Is Nothing = False Then
                SetParentNodeChkImage(selectedNode)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same collapse flag as for the domain tree, so the click that closed a node leaves its check
    ''' image alone.
    ''' </summary>
    Private Sub tvwScanProfiles_AfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles ScanProfilesTree.AfterCollapse
        bIsProfile = True
        mMouseClick_CheckNode = False
    End Sub

    ''' <summary>
    ''' Loads accounts for scan-profile server nodes. Unlike the domain tree, this block runs on
    ''' every expansion of a "scanserver" node, and AddItem's key check stops repeated loads from
    ''' adding duplicate child nodes.
    ''' </summary>
    Private Sub tvwScanProfiles_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles ScanProfilesTree.AfterExpand
        Dim objNode As TreeNode = e.Node

        bIsProfile = False
        mMouseClick_CheckNode = True
        Try
            If objNode.ImageKey = "net" Then Exit Sub
            If (objNode.Tag = "scanserver") Then
                ' Drops the "#USER_NAME#" placeholder child, if present, before real account nodes
                ' are added.
                If objNode.Nodes.ContainsKey("#USER_NAME#") = True Then
                    objNode.Nodes.Item("#USER_NAME#").Remove()
                End If
                MainForm.msg.Text = "Searching user/groups inWorkstations '" & objNode.Text & "' ..."

                If objNode.Tag = "scanserver" Then
                    Dim ServerName As String = objNode.Text
                    If Not objNode.Parent Is Nothing Then
                        ' In this tree the parent's own Text is the domain or DC name, one level
                        ' up, whereas the domain tree takes the grandparent's text. "DC" parents
                        ' go through the domain-controller path, and every other parent goes
                        ' through the workstation path.
                        If objNode.Parent.Tag = "DC" Then
                            If Not objNode.Parent Is Nothing Then
                                Dim DCName As String = objNode.Parent.Text
                                Me.ServerName = ServerName
                                ' The server name goes in as the first argument, strDomainName,
                                ' and the parent's text as the second. Inside the method the first
                                ' argument is the name used for the NetBIOS check and shown on the
                                ' session dialog.
                                CollectAllDomainControllerAccounts(ServerName, DCName, False)
                                Me.ReferenceTreeNode = objNode
                                Me.ReferenceNode = objNode
                                ISScanProfile = True
                                ' AddAllDCAccounts reads the domain-controller accounts table for
                                ' ServerName and adds the rows under ReferenceNode with IsProfile
                                ' True.
                                objStatusUpdater.StartProcess(Me, "AddAllDCAccounts", Nothing)
                            Else
                                Dim DomainName As String = String.Empty
                                If Not objNode.Parent Is Nothing Then
                                    DomainName = objNode.Parent.Text
                                End If
                                CollectAllWorkstationAccounts(DomainName, ServerName, False)
                                Me.ServerName = ServerName
                                ReferenceNode = objNode
                                ReferenceTreeNode = objNode
                                ISScanProfile = True
                                objStatusUpdater.StartProcess(Me, "AddAllWKAccountsProfile", Nothing)
                            End If
                        ElseIf objNode.Parent.Tag = "WKC" Then
                            Dim DomainName As String = String.Empty
                            If Not objNode.Parent Is Nothing Then
                                DomainName = objNode.Parent.Text
                            End If
                            CollectAllWorkstationAccounts(DomainName, ServerName, False)
                            Me.ServerName = ServerName
                            Me.ReferenceTreeNode = objNode
                            ISScanProfile = True
                            ReferenceNode = objNode
                            ' Workstation accounts for profile nodes are read from
                            ' GObj_DataHandler's Enumerator database by the
                            ' "AddAllWKAccountsProfile" process.
                            objStatusUpdater.StartProcess(Me, "AddAllWKAccountsProfile", Nothing)
                        Else
                            Dim DomainName As String = String.Empty
                            If Not objNode.Parent Is Nothing Then
                                DomainName = objNode.Parent.Text
                            End If

                            CollectAllWorkstationAccounts(DomainName, ServerName, False)
                            Me.ServerName = ServerName
                            Me.ReferenceTreeNode = objNode
                            ISScanProfile = True
                            ReferenceNode = objNode
                            objStatusUpdater.StartProcess(Me, "AddAllWKAccountsProfile", Nothing)
                        End If
                    End If
                End If
                ' Lets the status text paint before it is cleared.
                Application.DoEvents()

                MainForm.msg.Text = ""
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "tvwScanProfiles_AfterExpand")
        End Try
    End Sub

    Private Sub ScanProfilesComputer()
        Try
            Dim objScanProfileDialog As NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogResultEnum
            Dim lastScanproflesCall As Boolean
            ' Opens the scan-profile manager with Apply and Cancel buttons. The tree below is
            ' rebuilt after it closes, whatever it returned, so profiles added or removed there
            ' show up.
            lastScanproflesCall = InvokeScanProfileMgr(NTFSSecurityManagementSuiteCommon.mVariables.ScanProfileDialogStyleEnum.spDialogStyleApplyCancel, objScanProfileDialog, Nothing, "IsMissing", "IsMissing")
            ' Children of "SCANROOTSlash" are cleared before the refill, so only the nodes from
            ' the fill remain under it.
            ScanProfilesTree.Nodes("SCANROOTSlash").Nodes.Clear()
            'TV Showing all Exisiting Computers-RD.
            Call FillTreeWithScanProfileComputersWithDomains(ScanProfilesTree, False, False, "computers", False, True, False, False, False, False, True)

        Catch ex As Exception
            ' Any failure is logged under this method's name, and the tree may then be left empty.
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "ScanProfilesComputer")
        End Try

    End Sub

    ''' <summary>
    ''' Handles clicks in the scan-profile tree: the "Add new profile" links, check toggling, lazy
    ''' account loading and propagation of check images.
    ''' </summary>
    Private Sub tvwScanProfiles_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles ScanProfilesTree.NodeMouseClick
        Dim selectedNode As TreeNode = e.Node
        On Error Resume Next

        ' Link nodes are handled before the keyboard and swallow checks, so a click on a link
        ' always opens its manager and never toggles a check. The Tag tells the two links apart:
        ' "File Server Profile" opens the computer profile manager and "User" opens the user
        ' profile manager.
        If selectedNode.Text = "Add new profile" And selectedNode.Tag = "File Server Profile" Then
            ScanProfilesComputer()
            ScanProfilesTree.SelectedNode = selectedNode
            ' The flags are cleared so the next real click on a check node is not swallowed.
            mMouseClick_CheckNode = False
            bIsProfile = False
            Exit Sub
        ElseIf selectedNode.Text = "Add new profile" And selectedNode.Tag = "User" Then
            UserProfilesManager()
            ScanProfilesTree.SelectedNode = selectedNode
            mMouseClick_CheckNode = False
            bIsProfile = False
            Exit Sub
        End If

        ' Keyboard-driven calls reach this point with mKeyDown False, so only mouse clicks made
        ' after an ignored key stop here.
        If mKeyDown = True Then Exit Sub
        If selectedNode.ImageKey = "unchecked1" Or _
           selectedNode.ImageKey = "checked1" Then
            If mMouseClick_CheckNode = True Then
                mMouseClick_CheckNode = False
                bIsProfile = False

                Exit Sub
            ElseIf bIsProfile = True Then
                bIsProfile = False
                mMouseClick_CheckNode = False

                Exit Sub
            End If
        End If
        
        ' Selects the node first so later code acts on it, then toggles its image between the two
        ' check keys.
        ScanProfilesTree.SelectedNode = selectedNode
        If selectedNode.ImageKey = "unchecked1" Then
            selectedNode.ImageKey = "checked1"
            selectedNode.SelectedImageKey = "checked1"
        ElseIf selectedNode.ImageKey = "checked1" Then
            selectedNode.ImageKey = "unchecked1"
            selectedNode.SelectedImageKey = "unchecked1"
        End If
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        ' Every click that gets this far on a "scanserver" node collects and loads its accounts
        ' again, including clicks that only toggle its check. Duplicate account nodes are skipped
        ' by AddItem.
        If selectedNode.Tag = "scanserver" Then
            If selectedNode.Nodes.ContainsKey("#USER_NAME#") = True Then
                selectedNode.Nodes.Item("#USER_NAME#").Remove()
            End If
            ' Status text shown while the collection and load run.
            MainForm.msg.Text = "Searching shares inWorkstations '" & selectedNode.Text & "' ..."
            If selectedNode.Tag = "scanserver" Then
                Dim ServerName As String = selectedNode.Text
                If Not selectedNode.Parent Is Nothing Then
                    ' Parent tag "DC" takes the domain-controller route and uses the parent's text
                    ' as the DC name. Other tags take the workstation route.
                    If selectedNode.Parent.Tag = "DC" Then
                        If Not selectedNode.Parent Is Nothing Then
                            Dim DCName As String = selectedNode.Parent.Text
                            Me.ServerName = ServerName
                            ' Collection runs before StartProcess, so the table already holds the
                            ' server's rows when the handler reads them.
                            CollectAllDomainControllerAccounts(ServerName, DCName, False)
                            Me.ReferenceTreeNode = selectedNode
                            Me.ReferenceNode = selectedNode
                            ISScanProfile = True
                            objStatusUpdater.StartProcess(Me, "AddAllDCAccounts", Nothing)
                        Else
                            Dim DomainName As String = String.Empty
                            If Not selectedNode.Parent Is Nothing Then
                                DomainName = selectedNode.Parent.Text
                            End If
                            CollectAllWorkstationAccounts(DomainName, ServerName, False)
                            Me.ServerName = ServerName
                            Me.ReferenceTreeNode = selectedNode
                            Me.ReferenceNode = selectedNode
                            ISScanProfile = True
                            objStatusUpdater.StartProcess(Me, "AddAllWKAccountsProfile", Nothing)
                        End If
                    ElseIf selectedNode.Parent.Tag = "WKC" Then
                        Dim DomainName As String = String.Empty
                        If Not selectedNode.Parent Is Nothing Then
                            DomainName = selectedNode.Parent.Text
                        End If
                        CollectAllWorkstationAccounts(DomainName, ServerName, False)
                        Me.ServerName = ServerName
                        Me.ReferenceTreeNode = selectedNode
                        Me.ReferenceNode = selectedNode
                        ISScanProfile = True
                        ' Same workstation path as for "WKC" parents, with ISScanProfile True.
                        objStatusUpdater.StartProcess(Me, "AddAllWKAccountsProfile", Nothing)
                    Else
                        Dim DomainName As String = String.Empty
                        If Not selectedNode.Parent Is Nothing Then
                            DomainName = selectedNode.Parent.Text
                        End If
                        CollectAllWorkstationAccounts(DomainName, ServerName, False)
                        Me.ServerName = ServerName
                        Me.ReferenceTreeNode = selectedNode
                        Me.ReferenceNode = selectedNode
                        ISScanProfile = True
                        objStatusUpdater.StartProcess(Me, "AddAllWKAccountsProfile", Nothing)

                    End If
                End If
            End If
            ' Lets pending paint messages run before the status text is cleared.
            Application.DoEvents()

            MainForm.msg.Text = ""
        End If

        ' The cursor is restored before the OK check, so a failure in the later steps does not
        ' leave the wait cursor showing.
        Me.Cursor = System.Windows.Forms.Cursors.Default
        ' Recomputed after every handled click, so OK follows the current check images in this
        ' tree.
        OkButton.Enabled = CheckIfAtleastOneNodeIsChecked(ScanProfilesTree)
        ' Leaf nodes update their parent's image and the selection count, in the same way as in
        ' the domain tree.
        If selectedNode.GetNodeCount(False) = 0 Then
            SetParentNodeChkImage(selectedNode)
            If selectedNode.Checked = True Then
                NoOfSelectedNodes = NoOfSelectedNodes + 1
            Else
                NoOfSelectedNodes = NoOfSelectedNodes - 1
            End If

        Else
            ' Only the direct children of a server node get its new image key.
            If selectedNode.Tag = "server" Or _
               selectedNode.Tag = "scanserver" Then
                If selectedNode.ImageKey = "checked1" Then
                    If selectedNode.Nodes.Count > 0 Then
                        For Each _node As TreeNode In selectedNode.Nodes
                            If _node.ImageKey = "unchecked1" Then
                                _node.ImageKey = "checked1"

                            End If
                        Next
                    End If
                ElseIf selectedNode.ImageKey = "unchecked1" Then
                    If selectedNode.Nodes.Count > 0 Then
                        For Each _node As TreeNode In selectedNode.Nodes
                            If _node.ImageKey = "checked1" Then
                                _node.ImageKey = "unchecked1"

                            End If
                        Next
                    End If
                End If
            End If

            ' Only nested nodes have a parent whose image needs recomputing.
            If selectedNode.Parent Is Nothing = False Then
                SetParentNodeChkImage(selectedNode)
            End If
        End If
    End Sub

    Private Sub UserProfilesManager()
        Try


            ' The user profile dialog gets the application folder and the error log path before it
            ' is opened, since both are set just ahead of InvokeUserProfileDialog.
            Dim frmUser As New NTFSSuiteDomainScanner.UserProfile

            frmUser.AppPath = CurrentPath("", False)
            frmUser.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)

            frmUser.InvokeUserProfileDialog()

            ' The "SCAN USER" root must already exist, because Item returns Nothing for a missing
            ' key and the Clear call then fails into the log. Its children are cleared and rebuilt
            ' from the saved profiles.
            ScanProfilesTree.Nodes.Item("SCAN USER").Nodes.Clear() ''As RootNode
            Call LoadExitingUserprofiles(ScanProfilesTree)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "mdifrm", "UserProfilesManager_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the "SCAN USER" branch from saved user profiles. With profiles, it makes sure the
    ''' root exists, adds one unchecked node per profile and ends with an "Add new profile" link.
    ''' With a successful read but no profiles, it adds nothing. When the read fails, it creates the
    ''' root holding only the link.
    ''' </summary>
    Private Sub LoadExitingUserprofiles(ByRef varTreeView As TreeView)
        Dim varnode As TreeNode
        Dim varStr As String
        Dim lsArray As New List(Of String)
        Dim intCtr As Integer = 0
        Dim intNoofProfiles As Long = 0

        ' Wait cursor while the profiles load. The Finally block restores it on every exit path.
        Cursor.Current = Cursors.WaitCursor
        Try
            If GetSavedUserProfiles(lsArray) = True Then
                If lsArray.Count > 0 Then
                    If varTreeView.Nodes.ContainsKey("SCAN USER") = False Then
                        varTreeView.Nodes.Add("SCAN USER", "Scan Profiles (Users/Groups)")

                        varTreeView.Nodes("SCAN USER").ImageKey = "dots"
                        varTreeView.Nodes("SCAN USER").SelectedImageKey = "dots"

                        varTreeView.Nodes("SCAN USER").NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                        varTreeView.Nodes("SCAN USER").Text = varTreeView.Nodes("SCAN USER").Text & ""
                    End If
                    ' Profile nodes keep the order in which GetSavedUserProfiles filled the list.
                    For Each varStr In lsArray

                        If varTreeView.Nodes.ContainsKey("SCAN USER") Then
                            ' Each profile node is added under the same key "UserList", so a
                            ' lookup by that key finds only the first one. The profile name is
                            ' held in the node's Text.
                            varnode = varTreeView.Nodes("SCAN USER").Nodes.Add("UserList", varStr)
                            ' The "UserList" tag is one of the tags CheckIfAtleastOneNodeIsChecked
                            ' counts as a real selection.
                            varnode.Tag = "UserList"
                            varnode.ImageKey = "unchecked1"
                            varnode.SelectedImageKey = "unchecked1"
                        End If
                    Next
                    ' The link node is tagged "User", which is how tvwScanProfiles_NodeMouseClick
                    ' knows to open the user profile manager.
                    varnode = varTreeView.Nodes.Item("SCAN USER").Nodes.Add("Add new profile")
                    varnode.ImageKey = "dots"
                    varnode.SelectedImageKey = "dots"
                    varnode.ForeColor = Color.Blue
                    varnode.NodeFont = New Font("Tahoma", 8, FontStyle.Underline)
                    varnode.Tag = "User"
                End If
            Else
                varnode = varTreeView.Nodes.Add("SCAN USER", "Scan Profiles (Users/Groups)")
                varnode.ImageKey = "dots"
                varnode.SelectedImageKey = "dots"
                varnode.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                varnode.Text = varnode.Text & ""
                'Define system font in the application
                varnode.NodeFont = New Font(Control.DefaultFont, FontStyle.Bold)

                ' The link child is keyed "User" so the following lines can reach it by key to
                ' style and tag it.
                varnode.Nodes.Add("User", "Add new profile").ForeColor = Color.Blue
                varnode.Nodes("User").NodeFont = New Font("Tahoma", 8, FontStyle.Underline)
                varnode.Nodes("User").Tag = "User"
                varnode.Nodes("User").ImageKey = "dots"
                varnode.Nodes("User").SelectedImageKey = "dots"
            End If
            ' All callers shown pass ScanProfilesTree, so expanding the root here expands the tree
            ' that was just filled.
            If ScanProfilesTree.Nodes.ContainsKey("SCAN USER") Then
                ScanProfilesTree.Nodes("SCAN USER").Expand()
            End If

            ' Leaving from inside the Try still runs the Finally block, so the cursor is reset.
            Exit Sub

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadExitingUserprofiles")
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Procedure to handle User domain radio button click event
    ''' </summary>
    ''' <param name="sender">Objects that invoked this sub procedure</param>
    ''' <param name="e">Arguments passed to sub event</param>
    ''' <remarks></remarks>
    Private Sub optNetBrowser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ActiveDirectoryOption.CheckedChanged, ComputerBrowserOption.CheckedChanged
        ' Handles CheckedChanged of both radio buttons, so switching from one to the other runs
        ' this twice, once per radio, and the tree is cleared and refilled each time.
        Try

            UserDomainTree.Nodes.Clear()

            If ComputerBrowserOption.Checked = True Then

                ' Computer-browser mode disables the Active Directory filter checkboxes and the
                ' add-domain button, since they only apply to the directory mode.
                ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION

                DomainControllersCheckBox.Enabled = False
                ServersCheckBox.Enabled = False
                WorkstationsCheckBox.Enabled = False
                AddDomainsButton.Enabled = False


            ElseIf ActiveDirectoryOption.Checked = True Then
                DomainControllersCheckBox.Enabled = True
                ServersCheckBox.Enabled = True
                WorkstationsCheckBox.Enabled = True
                AddDomainsButton.Enabled = True


                ' Directory mode restores the filters from ADConnectionManager. Setting Checked
                ' raises the CheckedChanged handlers, which write the same values back.
                WorkstationsCheckBox.Checked = ADConnectionManager.IsADWorkstations
                ServersCheckBox.Checked = ADConnectionManager.IsADServers
                DomainControllersCheckBox.Checked = ADConnectionManager.IsADDomainControllers

                ' The enumeration mode is set before the fill below, which follows
                ' ADConnectionManager's current mode.
                ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration

            End If

            Call FillTreeWithDomainsEXWithSeperator(UserDomainTree, False, False, "computers", False)
            ' Errors here, such as TopNode being Nothing on an empty tree, end the handler without
            ' a log entry.
            UserDomainTree.TopNode.Expand()
        Catch ex As Exception

        End Try

    End Sub

#Region "ENUMERATION"

    ''' <summary>
    ''' Collect User and Groups accounts
    ''' </summary>
    ''' <param name="varServers">Server Name</param>
    ''' <param name="strDomainName">Domain Name</param>
    ''' <returns>True,False</returns>
    ''' <remarks>True : If Collection Successful 
    ''' False : If Collection fails</remarks>
    Function Collect(ByRef varServers As String, ByRef strDomainName As String, ByVal AppDatapath As String, ByVal ErrorLogFilePath As String) As Boolean

        ' Late-bound COM scanner, created only when a server is actually queued for enumeration.
        Dim objARKScanner As Object = Nothing
        Dim strUsrNames() As String = Nothing
        Dim strUserNames() As String = Nothing
        Dim strPasswords() As String = Nothing
        Dim lngCntr As Short
        Dim lngTrusteeCntr As Short

        Dim rs As Object = Nothing
        Dim rsSQLConnct As Object = Nothing
        Dim rsStatus As Object = Nothing
        Dim rsErrorInfo As Object = Nothing
        Dim TblStatus As String = String.Empty

        Try
            ' The result starts True, and the cancel path below keeps it True.
            Collect = True

            ' -1 means no server is queued. It is raised to 0 only when the status table has no
            ' entry for this server yet.
            lngTrusteeCntr = -1

            ' The SQL status table name carries the configured prefix. For example, if
            ' GetSQLTablesName returns "P1_", the name is "[P1_Enumerationtblstatus]". Access uses
            ' the plain "[tblstatus]" table.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                TblStatus = "[" & ADConnectionManager.GetSQLTablesName & "Enumerationtblstatus]"
            Else
                TblStatus = "[tblstatus]"
            End If


            ' The status table is checked for a row with Src "\\" plus the server name and
            ' ReportName "Enumeration-UserGroups", so "srv1" looks for Src "\\srv1". When such a
            ' row exists, enumeration is skipped, so each server is collected once per database.
            If HasData("Select [ReportStatus] from " & TblStatus & " where [Src] = " & Quotes("\\" & varServers) & " And [ReportName] = " & Quotes("Enumeration-UserGroups"), IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName)) = False Then

                ' The three arrays become one slot each, at index 0, for this server, its user
                ' name and its password.
                lngTrusteeCntr = lngTrusteeCntr + 1
                ReDim strUsrNames(lngTrusteeCntr)
                ReDim strUserNames(lngTrusteeCntr)
                ReDim strPasswords(lngTrusteeCntr)
                strUsrNames(lngTrusteeCntr) = varServers

                Dim strUserName As String = String.Empty
                Dim strPassword As String = String.Empty
                ' Credentials are looked up by domain first, and by server when either the user
                ' name or the password comes back empty.
                ADConnectionManager.GetUserNamePasswordForDomain(strDomainName, strUserName, strPassword)

                If String.IsNullOrEmpty(strUserName) = True Or String.IsNullOrEmpty(strPassword) = True Then
                    ADConnectionManager.GetUserNamePasswordForDomain(varServers, strUserName, strPassword)
                End If

                Dim rsSession As DialogResult
                rsSession = Nothing
                'Added For getting NETBIOS Name
                Dim strMachinenetbiosDName As String = ""
                Dim objFrmSession As frmSession
                ' When the NetBIOS domain-name lookup fails with these credentials, the session
                ' dialog is shown for the server. Cancel leaves without enumerating; otherwise the
                ' credentials are looked up again by server name.
                If Utilities.GetNetBiosDomainName(varServers, strUserName, strPassword, _
                                                      strMachinenetbiosDName, True, Nothing, "") = False Then
                    ' Uses the form's default instance, so the same session form is reused on each
                    ' call and only the local reference is released afterwards.
                    objFrmSession = My.Forms.frmSession
                    objFrmSession.ServerNameLabel.Text = varServers
                    rsSession = objFrmSession.ShowDialog()

                    If rsSession = System.Windows.Forms.DialogResult.Cancel Then
                        Collect = True
                        Exit Function
                    Else
                        Call ADConnectionManager.GetUserNamePasswordForDomain(varServers, strUserName, strPassword)
                    End If
                    objFrmSession = Nothing
                Else
                    ' On both paths the credentials stored below come from the lookup by server
                    ' name. The domain lookup above only feeds the NetBIOS check.
                    ADConnectionManager.GetUserNamePasswordForDomain(varServers, strUserName, strPassword)
                End If

                strUserNames(lngTrusteeCntr) = strUserName
                strPasswords(lngTrusteeCntr) = strPassword
            End If

            ' Nothing is queued when the server was already enumerated, so no scanner is created.
            If lngTrusteeCntr = -1 Then GoTo lblExit

            ' The scanner runs interactively and logs to the suite's error log. IsMDB starts True
            ' and is turned off below for SQL Server.
            objARKScanner = CreateObject("NTFSSecSuiteSupport.ARKInfo")
            objARKScanner.bstrInteractive = "Y"
            objARKScanner.ErrorLogFileName = CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True)
            objARKScanner.IsMDB = True

            ' For SQL Server, three empty recordsets are opened with "where 1=2", which returns
            ' the table structure and no rows, and handed to the scanner as targets for accounts,
            ' status and errors. If any one fails to open, control jumps straight to cleanup.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                If GetSQLRecordSet(rs, rsSQLConnct, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName & "EnumerationtblAllAccounts] where 1=2") = False Then GoTo lblExit
                If GetSQLRecordSet(rs, rsStatus, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName & "EnumerationtblStatus] where 1=2") = False Then GoTo lblExit
                If GetSQLRecordSet(rs, rsErrorInfo, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName & "EnumerationtblError] where 1=2") = False Then GoTo lblExit

                objARKScanner.IsMDB = False
                objARKScanner.rsSQLConnct = rsSQLConnct
                objARKScanner.rsStatus = rsStatus
                objARKScanner.rsErrorInfo = rsErrorInfo
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objARKScanner.IsMDB = True
            End If

            ' Runs the scanner once per queued server, which is exactly one here, writing
            ' "Enumeration-UserGroups" results to the enumeration store.
            For lngCntr = 0 To UBound(strUsrNames)
                objARKScanner.EnumerateObjectsEx(strUsrNames(lngCntr), "Enumeration-UserGroups", CurrentPath(ENUMERATION, True), strUserNames(lngCntr), strPasswords(lngCntr))
            Next
lblExit:
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Collect")
        Finally

            ' Cleanup runs on success, early exit and error alike, closing all three recordsets
            ' and the shared connection object.
            objARKScanner = Nothing
            strUsrNames = Nothing
            CloseRecordsetEx(rsSQLConnct)
            CloseRecordsetEx(rsStatus)
            CloseRecordsetEx(rsErrorInfo)
            CloseDBConnectionEx(rs)
        End Try

    End Function


    ''' <summary>
    ''' Reads the server's rows from the workstation accounts table and adds each account as a child
    ''' of ReferenceNode. Rows are matched on ServerName equal to "\\" plus the name, the same form
    ''' Collect checks in the status table.
    ''' </summary>
    Public Sub AddAllWksAccountsListToListView(ByVal ReferenceNode As TreeNode, ByRef ServerName As String, _
                                               ByRef strDBName As String, ByVal IsProfile As Boolean)

        ' Errors move on to the next statement, so one failing row or call does not stop the rest
        ' of the method.
        On Error Resume Next

        Dim SQLString As String = String.Empty
        Dim rsSQLConnct As Object = Nothing
        Dim rsStatus As Object = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            SQLString = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]= " & Quotes("\\" & ServerName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' For SQL Server the table is qualified with strDBName and the configured prefix, for
            ' example "[db].dbo.[P1_EnumerationtblAllAccounts]".
            SQLString = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & "EnumerationtblAllAccounts] where [ServerName]= " & Quotes("\\" & ServerName)
        End If

        ' Access uses ADODB objects with a forward-only cursor. SQL Server goes through the shared
        ' OpenDBConnectionEx and OpenRecordsetEx helpers.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            rsSQLConnct = CreateObject("ADODB.Connection")
            rsStatus = CreateObject("ADODB.Recordset")
            If OpenConnection(rsSQLConnct, strDBName) = True Then
                If OpenRecordSet(rsStatus, SQLString, rsSQLConnct, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockBatchOptimistic) = True Then
                    While Not rsStatus.EOF
                        ' The loop stops early when IsUserCancelled is True. Nodes added before
                        ' that point stay in the tree.
                        If IsUserCancelled = True Then Exit While
                        ' Each account name is reported to the status updater before it is added.
                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " & rsStatus("Account Name").value.ToString)
                        ' AddItem runs through Invoke, on the thread that owns the tree, so this
                        ' loop can run from the status updater's process handler.
                        Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, rsStatus("Account Name").value.ToString, rsStatus("Account Type").value.ToString, IsProfile)
                        rsStatus.MoveNext()
                    End While
                End If
            End If
            ' The Access connection is closed after the loop whether or not the recordset opened.
            Call CloseConnection(rsSQLConnct)

        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then

            If OpenDBConnectionEx(rsSQLConnct, strDBName) = True Then
                If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(rsSQLConnct, rsStatus, SQLString) = True Then


                    While Not rsStatus.EOF

                        If IsUserCancelled = True Then Exit While
                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " & rsStatus("Account Name").value.ToString)
                        Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, rsStatus("Account Name").value.ToString, rsStatus("Account Type").value.ToString, IsProfile)

                        rsStatus.MoveNext()

                    End While
                End If
                Call CloseDBConnectionEx(rsSQLConnct)
            End If

        End If
    End Sub

    Public Shared Sub AddItem(ByVal ReferenceNode As TreeNode, ByVal values As String, ByVal Type As String,
                              ByVal isProfile As Boolean)
        Try
            ' The key check makes repeated loads of the same server add no duplicate nodes.
            If ReferenceNode.Nodes.ContainsKey("*$^&@" & values) = False Then
                ReferenceNode.Nodes.Add("*$^&@" & values, values, "unchecked1", "unchecked1")
                ' The "*$^&@" Tag prefix is how CheckIfAtleastOneNodeIsChecked recognises account
                ' nodes as real selections.
                ReferenceNode.Nodes.Item("*$^&@" & values).Tag = "*$^&@" & Type
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddItem")
        End Try
    End Sub

#End Region

#Region "CollectAllWorkstationAccounts"
    ''' <summary>
    ''' Collects the accounts of one workstation or member server into the Enumerator store through
    ''' the Enumerator object. The read-back into the tree is left to the caller.
    ''' </summary>
    Private Sub CollectAllWorkstationAccounts(ByVal strDomainName As String, ByVal ServerName As String, ByVal appendvalue As Boolean)

        Dim lngTrusteeCntr As Short
        Dim objEnumerator As NTFSChangeAuditorAnalyser.Enumerator = Nothing

        Dim strUsrNames() As String = Nothing
        Dim strDomainNames() As String = Nothing
        Dim strPassword() As String = Nothing

        Try
            ' Sets the data handler's tab name before the Enumerator object is created and handed
            ' that handler.
            GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
            objEnumerator = New NTFSChangeAuditorAnalyser.Enumerator
            objEnumerator.GObj_DataHandler = GObj_DataHandler


            lngTrusteeCntr = 0
            ' ReDim with lngTrusteeCntr + 1 gives indexes 0 and 1 in each array. Only index 0 is
            ' filled below.
            ReDim strUsrNames(lngTrusteeCntr + 1)
            ReDim strDomainNames(lngTrusteeCntr + 1)
            ReDim strPassword(lngTrusteeCntr + 1)

            Dim workstation As String = ServerName
            ' Keeps only the text after the first backslash, so "CORP\srv1" becomes "srv1".
            If InStr(workstation, "\") <> 0 Then
                workstation = Mid(workstation, InStr(workstation, "\") + 1)
            End If

            strUsrNames(lngTrusteeCntr) = workstation

            Dim strDomainUsrName As String = String.Empty
            Dim strDomainPassword As String = String.Empty

            ' Credentials are looked up by domain, then by workstation when the user name or the
            ' password is empty.
            ADConnectionManager.GetUserNamePasswordForDomain(strDomainName, strDomainUsrName, strDomainPassword)

            If String.IsNullOrEmpty(strDomainUsrName) = True Or String.IsNullOrEmpty(strDomainPassword) = True Then
                ADConnectionManager.GetUserNamePasswordForDomain(workstation, strDomainUsrName, strDomainPassword)
            End If

            Dim rsSession As DialogResult
            rsSession = Nothing
            'Added For getting NETBIOS Name
            Dim strMachinenetbiosDName As String = ""
            Dim objFrmSession As frmSession
            ' A failed NetBIOS lookup opens the session dialog for the workstation. Cancel leaves
            ' without collecting, and the Finally block still releases the objects.
            If Utilities.GetNetBiosDomainName(workstation, strDomainUsrName, strDomainPassword, _
                                                  strMachinenetbiosDName, True, Nothing, "") = False Then
                objFrmSession = My.Forms.frmSession
                objFrmSession.ServerNameLabel.Text = workstation
                rsSession = objFrmSession.ShowDialog()

                If rsSession = System.Windows.Forms.DialogResult.Cancel Then

                    Exit Sub
                Else
                    Call ADConnectionManager.GetUserNamePasswordForDomain(workstation, strDomainUsrName, strDomainPassword)
                End If
                objFrmSession = Nothing

            Else
                ' On both paths the final credentials come from the lookup by workstation name.
                ADConnectionManager.GetUserNamePasswordForDomain(workstation, strDomainUsrName, strDomainPassword)
            End If

            ' strDomainNames(0) receives the user name and strPassword(0) the password, matching
            ' the workstation in strUsrNames(0).
            strDomainNames(lngTrusteeCntr) = strDomainUsrName
            strPassword(lngTrusteeCntr) = strDomainPassword
            

            ' The Enumerator store is checked, as an Access database or as SQL tables, before
            ' Collect writes to it.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            ' appendvalue is passed through unchanged. Every caller shown passes False.
            objEnumerator.Collect(strUsrNames, strDomainNames, strPassword, appendvalue)

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectAllPrincipalAccounts")
        Finally
            objEnumerator = Nothing
            strUsrNames = Nothing
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Walks a scan-profile branch and loads accounts for each "scanserver" node. The server name
    ''' comes from the strServerName field, not from the node's text, so the field must be set
    ''' before the call.
    ''' </summary>
    Public Sub TraverseEachServerNodeAndEnumerateUsers(ByRef RootNode As TreeNode)
        Dim ChildNode As TreeNode
        Try

            If RootNode.Nodes.Count > 0 Then
                For Each ChildNode In RootNode.Nodes
                    If ChildNode.Tag = "scanserver" Then
                        If Not ChildNode.Parent Is Nothing Then
                            ' A "DC" parent selects domain-controller collection and loads the
                            ' accounts with AddDCAllAccountsListToListView. Other parents use
                            ' workstation collection and AddAllWksAccountsListToListView.
                            If ChildNode.Parent.Tag = "DC" Then
                                Dim DCName As String = ChildNode.Parent.Text
                                ServerName = strServerName
                                CollectAllDomainControllerAccounts(strServerName, DCName, False)
                                Me.ReferenceTreeNode = ChildNode
                                Me.ISScanProfile = True
                                ' Runs synchronously on the calling thread; AddItem still goes
                                ' through Invoke.
                                Call AddDCAllAccountsListToListView(ChildNode, strServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), True)

                            Else
                                Dim DomainName As String = String.Empty
                                If Not ChildNode.Parent Is Nothing Then
                                    DomainName = ChildNode.Parent.Text
                                End If

                                CollectAllWorkstationAccounts(DomainName, strServerName, False)
                                Me.ServerName = strServerName
                                Me.ReferenceTreeNode = ChildNode
                                Call AddAllWksAccountsListToListView(ChildNode, strServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                            End If

                        End If

                    End If
                    ' Recursion covers the descendants of each child at every depth.
                    TraverseSubNodeAndEnumerateUsers(ChildNode)
                Next
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadSharesToTreeView")
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first pass over a node and all its descendants. A "scanserver" node is collected and
    ''' loaded before its children are visited.
    ''' </summary>
    Public Sub TraverseSubNodeAndEnumerateUsers(ByRef SubNode As TreeNode)

        If SubNode.Tag = "scanserver" Then
            If Not SubNode.Parent Is Nothing Then
                ' "DC" parents use the parent's text as the DC name. Any other parent's text
                ' becomes the domain name for workstation collection.
                If SubNode.Parent.Tag = "DC" Then
                    Dim DCName As String = SubNode.Parent.Text
                    ServerName = strServerName
                    CollectAllDomainControllerAccounts(strServerName, DCName, False)
                    Me.ReferenceTreeNode = SubNode
                    AddDCAllAccountsListToListView(SubNode, strServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                Else
                    Dim DomainName As String = String.Empty
                    If Not SubNode.Parent Is Nothing Then
                        DomainName = SubNode.Parent.Text
                    End If
                    CollectAllWorkstationAccounts(DomainName, strServerName, False)
                    ServerName = strServerName
                    Me.ReferenceTreeNode = SubNode
                    AddAllWksAccountsListToListView(SubNode, strServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                End If

            End If
        End If
        ' Each child is handled the same way, so a server at any depth under the start node is
        ' reached.
        If SubNode.Nodes.Count > 0 Then
            For Each ChildNode As TreeNode In SubNode.Nodes
                TraverseSubNodeAndEnumerateUsers(ChildNode)
            Next

        End If
    End Sub

    ''' <summary>
    ''' Open Domain Scanner to collect All domain controller accounts.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CollectAllDomainControllerAccounts(ByVal strDomainName As String, ByVal ServerName As String, ByVal appendvalue As Boolean)
        ' Collects the users and groups of a domain controller through the Enumerator object.
        ' Credentials are looked up by server first and by domain as the fallback, the reverse of
        ' the workstation path.
        Try

            ' The resource and tab names, the data handler, the connection manager and the window
            ' handle are set on the Enumerator object before collection starts.
            GObj_DataHandler.GStr_Resource = "Reports"
            GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
            Dim objEnumerator As New NTFSChangeAuditorAnalyser.Enumerator
            objEnumerator.GObj_DataHandler = GObj_DataHandler
            objEnumerator.ConnectionMGRObject = gobjConnectionMGR
            objEnumerator.PermissionsReportFolderNameWindowHandle = Me.Handle.ToInt32
            ' The Enumerator store is prepared before collection, so the later read finds its
            ' tables.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            Dim strDomainUsrName As String = String.Empty
            Dim strDomainPassword As String = String.Empty

            ADConnectionManager.GetUserNamePasswordForDomain(ServerName, strDomainUsrName, strDomainPassword)

            If String.IsNullOrEmpty(strDomainUsrName) = True Or String.IsNullOrEmpty(strDomainPassword) = True Then
                ADConnectionManager.GetUserNamePasswordForDomain(strDomainName, strDomainUsrName, strDomainPassword)
            End If

            Dim rsSession As DialogResult
            rsSession = Nothing
            'Added For getting NETBIOS Name
            Dim strMachinenetbiosDName As String = ""
            Dim objFrmSession As frmSession
            ' The NetBIOS check uses strDomainName. On failure the session dialog shows that name,
            ' and Cancel leaves without collecting.
            If Utilities.GetNetBiosDomainName(strDomainName, strDomainUsrName, strDomainPassword, _
                                                  strMachinenetbiosDName, True, Nothing, "") = False Then
                objFrmSession = My.Forms.frmSession
                objFrmSession.ServerNameLabel.Text = strDomainName
                rsSession = objFrmSession.ShowDialog()

                If rsSession = System.Windows.Forms.DialogResult.Cancel Then

                    Exit Sub
                Else
                    Call ADConnectionManager.GetUserNamePasswordForDomain(strDomainName, strDomainUsrName, strDomainPassword)
                End If
                objFrmSession = Nothing

            Else
                ' On both paths the final credentials come from the lookup by strDomainName.
                ADConnectionManager.GetUserNamePasswordForDomain(strDomainName, strDomainUsrName, strDomainPassword)
            End If

            ' Any exception is logged and no accounts are added for this controller.
            objEnumerator.CollectUsersAndGroups(strDomainName, ServerName, strDomainUsrName, strDomainPassword, appendvalue)

            objEnumerator = Nothing
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectAllUserAndGroupAccounts")
        End Try
    End Sub


    ''' <summary>
    ''' Same read-back as AddAllWksAccountsListToListView, but from the domain-controller accounts
    ''' table. Rows are matched on "\\" plus strServerName and added under ReferenceNode through
    ''' AddItem.
    ''' </summary>
    Public Sub AddDCAllAccountsListToListView(ByVal ReferenceNode As TreeNode, ByRef strServerName As String, _
                                              ByRef strDBName As String, ByVal IsProfile As Boolean)

        ' Errors skip to the next statement rather than leaving the method.
        On Error Resume Next

        Dim SQLString As String = String.Empty
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            SQLString = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts]" & _
                        " where [ServerName] = " & Quotes("\\" & strServerName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            SQLString = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName & "EnumerationtblDCAllAccounts]" & _
                        " where [ServerName] = " & Quotes("\\" & strServerName)
        End If

        Dim rsSQLConnct As Object = Nothing
        Dim rsStatus As Object = Nothing

        ' Access uses ADODB with a forward-only cursor. SQL Server uses the shared connection
        ' helpers with a prefixed, database-qualified table name.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            rsSQLConnct = CreateObject("ADODB.Connection")
            rsStatus = CreateObject("ADODB.Recordset")
            If OpenConnection(rsSQLConnct, strDBName) = True Then
                If OpenRecordSet(rsStatus, SQLString, rsSQLConnct, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockBatchOptimistic) = True Then
                    While Not rsStatus.EOF

                        ' The loop stops early once IsUserCancelled is True.
                        If IsUserCancelled = True Then Exit While
                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " & rsStatus("Account Name").value.ToString)
                        ' Nodes are added through Invoke, so this method can run from the process
                        ' handler.
                        Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, rsStatus("Account Name").value.ToString, rsStatus("Account Type").value.ToString, IsProfile)
                        rsStatus.MoveNext()

                    End While
                End If
            End If
            Call CloseConnection(rsSQLConnct)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If OpenDBConnectionEx(rsSQLConnct, strDBName) = True Then
                If NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(rsSQLConnct, rsStatus, SQLString) = True Then


                    While Not rsStatus.EOF

                        If IsUserCancelled = True Then Exit While
                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " & rsStatus("Account Name").value.ToString)
                        Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, rsStatus("Account Name").value.ToString, rsStatus("Account Type").value.ToString, IsProfile)

                        rsStatus.MoveNext()

                    End While
                End If
                Call CloseDBConnectionEx(rsSQLConnct)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns True once any node in the tree shows "checked1" and is a real selection: a server,
    ''' scan server, scan root, user-server or profile node, or an account node whose Tag starts
    ''' with "*$^&amp;@". Check-image nodes with other tags do not count.
    ''' </summary>
    Private Function CheckIfAtleastOneNodeIsChecked(ByVal TreeNodeView As TreeView) As Boolean

        For Each objRoodNode As TreeNode In TreeNodeView.Nodes
            Dim images As String = objRoodNode.Tag
            If objRoodNode.ImageKey = "checked1" Then
                If objRoodNode.Tag = "server" Or objRoodNode.Tag = "scanserver" Or objRoodNode.Tag = "rootscan" Or objRoodNode.Tag = "scanuserserver" _
                   Or objRoodNode.Tag = "UserList" Or images.StartsWith("*$^&@") Then
                    Return True
                End If
            End If

            ' The function's own result variable is passed ByRef, so the helper can set it True
            ' and stop the scan. It stays False when no node qualifies.
            CheckIfANyNodeCheckedForAllChildNodes(objRoodNode, CheckIfAtleastOneNodeIsChecked)

            ' The outer loop stops at the first root whose branch holds a qualifying node.
            If CheckIfAtleastOneNodeIsChecked = True Then Exit For

        Next


    End Function

    ''' <summary>
    ''' Recursive helper that sets the ByRef flag when RootNode or any node below it is checked with
    ''' a qualifying tag. It stops descending as soon as the flag is True.
    ''' </summary>
    Private Sub CheckIfANyNodeCheckedForAllChildNodes(ByVal RootNode As TreeNode, ByRef CheckIfAtleastOneNodeIsChecked As Boolean)

        Dim ChildNode As TreeNode
        Dim images As String = RootNode.Tag

        If RootNode.ImageKey = "checked1" Then
            If RootNode.Tag = "server" Or RootNode.Tag = "scanserver" Or RootNode.Tag = "UserList" Or RootNode.Tag = "rootscan" Or RootNode.Tag = "scanuserserver" _
               Or images.StartsWith("*$^&@") Then
                CheckIfAtleastOneNodeIsChecked = True
                Exit Sub
            End If
        End If

        ' Depth-first over the children, breaking out once a match is found.
        For Each ChildNode In RootNode.Nodes
            CheckIfANyNodeCheckedForAllChildNodes(ChildNode, CheckIfAtleastOneNodeIsChecked)
            If CheckIfAtleastOneNodeIsChecked = True Then Exit For
        Next

    End Sub

    ''' <summary>
    ''' Resets the manual-entry grid to two read-only columns, the account name and a "Remove" cell,
    ''' with no new-row line and no row headers.
    ''' </summary>
    Private Sub SetgridStructure()
        Dim DeleteColumn As New DataGridViewButtonColumn
        SelectedAccountsGrid.AllowUserToAddRows = False
        SelectedAccountsGrid.AllowUserToResizeRows = False
        SelectedAccountsGrid.ReadOnly = True

        SelectedAccountsGrid.RowHeadersVisible = False

        ' Rows are cleared before columns, so the grid is empty each time the structure is
        ' rebuilt.
        SelectedAccountsGrid.Rows.Clear()
        SelectedAccountsGrid.Columns.Clear()
        SelectedAccountsGrid.Columns.Add("Account Name", "Account Name")
        SelectedAccountsGrid.Columns.Add("Remove", "Remove")

        ' The Remove column keeps a fixed size.
        SelectedAccountsGrid.Columns.Item("Remove").Resizable = DataGridViewTriState.[False]

        ' The name column takes 91.3% of the grid width, converted through twips. At 96 DPI a
        ' 400-pixel grid is 6000 twips, times 0.913 gives 5478 twips, about 365 pixels, and the
        ' Remove column gets a fixed 50 pixels.
        SelectedAccountsGrid.Columns(0).Width = TwipsToPixelsX(PixelsToTwipsX(SelectedAccountsGrid.Width) * 0.913)
        SelectedAccountsGrid.Columns(1).Width = 50

        SelectedAccountsGrid.ClearSelection()
    End Sub

    ''' <summary>
    ''' Adds a typed account to the grid once it passes validation and is not already listed. Names
    ''' are stored in lower case, with a "Remove" link cell beside them.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddAccountButton.Click
        Dim bAccValid As Boolean
        Dim nIndex As Integer
        Dim strAccount As String = String.Empty

        Try

            ' The text is trimmed first. An empty result leaves bAccValid False, which shows the
            ' "valid account name" message.
            strAccount = Trim(AccountNameTextBox.Text)
            If Not String.IsNullOrEmpty(strAccount) Then
                bAccValid = IsValidAccountNameForPermissionReport(strAccount)
            End If


            If bAccValid Then

                ' ListItemPresentBR looks for the name in the grid before the row is added, so the
                ' same name is not listed twice.
                If ListItemPresentBR(SelectedAccountsGrid, strAccount) = False Then
                    nIndex = SelectedAccountsGrid.Rows.Add()
                    ' The stored name is lower-cased, so "  CORP\Bob " is listed as "corp\bob".
                    SelectedAccountsGrid.Rows.Item(nIndex).Cells(0).Value = LCase(strAccount)
                    SelectedAccountsGrid.Rows.Item(nIndex).Cells(1).Value = "Remove"


                    SelectedAccountsGrid.Rows.Item(nIndex).Cells(1).Style.ForeColor = Color.Blue
                    SelectedAccountsGrid.Rows.Item(nIndex).Cells(1).Style.Font = New Font("Tahoma", 8, FontStyle.Underline)

                    ' Clearing the selection keeps the new row from showing as highlighted.
                    SelectedAccountsGrid.ClearSelection()

                    AccountNameTextBox.Text = String.Empty

                Else
                    MessageBox.Show(Quotes(strAccount) & " already exists in the list.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Else
                MessageBox.Show("Enter a valid account name.", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If

            ' The first row is deselected even when no row was added.
            If SelectedAccountsGrid.Rows.Count > 0 Then
                SelectedAccountsGrid.Rows.Item(0).Selected = False
            End If
            ' Focus returns to the text box so the next account can be typed at once.
            If AccountNameTextBox.Enabled Then
                AccountNameTextBox.Focus()
            End If
        Catch ex As Exception
        End Try
    End Sub
 
    ''' <summary>
    ''' Checks the active mode's panel before closing with OK. Manual mode needs at least one grid
    ''' row, and the two tree modes need at least one qualifying checked node.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Dim strSelectedOption As String = ""
        Try
            'Enumeration Type
            strSelectedOption = SelectedValue

            ' Case labels must match the mode buttons' Text exactly, accelerator marks included.
            ' Any other value skips validation and closes with OK.
            Select Case strSelectedOption
                Case "&Manually enter User/Group Accounts"
                    If SelectedAccountsGrid.Rows.Count() = 0 Then
                        MessageBox.Show("Add atleast one user/group account", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                Case "Scan &Profiles"
                    If CheckIfAtleastOneNodeIsChecked(ScanProfilesTree) = False Then
                        MessageBox.Show("Select User/Group Accounts", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                Case "Brows&e Network domains to select Users and Groups"
                    If CheckIfAtleastOneNodeIsChecked(UserDomainTree) = False Then

                        MessageBox.Show("Select User/Group Accounts", mVariables.GStr_MsgCap, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub

                    Else
                        ' The enumeration mode is taken from the radio buttons again before it is
                        ' saved.
                        If ComputerBrowserOption.Checked = True Then
                            ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION
                        ElseIf ActiveDirectoryOption.Checked = True Then
                            ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration
                        End If

                        ' Saves the enumeration mode, the last-logon filter and the three
                        ' directory options to "SQLServerDetails.xml" in the Settings folder, so
                        ' they apply to later enumerations.
                        CheckandCreateDatabaseSettings(Path.Combine(CurrentPath("Settings", True), "SQLServerDetails.xml"), "MDB", False, "", "", ADConnectionManager.EnumerationMode, False, ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate, "ShowAll",
                                                   ADConnectionManager.IsADDomainControllers, ADConnectionManager.IsADServers, ADConnectionManager.IsADWorkstations, True)

                    End If

            End Select

            ' The result is set before Close, so the caller sees OK.
            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "btnOK_Click")
        End Try

    End Sub


    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        ' Cancel sets the dialog result before closing.
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    ''' <summary>
    ''' Column 1 holds the "Remove" cells, so a click there deletes that row. A RowIndex of -1 is
    ''' the header row and is ignored.
    ''' </summary>
    Private Sub grdSelectedAccounts_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles SelectedAccountsGrid.CellContentClick
        Try
            If e.RowIndex <> -1 Then
                'use proper column index to get the button column index
                If e.ColumnIndex = 1 Then

                    'Make sure that there is no error due to invalid datagrid view rows count
                    If SelectedAccountsGrid.Rows.Count > 0 Then
                        SelectedAccountsGrid.Rows.RemoveAt(e.RowIndex)
                    End If
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grdSelectedAccounts_CellContentClick")
        End Try
    End Sub


    ''' <summary>
    ''' Handles radio check box and checked changed events for manual account addition option
    ''' </summary>
    ''' <param name="sender">Control object that handles the check state change event</param>
    ''' <param name="e">Arguments passed to the control events</param>
    ''' <remarks></remarks>
    Private Sub cmdManualUsers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ManualUsersButton.Click
        Try

            ' Records the caption for btnOK_Click. OK is enabled outright in this mode, and an
            ' empty grid is only caught when OK is pressed.
            SelectedValue = ManualUsersButton.Text
            SelectedButtonIndex = 0

            ''Apply highlights and colors
            ManualUsersButton.BackColor = SystemColors.Highlight
            ManualUsersButton.ForeColor = SystemColors.HighlightText

            ScanProfilesButton.BackColor = SystemColors.GradientInactiveCaption
            ScanProfilesButton.ForeColor = SystemColors.ControlText

            NetworkUsersButton.BackColor = SystemColors.GradientInactiveCaption
            NetworkUsersButton.ForeColor = SystemColors.ControlText

            ''Show the onr available grid and group box
            ScanProfilesPanel.Visible = False
            ' Only the manual-entry panel stays visible, so a single input area shows at a time.
            UserAccountsPanel.Visible = True
            DomainUsersPanel.Visible = False

            OkButton.Enabled = True

        Catch ex As Exception
            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "cmdManualUsers_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Show a message box to confirm the enumerate workstation option with user to avoid long time
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub chkADWorkstations_Confirm()
        ' Runs from the Click handler after Checked has already changed. When the box is now
        ' checked the user confirms; answering No clears it again. Unchecking needs no
        ' confirmation.
        If WorkstationsCheckBox.Checked = True Then
            Dim chWorkstation As DialogResult

            chWorkstation = MessageBox.Show("Please note that it might take long time to enumerate workstations from the Active Directory depending on your network." & vbCrLf & _
            "Are you sure you want to select this enumerate workstations option?", NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If chWorkstation = Windows.Forms.DialogResult.Yes Then
                WorkstationsCheckBox.Checked = True
            Else
                WorkstationsCheckBox.Checked = False
            End If
        End If
    End Sub

    Private Sub chkADDomainControllers_Confirm()

        ' When all three directory options are off, the message is shown and Servers is checked
        ' again.
        If DomainControllersCheckBox.Checked = False And ServersCheckBox.Checked = False And WorkstationsCheckBox.Checked = False Then
            ' An Exclamation-only MsgBox has just an OK button, so closing it returns Ok and
            ' Servers is re-checked.
            Dim chDomainControler As MsgBoxResult = MsgBox("Select at least one option. By default, the 'Servers' option will be enabled under Active Directory Services option.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
            If chDomainControler = MsgBoxResult.Ok Then
                ServersCheckBox.Checked = True
            End If
        End If

    End Sub

    Private Sub chkADServers_Confirm()

        ' Tests only the domain-controller and workstation boxes. When both are off, Servers is
        ' forced on after the message, whatever its own state.
        If DomainControllersCheckBox.Checked = False And WorkstationsCheckBox.Checked = False Then
            Dim chkServermsg As MsgBoxResult = MsgBox("Select at least one option. By default, the 'Servers' option will be enabled under Active Directory Services option.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
            If chkServermsg = MsgBoxResult.Ok Then
                ServersCheckBox.Checked = True
            End If
        End If

    End Sub


    Private Sub ValidateActiveDirectoryOptions()

        ' Same rule as chkADDomainControllers_Confirm: with no option selected, Servers becomes
        ' the default.
        If WorkstationsCheckBox.Checked = False And DomainControllersCheckBox.Checked = False And ServersCheckBox.Checked = False Then
            Dim chkServermsg As MsgBoxResult = MsgBox("Select at least one option. By default, the 'Servers' option will be enabled under Active Directory Services option.", MsgBoxStyle.Exclamation, NTFSSecurityManagementSuiteCommon.mVariables.GStr_MsgCap)
            If chkServermsg = MsgBoxResult.Ok Then
                ServersCheckBox.Checked = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Handle the Active Directory services option change event, based on the check state the ADConnectionManger.IsADWorksattions is set
    ''' </summary>
    ''' <param name="sender">Controls that invoke the sub function</param>
    ''' <param name="e">Arguments passed by the control sender objects</param>
    ''' <remarks></remarks>
    Private Sub chkADWorkstations_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WorkstationsCheckBox.CheckedChanged
        ' Mirrors the box into ADConnectionManager. Because this runs on CheckedChanged, Checked
        ' values set from code update the manager as well.
        If WorkstationsCheckBox.Checked = True Then
            ADConnectionManager.IsADWorkstations = True
        Else
            ADConnectionManager.IsADWorkstations = False
        End If
    End Sub


    ''' <summary>
    ''' Handle the check state change of domain controller option, if the state is checked then the ADConnectionManager.IsADDomainControllers is set to true
    ''' </summary>
    ''' <param name="sender">The control objects that invoke the function</param>
    ''' <param name="e">Arguments passed by the control objects that call this function</param>
    ''' <remarks></remarks>
    Private Sub chkADDomainControllers_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DomainControllersCheckBox.CheckedChanged


        ' Mirrors the domain-controller box into ADConnectionManager whenever its state changes,
        ' from the user or from code.
        If DomainControllersCheckBox.Checked = True Then
            ADConnectionManager.IsADDomainControllers = True
        Else
            ADConnectionManager.IsADDomainControllers = False
        End If
    End Sub


    ''' <summary>
    ''' Handle the check state change of Server option, if the state is checked then the ADConnectionManager.IsADServers is set to true and viceversa
    ''' </summary>
    ''' <param name="sender">Control objects that call the function</param>
    ''' <param name="e">Arguments passed by the control objects that call this function</param>
    ''' <remarks></remarks>
    Private Sub chkADServers_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ServersCheckBox.CheckedChanged
        ' Mirrors the Servers box into ADConnectionManager whenever its state changes.
        If ServersCheckBox.Checked = True Then
            ADConnectionManager.IsADServers = True
        Else
            ADConnectionManager.IsADServers = False
        End If
    End Sub

    ''' <summary>
    ''' Confirms the workstation choice, then applies the Servers fallback. For example, with only
    ''' Workstations checked, unchecking it skips the prompt, finds Servers and domain controllers
    ''' off, shows the message, and checks Servers.
    ''' </summary>
    Private Sub chkADWorkstations_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WorkstationsCheckBox.Click
        chkADWorkstations_Confirm()
        If ServersCheckBox.Checked = False Then
            chkADServers_Confirm()
        End If
    End Sub

    ''' <summary>
    ''' Enforces the at-least-one-option rule after the domain-controller box is toggled.
    ''' </summary>
    Private Sub chkADDomainControllers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DomainControllersCheckBox.Click
        chkADDomainControllers_Confirm()
    End Sub

    ''' <summary>
    ''' Runs the Servers check after each click on its box, so the box is turned back on while
    ''' neither domain controllers nor workstations are selected.
    ''' </summary>
    Private Sub chkADServers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ServersCheckBox.Click
        chkADServers_Confirm()
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseButton.Click
        ' The shared tooltip is reconfigured on every call, so the settings are the same whichever
        ' button shows it. Click and hover show the same text for each button.
        With HelpTips
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show("Uses Windows Network API to enumerate computers in a domain." & "This displays all" & vbCrLf & _
                     "the computers that are currently active in your Network. This option may be used if" & vbCrLf & _
                     "you have a small network for faster enumeration of computers.", BrowseButton)
        End With
    End Sub

    ''' <summary>
    ''' Shows the directory-mode help tip anchored to its button.
    ''' </summary>
    Private Sub btnAD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ActiveDirectoryButton.Click
        With HelpTips
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show("Queries your Directory Server to enumerate its computers. This option requires" & vbCrLf & _
                  " Domain Administrator privilege to connect to your domain controller.", ActiveDirectoryButton)
        End With
    End Sub

    ''' <summary>
    ''' Hovering shows the same help as clicking the button.
    ''' </summary>
    Private Sub btnBrowse_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles BrowseButton.MouseHover
        With HelpTips
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show("Uses Windows Network API to enumerate computers in a domain." & "This displays all" & vbCrLf & _
                     "the computers that are currently active in your Network. This option may be used if" & vbCrLf & _
                     "you have a small network for faster enumeration of computers.", BrowseButton)
        End With
    End Sub

    ''' <summary>
    ''' Same tip as clicking the directory-mode help button.
    ''' </summary>
    Private Sub btnAD_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles ActiveDirectoryButton.MouseHover
        With HelpTips
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show("Queries your Directory Server to enumerate its computers. This option requires" & vbCrLf & _
                  " Domain Administrator privilege to connect to your domain controller.", ActiveDirectoryButton)
        End With
    End Sub

    ''' <summary>
    ''' Resets the grid cursor once the pointer leaves a cell, undoing the hand cursor set over
    ''' "Remove" cells.
    ''' </summary>
    Private Sub grdSelectedAccounts_CellMouseLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles SelectedAccountsGrid.CellMouseLeave
        SelectedAccountsGrid.Cursor = Cursors.Default
    End Sub

    Private Sub OnAccountGridCellMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles SelectedAccountsGrid.CellMouseMove
        Try
            If e.RowIndex <> -1 Then
                ' The hand cursor appears only over column 1 cells that hold "Remove". Header row
                ' -1 leaves the cursor unchanged.
                If e.ColumnIndex = 1 And SelectedAccountsGrid.Rows(e.RowIndex).Cells(1).Value = "Remove" Then
                    SelectedAccountsGrid.Cursor = Cursors.Hand
                Else
                    SelectedAccountsGrid.Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "grdSelectedAccounts_CellMouseMove")
        End Try
    End Sub

    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshToolButton.Click
        Try
            ' Rebuilds the domain tree from scratch. Nodes(0) fails on an empty tree, and that
            ' failure is logged.
            UserDomainTree.Nodes.Clear()
            Call FillTreeWithDomainsEXWithSeperator(UserDomainTree, False, False, "computers", False)
            UserDomainTree.Nodes(0).Expand()

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cmdRefresh_Click")
        End Try
    End Sub


    ''' <summary>
    ''' Runs the work named in StartProcess, without cancel and with a marquee bar.
    ''' "AddAllWKAccounts" reads from the ENUMERATION Access file or ADConnectionManager's SQL
    ''' database, where Collect wrote, while the two profile and DC cases read from
    ''' GObj_DataHandler's Enumerator database.
    ''' </summary>
    Private Sub objStatusUpdater_ProcessStart(ByVal sender As Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        objStatusUpdater.CanCancel = False
        objStatusUpdater.MarqueeStyle = True
        Try
            Select Case e.ProcessName
                Case "AddAllWKAccounts"
                    ' Only this case passes IsProfile False; it serves the domain tree.
                    Call AddAllWksAccountsListToListView(ReferenceNode, ServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName), False)
                Case "AddAllDCAccounts"
                    Call AddDCAllAccountsListToListView(ReferenceNode, ServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                Case "AddAllWKAccountsProfile"

                    Call AddAllWksAccountsListToListView(ReferenceNode, ServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
            End Select
        Catch ex As Exception

        End Try


    End Sub


    Private Sub tvwScanProfiles_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ScanProfilesTree.KeyDown
        Try
            Dim KeyCode As Short = e.KeyCode
            ' hState holds the modifier bits from the high word of KeyData.
            Dim hState As Short = e.KeyData \ &H10000
            mKeyDown = IgnoreKeyboardInputForNodeSelection(KeyCode)
            If mKeyDown = False Then
                KeyCode = 0
                ' Flips Checked around the synthetic click, as in the domain tree, so the
                ' handler's counter sees the new state while Checked ends where it began.
                ScanProfilesTree.SelectedNode.Checked = IIf(ScanProfilesTree.SelectedNode.Checked = True, False, True)
                Call tvwScanProfiles_NodeMouseClick(ScanProfilesTree, New System.Windows.Forms.TreeNodeMouseClickEventArgs(ScanProfilesTree.SelectedNode, Windows.Forms.MouseButtons.None, 0, 0, 0))
                ScanProfilesTree.SelectedNode.Checked = IIf(ScanProfilesTree.SelectedNode.Checked = True, False, True)
            End If
        Catch ex As Exception
            Call WriteToLog(Err.Number, ex.Message, MODULE_NAME, "tvwScanProfiles_KeyDown")
        End Try
    End Sub

    Private Sub btnAddDomains_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddDomainsButton.Click


        ' Reuses the enumeration form as an add-domain dialog, relabelling and moving its
        ' domain-name controls and setting OperationMode to 0.
        Dim frmEnumeration As New frmEnumeration

        frmEnumeration.Text = "Add domain"
        frmEnumeration.lblDomainName.Text = "Domain Name:"
        frmEnumeration.lblDomainName.Location = New Point(25, 64)
        frmEnumeration.txtDomainName.Width = 170
        frmEnumeration.txtDomainName.Location = New Point(104, 61)
        frmEnumeration.OperationMode = 0
        ' On OK the saved connections are reloaded into the configuration form's grid through its
        ' default instance.
        If frmEnumeration.ShowDialog = DialogResult.OK Then
            With frmConfigurationSettings
                Call ADConnectionManager.LoadExistingConnection(.PermissionsGrid)
            End With
        End If

        ' The domain tree is filled again after the dialog, whatever the dialog returned.
        Call FillTreeWithDomainsEXWithSeperator(UserDomainTree, False, False, "unchecked", False)

    End Sub

    Private Sub tvwScanProfiles_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScanProfilesTree.MouseHover

    End Sub

    Private Sub tvwusrdomain_NodeMouseHover(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseHoverEventArgs) Handles UserDomainTree.NodeMouseHover
        If e.Node.Text = "Add new profile" Then

        End If
    End Sub

    Private Sub tvwScanProfiles_NodeMouseHover(ByVal sender As System.Object,
                                              ByVal e As System.Windows.Forms.TreeNodeMouseHoverEventArgs) _
                                              Handles ScanProfilesTree.NodeMouseHover
        ' The hand cursor marks "Add new profile" link nodes, which open a profile manager when
        ' clicked.
        If e.Node.Text = "Add new profile" Then

            ScanProfilesTree.Cursor = Cursors.Hand

        Else
            ScanProfilesTree.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub cmdScanProfiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScanProfilesButton.Click
        Try

            SelectedValue = ScanProfilesButton.Text
            ' Index 2 marks scan-profile mode. The caption stored in SelectedValue selects the
            ' scan-profile check in btnOK_Click.
            SelectedButtonIndex = 2
            ScanProfilesButton.BackColor = SystemColors.Highlight
            ScanProfilesButton.ForeColor = SystemColors.HighlightText

            NetworkUsersButton.BackColor = SystemColors.GradientInactiveCaption
            NetworkUsersButton.ForeColor = SystemColors.ControlText

            ManualUsersButton.BackColor = SystemColors.GradientInactiveCaption
            ManualUsersButton.ForeColor = SystemColors.ControlText


            ScanProfilesPanel.Visible = True
            UserAccountsPanel.Visible = False
            DomainUsersPanel.Visible = False


            ' Both profile branches are loaded only on the first visit, so checks made earlier
            ' survive switching modes.
            If IsRefresh = False Then
                Call FillTreeWithScanProfileComputersWithDomains(ScanProfilesTree, False, False, "computers", True, True, False, False, False, False, False)
                Call LoadExitingUserprofiles(ScanProfilesTree)
                IsRefresh = True
            End If
            ' OK follows the tree's current checks, so it starts disabled when nothing qualifying
            ' is checked.
            OkButton.Enabled = CheckIfAtleastOneNodeIsChecked(ScanProfilesTree)


        Catch ex As Exception

            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "cmdScanProfiles_Click")
        End Try
    End Sub

    Private Sub cmdNetworkUsers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NetworkUsersButton.Click
        Try

            SelectedValue = NetworkUsersButton.Text
            ' Index 1 marks network-browse mode.
            SelectedButtonIndex = 1
            NetworkUsersButton.BackColor = SystemColors.Highlight
            NetworkUsersButton.ForeColor = SystemColors.HighlightText

            ScanProfilesButton.BackColor = SystemColors.GradientInactiveCaption
            ScanProfilesButton.ForeColor = SystemColors.ControlText

            ManualUsersButton.BackColor = SystemColors.GradientInactiveCaption
            ManualUsersButton.ForeColor = SystemColors.ControlText

            SetToolBarButtonsImage(tbrTools, ChecklistImages)
            ' The first visit loads the saved enumeration settings and shows them on the radio
            ' buttons and checkboxes. Setting the radios raises optNetBrowser_Click as well.
            If UsersDomainLoaded = False Then
                Call GetEnumSettings()

                If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
                    ComputerBrowserOption.Checked = True
                Else
                    DomainControllersCheckBox.Checked = ADConnectionManager.IsADDomainControllers
                    ServersCheckBox.Checked = ADConnectionManager.IsADServers
                    WorkstationsCheckBox.Checked = ADConnectionManager.IsADWorkstations
                    ActiveDirectoryOption.Checked = True

                    ' With all three directory options saved as off, Servers is checked as the
                    ' default.
                    If Not ADConnectionManager.IsADDomainControllers And Not ADConnectionManager.IsADServers And Not ADConnectionManager.IsADWorkstations Then
                        ServersCheckBox.Checked = True
                    End If

                End If
                ' Clears and fills the domain tree, then marks it loaded so later visits keep the
                ' nodes and their check images.
                UserDomainTree.Nodes.Clear()
                Call FillTreeWithDomainsEXWithSeperator(UserDomainTree, False, False, "computers", False)
                UsersDomainLoaded = True
            End If

            ScanProfilesPanel.Visible = False
            UserAccountsPanel.Visible = False
            DomainUsersPanel.Visible = True

            ' The at-least-one-option rule is applied on every visit, not only the first.
            If DomainControllersCheckBox.Checked = False And ServersCheckBox.Checked = False And WorkstationsCheckBox.Checked = False Then
                ServersCheckBox.Checked = True
            End If

            ' TopNode is Nothing on an empty tree, so this fails and is logged; OK is then left as
            ' it was.
            UserDomainTree.TopNode.Expand()
            OkButton.Enabled = CheckIfAtleastOneNodeIsChecked(UserDomainTree)

        Catch ex As Exception

            WriteToLog(Err.Number, ex.Message, MODULE_NAME, "cmdNetworkUsers_Click")

        End Try
    End Sub

End Class
End Namespace
