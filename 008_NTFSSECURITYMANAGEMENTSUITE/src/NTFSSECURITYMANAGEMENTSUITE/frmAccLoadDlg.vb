Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports
Imports Pelvera.Windows.Application.UI
Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmAccLoadDlg


    ''' <summary>
    ''' Passed as the module argument of every mGlob.WriteToLog call in this class, so log entries
    ''' from this dialog can be found by it.
    ''' </summary>
    Public Const MODULE_NAME As String = "frmAccLoadDlg"
    ''' <summary>
    ''' File name of the Access enumeration store. mGlob.CurrentPath(ENUMERATION, True) turns it
    ''' into the database path used when the back end is MSAccess, both for the status check in
    ''' Collect and for the account queries.
    ''' </summary>
    Public Const ENUMERATION As String = "Enumeration.ark"
    Public Property SelectedOption As String = String.Empty
    ''' <summary>
    ''' When True, both NodeMouseClick handlers return at once. The expand handlers clear it before
    ''' they replay a click on a newly filled domain node, so that replay is not swallowed.
    ''' </summary>
    Private blnClickOnPlusNode As Boolean
    ''' <summary>
    ''' Running count adjusted by the click handlers: a click on a leaf adds or subtracts one
    ''' according to the node's Checked property.
    ''' </summary>
    Private intCountSelectedServers As Short
    ''' <summary>
    ''' Set by a collapse and cleared by an expand. Together with blnIsExpand it lets the next click
    ''' on a check-image node be ignored, so the click that closed or opened a branch does not also
    ''' flip a tick.
    ''' </summary>
    Private blnChkBoxClick As Boolean
    ''' <summary>
    ''' Set by an expand. The next NodeMouseClick on a node showing checked1 or unchecked1 clears
    ''' both flags and returns without toggling.
    ''' </summary>
    Private blnIsExpand As Boolean
    Public Const SERVER_PROFILE As String = "Load Accounts from Server"
    Public Const SCAN_PROFILE_SERVERS As String = "Load Accounts from a Scan Profile (Computers)"
    Public Const SCAN_PROFILE_USERS As String = "Load Accounts from a Scan Profile (Users/Groups)"
    ''' <summary>
    ''' Declared WithEvents so objStatusUpdater_ProcessStart can handle its ProcessStart event. The
    ''' account loaders also report each row through OnProcessStatusUpdate on this object.
    ''' </summary>
    Dim WithEvents objStatusUpdater As New Pelvera.Windows.Application.UI.ProcessStatusUpdater(True)
    ''' <summary>
    ''' Polled once per record by the two account loaders. When it is True the read loop stops, and
    ''' the rows already added stay in the tree.
    ''' </summary>
    Private blnIsUserActivityCancelled As Boolean = False
    ''' <summary>
    ''' _isscanprofile, _objReferenceNode and _strServerName record the last node whose accounts
    ''' were loaded. The tree handlers write them directly, and objStatusUpdater_ProcessStart reads
    ''' them back through the ISScanProfile, ReferenceTreeNode and ServerName properties.
    ''' </summary>
    Private _isscanprofile As Boolean = False
    ''' <summary>
    ''' Starts as a detached empty TreeNode, so reading ReferenceTreeNode before any load returns a
    ''' node without a parent rather than Nothing.
    ''' </summary>
    Private _objReferenceNode As New TreeNode
    Private _strServerName As String = String.Empty


    ''' <summary>
    ''' Name of the computer whose accounts were loaded most recently, as shown in the tree, for
    ''' example FS01. The loaders prefix it with \\ when matching the ServerName column.
    ''' </summary>
    Public Property ServerName() As String
        Get
            Return _strServerName
        End Get
        Set(ByVal value As String)
            _strServerName = value
        End Set
    End Property


    ''' <summary>
    ''' Node that receives the account child nodes when a status-updater process named
    ''' AddAllDCAccounts or AddAllWKAccounts runs.
    ''' </summary>
    Public Property ReferenceTreeNode() As TreeNode
        Get
            Return _objReferenceNode
        End Get
        Set(ByVal value As TreeNode)
            _objReferenceNode = value
        End Set
    End Property

    ''' <summary>
    ''' Passed as the isProfile argument of the loaders. It is True for nodes reached through a scan
    ''' profile (tag scanserver) and False for nodes browsed under a domain (tag server).
    ''' </summary>
    Public Property ISScanProfile() As Boolean
        Get
            Return (_isscanprofile)
        End Get
        Set(ByVal value As Boolean)
            _isscanprofile = value
        End Set
    End Property

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        ' The dialog closes with OK only when the tree on the visible tab has at least one ticked,
        ' selectable node. Tab index 0 means tvwUserListServers and any other index means
        ' ScanProfilesTree; IIf returns Object, which is converted to TreeView late-bound.
        If AtleastOneUserSelected(IIf(FileServerTabs.SelectedIndex = 0, tvwUserListServers, ScanProfilesTree)) Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            MessageBox.Show("Select at least one user/group account.", "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Closes with Cancel without touching the trees or the recorded ServerName, ReferenceTreeNode
    ''' and ISScanProfile values.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmAccLoadDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            AddDomainsToolbarButton.Visible = False
            ' Setting this option raises rdADRadio when the value actually changes. That switches
            ' to NTFS domain enumeration and fills tvwUserListServers, so the two Clear calls
            ' below throw that content away before both trees are filled again.
            ComputerBrowserOption.Checked = True
            tvwUserListServers.Nodes.Clear()
            ScanProfilesTree.Nodes.Clear()
            ' ScanProfilesTree first receives scan-profile computers grouped by domain.
            ' LoadExitingUserprofiles then appends the Users/Groups profile branch under the SCAN
            ' USER key, so the order of these two calls fixes the order of the top-level branches.
            ReportHelpers.FillTreeWithScanProfileComputersWithDomains(ScanProfilesTree, False, False, "computers", True, True, False, False, False, False, False)
            LoadExitingUserprofiles(ScanProfilesTree)
            ReportHelpers.FillTreeWithDomainsEXWithSeperator(tvwUserListServers, False, False, "computers", False)
            ' The button starts disabled unless a freshly loaded node already shows checked1.
            ' After this point only the click handlers re-evaluate it.
            OkButton.Enabled = AtleastOneUserSelected(IIf(FileServerTabs.SelectedIndex = 0, tvwUserListServers, ScanProfilesTree))
        Catch ex As Exception
            ' A failure while filling the trees is logged and the dialog still opens, showing
            ' whatever nodes were added before the error.
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "frmAccLoadDlg_Load")
        End Try
    End Sub
    ''' <summary>
    ''' This handles tvwUserListServers even though its name differs. ServersTVwSelected does the
    ''' same for ScanProfilesTree, and both write the same two flags.
    ''' </summary>
    Private Sub tvwFileServer_AfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwUserListServers.AfterCollapse
        '' Expanding and collapse the item for increasing the performance 

        blnChkBoxClick = True
        blnIsExpand = False
    End Sub
    Private Sub tvwFileServer_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwUserListServers.AfterExpand
        '' Expanding and collapse the item for increasing the performance 

        Dim objNode As TreeNode
        objNode = e.Node
        ' These flags make the NodeMouseClick that follows this expansion return early, so the
        ' click that opened the branch does not also flip the node's check image.
        blnChkBoxClick = False
        blnIsExpand = True

        'unable to check the checkbox for the net node

        If objNode.ImageKey = "net" Then
            Exit Sub
        End If

        ' A first child with the torch image marks a domain whose computers are not listed yet.
        ' FillTreeWithComputersEXForShares loads them under objNode with the unchecked image
        ' style.
        If objNode.FirstNode.ImageKey = "torch" Then

            'search all the servers in the selected domain and add them to the tree

            MainForm.msg.Text = "Searching servers in '" & objNode.Text & "' domain..."

            ReportHelpers.FillTreeWithComputersEXForShares(tvwUserListServers, objNode, False, "unchecked", "", True, False, False)

            ' DoEvents lets the status text and the new nodes paint before the status line is
            ' cleared.
            Application.DoEvents()
            MainForm.msg.Text = ""
            ' The condition reduces to objNode.Checked. In that case the Checked property is
            ' flipped and a click with no mouse button is replayed through
            ' tvwFileServer_NodeMouseClick, so the click logic runs on the newly listed children.
            If objNode.Checked AndAlso (objNode.Checked Or Not objNode.Checked) Then
                blnClickOnPlusNode = False
                objNode.Checked = IIf(objNode.Checked, False, True)

                tvwFileServer_NodeMouseClick(tvwUserListServers, New TreeNodeMouseClickEventArgs(objNode, Windows.Forms.MouseButtons.None, 0, 0, 0))
            End If
        End If
        ' A server node whose first child is tagged #SHARE# still holds its placeholder. The
        ' placeholder is removed by key, and then the computer's accounts are enumerated and added
        ' under the node.
        If objNode.Tag = "server" And objNode.FirstNode.Tag = "#SHARE#" Then

            If objNode.Nodes.ContainsKey("#SHARE#") Then objNode.Nodes("#SHARE#").Remove()
            MainForm.msg.Text = "Searching shares inWorkstations '" & objNode.Text & "' ..."

            If objNode.Tag = "server" Then
                Dim strSharename As String
                Dim strServerName As String
                Dim strDomainName As String

                strSharename = objNode.Text
                If Not objNode.Parent Is Nothing Then
                    ' Under a DC node the domain name is the grandparent's text. Collect
                    ' enumerates into the enumeration store, then AddAllWksAccountsListToListView
                    ' reads the rows for this computer back into the tree.
                    If objNode.Parent.Tag = "DC" Then
                        If Not objNode.Parent.Parent Is Nothing Then
                            strServerName = objNode.Parent.Parent.Text
                            _strServerName = strSharename
                            ' Collect skips enumeration when the status table already has an
                            ' Enumeration-UserGroups row for \\ plus this name. Expanding the same
                            ' server again therefore only re-reads rows that are already stored.
                            Collect(strSharename, strServerName, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            _objReferenceNode = objNode
                            _isscanprofile = False
                            ' The database argument is the Enumeration.ark path for Access, or the
                            ' SQL database name for SQL Server: the same store that Collect
                            ' checks.
                            AddAllWksAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName), False)
                        Else
                            ' This branch is reached only when the grandparent is missing, so
                            ' strDomainName stays empty when it is passed to Collect for the
                            ' credential lookup.
                            strDomainName = String.Empty
                            If Not objNode.Parent.Parent Is Nothing Then strDomainName = objNode.Parent.Parent.Text
                            Collect(strSharename, strDomainName, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            _strServerName = strSharename
                            _objReferenceNode = objNode
                            _isscanprofile = False

                            AddAllWksAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName), False)

                        End If
                    ElseIf objNode.Parent.Tag = "WKC" Then
                        ' Workstation-group computers are enumerated through
                        ' LoadEnumeratedUserAndGroupDataToListViewByUserRequest instead of
                        ' Collect. They are read back from the Enumerator database named by
                        ' GObj_DataHandler, not from Enumeration.ark.
                        Dim strWksname As String
                        strWksname = String.Empty
                        If Not objNode.Parent.Parent Is Nothing Then strWksname = objNode.Parent.Parent.Text
                        LoadEnumeratedUserAndGroupDataToListViewByUserRequest(strWksname, strSharename, False)
                        _strServerName = strSharename
                        _objReferenceNode = objNode
                        _isscanprofile = False
                        AddAllWksAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), False)
                    End If
                End If
            End If
            Application.DoEvents()
            MainForm.msg.Text = ""
        End If
        ' Scan-profile computer nodes hold a #USER_NAME# placeholder. After it is removed, a
        ' computer under a DC node is enumerated with CollectAllUserAndGroupAccounts and read from
        ' the DC accounts table; every other parent uses the workstation path.
        If objNode.Tag = "scanserver" Then
            If objNode.Nodes.ContainsKey("#USER_NAME#") Then objNode.Nodes("#USER_NAME#").Remove()
            MainForm.msg.Text = "Searching shares inWorkstations '" & objNode.Text & "' ..."
            If objNode.Tag = "scanserver" Then
                Dim strSharename As String
                Dim strServerName As String
                Dim strDomainName As String

                strSharename = objNode.Text
                If Not objNode.Parent Is Nothing Then
                    If objNode.Parent.Tag = "DC" Then
                        If Not objNode.Parent Is Nothing Then
                            ' For scan-profile nodes the domain is the direct parent's text, one
                            ' level closer than for browsed server nodes.
                            strServerName = objNode.Parent.Text
                            _strServerName = strSharename
                            CollectAllUserAndGroupAccounts(strSharename, strServerName, False)
                            _objReferenceNode = objNode
                            _isscanprofile = True
                            ' Rows come from tblDCAllAccounts (Access) or the prefixed
                            ' EnumerationtblDCAllAccounts (SQL Server) and are added with
                            ' isProfile True.
                            AddDCAllAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                        Else
                            strDomainName = String.Empty
                            If Not objNode.Parent Is Nothing Then strDomainName = objNode.Parent.Text
                            LoadEnumeratedUserAndGroupDataToListViewByUserRequest(strDomainName, strSharename, False)
                            _strServerName = strSharename
                            _objReferenceNode = objNode
                            _isscanprofile = True
                            AddAllWksAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)


                        End If
                    ElseIf objNode.Parent.Tag = "WKC" Then
                        Dim strWksname As String
                        strWksname = String.Empty

                        If Not objNode.Parent Is Nothing Then strWksname = objNode.Parent.Text
                        LoadEnumeratedUserAndGroupDataToListViewByUserRequest(strWksname, strSharename, False)
                        _strServerName = strSharename
                        _objReferenceNode = objNode
                        _isscanprofile = True
                        AddAllWksAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                    Else


                        Dim strWksname As String
                        strWksname = String.Empty

                        If Not objNode.Parent Is Nothing Then strWksname = objNode.Parent.Text
                        LoadEnumeratedUserAndGroupDataToListViewByUserRequest(strWksname, strSharename, False)
                        _strServerName = strSharename
                        _objReferenceNode = objNode
                        _isscanprofile = True
                        AddAllWksAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                    End If
                End If

            End If
            If objNode.Tag = "rootscan" Then

                TraverseEachServerNodeAndEnumerateUsers(objNode)

            End If
            ' The status text is cleared only after DoEvents has let the new account nodes paint.
            Application.DoEvents()
            MainForm.msg.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Enumerates the user and group accounts of one computer into the enumeration store, unless a
    ''' status row shows this was already done. The result is set to True before anything else and
    ''' is never changed, so it is True on every path; failures only reach the log.
    ''' </summary>
    Public Function Collect(ByRef varServers As String, ByRef strDomainName As String, ByVal AppDatapath As String, ByVal ErrorLogFilePath As String) As Boolean
        Dim objLogon As Object
        Dim i As Short
        Dim j As Short
        Dim strUserNames() As String
        Dim strLogonUsers() As String
        Dim strLogonPasswords() As String = Nothing
        Dim objBECon As Object = Nothing
        Dim rsAllAccounts As Object = Nothing
        Dim rsStatus As Object = Nothing
        Dim rsErrorInfo As Object = Nothing
        Dim strTablePath As String = String.Empty
        Try
            Collect = True
            ' j counts filled array slots. It stays -1 when the status check finds a row, and the
            ' later test on j then leaves before any enumeration.
            j = -1
            ' The status table name depends on the back end: SQL Server tables carry the prefix
            ' from GetSQLTablesName, while Access uses plain tblstatus.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                strTablePath = "[" & ADConnectionManager.GetSQLTablesName() & "Enumerationtblstatus]"
            Else
                strTablePath = "[tblstatus]"
            End If
            ' Example: for server FS01 the query looks for a Src equal to the quoted \\FS01
            ' together with ReportName Enumeration-UserGroups. HasData False means no earlier
            ' enumeration, so one slot is prepared.
            If ReportHelpers.HasData("Select [ReportStatus] from " & strTablePath & " where [Src] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & varServers) & " And [ReportName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("Enumeration-UserGroups"), CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName))) = False Then
                j = j + 1
                ' Each array gets a single element at index 0, because one computer is handled per
                ' call.
                ReDim strUserNames(j)
                ReDim strLogonUsers(j)
                ReDim strLogonPasswords(j)
                strUserNames(j) = (varServers)
                Dim strReqUserName As String = String.Empty
                Dim strReqPassword As String = String.Empty
                ' Credentials are looked up by domain first. If either the user name or the
                ' password comes back empty, the lookup is repeated with the computer name.
                ADConnectionManager.GetUserNamePasswordForDomain(strDomainName, strReqUserName, strReqPassword)
                If String.IsNullOrEmpty(strReqUserName) Or String.IsNullOrEmpty(strReqPassword) Then
                    ADConnectionManager.GetUserNamePasswordForDomain(varServers, strReqUserName, strReqPassword)
                End If
                Dim DlgReturnValue As Windows.Forms.DialogResult = Nothing
                ' When GetNetBiosDomainName fails with these credentials, frmSession is shown for
                ' the computer. Cancel leaves the function with nothing enumerated; otherwise the
                ' credentials are read again by computer name.
                If Utilities.GetNetBiosDomainName(varServers, strReqUserName, strReqPassword, "", True, Nothing, "") = False Then
                    With frmSession
                        .ServerNameLabel.Text = (varServers)
                        DlgReturnValue = .ShowDialog
                        If DlgReturnValue = Windows.Forms.DialogResult.Cancel Then
                            Exit Function
                        End If
                        ADConnectionManager.GetUserNamePasswordForDomain(varServers, strReqUserName, strReqPassword)
                    End With
                Else
                    ' On success the credentials are also read again by computer name before they
                    ' are stored in the arrays.
                    ADConnectionManager.GetUserNamePasswordForDomain(varServers, strReqUserName, strReqPassword)
                End If
                strLogonUsers(j) = strReqUserName
                strLogonPasswords(j) = strReqPassword
            End If
            If j = -1 Then Exit Function
            ' The enumeration itself is done by a late-bound COM object created by ProgID.
            ' Interactive mode and the error log path are set on it before any enumeration call.
            objLogon = CreateObject("NTFSSecSuiteSupport.ARKInfo")
            objLogon.bstrInteractive = ("Y")
            objLogon.ErrorLogFileName = (mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
            objLogon.IsMDB = True
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                ' Each select uses where 1=2, which returns no rows but opens a recordset carrying
                ' the table's columns. The three recordsets are handed to the COM object and IsMDB
                ' is switched to False. If any of them fails to open, the function returns before
                ' enumerating.
                If ReportHelpers.GetSQLRecordSet(objBECon, rsAllAccounts, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "EnumerationtblAllAccounts] where 1=2") = False Then Exit Function
                If ReportHelpers.GetSQLRecordSet(objBECon, rsStatus, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "EnumerationtblStatus] where 1=2") = False Then Exit Function
                If ReportHelpers.GetSQLRecordSet(objBECon, rsErrorInfo, ADConnectionManager.GetSQLDBName, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "EnumerationtblError] where 1=2") = False Then Exit Function
                objLogon.IsMDB = False
                objLogon.rsSQLConnct = (rsAllAccounts)
                objLogon.rsStatus = (rsStatus)
                objLogon.rsErrorInfo = (rsErrorInfo)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objLogon.IsMDB = True
            End If


            ' The loop runs once, over index 0. Each call passes the computer, the report name
            ' Enumeration-UserGroups, the Access store path and the credentials gathered above.
            For i = 0 To UBound(strUserNames)

                objLogon.EnumerateObjectsEx(strUserNames(i), "Enumeration-UserGroups", mGlob.CurrentPath(ENUMERATION, True), strLogonUsers(i), strLogonPasswords(i))
            Next i

        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "Collect")
        Finally
            ' This cleanup runs on every exit path, including the early Exit Function calls taken
            ' after a status hit, a cancelled prompt or a failed recordset.
            objLogon = Nothing
            strUserNames = Nothing
            ReportHelpers.CloseRecordsetEx(rsAllAccounts)
            ReportHelpers.CloseRecordsetEx(rsStatus)
            ReportHelpers.CloseRecordsetEx(rsErrorInfo)
            ReportHelpers.CloseDBConnectionEx(objBECon)
        End Try
    End Function

    Private Sub tvwFileServer_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwUserListServers.NodeMouseClick
        Dim objNode As TreeNode
        objNode = e.Node

        Dim intCheck As Short


        ' Errors in this handler are not logged. A failing statement is skipped and the handler
        ' carries on with the next one.
        On Error Resume Next

        If blnClickOnPlusNode Then
            Exit Sub
        End If
        ' Only nodes showing a check image are subject to the expand/collapse suppression. Clicks
        ' on other nodes ignore the flags and leave them set for the next check-image click, in
        ' either tree.
        If (objNode.ImageKey = "unchecked1" Or objNode.ImageKey = "checked1") Then

            If blnIsExpand Then
                blnIsExpand = False
                blnChkBoxClick = False
                Exit Sub
            ElseIf blnChkBoxClick Then
                blnChkBoxClick = False
                blnIsExpand = False
                Exit Sub
            End If
        End If
        ' The visible tick is the image key, not the TreeNode Checked property. unchecked1 flips
        ' to checked1 and back, and SelectedImageKey is kept equal so the tick does not change
        ' when the node is selected.
        tvwUserListServers.SelectedNode = objNode

        If objNode.ImageKey = "unchecked1" Then

            tvwUserListServers.SelectedNode.ImageKey = "checked1"
            tvwUserListServers.SelectedNode.SelectedImageKey = "checked1"
        ElseIf objNode.ImageKey = "checked1" Then

            tvwUserListServers.SelectedNode.ImageKey = "unchecked1"
            tvwUserListServers.SelectedNode.SelectedImageKey = "unchecked1"

        End If
        ' The OK button is re-evaluated after every toggle, so it follows the current ticks on the
        ' visible tab.
        OkButton.Enabled = AtleastOneUserSelected(IIf(FileServerTabs.SelectedIndex = 0, tvwUserListServers, ScanProfilesTree))
        ' Ticking a rootscan node enumerates and loads every scan-profile computer below it in one
        ' pass.
        If objNode.Tag = "rootscan" And objNode.ImageKey = "checked1" Then
            TraverseEachServerNodeAndEnumerateUsers(objNode)
        End If


        ' Same placeholder handling as in tvwFileServer_AfterExpand. A click on a server that has
        ' not been expanded yet loads its accounts without expanding it.
        If objNode.Tag = "server" And objNode.FirstNode.Tag = "#SHARE#" Then

            If objNode.Nodes.ContainsKey("#SHARE#") Then objNode.Nodes("#SHARE#").Remove()
            MainForm.msg.Text = "Searching shares inWorkstations '" & objNode.Text & "' ..."

            If objNode.Tag = "server" Then
                Dim strSharename As String
                Dim strServerName As String
                Dim strDomainName As String

                strSharename = objNode.Text
                If Not objNode.Parent Is Nothing Then
                    If objNode.Parent.Tag = "DC" Then
                        If Not objNode.Parent.Parent Is Nothing Then
                            strServerName = objNode.Parent.Parent.Text
                            _strServerName = strSharename
                            Collect(strSharename, strServerName, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            _objReferenceNode = objNode
                            _isscanprofile = False
                            AddAllWksAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName), False)
                        Else
                            strDomainName = String.Empty
                            If Not objNode.Parent.Parent Is Nothing Then strDomainName = objNode.Parent.Parent.Text
                            Collect(strSharename, strDomainName, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            _strServerName = strSharename
                            _objReferenceNode = objNode
                            _isscanprofile = False

                            AddAllWksAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName), False)

                        End If
                    ElseIf objNode.Parent.Tag = "WKC" Then
                        Dim strWksname As String
                        strWksname = String.Empty
                        If Not objNode.Parent.Parent Is Nothing Then strWksname = objNode.Parent.Parent.Text
                        LoadEnumeratedUserAndGroupDataToListViewByUserRequest(strWksname, strSharename, False)
                        _strServerName = strSharename
                        _objReferenceNode = objNode
                        _isscanprofile = False
                        AddAllWksAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), False)
                    End If
                End If
            End If
            Application.DoEvents()
            MainForm.msg.Text = ""
        End If
        ' Same scan-profile handling as in the expand handler: DC parents go through
        ' CollectAllUserAndGroupAccounts and the DC table, all others through the workstation
        ' path.
        If objNode.Tag = "scanserver" Then
            If objNode.Nodes.ContainsKey("#USER_NAME#") Then objNode.Nodes("#USER_NAME#").Remove()
            MainForm.msg.Text = "Searching shares inWorkstations '" & objNode.Text & "' ..."
            If objNode.Tag = "scanserver" Then
                Dim strSharename As String
                Dim strServerName As String
                Dim strDomainName As String

                strSharename = objNode.Text
                If Not objNode.Parent Is Nothing Then
                    If objNode.Parent.Tag = "DC" Then
                        If Not objNode.Parent Is Nothing Then
                            strServerName = objNode.Parent.Text
                            _strServerName = strSharename
                            CollectAllUserAndGroupAccounts(strSharename, strServerName, False)
                            _objReferenceNode = objNode
                            _isscanprofile = True
                            AddDCAllAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                        Else
                            strDomainName = String.Empty
                            If Not objNode.Parent Is Nothing Then strDomainName = objNode.Parent.Text
                            LoadEnumeratedUserAndGroupDataToListViewByUserRequest(strDomainName, strSharename, False)
                            _strServerName = strSharename
                            _objReferenceNode = objNode
                            _isscanprofile = True
                            AddAllWksAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)


                        End If
                    ElseIf objNode.Parent.Tag = "WKC" Then
                        Dim strWksname As String
                        strWksname = String.Empty

                        If Not objNode.Parent Is Nothing Then strWksname = objNode.Parent.Text
                        LoadEnumeratedUserAndGroupDataToListViewByUserRequest(strWksname, strSharename, False)
                        _strServerName = strSharename
                        _objReferenceNode = objNode
                        _isscanprofile = True
                        AddAllWksAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                    Else
                        Dim strWksname As String
                        strWksname = String.Empty

                        If Not objNode.Parent Is Nothing Then strWksname = objNode.Parent.Text
                        LoadEnumeratedUserAndGroupDataToListViewByUserRequest(strWksname, strSharename, False)
                        _strServerName = strSharename
                        _objReferenceNode = objNode
                        _isscanprofile = True
                        AddAllWksAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)

                    End If

                End If

            End If
            If objNode.Tag = "rootscan" Then

                TraverseEachServerNodeAndEnumerateUsers(objNode)

            End If
            Application.DoEvents()
            MainForm.msg.Text = ""
        End If

        ''''''''For parent when all child are unchecked.

        If objNode.GetNodeCount(False) = 0 Then

            ' For a node with no children, such as an account node, ancestors are updated from
            ' this node. The counter then moves by one according to the Checked property, which
            ' this handler does not itself set, and the handler returns before the propagation
            ' below.
            ReportHelpers.SetParentNodeChkImage(objNode)

            If objNode.Checked Then
                intCountSelectedServers += 1
            Else
                intCountSelectedServers -= 1
            End If

            Exit Sub

        End If

        ' Ticking or unticking a server or scanserver node copies its image key to its direct
        ' children only. Grandchildren, and the children's SelectedImageKey, are left as they
        ' were.
        If objNode.Tag = "server" Or objNode.Tag = "scanserver" Then

            If objNode.ImageKey = "checked1" Then
                If objNode.Nodes.Count > 0 Then

                    Dim aNode As TreeNode

                    For Each aNode In objNode.Nodes
                        If aNode.ImageKey = "unchecked1" Then
                            aNode.ImageKey = "checked1"
                        End If
                    Next

                End If
            ElseIf objNode.ImageKey = "unchecked1" Then

                If objNode.Nodes.Count > 0 Then
                    Dim aNode As TreeNode

                    For Each aNode In objNode.Nodes
                        If aNode.ImageKey = "checked1" Then
                            aNode.ImageKey = "unchecked1"
                        End If
                    Next
                End If
            End If
        End If

        If objNode.Parent IsNot Nothing Then
            ' Parent images are refreshed last, after the children's images have been updated, so
            ' the parent sees their final state.
            ReportHelpers.SetParentNodeChkImage(objNode)
        End If

        If objNode.Checked = True Then
            intCountSelectedServers += intCheck
        Else
            intCountSelectedServers -= intCheck

        End If

    End Sub

    ''' <summary>
    ''' Depth-first search over the whole tree. It returns True at the first node that shows
    ''' checked1 and carries one of the selectable tags or the *$^&amp;@ account prefix; otherwise
    ''' the implicit False result is returned.
    ''' </summary>
    Private Function AtleastOneUserSelected(ByVal tvw As TreeView) As Boolean
        Dim oNode As TreeNode
        Dim stg As String
        For Each oNode In tvw.Nodes
            stg = oNode.Tag
            If oNode.ImageKey = "checked1" Then
                If oNode.Tag = "server" Or oNode.Tag = "scanserver" Or oNode.Tag = "rootscan" Or oNode.Tag = "scanuserserver" _
                    Or oNode.Tag = "UserList" Or stg.StartsWith("*$^&@") Then
                    AtleastOneUserSelected = True
                    Exit Function
                End If
            End If
            ' The function's own result variable is passed ByRef and set to True on a match, which
            ' ends the outer loop straight away.
            SearchSubNodesforUserSelected(oNode, AtleastOneUserSelected)
            If AtleastOneUserSelected Then Exit Function


        Next

    End Function
    ''' <summary>
    ''' Recursive half of AtleastOneUserSelected: it tests this node, then each child, and stops as
    ''' soon as result becomes True. It never sets result to False, so the caller's starting value
    ''' carries through.
    ''' </summary>
    Private Sub SearchSubNodesforUserSelected(ByVal Node As TreeNode, ByRef result As Boolean)
        Dim strTag As String
        Dim objNode As TreeNode
        strTag = Node.Tag
        If Node.ImageKey = "checked1" Then
            If Node.Tag = "server" Or Node.Tag = "scanserver" Or Node.Tag = "UserList" Or Node.Tag = "rootscan" Or Node.Tag = "scanuserserver" _
                    Or strTag.StartsWith("*$^&@") Then
                result = True
                Exit Sub
            End If
        End If
        For Each objNode In Node.Nodes
            SearchSubNodesforUserSelected(objNode, result)
            If result Then Exit Sub
        Next

    End Sub
 
    Public Sub ProcessManualUserServerInput(ByVal strServerName As String, ByVal blnIsRefresh As Boolean, ByVal ReferenceNode As TreeNode)
        Dim intReportId As Short
        ' REPORT_ID with the word Report removed must convert to a Short. For example, Report225
        ' gives 225 and passes the check below, while Report100 leaves the method doing nothing.
        intReportId = CShort(Replace(ReportHelpers.REPORT_ID, "Report", ""))

        If intReportId > 220 Then
            ' The list is local and holds at most this one server. The cursor is set to wait and
            ' then straight back to the default.
            Dim oCollectionOfServers As New List(Of String)
            If Not oCollectionOfServers.Contains(strServerName) Then oCollectionOfServers.Add(strServerName)
            Cursor.Current = Cursors.WaitCursor

            Cursor.Current = Cursors.Default

        End If

    End Sub

    ''' <summary>
    ''' Enumerates the users and groups of one scan-profile computer through an Enumerator object.
    ''' The shared data handler's resource and tab are set first, and the Enumerator database or SQL
    ''' tables are checked before credentials are resolved.
    ''' </summary>
    Private Sub CollectAllUserAndGroupAccounts(ByVal ServerName As String, ByVal DomainName As String, ByVal IsProfile As Boolean)
        Dim objPPError As NTFSChangeAuditorAnalyser.Enumerator
        Dim DlgReturnValue As Windows.Forms.DialogResult
        Try
            StartupModule.GObj_DataHandler.GStr_Resource = "Reports"
            StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
            objPPError = New NTFSChangeAuditorAnalyser.Enumerator
            objPPError.GObj_DataHandler = StartupModule.GObj_DataHandler
            objPPError.ConnectionMGRObject = NTFSSecurityManagementSuiteCommon.mVariables.gobjConnectionMGR
            objPPError.PermissionsReportFolderNameWindowHandle = Me.Handle.ToInt32
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                StartupModule.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            Dim strReqUserName As String = String.Empty
            Dim strReqPassword As String = String.Empty
            ' Credentials follow the same order as in Collect: domain first, then the computer
            ' name if either value is empty, then a frmSession prompt when GetNetBiosDomainName
            ' fails. Cancel returns without collecting.
            ADConnectionManager.GetUserNamePasswordForDomain(DomainName, strReqUserName, strReqPassword)
            If String.IsNullOrEmpty(strReqUserName) Or String.IsNullOrEmpty(strReqPassword) Then
                ADConnectionManager.GetUserNamePasswordForDomain(ServerName, strReqUserName, strReqPassword)
            End If
            DlgReturnValue = Nothing
            If Utilities.GetNetBiosDomainName(ServerName, strReqUserName, strReqPassword, "", True, Nothing, "") = False Then
                With frmSession
                    .ServerNameLabel.Text = (ServerName)
                    DlgReturnValue = .ShowDialog
                    If DlgReturnValue = Windows.Forms.DialogResult.Cancel Then
                        Exit Sub
                    End If
                    ADConnectionManager.GetUserNamePasswordForDomain(ServerName, strReqUserName, strReqPassword)
                End With
            Else
                ADConnectionManager.GetUserNamePasswordForDomain(ServerName, strReqUserName, strReqPassword)
            End If
            ' IsProfile is forwarded unchanged; every caller in this form passes False.
            objPPError.CollectUsersAndGroups(ServerName, DomainName, strReqUserName, strReqPassword, IsProfile)
            objPPError = Nothing
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectAllUserAndGroupAccounts")
        End Try
    End Sub

    Public Sub AddAllItems()
        Try

        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddAllItems")
        End Try
    End Sub

    Private Sub objStatusUpdater_ProcessStart(ByVal sender As System.Object, ByVal e As Pelvera.Windows.Application.UI.ProcessStartEventArgs) Handles objStatusUpdater.ProcessStart
        Dim process As String

        ' Cancellation is switched off and the progress display is set to marquee before any work
        ' starts.
        objStatusUpdater.CanCancel = False
        objStatusUpdater.MarqueeStyle = True
        Try
            process = e.ProcessName
            ' Dispatches on the process name. AddAllDCAccounts and AddAllWKAccounts reload the
            ' accounts of ServerName into ReferenceTreeNode from the Enumerator database, so those
            ' properties must be set before such a process starts. Unknown names do nothing.
            Select Case process
                Case "AddItems"
                    AddAllItems()

                Case "AddAllDCAccounts"
                    Me.AddDCAllAccountsListToListView(ReferenceTreeNode, ServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), ISScanProfile)

                Case "AddAllWKAccounts"
                    Me.AddAllWksAccountsListToListView(ReferenceTreeNode, ServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), ISScanProfile)

            End Select
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "objStatusUpdater_ProcessStart")
        End Try

    End Sub
#Region "LoadAllSelectedServersEnumAccountsFromBackend"
    ''' <summary>
    ''' Copies items from objgrdview1 into objgrdview2, skipping any whose text ListItemPresent
    ''' already finds, and carries the second column's text and tag across. Each source item needs
    ''' at least two subitems, because SubItems(1) is read.
    ''' </summary>
    Private Sub AllSelectedEnumAccounts(ByRef objgrdview1 As System.Windows.Forms.ListView, ByRef objgrdview2 As System.Windows.Forms.ListView)
        Dim lvItm As System.Windows.Forms.ListViewItem
        Dim ColItem As New System.Windows.Forms.ListViewItem
        Dim strSeverName As String = String.Empty
        Dim strDomainName As String = String.Empty

        Try

            For Each lvItm In objgrdview1.Items

                If Not ReportHelpers.ListItemPresent(objgrdview2, lvItm.Text) Then
                    ' A freshly added item holds only SubItems(0), its own text, so the Else
                    ' branch is the one taken. It inserts a new subitem at index 1 with the server
                    ' name and the source tag.
                    ColItem = objgrdview2.Items.Add(lvItm.Text, lvItm.Text, "")
                    If ColItem.SubItems.Count > 2 Then
                        strSeverName = lvItm.SubItems(1).Text
                        strDomainName = lvItm.SubItems(1).Tag
                        ColItem.SubItems(0).Text = strSeverName
                        ColItem.SubItems(0).Tag = strDomainName
                    Else
                        Dim Sitm As System.Windows.Forms.ListViewItem.ListViewSubItem = New System.Windows.Forms.ListViewItem.ListViewSubItem
                        strSeverName = lvItm.SubItems(1).Text
                        Sitm.Text = strSeverName
                        Sitm.Tag = lvItm.SubItems(1).Tag
                        ColItem.SubItems.Insert(1, Sitm)
                    End If
                End If
            Next

        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AllSelectedEnumAccounts")
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Reads the accounts stored for one computer from the DC accounts table and adds each one as a
    ''' child node of ReferenceNode through the shared AddItem.
    ''' </summary>
    Public Sub AddDCAllAccountsListToListView(ByVal ReferenceNode As TreeNode, ByRef strServerName As String, ByRef strDBName As String, ByVal IsProfile As Boolean)
        ' With On Error Resume Next, a failing open or read skips to the next statement instead of
        ' raising. The method then returns quietly with whatever rows were already added.
        On Error Resume Next
        Dim objBEConnect As Object
        Dim rsBEDB As Object
        Dim strSQLQuery As String = String.Empty
        objBEConnect = Nothing
        rsBEDB = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' Example: strServerName FS01 filters on the quoted value \\FS01. For SQL Server the
            ' table is addressed as strDBName.dbo. followed by the prefixed table name. Any other
            ' back end leaves the query empty and nothing is read.
            strSQLQuery = "Select [Account Name],[Account Type],[ServerName] from [tblDCAllAccounts] where [ServerName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strSQLQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & "EnumerationtblDCAllAccounts] where [ServerName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strServerName)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' The Access path uses late-bound ADODB objects and a forward-only cursor, which is
            ' enough for the single pass below.
            objBEConnect = CreateObject("ADODB.Connection")
            rsBEDB = CreateObject("ADODB.Recordset")
            If ReportHelpers.OpenConnection(objBEConnect, strDBName) Then
                If ReportHelpers.OpenRecordSet(rsBEDB, strSQLQuery, objBEConnect, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockBatchOptimistic) Then
                    While Not rsBEDB.EOF
                        If blnIsUserActivityCancelled Then Exit While
                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " & rsBEDB("Account Name").value.ToString)
                        ' Me.Invoke runs AddItem on the form's UI thread. AddressOf AddItem binds
                        ' to the shared overload because only that one matches the AddNodeToTree
                        ' signature.
                        Me.Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, rsBEDB("Account Name").value.ToString, rsBEDB("Account Type").value.ToString, IsProfile)
                        rsBEDB.MoveNext()
                    End While
                End If
            End If
            ' The Access connection is closed after the If blocks. In the SQL Server branch,
            ' closing happens only when the connection opened.
            ReportHelpers.CloseConnection(objBEConnect)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.OpenDBConnectionEx(objBEConnect, strDBName) Then
                If mGlob.OpenRecordsetEx(objBEConnect, rsBEDB, strSQLQuery) Then
                    While Not rsBEDB.EOF
                        If blnIsUserActivityCancelled Then Exit While
                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " & rsBEDB("Account Name").value.ToString)
                        Me.Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, rsBEDB("Account Name").value.ToString, rsBEDB("Account Type").value.ToString, IsProfile)
                        rsBEDB.MoveNext()
                    End While
                End If
                ReportHelpers.CloseDBConnectionEx(objBEConnect)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds one ListView row with strText as both key and text, and puts strSubText and strTag into
    ''' the second column.
    ''' </summary>
    Private Sub AddItem(ByRef ColList As System.Windows.Forms.ListView, ByVal strText As String, ByVal strSubText As String, ByVal strTag As String)
        Dim Itm As System.Windows.Forms.ListViewItem = ColList.Items.Add(strText, strText, "")
        ' A new item carries only its own text as SubItems(0), so normally the Else branch inserts
        ' the second column at index 1.
        If Itm.SubItems.Count > 1 Then
            Itm.SubItems(0).Text = strSubText
            Itm.SubItems(0).Tag = strTag

        Else
            Dim Sitm As ListViewItem.ListViewSubItem = New System.Windows.Forms.ListViewItem.ListViewSubItem
            Sitm.Text = strSubText
            Sitm.Tag = strTag
            Itm.SubItems.Insert(1, Sitm)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as AddDCAllAccountsListToListView, but it reads tblAllAccounts (Access) or the
    ''' prefixed EnumerationtblAllAccounts (SQL Server), the table the non-DC paths read back.
    ''' </summary>
    Public Sub AddAllWksAccountsListToListView(ByVal ReferenceNode As TreeNode, ByRef ServerName As String, ByRef strDBName As String, ByVal IsProfile As Boolean)
        On Error Resume Next
        Dim objBEConnect As Object
        Dim rsBEDB As Object
        Dim strSQLQuery As String = String.Empty
        objBEConnect = Nothing
        rsBEDB = Nothing
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            ' The filter is ServerName equal to the quoted \\ plus the name. For FS01, rows stored
            ' as \\FS01 match and rows stored as FS01 do not.
            strSQLQuery = "Select [Account Name],[Account Type],[ServerName] from [tblAllAccounts] where [ServerName]= " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & ServerName)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strSQLQuery = "Select [Account Name],[Account Type],[ServerName] from [" & strDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & "EnumerationtblAllAccounts] where [ServerName]= " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & ServerName)
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objBEConnect = CreateObject("ADODB.Connection")
            rsBEDB = CreateObject("ADODB.Recordset")
            If ReportHelpers.OpenConnection(objBEConnect, strDBName) Then
                If ReportHelpers.OpenRecordSet(rsBEDB, strSQLQuery, objBEConnect, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockBatchOptimistic) Then
                    While Not rsBEDB.EOF
                        If blnIsUserActivityCancelled Then Exit While
                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " & rsBEDB("Account Name").value.ToString)
                        ' Unless cancelled, each row updates the status text and adds a node keyed
                        ' by the account name, so repeated rows for one account add a single node.
                        Me.Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, rsBEDB("Account Name").value.ToString, rsBEDB("Account Type").value.ToString, IsProfile)
                        rsBEDB.MoveNext()
                    End While
                End If
            End If
            ReportHelpers.CloseConnection(objBEConnect)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            If ReportHelpers.OpenDBConnectionEx(objBEConnect, strDBName) Then
                If mGlob.OpenRecordsetEx(objBEConnect, rsBEDB, strSQLQuery) Then
                    While Not rsBEDB.EOF
                        If blnIsUserActivityCancelled Then Exit While
                        objStatusUpdater.OnProcessStatusUpdate("Loading account: " & rsBEDB("Account Name").value.ToString)
                        Me.Invoke(New AddNodeToTree(AddressOf AddItem), ReferenceNode, rsBEDB("Account Name").value.ToString, rsBEDB("Account Type").value.ToString, IsProfile)
                        rsBEDB.MoveNext()
                    End While
                End If
                ReportHelpers.CloseDBConnectionEx(objBEConnect)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Matches the signature of the shared AddItem; both account loaders use it with Me.Invoke.
    ''' </summary>
    Public Delegate Sub AddNodeToTree(ByVal RefeNode As TreeNode, ByVal values As String, ByVal Type As String, ByVal isProfile As Boolean)

    ''' <summary>
    ''' Enumerates the accounts of one computer through the Enumerator object's Collect after
    ''' resolving credentials. It fills nothing on screen; callers read the results back with
    ''' AddAllWksAccountsListToListView.
    ''' </summary>
    Private Sub LoadEnumeratedUserAndGroupDataToListViewByUserRequest(ByVal strWKSName As String, ByVal strServerName As String, ByVal IsSharePopupMenu As Boolean)
        Dim intCount As Short
        Dim objEnumAccount As NTFSChangeAuditorAnalyser.Enumerator
        Dim strAccountName() As String = Nothing
        Dim strDomainName() As String = Nothing
        Dim strUserName() As String
        Dim DlgReturnValue As Windows.Forms.DialogResult
        strUserName = Nothing
        intCount = 0
        Try
            StartupModule.GObj_DataHandler.GStr_Resource = "Power Search"
            StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-UserGroups"
            objEnumAccount = New NTFSChangeAuditorAnalyser.Enumerator
            objEnumAccount.GObj_DataHandler = StartupModule.GObj_DataHandler
            intCount = 0
            ' ReDim with intCount + 1 gives each array two elements, 0 and 1. Only index 0 is
            ' filled, so index 1 reaches the Enumerator as Nothing.
            ReDim strAccountName(intCount + 1)
            ReDim strDomainName(intCount + 1)
            ReDim strUserName(intCount + 1)
            Dim strAbsoluteServerName As String = strServerName
            ' Everything up to and including the first backslash is dropped: CORP\FS01 becomes
            ' FS01, and a name without a backslash is kept as it is.
            If InStr(strAbsoluteServerName, "\") Then
                strAbsoluteServerName = Mid(strAbsoluteServerName, InStr(strAbsoluteServerName, "\") + 1)
            End If
            strAccountName(intCount) = strAbsoluteServerName
            Dim strReqUserName As String = String.Empty
            Dim strReqPassword As String = String.Empty
            ' Credential order: the name passed as strWKSName first, then the stripped computer
            ' name if either value is empty, then a frmSession prompt when GetNetBiosDomainName
            ' fails.
            ADConnectionManager.GetUserNamePasswordForDomain(strWKSName, strReqUserName, strReqPassword)
            If String.IsNullOrEmpty(strReqUserName) Or String.IsNullOrEmpty(strReqPassword) Then
                ADConnectionManager.GetUserNamePasswordForDomain(strAbsoluteServerName, strReqUserName, strReqPassword)
            End If
            DlgReturnValue = Nothing
            If Utilities.GetNetBiosDomainName(strAbsoluteServerName, strReqUserName, strReqPassword, "", True, Nothing, "") = False Then
                With frmSession
                    .ServerNameLabel.Text = (strAbsoluteServerName)
                    DlgReturnValue = .ShowDialog
                    If DlgReturnValue = Windows.Forms.DialogResult.Cancel Then
                        Exit Sub
                    End If
                    ADConnectionManager.GetUserNamePasswordForDomain(strAbsoluteServerName, strReqUserName, strReqPassword)
                End With
            Else
                ADConnectionManager.GetUserNamePasswordForDomain(strAbsoluteServerName, strReqUserName, strReqPassword)
            End If
            ' Slot 0 of strDomainName receives the user name and slot 0 of strUserName the
            ' password. objEnumAccount.Collect takes the arrays in that order after
            ' strAccountName.
            strDomainName(intCount) = strReqUserName
            strUserName(intCount) = strReqPassword
            ' The Enumerator Access database or SQL tables are checked just before collection.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                StartupModule.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            objEnumAccount.Collect(strAccountName, strDomainName, strUserName, IsSharePopupMenu)

        Catch ex As Exception
            ' Failures here are logged under the label CollectAllPrincipalAccounts, not under this
            ' method's name.
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "CollectAllPrincipalAccounts")
        Finally
            objEnumAccount = Nothing
            strAccountName = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Fills a DataGridView with DC accounts for several computers and keeps the rows already bound
    ''' to it. strServerName is placed inside IN ( ) exactly as given, so it must already be a
    ''' comma-separated list of quoted values.
    ''' </summary>
    Public Sub LoadDCAllAccountsListToListView(ByRef objgrdview As DataGridView, ByRef strServerName As String, ByRef strDBName As String)
        On Error Resume Next

        Dim strSQLQuery As String = String.Empty
        Dim objData As OleDb.OleDbDataAdapter
        Dim objDBCon As OleDb.OleDbConnection
        Dim objSqlCon As SqlClient.SqlConnection
        Dim objsdata As DataSet
        Dim objSqldata As SqlClient.SqlDataAdapter
        Dim objdatatable As DataTable
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strSQLQuery = "Select [Account Name],[Account Type],[ServerName] as [Server Name] from [tblDCAllAccounts] where [ServerName] in  (" & strServerName & ")"
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            strSQLQuery = "Select [Account Name],[Account Type],[ServerName] as [Server Name]  from [" & strDBName & "].dbo.[" & ADConnectionManager.GetSQLTablesName() & "EnumerationtblDCAllAccounts] where [ServerName] in  (" & strServerName & ")"

        End If
        objDBCon = Nothing
        objData = Nothing
        objSqlCon = Nothing
        objdatatable = New DataTable
        ' An existing DataSource is taken as the table of earlier results and merged into the new
        ' query result, so each call adds to what the grid already showed.
        If objgrdview.DataSource IsNot Nothing Then
            objdatatable = objgrdview.DataSource
        Else
            objgrdview.DataSource = Nothing
        End If
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            If ReportHelpers.OpenOLEDBConnection(objDBCon, strDBName) Then
                objData = New OleDb.OleDbDataAdapter(strSQLQuery, objDBCon)
                objsdata = New Data.DataSet
                ' Results land in a table named ResultTable, which becomes the new DataSource.
                objData.Fill(objsdata, "ResultTable")
                If objdatatable IsNot Nothing And objdatatable.Rows.Count > 0 Then
                    objsdata.Tables("ResultTable").Merge(objdatatable)
                End If
                objgrdview.DataSource = objsdata.Tables("ResultTable")
            End If
            ReportHelpers.CloseOLEDBConnection(objDBCon)
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            ' The SQL Server connection is opened with an empty database argument; the query names
            ' strDBName itself in the three-part dbo form.
            If ReportHelpers.OpenSQLConnection(objSqlCon, "") Then
                objSqldata = New SqlClient.SqlDataAdapter(strSQLQuery, objSqlCon)
                objsdata = New Data.DataSet
                objSqldata.Fill(objsdata, "ResultTable")
                If objdatatable IsNot Nothing And objdatatable.Rows.Count > 0 Then
                    objsdata.Tables("ResultTable").Merge(objdatatable)
                End If
                objgrdview.DataSource = objsdata.Tables("ResultTable")
                objSqldata = Nothing
            End If
            ReportHelpers.CloseSQLConnection(objSqlCon, False)
        End If
    End Sub


    Private Sub RdPrincipalsAccessCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub rdio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' In Active Directory mode, binding options are refreshed and tvwUserListServers is
        ' refilled with FillTreeWithDomains; in other modes nothing happens.
        If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
            ADConnectionManager.GetBindingOptions("", False, Nothing, True)
            ReportHelpers.FillTreeWithDomains(tvwUserListServers, False, False, "computers", False)
        End If

    End Sub
    Public Shared Sub AddItem(ByVal ReferenceNode As TreeNode, ByVal values As String, ByVal Type As String, ByVal isProfile As Boolean)
        Try
            ' TreeNodeCollection key lookup ignores case, so accounts that differ only in case
            ' share one node.
            If ReferenceNode.Nodes.ContainsKey("*$^&@" & values) = False Then
                ' New account nodes start with the unchecked1 image, so they count as selected
                ' only after a click ticks them.
                ReferenceNode.Nodes.Add("*$^&@" & values, values, "unchecked1", "unchecked1")
                ReferenceNode.Nodes("*$^&@" & values).Tag = "*$^&@" & Type
            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "AddItem")
        End Try
    End Sub

    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindButton.Click
        ' Blank or whitespace-only text is ignored here; clearing the highlights goes through
        ' cmdClear_Click instead.
        If Not String.IsNullOrEmpty(SearchTextBox.Text.Trim) Then
            FindTreeViewItem(SearchTextBox.Text, tvwUserListServers, False)
        End If
    End Sub
    ''' <summary>
    ''' Walks every node of tvwItem and paints matches yellow and non-matches white, but only for
    ''' nodes showing checked1, unchecked1 or users. The result is False on every path.
    ''' </summary>
    Public Function FindTreeViewItem(ByVal strItemText As String, ByRef tvwItem As TreeView, ByVal blnIgnore As Boolean)
        Dim result As Boolean = False
        Try
            For Each objTreeNode As TreeNode In tvwItem.Nodes
                ''search only searchable nodes
                If objTreeNode.ImageKey = "checked1" Or objTreeNode.ImageKey = "unchecked1" Or objTreeNode.ImageKey = "users" Then
                    Dim TemStr As String
                    TemStr = objTreeNode.Text
                    If Not String.IsNullOrWhiteSpace(strItemText) Then
                        ' The Contains test already covers the StartsWith and Equals tests, so in
                        ' effect any node whose text contains the search text, ignoring case, is
                        ' highlighted. Searching adm marks both Administrators and Domain Admins.
                        If TemStr.ToLower.Contains(strItemText.ToLower) Or TemStr.ToLower.StartsWith(strItemText.ToLower) Or String.Equals(objTreeNode.Text, strItemText, StringComparison.InvariantCultureIgnoreCase) Then
                            objTreeNode.BackColor = Color.Yellow
                        Else
                            objTreeNode.BackColor = Color.White
                        End If
                    Else
                        objTreeNode.BackColor = Color.White
                    End If

                End If

                ' Children are searched whether or not the top-level node was itself searchable.
                SearchSubNodes(objTreeNode, strItemText, blnIgnore)
            Next
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "FindTreeViewItem")
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Recursive step of FindTreeViewItem with the same matching rule. Blank search text resets
    ''' each searchable node to white.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef Node As TreeNode, ByVal strSearchText As String, ByVal blnIgnore As Boolean)
        Dim strCurrentText As String
        Try
            If Node.ImageKey = "checked1" Or Node.ImageKey = "unchecked1" Or Node.ImageKey = "users" Then
                strCurrentText = Node.Text
                If Not String.IsNullOrWhiteSpace(strSearchText) Then
                    If strCurrentText.ToLower.Contains(strSearchText.ToLower) Or strCurrentText.ToLower.StartsWith(strSearchText.ToLower) Or String.Equals(Node.Text, strSearchText, StringComparison.InvariantCultureIgnoreCase) Then
                        Node.BackColor = Color.Yellow
                    Else
                        Node.BackColor = Color.White
                    End If
                Else
                    Node.BackColor = Color.White
                End If
            End If
            If Node.Nodes.Count > 0 Then
                For Each objTreeNode As TreeNode In Node.Nodes
                    SearchSubNodes(objTreeNode, strSearchText, blnIgnore)
                Next

            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "SearchSubNodes")
        End Try
    End Sub

    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearButton.Click
        SearchTextBox.Clear()
        ' Passing the now empty text through FindTreeViewItem turns every searchable node back to
        ' white.
        FindTreeViewItem(SearchTextBox.Text, tvwUserListServers, False)
    End Sub
  
  
    ''' <summary>
    ''' Empties the servers tree and shows the add-domains button only in Active Directory mode.
    ''' Errors are logged under cboHostOption_SelectedIndexChanged.
    ''' </summary>
    Private Sub rdio_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            tvwUserListServers.Nodes.Clear()
            If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
                AddDomainsToolbarButton.Visible = True

            Else
                AddDomainsToolbarButton.Visible = False

            End If

        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "cboHostOption_SelectedIndexChanged")
        End Try
    End Sub

    Private Sub tsAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddDomainsToolbarButton.Click


        ' Only in Active Directory mode does the click ask for binding options and add domains to
        ' tvwUserListServers; in other modes it does nothing.
        If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
            ADConnectionManager.GetBindingOptions("", False, Nothing, True)
            ReportHelpers.FillTreeWithDomainsEXWithSeperator(tvwUserListServers, False, False, "computers", False)
        End If
    End Sub
    ''' <summary>
    ''' Enumerates the scanserver nodes under RootNode. Direct children are handled in the loop, and
    ''' TraverseSubNodeAndEnumerateUsers then walks each child's subtree depth-first. ServerName and
    ''' ReferenceTreeNode are updated for each computer, so after the call they describe the last
    ''' one processed.
    ''' </summary>
    Public Sub TraverseEachServerNodeAndEnumerateUsers(ByRef RootNode As TreeNode)
        Try
            If RootNode.Nodes.Count > 0 Then
                Dim objNode As TreeNode
                For Each objNode In RootNode.Nodes

                    If objNode.Tag = "scanserver" Then
                        If objNode.Parent IsNot Nothing Then
                            ' The computer name comes from the node text. A DC parent sends it
                            ' through CollectAllUserAndGroupAccounts and the DC table; every other
                            ' parent sends it through the workstation path, with the parent's text
                            ' as the credential lookup name.
                            _strServerName = objNode.Text
                            Dim strServerName As String
                            Dim strWKSName As String
                            Dim strDomainName As String
                            If objNode.Parent.Tag = "DC" Then
                                If Not objNode.Parent Is Nothing Then
                                    strServerName = objNode.Parent.Text
                                    Me.ServerName = _strServerName
                                    CollectAllUserAndGroupAccounts(_strServerName, strServerName, False)
                                    ReferenceTreeNode = objNode
                                    ISScanProfile = True
                                    AddDCAllAccountsListToListView(objNode, _strServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)

                                Else
                                    strDomainName = String.Empty
                                    If Not objNode.Parent Is Nothing Then strDomainName = objNode.Parent.Text
                                    LoadEnumeratedUserAndGroupDataToListViewByUserRequest(strDomainName, _strServerName, False)
                                    Me.ServerName = _strServerName
                                    ReferenceTreeNode = objNode
                                    AddAllWksAccountsListToListView(objNode, _strServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)

                                End If
                            ElseIf objNode.Parent.Tag = "WKC" Then
                                strWKSName = String.Empty
                                If Not objNode.Parent Is Nothing Then strWKSName = objNode.Parent.Text
                                LoadEnumeratedUserAndGroupDataToListViewByUserRequest(strWKSName, _strServerName, False)
                                Me.ServerName = _strServerName
                                ReferenceTreeNode = objNode
                                AddAllWksAccountsListToListView(objNode, _strServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                            Else

                                strWKSName = String.Empty
                                If Not objNode.Parent Is Nothing Then strWKSName = objNode.Parent.Text
                                LoadEnumeratedUserAndGroupDataToListViewByUserRequest(strWKSName, _strServerName, False)
                                Me.ServerName = _strServerName
                                ReferenceTreeNode = objNode
                                AddAllWksAccountsListToListView(objNode, _strServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)

                            End If

                        End If
                    End If
                    TraverseSubNodeAndEnumerateUsers(objNode)
                Next
            End If

        Catch ex As Exception
            ' Failures are logged under the label LoadSharesToTreeView.
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadSharesToTreeView")
        End Try

    End Sub

    ''' <summary>
    ''' Recursive walk used by TraverseEachServerNodeAndEnumerateUsers: a scanserver node is
    ''' enumerated with the same branching, then each child is visited. It has no error handler of
    ''' its own, so an exception reaches the caller's Try.
    ''' </summary>
    Public Sub TraverseSubNodeAndEnumerateUsers(ByRef SubNode As TreeNode)

        If SubNode.Tag = "scanserver" Then
            If SubNode.Parent IsNot Nothing Then
                _strServerName = SubNode.Text
                Dim strServerName As String
                Dim strWKSName As String
                Dim strDomainName As String
                If SubNode.Parent.Tag = "DC" Then
                    If Not SubNode.Parent Is Nothing Then
                        strServerName = SubNode.Parent.Text
                        Me.ServerName = _strServerName
                        CollectAllUserAndGroupAccounts(_strServerName, strServerName, False)
                        ReferenceTreeNode = SubNode
                        AddDCAllAccountsListToListView(SubNode, _strServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)

                    Else
                        strDomainName = String.Empty
                        If Not SubNode.Parent Is Nothing Then strDomainName = SubNode.Parent.Text
                        LoadEnumeratedUserAndGroupDataToListViewByUserRequest(strDomainName, _strServerName, False)
                        Me.ServerName = _strServerName
                        ReferenceTreeNode = SubNode
                        AddAllWksAccountsListToListView(SubNode, _strServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                    End If
                ElseIf SubNode.Parent.Tag = "WKC" Then
                    strWKSName = String.Empty
                    If Not SubNode.Parent Is Nothing Then strWKSName = SubNode.Parent.Text
                    LoadEnumeratedUserAndGroupDataToListViewByUserRequest(strWKSName, _strServerName, False)
                    Me.ServerName = _strServerName
                    ReferenceTreeNode = SubNode
                    AddAllWksAccountsListToListView(SubNode, _strServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)

                Else
                    strWKSName = String.Empty
                    If Not SubNode.Parent Is Nothing Then strWKSName = SubNode.Parent.Text
                    LoadEnumeratedUserAndGroupDataToListViewByUserRequest(strWKSName, _strServerName, False)
                    Me.ServerName = _strServerName
                    ReferenceTreeNode = SubNode
                    AddAllWksAccountsListToListView(SubNode, _strServerName, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)

                End If

            End If
        End If
        If SubNode.Nodes.Count > 0 Then
            Dim objNode As TreeNode

            For Each objNode In SubNode.Nodes
                TraverseSubNodeAndEnumerateUsers(objNode)
            Next

        End If

    End Sub
    ''' <summary>
    ''' Adds the Scan Profiles (Users/Groups) branch, keyed SCAN USER, to tvw. Saved profiles become
    ''' unchecked1 children tagged UserList, which AtleastOneUserSelected accepts as a selection
    ''' once ticked.
    ''' </summary>
    Private Sub LoadExitingUserprofiles(ByRef tvw As TreeView)
        Dim intIndex As Long
        Dim objnode As TreeNode
        Dim strAllProfiles As String
        Dim result As Integer
        Dim lsProfiles As New List(Of String)
        result = 0
        intIndex = 0
        Cursor.Current = Cursors.WaitCursor
        Try
            ' There are three outcomes. Profiles found gives one child per profile.
            ' GetSavedUserProfiles returning False gives the branch with a single placeholder
            ' child. True with an empty list adds no branch at all.
            If ReportHelpers.GetSavedUserProfiles(lsProfiles) Then
                If lsProfiles.Count > 0 Then


                    ' An existing SCAN USER branch is reused rather than added a second time.
                    If tvw.Nodes.ContainsKey("SCAN USER") = False Then
                        tvw.Nodes.Add("SCAN USER", "Scan Profiles (Users/Groups)")
                        tvw.Nodes.Item("SCAN USER").ImageKey = "dots"
                        tvw.Nodes.Item("SCAN USER").SelectedImageKey = "dots"
                        tvw.Nodes.Item("SCAN USER").NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                        tvw.Nodes.Item("SCAN USER").Text += ""
                    End If

                    For Each strAllProfiles In lsProfiles
                        If tvw.Nodes.ContainsKey("SCAN USER") Then
                            ' Every profile node shares the key UserList, so nodes are told apart
                            ' by their text; the UserList tag is what the selection check reads.
                            objnode = tvw.Nodes("SCAN USER").Nodes.Add("UserList", strAllProfiles)
                            objnode.Tag = "UserList"
                            objnode.ImageKey = "unchecked1"
                            objnode.SelectedImageKey = "unchecked1"
                        End If
                    Next

                End If
            Else
                objnode = tvw.Nodes.Add("SCAN USER", "Scan Profiles (Users/Groups)")
                objnode.ImageKey = "dots"
                objnode.SelectedImageKey = "dots"
                objnode.NodeFont = New Font("Tahoma", 8, FontStyle.Bold)
                objnode.Text += ""
                ' This second NodeFont assignment replaces the Tahoma font set just above, leaving
                ' the form's default font in bold.
                objnode.NodeFont = New Font(DefaultFont, FontStyle.Bold)
                ' The placeholder uses the dots image rather than a check image, so clicking it
                ' does not toggle a tick and it is not counted as a selection.
                objnode.Nodes.Add("User", "<No Users and Groups Profile found. Configure using Scan Profiles Manager.>")
                objnode.Nodes("User").ImageKey = "dots"
                objnode.Nodes("User").SelectedImageKey = "dots"

            End If
            If tvw.Nodes.ContainsKey("SCAN USER") Then
                ' The branch is expanded whenever it exists, so saved profiles are visible without
                ' a click.
                tvw.Nodes.Item("SCAN USER").Expand()
            End If
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "LoadExitingUserprofiles")
        Finally
            ' The wait cursor is restored on every path, including after a logged error.
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Collapse handler for ScanProfilesTree. The flags it sets are shared with tvwUserListServers,
    ''' so a collapse in one tree affects the next check-image click in either tree.
    ''' </summary>
    Private Sub ServersTVwSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles ScanProfilesTree.AfterCollapse
        blnChkBoxClick = True
        blnIsExpand = False
    End Sub

    ''' <summary>
    ''' Expansion handler for ScanProfilesTree, with the same steps as tvwFileServer_AfterExpand.
    ''' The difference is that new computers are filled into ScanProfilesTree and the replayed click
    ''' goes to tvwScanProfiles_NodeMouseClick.
    ''' </summary>
    Private Sub ServersTVwAfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles ScanProfilesTree.AfterExpand


        Dim objNode As TreeNode
        objNode = e.Node
        blnChkBoxClick = False
        blnIsExpand = True
        'unable to check the checkbox for the net node
        If objNode.ImageKey = "net" Then
            Exit Sub
        End If

        If objNode.FirstNode.ImageKey = "torch" Then
            'search all the servers in the selected domain and add them to the tree
            MainForm.msg.Text = "Searching servers in '" & objNode.Text & "' domain..."

            ReportHelpers.FillTreeWithComputersEXForShares(ScanProfilesTree, objNode, False, "unchecked", "", True, False, False)

            Application.DoEvents()
            MainForm.msg.Text = ""
            ' As in the other expand handler, this test is just objNode.Checked: the state is
            ' flipped and a synthetic click with no mouse button is replayed.
            If objNode.Checked AndAlso (objNode.Checked Or Not objNode.Checked) Then
                blnClickOnPlusNode = False
                objNode.Checked = IIf(objNode.Checked, False, True)
                tvwScanProfiles_NodeMouseClick(ScanProfilesTree, New TreeNodeMouseClickEventArgs(objNode, Windows.Forms.MouseButtons.None, 0, 0, 0))
            End If
        End If
        ' Browsed server nodes found in this tree are enumerated with Collect, or the workstation
        ' path under WKC, and read back with isProfile False.
        If objNode.Tag = "server" And objNode.FirstNode.Tag = "#SHARE#" Then

            If objNode.Nodes.ContainsKey("#SHARE#") Then objNode.Nodes("#SHARE#").Remove()
            MainForm.msg.Text = "Searching shares inWorkstations '" & objNode.Text & "' ..."

            If objNode.Tag = "server" Then
                Dim strSharename As String
                Dim strServerName As String
                Dim strDomainName As String

                strSharename = objNode.Text
                If Not objNode.Parent Is Nothing Then
                    If objNode.Parent.Tag = "DC" Then
                        If Not objNode.Parent.Parent Is Nothing Then
                            strServerName = objNode.Parent.Parent.Text
                            _strServerName = strSharename
                            Collect(strSharename, strServerName, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            _objReferenceNode = objNode
                            _isscanprofile = False

                            AddAllWksAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName), False)

                        Else
                            strDomainName = String.Empty
                            If Not objNode.Parent.Parent Is Nothing Then strDomainName = objNode.Parent.Parent.Text
                            Collect(strSharename, strDomainName, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            _strServerName = strSharename
                            _objReferenceNode = objNode
                            _isscanprofile = False
                            AddAllWksAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName), False)

                        End If
                    ElseIf objNode.Parent.Tag = "WKC" Then
                        Dim strWksname As String
                        strWksname = String.Empty
                        If Not objNode.Parent.Parent Is Nothing Then strWksname = objNode.Parent.Parent.Text
                        LoadEnumeratedUserAndGroupDataToListViewByUserRequest(strWksname, strSharename, False)
                        _strServerName = strSharename
                        _objReferenceNode = objNode
                        _isscanprofile = False
                        AddAllWksAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), False)
                    End If
                End If
            End If
            Application.DoEvents()
            MainForm.msg.Text = ""
        End If
        ' Scan-profile computers: DC parents use CollectAllUserAndGroupAccounts and the DC table,
        ' all others the workstation path, and each is read back with isProfile True.
        If objNode.Tag = "scanserver" Then
            If objNode.Nodes.ContainsKey("#USER_NAME#") Then objNode.Nodes("#USER_NAME#").Remove()
            MainForm.msg.Text = "Searching shares inWorkstations '" & objNode.Text & "' ..."
            If objNode.Tag = "scanserver" Then
                Dim strSharename As String
                Dim strServerName As String
                Dim strDomainName As String

                strSharename = objNode.Text
                If Not objNode.Parent Is Nothing Then
                    If objNode.Parent.Tag = "DC" Then
                        If Not objNode.Parent Is Nothing Then
                            strServerName = objNode.Parent.Text
                            _strServerName = strSharename
                            CollectAllUserAndGroupAccounts(strSharename, strServerName, False)
                            _objReferenceNode = objNode
                            _isscanprofile = True
                            AddDCAllAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)

                        Else
                            strDomainName = String.Empty
                            If Not objNode.Parent Is Nothing Then strDomainName = objNode.Parent.Text
                            LoadEnumeratedUserAndGroupDataToListViewByUserRequest(strDomainName, strSharename, False)
                            _strServerName = strSharename
                            _objReferenceNode = objNode
                            _isscanprofile = True
                            AddAllWksAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)


                        End If
                    ElseIf objNode.Parent.Tag = "WKC" Then
                        Dim strWksname As String
                        strWksname = String.Empty

                        If Not objNode.Parent Is Nothing Then strWksname = objNode.Parent.Text
                        LoadEnumeratedUserAndGroupDataToListViewByUserRequest(strWksname, strSharename, False)
                        _strServerName = strSharename
                        _objReferenceNode = objNode
                        _isscanprofile = True
                        AddAllWksAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                    Else
                        Dim strWksname As String
                        strWksname = String.Empty

                        If Not objNode.Parent Is Nothing Then strWksname = objNode.Parent.Text
                        LoadEnumeratedUserAndGroupDataToListViewByUserRequest(strWksname, strSharename, False)
                        _strServerName = strSharename
                        _objReferenceNode = objNode
                        _isscanprofile = True
                        AddAllWksAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                    End If
                End If

            End If
            If objNode.Tag = "rootscan" Then

                TraverseEachServerNodeAndEnumerateUsers(objNode)

            End If
            Application.DoEvents()
            MainForm.msg.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Click handler for ScanProfilesTree. Its flow matches tvwFileServer_NodeMouseClick, but it
    ''' selects and re-images nodes in ScanProfilesTree, and the replayed clicks from
    ''' ServersTVwAfterExpand arrive here.
    ''' </summary>
    Private Sub tvwScanProfiles_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles ScanProfilesTree.NodeMouseClick
        Dim objNode As TreeNode
        objNode = e.Node
        Dim intCheck As Short

        On Error Resume Next

        If blnClickOnPlusNode Then
            Exit Sub
        End If
        If (objNode.ImageKey = "unchecked1" Or objNode.ImageKey = "checked1") Then

            If blnIsExpand Then
                blnIsExpand = False
                blnChkBoxClick = False
                Exit Sub
            ElseIf blnChkBoxClick Then
                blnChkBoxClick = False
                blnIsExpand = False
                Exit Sub
            End If
        End If
        ' The tick lives in ImageKey and SelectedImageKey; both are flipped together on the
        ' selected node.
        ScanProfilesTree.SelectedNode = objNode

        If objNode.ImageKey = "unchecked1" Then

            ScanProfilesTree.SelectedNode.ImageKey = "checked1"
            ScanProfilesTree.SelectedNode.SelectedImageKey = "checked1"
        ElseIf objNode.ImageKey = "checked1" Then

            ScanProfilesTree.SelectedNode.ImageKey = "unchecked1"
            ScanProfilesTree.SelectedNode.SelectedImageKey = "unchecked1"

        End If
        OkButton.Enabled = AtleastOneUserSelected(IIf(FileServerTabs.SelectedIndex = 0, tvwUserListServers, ScanProfilesTree))
        ' Ticking a rootscan node here enumerates and loads every scan-profile computer below it.
        If objNode.Tag = "rootscan" And objNode.ImageKey = "checked1" Then
            TraverseEachServerNodeAndEnumerateUsers(objNode)
        End If


        If objNode.Tag = "server" And objNode.FirstNode.Tag = "#SHARE#" Then

            If objNode.Nodes.ContainsKey("#SHARE#") Then objNode.Nodes("#SHARE#").Remove()
            MainForm.msg.Text = "Searching shares inWorkstations '" & objNode.Text & "' ..."

            If objNode.Tag = "server" Then
                Dim strSharename As String
                Dim strServerName As String
                Dim strDomainName As String

                strSharename = objNode.Text
                If Not objNode.Parent Is Nothing Then
                    If objNode.Parent.Tag = "DC" Then
                        If Not objNode.Parent.Parent Is Nothing Then
                            strServerName = objNode.Parent.Parent.Text
                            _strServerName = strSharename
                            Collect(strSharename, strServerName, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            _objReferenceNode = objNode
                            _isscanprofile = False

                            AddAllWksAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName), False)

                        Else
                            strDomainName = String.Empty
                            If Not objNode.Parent.Parent Is Nothing Then strDomainName = objNode.Parent.Parent.Text
                            Collect(strSharename, strDomainName, mGlob.RetrieveDataFromConfiguration(), mGlob.CurrentPath("PelveraNTFSSecurityManagementSuiteErrorLog.Log", True))
                            _strServerName = strSharename
                            _objReferenceNode = objNode
                            _isscanprofile = False
                            AddAllWksAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath(ENUMERATION, True), ADConnectionManager.GetSQLDBName), False)

                        End If
                    ElseIf objNode.Parent.Tag = "WKC" Then
                        Dim strWksname As String
                        strWksname = String.Empty
                        If Not objNode.Parent.Parent Is Nothing Then strWksname = objNode.Parent.Parent.Text
                        LoadEnumeratedUserAndGroupDataToListViewByUserRequest(strWksname, strSharename, False)
                        _strServerName = strSharename
                        _objReferenceNode = objNode
                        _isscanprofile = False
                        AddAllWksAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), False)

                    End If
                End If
            End If
            Application.DoEvents()
            MainForm.msg.Text = ""
        End If
        If objNode.Tag = "scanserver" Then
            If objNode.Nodes.ContainsKey("#USER_NAME#") Then objNode.Nodes("#USER_NAME#").Remove()
            MainForm.msg.Text = "Searching shares inWorkstations '" & objNode.Text & "' ..."
            If objNode.Tag = "scanserver" Then
                Dim strSharename As String
                Dim strServerName As String
                Dim strDomainName As String

                strSharename = objNode.Text
                If Not objNode.Parent Is Nothing Then
                    If objNode.Parent.Tag = "DC" Then
                        If Not objNode.Parent Is Nothing Then
                            strServerName = objNode.Parent.Text
                            _strServerName = strSharename
                            CollectAllUserAndGroupAccounts(strSharename, strServerName, False)
                            _objReferenceNode = objNode
                            _isscanprofile = True
                            AddDCAllAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)

                        Else
                            strDomainName = String.Empty
                            If Not objNode.Parent Is Nothing Then strDomainName = objNode.Parent.Text
                            LoadEnumeratedUserAndGroupDataToListViewByUserRequest(strDomainName, strSharename, False)
                            _strServerName = strSharename
                            _objReferenceNode = objNode
                            _isscanprofile = True
                            AddAllWksAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)


                        End If
                    ElseIf objNode.Parent.Tag = "WKC" Then
                        Dim strWksname As String
                        strWksname = String.Empty

                        If Not objNode.Parent Is Nothing Then strWksname = objNode.Parent.Text
                        LoadEnumeratedUserAndGroupDataToListViewByUserRequest(strWksname, strSharename, False)
                        _strServerName = strSharename
                        _objReferenceNode = objNode
                        _isscanprofile = True
                        AddAllWksAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)
                    Else


                        Dim strWksname As String
                        strWksname = String.Empty

                        If Not objNode.Parent Is Nothing Then strWksname = objNode.Parent.Text
                        LoadEnumeratedUserAndGroupDataToListViewByUserRequest(strWksname, strSharename, False)
                        _strServerName = strSharename
                        _objReferenceNode = objNode
                        _isscanprofile = True
                        AddAllWksAccountsListToListView(objNode, strSharename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")), True)


                    End If


                End If

            End If
            If objNode.Tag = "rootscan" Then

                TraverseEachServerNodeAndEnumerateUsers(objNode)

            End If
            Application.DoEvents()
            MainForm.msg.Text = ""
        End If

        ''''''''For parent when all child are unchecked.

        If objNode.GetNodeCount(False) = 0 Then

            ' A leaf node updates its ancestors, adjusts the counter by one from its Checked
            ' property, and returns before any child propagation.
            ReportHelpers.SetParentNodeChkImage(objNode)

            If objNode.Checked Then
                intCountSelectedServers += 1
            Else
                intCountSelectedServers -= 1
            End If

            Exit Sub

        End If

        ' Ticking a server or scanserver node copies its image key to its direct children only.
        If objNode.Tag = "server" Or objNode.Tag = "scanserver" Then

            If objNode.ImageKey = "checked1" Then
                If objNode.Nodes.Count > 0 Then

                    Dim aNode As TreeNode

                    For Each aNode In objNode.Nodes
                        If aNode.ImageKey = "unchecked1" Then
                            aNode.ImageKey = "checked1"
                        End If
                    Next

                End If
            ElseIf objNode.ImageKey = "unchecked1" Then

                If objNode.Nodes.Count > 0 Then
                    Dim aNode As TreeNode

                    For Each aNode In objNode.Nodes
                        If aNode.ImageKey = "checked1" Then
                            aNode.ImageKey = "unchecked1"
                        End If
                    Next
                End If
            End If
        End If


        If objNode.Parent IsNot Nothing Then
            ReportHelpers.SetParentNodeChkImage(objNode)
        End If

        If objNode.Checked = True Then
            intCountSelectedServers += intCheck
        Else
            intCountSelectedServers -= intCheck

        End If


    End Sub

    ''' <summary>
    ''' Handles both option buttons. Switching changes Checked on both, so the handler runs twice
    ''' per switch, each time clearing tvwUserListServers and refilling it for the mode of whichever
    ''' option is checked.
    ''' </summary>
    Private Sub rdADRadio(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ActiveDirectoryOption.CheckedChanged, ComputerBrowserOption.CheckedChanged
        Try
            tvwUserListServers.Nodes.Clear()
            ' Computer-browser mode disables the three Active Directory filters and the
            ' add-domains button; Active Directory mode enables them and sets the AD enumeration
            ' mode.
            If ComputerBrowserOption.Checked = True Then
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
                ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration

            End If
            ' The refill runs after the mode is set, so FillTreeWithDomainsEXWithSeperator sees
            ' the new EnumerationMode.
            ReportHelpers.FillTreeWithDomainsEXWithSeperator(tvwUserListServers, False, False, "computers", False)
        Catch ex As Exception
            Call mGlob.WriteToLog(Err.Number, Err.Description, MODULE_NAME, "rdADRadio")
        End Try
    End Sub

    Private Sub chkADDomainControllers_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DomainControllersCheckBox.CheckedChanged
        ' The Domain Controllers filter is stored on ADConnectionManager.IsADDomainControllers;
        ' the form keeps no copy of its own.
        If DomainControllersCheckBox.Checked Then
            ADConnectionManager.IsADDomainControllers = True
        Else
            ADConnectionManager.IsADDomainControllers = False
        End If
    End Sub

    Private Sub chkADServers_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ServersCheckBox.CheckedChanged
        ' The Servers filter is stored on ADConnectionManager.IsADServers, not on the form.
        If ServersCheckBox.Checked Then
            ADConnectionManager.IsADServers = True
        Else
            ADConnectionManager.IsADServers = False
        End If
    End Sub


    Private Sub chkADWorkstations_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WorkstationsCheckBox.CheckedChanged
        ' The Workstations filter is stored on ADConnectionManager.IsADWorkstations, not on the
        ' form.
        If WorkstationsCheckBox.Checked Then
            ADConnectionManager.IsADWorkstations = True
        Else
            ADConnectionManager.IsADWorkstations = False
        End If
    End Sub
End Class
End Namespace
