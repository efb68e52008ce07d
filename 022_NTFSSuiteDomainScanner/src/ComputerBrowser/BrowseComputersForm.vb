' Lets the user pick computers, grouped by domain, from a tree, and copies the checked ones into a
' grid supplied by the caller. The tree fills in two stages. A domain loader adds one node per
' domain, each with a "torch" placeholder child; the domains come from the scan profile in
' network-browse mode or from ADConnectionManager in Active Directory mode. Computers are loaded
' only when a domain is expanded, or when a domain still holding its placeholder is checked at OK.
' The enumeration mode and the AD filter flags live in ADConnectionManager and are shared with the
' rest of the program; the radio buttons and checkboxes write straight into them. AppPath,
' ErrorLogFileName, ProfileObject and SourceComputerGridView must be set before the form is shown,
' since Load builds the database object from the first three and OK writes into the grid.
Option Explicit On
Imports System.Collections.Generic
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports System.IO
Imports System.DirectoryServices
Imports NTFSSecurityManagementSuiteCommon
Imports NTFSSuiteDomainScanner

Namespace ComputerBrowser
Friend Class BrowseComputersForm
    Inherits System.Windows.Forms.Form

    Dim lstrAppPath As String

    ''' <summary>
    ''' Path of the error log; when it is empty, the error handlers below skip logging entirely.
    ''' </summary>
    Dim lstrErrorLogFileName As String

    ''' <summary>
    ''' Scan profile handed in by the caller. Load passes it to the database object, and
    ''' LoadDomainsToTree reads the domain list from it.
    ''' </summary>
    Private mobjProfile As ScanProfile

    Private lstrProfileName As String

    Private objSourceComputerListBox As ListBox

    ''' <summary>
    ''' Destination grid for the selection. Column 0 gets "DOMAIN\COMPUTER" in upper case and column
    ''' 1 a blue underlined "Remove" cell.
    ''' </summary>
    Private objSourceComputerGridView As DataGridView

    ''' <summary>
    ''' False until the first Activated event, which builds the tree once.
    ''' </summary>
    Private m_blnFirstTime As Boolean

    ''' <summary>
    ''' Set by KeyDown when the pressed key is one that should not change check state. The next
    ''' NodeMouseClick consumes it and skips propagation.
    ''' </summary>
    Private m_bNodeKeyPress As Boolean

    ''' <summary>
    ''' Procedure name written to the log with every error raised here.
    ''' </summary>
    Private Const C_STR_PROCNAME As String = "frmBrowseComputers"

    ''' <summary>
    ''' Created in Load and released in FormClosed; the NTFS-mode computer loaders use it.
    ''' </summary>
    Private m_DBObject As ScanDatabase
    Public WriteOnly Property ProfileObject() As ScanProfile
        Set(value As ScanProfile)
            mobjProfile = value
        End Set
    End Property

    Public Property ProfileName() As String
        Get
            Return lstrProfileName
        End Get
        Set(ByVal Value As String)
            lstrProfileName = Value
        End Set
    End Property

#Region "Properties"

    Public Property AppPath() As String

        Get

            Return lstrAppPath

        End Get

        Set(ByVal Value As String)

            lstrAppPath = Value

        End Set

    End Property

    Public WriteOnly Property SourceComputerListBox() As ListBox

        Set(ByVal Value As ListBox)

            objSourceComputerListBox = Value

        End Set

    End Property

    Public WriteOnly Property SourceComputerGridView() As DataGridView

        Set(ByVal Value As DataGridView)

            objSourceComputerGridView = Value

        End Set

    End Property

    Public Property ErrorLogFileName() As String

        Get
            Return lstrErrorLogFileName
        End Get

        Set(ByVal Value As String)

            lstrErrorLogFileName = Value

        End Set

    End Property

#End Region

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' OK handler. It saves the current enumeration settings, loads any checked domain that was
    ''' never expanded, and copies every checked computer into the grid. The form closes unless the
    ''' tree has domains but nothing is checked. Any exception is logged and the form stays open.
    ''' </summary>
    Private Sub TransferSelectedServers(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        Dim HostfileName As String

        Dim m_blnAtleastOneCheck As Boolean

        Dim nodeEnterprise As TreeNode

        Dim objex As Exception

        m_blnAtleastOneCheck = False

        Try

            If optNetBrowser.Checked Then

                ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION

            ElseIf optAD.Checked Then

                ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration

            End If

            Dim strLogDirectory As String = "Settings"
            ' Passes the current mode and the AD filter flags, together with the settings file
            ' Settings\SQLServerDetails.xml, so later scans see the choices made in this dialog.
            mGlob.CheckandCreateDatabaseSettings(Path.Combine(mGlob.CurrentPath(strLogDirectory, True), "SQLServerDetails.xml"), "MDB", False, "", "", ADConnectionManager.EnumerationMode, False, _
                                                    ADConnectionManager.LastlogonFilterDate, ADConnectionManager.IncludeLastlogonFilterDate, "ShowAll", ADConnectionManager.IsADDomainControllers, ADConnectionManager.IsADServers, ADConnectionManager.IsADWorkstations, True)
            '' for each objects load its details in the TreeView.

            If tvwEnterprise.Nodes.Count > 0 Then

                ' Walks the domain nodes, which are the direct children of the single "Enterprise"
                ' root.
                nodeEnterprise = tvwEnterprise.Nodes(0).FirstNode
                Do While Not nodeEnterprise Is Nothing
                    If nodeEnterprise.Checked Then
                        m_blnAtleastOneCheck = True
                        If nodeEnterprise.GetNodeCount(False) > 0 Then
                            ' A "torch" first child means this checked domain was never expanded.
                            ' Its computers are loaded here, and all of them are then checked, so
                            ' checking a domain selects every computer in it.
                            If nodeEnterprise.FirstNode.ImageKey = "torch" Then
                                If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
                                    Dim blnsqlservers As Boolean
                                    ' True for the MS Access backend. In that case the Hosts.lst
                                    ' path is passed as the data source; otherwise the SQL
                                    ' database name is used.
                                    blnsqlservers = ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
                                    HostfileName = "Hosts.lst"
                                    AppHelpers.LoadComputersToTree(IIf(blnsqlservers, mGlob.CurrentPath(HostfileName, True), ADConnectionManager.GetSQLDBName), nodeEnterprise, m_DBObject, Me.tvwEnterprise, lstrErrorLogFileName, "SCPRCOMP")
                                ElseIf ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
                                    AppHelpers.LoadComputersToTreeForAD(nodeEnterprise, Me.tvwEnterprise, lstrErrorLogFileName, "SCPRCOMP")
                                End If
                                SelectLowerNodes(nodeEnterprise, True)
                            End If
                        End If


                    End If

                    ' Runs for checked and unchecked domains alike, because individual computers
                    ' can be checked under a domain that is itself unchecked.
                    RecurseNodes(nodeEnterprise, m_blnAtleastOneCheck)
                    nodeEnterprise = nodeEnterprise.NextNode
                Loop

                If objSourceComputerGridView.Rows.Count > 0 Then

                    objSourceComputerGridView.TabIndex = 0

                End If

                ' The flag is set both by this loop and by RecurseNodes through its ByRef
                ' argument. If the tree is empty, this check is never reached and the form simply
                ' closes.
                If m_blnAtleastOneCheck = False Then

                    MessageBox.Show("Select atleast one Server", "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    Exit Sub

                End If

            End If

            Me.Close()

        Catch objex
            If Not mGlob.ISEmpty(lstrErrorLogFileName) Then
                AppHelpers.WriteToLogFile(lstrErrorLogFileName, Err.Number, Err.Description, C_STR_PROCNAME, "TransferSelectedServers", Nothing)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Appends each checked child of objParentNode to the grid as "PARENT\CHILD" in upper case.
    ''' Names already in the grid are skipped, so pressing OK twice does not duplicate rows. For
    ''' example, domain "CORP" with computer "srv01" becomes "CORP\SRV01". blnAtleastOneCheck
    ''' becomes True as soon as any checked child is found and is never reset here.
    ''' </summary>
    Private Sub RecurseNodes(ByRef objParentNode As TreeNode, ByRef blnAtleastOneCheck As Boolean)

        Dim nodeChild As TreeNode
        Dim lngCount As Integer

        nodeChild = objParentNode.FirstNode
        Do While Not nodeChild Is Nothing

            If nodeChild.Checked Then

                blnAtleastOneCheck = True
                If Not ListItemPresentBR(objSourceComputerGridView, UCase(objParentNode.Text & "\" & nodeChild.Text)) Then
                    lngCount = objSourceComputerGridView.Rows.Add()
                    objSourceComputerGridView.Rows(lngCount).Cells(0).Value = UCase(objParentNode.Text & "\" & nodeChild.Text)
                    objSourceComputerGridView.Rows(lngCount).Cells(1).Value = "Remove"
                    objSourceComputerGridView.Rows(lngCount).Cells(1).Style.ForeColor = Color.Blue
                    objSourceComputerGridView.Rows(lngCount).Cells(1).Style.Font = New Font("Arial", 8, FontStyle.Underline)

                    objSourceComputerGridView.ClearSelection()
                End If

            End If

            nodeChild = nodeChild.NextNode
        Loop

    End Sub

    ''' <summary>
    ''' Counts only the direct children of nodParent that are checked; a Nothing parent gives 0.
    ''' </summary>
    Private Function CountChildren(ByRef nodParent As TreeNode) As Short

        Dim lintCount As Integer
        Dim node As TreeNode

        lintCount = 0
        If Not nodParent Is Nothing Then

            node = nodParent.FirstNode
            Do While Not node Is Nothing

                If node.Checked Then lintCount = lintCount + 1

                node = node.NextNode
            Loop

        End If

        CountChildren = lintCount

    End Function

    ''' <summary>
    ''' Makes a parent's check mirror its children: the parent is checked only when every direct
    ''' child is checked. For example, 3 of 4 checked leaves the parent unchecked.
    ''' </summary>
    Private Sub SelectParent(ByRef objNode As TreeNode)

        Dim nodParent As TreeNode
        Dim sngCount, sngChildCount As Integer

        nodParent = objNode.Parent

        If Not nodParent Is Nothing Then

            sngCount = CountChildren(nodParent)

            sngChildCount = nodParent.GetNodeCount(False)

            If sngCount = sngChildCount Then

                nodParent.Checked = True

            Else

                nodParent.Checked = False

            End If

        End If

    End Sub

    ''' <summary>
    ''' Sets every direct child of objNode to blnSelect. Only one level deep, which matches the
    ''' Enterprise, domain, computer layout.
    ''' </summary>
    Private Sub SelectLowerNodes(ByRef objNode As TreeNode, ByVal blnSelect As Boolean)

        Dim nodChild As TreeNode

        If Not objNode Is Nothing Then

            nodChild = objNode.FirstNode

            If nodChild.Checked = True Or nodChild.Checked = False Then

                Do While Not nodChild Is Nothing

                    If blnSelect = True Then

                        nodChild.Checked = True

                    Else

                        nodChild.Checked = False

                    End If

                    nodChild = nodChild.NextNode

                Loop

            End If

        End If

    End Sub

    ''' <summary>
    ''' Builds the tree on first activation only, by running the mode handler with whichever radio
    ''' button Load selected.
    ''' </summary>
    Private Sub frmBrowseComputers_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated

        If m_blnFirstTime = False Then

            m_blnFirstTime = True

            optAD_CheckedChanged(optAD, eventArgs)

        End If

    End Sub

    ''' <summary>
    ''' Load sets up the database object and the mode controls before the first Activated event
    ''' builds the tree. It ends by emptying the server table so this session starts with no
    ''' leftover computers.
    ''' </summary>
    Private Sub frmBrowseComputers_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Load

        Dim strTablename As String
        Dim dispose As Object = Nothing
        strTablename = String.Empty
        m_bNodeKeyPress = False
        m_blnFirstTime = False
        tvwHiddenSource.ImageList = Me.img16by16
        m_DBObject = New ScanDatabase()
        m_DBObject.AppPath = AppPath
        m_DBObject.ErrorLogFileName = ErrorLogFileName
        m_DBObject.ProfileObject = mobjProfile
        mGlob.SetToolBarButtonsImage(Me.tbrTools, Me.ImgChecklist)
        ' Loads the stored enumeration settings into ADConnectionManager before the mode and flags
        ' are read below.
        mGlob.GetEnumSettings()

        If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then

            optNetBrowser.Checked = True

        Else

            chkADDomainControllers.Checked = ADConnectionManager.IsADDomainControllers
            chkADServers.Checked = ADConnectionManager.IsADServers
            chkADWorkstations.Checked = ADConnectionManager.IsADWorkstations

            optAD.Checked = True

            ' With all three AD filters off nothing would be enumerated, so Servers is switched
            ' on. Its CheckedChanged handler then writes the flag back to ADConnectionManager.
            If ADConnectionManager.IsADDomainControllers = False And ADConnectionManager.IsADServers = False And ADConnectionManager.IsADWorkstations = False Then

                chkADServers.Checked = True
            End If

        End If

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            strTablename = "[tblServers]"
        Else
            ' On SQL the table name carries the configured table prefix plus "SCPRCOMP", the same
            ' tag the computer loaders use.
            strTablename = "[" & ADConnectionManager.GetSQLTablesName() & "SCPRCOMPtblServers]"
        End If
        m_DBObject.DeleteRecords(strTablename, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, mGlob.CurrentPath("Hosts.lst", True), ADConnectionManager.GetSQLDBName()), "")
    End Sub

    Private Sub frmBrowseComputers_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        m_DBObject = Nothing
    End Sub

    ''' <summary>
    ''' Loads a domain's computers on first expansion, detected by the "torch" placeholder that the
    ''' domain loaders add as the only child. Redraw is locked during the load and unlocked by
    ''' passing 0.
    ''' </summary>
    Public Sub tvwEnterprise_AfterExpand(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterExpand

        Dim objExpandingNode As TreeNode
        objExpandingNode = eventArgs.Node
        tvwEnterprise.SelectedNode = objExpandingNode
        If objExpandingNode.GetNodeCount(False) > 0 Then
            If objExpandingNode.FirstNode.ImageKey = "torch" Then
                ' Lets the expand animation paint before the window is locked.
                Application.DoEvents()
                mGlob.LockWindowUpdate(Me.Handle.ToInt32)
                If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
                    Dim blnsqlservers As Boolean
                    blnsqlservers = ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
                    Dim HostfileName As String = "Hosts.lst"
                    AppHelpers.LoadComputersToTree(IIf(blnsqlservers, mGlob.CurrentPath(HostfileName, True), ADConnectionManager.GetSQLDBName), objExpandingNode, m_DBObject, Me.tvwEnterprise, lstrErrorLogFileName, "SCPRCOMP")
                Else
                    AppHelpers.LoadComputersToTreeForAD(objExpandingNode, Me.tvwEnterprise, lstrErrorLogFileName, "SCPRCOMP")
                End If
                mGlob.LockWindowUpdate(0)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Keyboard counterpart of a node click. If IgnoreKeyboardInputForNodeSelection reports the key
    ''' as one to ignore, the flag stays set. Otherwise the selected node is passed to
    ''' NodeMouseClick so its check state propagates as for a mouse click.
    ''' </summary>
    Private Sub tvwEnterprise_KeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwEnterprise.KeyDown

        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        m_bNodeKeyPress = False
        If Not tvwEnterprise.SelectedNode Is Nothing Then

            m_bNodeKeyPress = mGlob.IgnoreKeyboardInputForNodeSelection(KeyCode)

            If Not m_bNodeKeyPress Then

                KeyCode = 0
                tvwEnterprise_NodeMouseClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.SelectedNode, Windows.Forms.MouseButtons.None, 0, 0, 0))

            End If

        End If

    End Sub

    ''' <summary>
    ''' Keeps checks consistent one level at a time. A click on a leaf re-derives its parent's check
    ''' from its siblings, and a click on a node with children pushes its own check down to them. A
    ''' pending key flag is consumed instead of propagating.
    ''' </summary>
    Private Sub tvwEnterprise_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwEnterprise.NodeMouseClick

        Dim objNode As TreeNode

        objNode = e.Node

        If m_bNodeKeyPress Then

            m_bNodeKeyPress = False

        Else

            If objNode.GetNodeCount(False) = 0 Then

                SelectParent(objNode)

            Else

                If objNode.Checked Then

                    SelectLowerNodes(objNode, True)

                Else

                    SelectLowerNodes(objNode, False)

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Finds the node with objNode's Name in the hidden tree, then, for each of that node's
    ''' children, finds the visible node with the same Name. Each match is sent through
    ''' NodeMouseClick so its check state propagates. Lookups go through AppHelpers.GetTreeNode,
    ''' which fills the node variable passed to it.
    ''' </summary>
    Private Sub PopulateAllComputerNodes(ByRef objNode As TreeNode)

        Dim objNodeDomain As TreeNode = Nothing
        Dim objHiddenChildSourceTreeNode As TreeNode
        Dim objNodeEnterprise As TreeNode = Nothing

        Dim strNodeName As String

        objHiddenChildSourceTreeNode = Nothing

        strNodeName = objNode.Name

        AppHelpers.GetTreeNode(strNodeName, tvwHiddenSource, objNodeEnterprise)

        If Not objNodeEnterprise Is Nothing Then

            If objNodeEnterprise.GetNodeCount(False) > 0 Then

                objHiddenChildSourceTreeNode = objNodeEnterprise.FirstNode

                Do While Not objHiddenChildSourceTreeNode Is Nothing

                    strNodeName = objHiddenChildSourceTreeNode.Name

                    AppHelpers.GetTreeNode(strNodeName, tvwEnterprise, objNodeDomain)

                    If Not objNodeDomain Is Nothing Then

                        tvwEnterprise_NodeMouseClick(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(objNodeDomain, Windows.Forms.MouseButtons.None, 0, 0, 0))

                    End If

                    objHiddenChildSourceTreeNode = objHiddenChildSourceTreeNode.NextNode

                Loop

            End If

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds domain and computer nodes from list items of the form "DOMAIN\COMPUTER". For
    ''' "Corp\Srv01", InStr gives 5, so the domain is "Corp" (key "corp", text "CORP") and the
    ''' computer node gets key "corp\srv01" and text "SRV01". A domain node is created only if no
    ''' node keyed by the lower-case domain exists yet.
    ''' </summary>
    Private Sub GetChildrenFromMDB(ByRef objServer As ListBox, ByRef objEnterprise As TreeView)

        On Error GoTo ModuleError

        Dim nodeEnterprise As TreeNode
        Dim nodeDomain As TreeNode
        Dim intindex As Integer
        Dim intRowcount As Integer
        Dim lstrcomputer As String
        Dim sngpos As Short
        Dim lng_id As String
        Dim lstrcomputername As String
        nodeEnterprise = Nothing
        nodeDomain = Nothing

        If objServer.Items.Count > 0 Then

            intRowcount = objServer.Items.Count - 1

            nodeEnterprise = objEnterprise.Nodes.Add("Enterprise")

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            For intindex = 0 To intRowcount

                lstrcomputer = Support.GetItemString(objServer, intindex)

                ' An item with no backslash gives 0 here, which makes Mid fail on the next line.
                ' Control then goes to ModuleError, the error is logged and the loop stops.
                sngpos = InStr(lstrcomputer, "\")

                lng_id = Mid(lstrcomputer, 1, sngpos - 1)
                lstrcomputername = Mid(lstrcomputer, sngpos + 1)

                AppHelpers.GetTreeNode(LCase(lng_id), objEnterprise, nodeDomain)

                If nodeDomain Is Nothing Then

                    nodeDomain = objEnterprise.Nodes.Find(nodeEnterprise.Name, True)(0).Nodes.Add(LCase(lng_id), UCase(lng_id))

                End If

                If Not nodeDomain Is Nothing Then

                    objEnterprise.Nodes.Find(nodeDomain.Name, True)(0).Nodes.Add(LCase(lstrcomputer), UCase(lstrcomputername))

                End If

            Next

        End If

' Reached on success and after any logged error, so the wait cursor is always cleared.
ModuleExit:

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        Exit Sub

ModuleError:

        If Not mGlob.ISEmpty(lstrErrorLogFileName) Then
            AppHelpers.WriteToLogFile(lstrErrorLogFileName, Err.Number, Err.Description, C_STR_PROCNAME, "TransferSelectedServers", Nothing)
        End If
        Resume ModuleExit

    End Sub

    ''' <summary>
    ''' Network-browse domain loader. It clears the tree, adds the "Enterprise" root and then one
    ''' node per domain from the scan profile, each with a placeholder child that AfterExpand and OK
    ''' replace with computers. If ProfileObject was not set, the call fails and the error is
    ''' logged.
    ''' </summary>
    Private Sub LoadDomainsToTree(ByRef objEnterprise As TreeView)

        On Error GoTo ModuleError

        Dim objNodeEnterprise As TreeNode
        Dim objNodeDomain As TreeNode

        Dim intRowcount As Integer
        Dim lstrComputer As String
        Dim intIndex As Integer

        Dim arstrdomainname As Object = Nothing
        Dim lngID As Object = Nothing

        objNodeEnterprise = Nothing
        objNodeDomain = Nothing

        Cursor.Current = Cursors.WaitCursor

        mGlob.LockWindowUpdate(Me.Handle.ToInt32)

        objEnterprise.Nodes.Clear()

        objEnterprise.ImageList = Me.img16by16

        objNodeEnterprise = objEnterprise.Nodes.Add("", "Enterprise", "net", "net")

        If mobjProfile.RetrieveAllDomain(arstrdomainname, lngID) Then

            If Not IsNothing(arstrdomainname) Then

                ' RetrieveAllDomain returns the domain count in lngID; for example, 3 domains give
                ' indexes 0 to 2.
                intRowcount = lngID - 1

                For intIndex = 0 To intRowcount

                    lstrComputer = arstrdomainname(intIndex)

                    ' Domain keys are lower case and texts upper case, so name lookups elsewhere
                    ' depend on the lower-case key.
                    objNodeDomain = objNodeEnterprise.Nodes.Add(LCase(lstrComputer), UCase(lstrComputer), "aunchecked", "aunchecked")

                    objNodeDomain.Nodes.Add("", "Searching for Computers...", "torch", "torch")

                Next

                objEnterprise.Nodes(0).Expand()
                objEnterprise.Nodes(0).ForeColor = System.Drawing.SystemColors.Highlight

            End If

        End If

' Both success and error paths end here, so window redraw is always unlocked.
ModuleExit:

        mGlob.LockWindowUpdate(0)

        Cursor.Current = Cursors.Default

        If Not IsNothing(arstrdomainname) Then

            arstrdomainname = Nothing

        End If
        Exit Sub

ModuleError:

        If Not mGlob.ISEmpty(lstrErrorLogFileName) Then
            AppHelpers.WriteToLogFile(lstrErrorLogFileName, Err.Number, Err.Description, C_STR_PROCNAME, "LoadDomainsToTree", Nothing)
        End If
        Resume ModuleExit

    End Sub

    ''' <summary>
    ''' Reloads computers for every domain listed under the hidden tree's root, matching the visible
    ''' domain node by Name and using the loader for the current mode.
    ''' </summary>
    Private Sub RefreshBrowseComputers()

        Dim nodeDomain As TreeNode = Nothing

        Dim nodeChildSourceTreeNode As TreeNode


        If tvwHiddenSource.Nodes.Count > 0 Then

            nodeChildSourceTreeNode = tvwHiddenSource.Nodes(0).FirstNode

            Do While Not nodeChildSourceTreeNode Is Nothing

                Dim strNodeName As String = nodeChildSourceTreeNode.Name

                AppHelpers.GetTreeNode(strNodeName, tvwEnterprise, nodeDomain)

                If Not nodeDomain Is Nothing Then

                    If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION Then
                        Dim blnsqlservers As Boolean
                        blnsqlservers = ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess
                        Dim HostfileName As String = "Hosts.lst"
                        AppHelpers.LoadComputersToTree(IIf(blnsqlservers, mGlob.CurrentPath(HostfileName, True), ADConnectionManager.GetSQLDBName), nodeDomain, m_DBObject, Me.tvwEnterprise, lstrErrorLogFileName, "SCPRCOMP")
                    Else
                        AppHelpers.LoadComputersToTreeForAD(nodeDomain, Me.tvwEnterprise, lstrErrorLogFileName, "SCPRCOMP")
                    End If

                End If

                nodeChildSourceTreeNode = nodeChildSourceTreeNode.NextNode

            Loop

        End If

    End Sub

    ''' <summary>
    ''' In AD mode only, lets ADConnectionManager collect new binding options, then rebuilds the
    ''' domain list with computer population requested.
    ''' </summary>
    Private Sub cmdNewDirectoryContext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNewDirectoryContext.Click
        Try
            If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
                Dim objDirectoryInfo As String = ""
                Dim blnDirectoryInfo As Boolean = False
                ADConnectionManager.GetBindingOptions(objDirectoryInfo, blnDirectoryInfo, Nothing, True)

                LoadDomainsToTreeForAD(tvwEnterprise, True)

            End If
        Catch ex As Exception
            If Not mGlob.ISEmpty(lstrErrorLogFileName) Then
                AppHelpers.WriteToLogFile(lstrErrorLogFileName, Err.Number, Err.Description, C_STR_PROCNAME, "cmdNewDirectoryContext_Click", Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Active Directory domain loader. It builds the same root, domain and placeholder layout as
    ''' LoadDomainsToTree, but takes the domain names from
    ''' ADConnectionManager.GetDomainsADForScanProfile, which receives blnPopulateComputers.
    ''' </summary>
    Private Sub LoadDomainsToTreeForAD(ByRef objEnterprise As TreeView, ByRef blnPopulateComputers As Boolean)

        On Error GoTo ModuleError

        Dim objNodeEnterprise As TreeNode
        Dim objNodeDomain As TreeNode

        Dim lstrDomainName As String

        Dim objEnterpriseDomains As New List(Of String)
        objNodeEnterprise = Nothing
        objNodeDomain = Nothing

        Cursor.Current = Cursors.WaitCursor

        mGlob.LockWindowUpdate(Me.Handle.ToInt32)

        objEnterprise.Nodes.Clear()

        objEnterprise.ImageList = Me.img16by16

        objNodeEnterprise = objEnterprise.Nodes.Add("", "Enterprise", "net", "net")

        If ADConnectionManager.GetDomainsADForScanProfile(objEnterpriseDomains, blnPopulateComputers) Then

            For Each lstrDomainName In objEnterpriseDomains

                objNodeDomain = objNodeEnterprise.Nodes.Add(LCase(lstrDomainName), UCase(lstrDomainName), "aunchecked", "aunchecked")

                objNodeDomain.Nodes.Add("", "Searching for Computers...", "torch", "torch")

            Next

            objEnterprise.Nodes(0).Expand()
            objEnterprise.Nodes(0).ForeColor = System.Drawing.SystemColors.Highlight

        End If

ModuleExit:

        mGlob.LockWindowUpdate(0)

        Cursor.Current = Cursors.Default
        Exit Sub

ModuleError:

        If Not mGlob.ISEmpty(lstrErrorLogFileName) Then
            AppHelpers.WriteToLogFile(lstrErrorLogFileName, Err.Number, Err.Description, C_STR_PROCNAME, "LoadDomainsToTreeForAD", Nothing)
        End If
        Resume ModuleExit

    End Sub

    ''' <summary>
    ''' Returns True if any cell in any row matches strAccountName, ignoring case; an empty name or
    ''' no match returns False. A cell containing " (All Shares)" is compared by the text before its
    ''' first "(", trimmed, so "SRV01 (All Shares)" matches "srv01". Errors are skipped through On
    ''' Error Resume Next.
    ''' </summary>
    Public Function ListItemPresentBR(ByRef objListView As DataGridView, ByRef strAccountName As String) As Boolean

        On Error Resume Next

        Dim lngItemIndex As Integer
        Dim lngSubItemIndex As Integer

        Dim strString As String
        Dim strBuffer() As String

        If Not mGlob.ISEmpty(strAccountName) Then

            Err.Clear()

            For lngItemIndex = 0 To objListView.Rows.Count - 1

                For lngSubItemIndex = 0 To objListView.ColumnCount - 1

                    If Not objListView.Rows(lngItemIndex).Cells(lngSubItemIndex).Value = Nothing Then
                        strString = objListView.Rows(lngItemIndex).Cells(lngSubItemIndex).Value.ToString

                        If objListView.Rows(lngItemIndex).Cells(lngSubItemIndex).Value.ToString.Contains(" (All Shares)") Then
                            strBuffer = strString.Split("(")
                            strString = strBuffer(0).Trim
                        End If

                        If String.Equals(strString, strAccountName, StringComparison.InvariantCultureIgnoreCase) Then

                            ListItemPresentBR = True
                        End If

                    End If

                Next

            Next

        End If

    End Function
    ''' <summary>
    ''' Handles both radio buttons. Each run clears the tree, sets the mode and the enabled state of
    ''' the AD controls, then reloads domains for whichever mode is now active. Exceptions are
    ''' discarded without logging.
    ''' </summary>
    Private Sub optAD_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optAD.CheckedChanged, optNetBrowser.CheckedChanged

        Try
            tvwEnterprise.Nodes.Clear()
            If optNetBrowser.Checked Then

                ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.NTFS_DOMAIN_ENUMERATION
                chkADDomainControllers.Enabled = False
                chkADServers.Enabled = False
                chkADWorkstations.Enabled = False
                btnAddDomains.Enabled = False
            ElseIf optAD.Checked Then
                chkADDomainControllers.Enabled = True
                chkADServers.Enabled = True
                chkADWorkstations.Enabled = True
                btnAddDomains.Enabled = True
                ' Syncing the checkboxes raises their CheckedChanged handlers, which write the
                ' same values back to ADConnectionManager.
                chkADWorkstations.Checked = ADConnectionManager.IsADWorkstations
                chkADServers.Checked = ADConnectionManager.IsADServers
                chkADDomainControllers.Checked = ADConnectionManager.IsADDomainControllers
                ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration
            End If
            If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
                LoadDomainsToTreeForAD(tvwEnterprise, False)
            Else
                LoadDomainsToTree(tvwEnterprise)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' This handler and the two after it mirror each filter checkbox into the shared
    ''' ADConnectionManager flag that OK later saves and the AD loader reads.
    ''' </summary>
    Private Sub chkADDomainControllers_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkADDomainControllers.CheckedChanged
        If chkADDomainControllers.Checked Then
            ADConnectionManager.IsADDomainControllers = True
        Else
            ADConnectionManager.IsADDomainControllers = False
        End If
    End Sub

    Private Sub chkADServers_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkADServers.CheckedChanged
        If chkADServers.Checked Then
            ADConnectionManager.IsADServers = True
        Else
            ADConnectionManager.IsADServers = False
        End If
    End Sub

    Private Sub chkADWorkstations_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkADWorkstations.CheckedChanged
        If chkADWorkstations.Checked Then
            ADConnectionManager.IsADWorkstations = True
        Else
            ADConnectionManager.IsADWorkstations = False
        End If

    End Sub

    ''' <summary>
    ''' Opens the domain entry dialog, late-bound through Object so its labels and OperationMode can
    ''' be set. Domains are reloaded with population requested only when the dialog returns OK.
    ''' </summary>
    Private Sub btnAddDomains_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddDomains.Click
        Dim objEnumerationForm As Object
        Try
            objEnumerationForm = New frmEnumeration()
            objEnumerationForm.Text = "Add domain"
            objEnumerationForm.lblDescription.Text = "The Domain name will be used to retrieve computers present in a domain. Enter domain name and user account to connect to the domain."
            objEnumerationForm.lblDomainName.Text = "      Domain Name: "
            objEnumerationForm.lblDomainName.Location = New Point(25, 64)

            objEnumerationForm.OperationMode = 0

            If (objEnumerationForm.ShowDialog = Windows.Forms.DialogResult.OK) Then
                LoadDomainsToTreeForAD(tvwEnterprise, True)
            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, C_STR_PROCNAME, "btnAddDomains_Click")
        End Try
    End Sub
    ''' <summary>
    ''' The Click event sees the box's new state, so this prompts only when Workstations has just
    ''' been checked; answering No unchecks it again.
    ''' </summary>
    Private Sub DisplayADwarning()
        If chkADWorkstations.Checked Then
            Dim intRet As Object
            intRet = MessageBox.Show("Please note that it might take long time to enumerate workstations from the Active Directory depending on your network." _
               & vbNewLine & "Are you sure you want to select this enumerate workstations option?", mVariables.GStr_MsgCap, MessageBoxButtons.YesNo, MessageBoxIcon.Question)

            If intRet = MsgBoxResult.Yes Then
                chkADWorkstations.Checked = True
            Else
                chkADWorkstations.Checked = False
            End If

        End If
    End Sub
    ''' <summary>
    ''' Triggered from Domain Controllers. If all three filters are off, it re-enables Servers. With
    ''' only an OK button the result is Ok whenever the box is dismissed, so the reset always
    ''' happens.
    ''' </summary>
    Private Sub DisplayInfo()

        If chkADDomainControllers.Checked = False AndAlso (chkADServers.Checked = False And chkADWorkstations.Checked = False) Then
            Dim intRet As Object
            intRet = MsgBox("Select at least one option. By default, the 'Servers' option will be enabled under Active Directory Services option.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            If intRet = MsgBoxResult.Ok Then
                chkADServers.Checked = True
            End If
        End If

    End Sub
    ''' <summary>
    ''' Looks only at Domain Controllers and Workstations, not Servers itself. From the Servers
    ''' click it therefore fires whenever the other two are off; from the Workstations click it
    ''' fires only when Servers is also off.
    ''' </summary>
    Private Sub DisplayInfoAtleast1CheckWithOutServers()
        If chkADDomainControllers.Checked = False And chkADWorkstations.Checked = False Then
            Dim intRet As Object
            intRet = MsgBox("Select at least one option. By default, the 'Servers' option will be enabled under Active Directory Services option.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            If intRet = MsgBoxResult.Ok Then
                chkADServers.Checked = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same condition as DisplayInfo, all three filters off, written from the Workstations side.
    ''' </summary>
    Private Sub DisplayInfoAtLeast2Check()
        If chkADWorkstations.Checked = False AndAlso (chkADDomainControllers.Checked = False And chkADServers.Checked = False) Then
            Dim intRet As Object
            intRet = MsgBox("Select at least one option. By default, the 'Servers' option will be enabled under Active Directory Services option.", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, mVariables.GStr_MsgCap)
            If intRet = MsgBoxResult.Ok Then
                chkADServers.Checked = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' The warning runs first because it may uncheck Workstations, which the "at least one" check
    ''' must then see.
    ''' </summary>
    Private Sub chkADWorkstations_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkADWorkstations.Click
        DisplayADwarning()

        If chkADServers.Checked = False Then
            DisplayInfoAtleast1CheckWithOutServers()
        End If
    End Sub
    Private Sub chkADDomainControllers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkADDomainControllers.Click
        DisplayInfo()
    End Sub
    Private Sub chkADServers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkADServers.Click
        DisplayInfoAtleast1CheckWithOutServers()
    End Sub
    ''' <summary>
    ''' This hover handler and the click handler below configure the shared ToolTip1 fully each
    ''' time, since the AD button's handlers reuse it with different text.
    ''' </summary>
    Private Sub btnBrowse_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.MouseHover
        With ToolTip1
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show("Uses Windows Network API to enumerate computers in a domain.This displays all" & vbNewLine & "the computers that are currently active in your Network. This option may be used if" & vbNewLine & "you have a small network for faster enumeration of computers.", Me.btnBrowse)
        End With
    End Sub

    ''' <summary>
    ''' Same tooltip setup as the browse button, with the directory-query text, shown on hover or
    ''' click.
    ''' </summary>
    Private Sub btnAD_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAD.MouseHover
        With ToolTip1
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show("Queries your Directory Server to enumerate its computers. This option requires" & vbNewLine & " Domain Administrator privilege to connect to your domain controller.", Me.btnAD)
        End With
    End Sub

    Private Sub btnBrowse_Click(sender As System.Object, e As System.EventArgs) Handles btnBrowse.Click
        With ToolTip1
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show("Uses Windows Network API to enumerate computers in a domain.This displays all" & vbNewLine & "the computers that are currently active in your Network. This option may be used if" & vbNewLine & "you have a small network for faster enumeration of computers.", Me.btnBrowse)
        End With
    End Sub

    Private Sub btnAD_Click(sender As System.Object, e As System.EventArgs) Handles btnAD.Click
        With ToolTip1
            .Active = True
            .OwnerDraw = False
            .ToolTipIcon = ToolTipIcon.Info
            .ToolTipTitle = "Pelvera NTFS Security Management Suite"
            .ShowAlways = False
            .IsBalloon = False
            .BackColor = Color.AliceBlue
            .Show("Queries your Directory Server to enumerate its computers. This option requires" & vbNewLine & " Domain Administrator privilege to connect to your domain controller.", Me.btnAD)
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds only the domain list for the current mode; AD mode asks for no computer population.
    ''' Computers that were loaded are dropped with the cleared tree and reload on the next expand.
    ''' </summary>
    Private Sub cmdRefresh_Click(sender As System.Object, e As System.EventArgs) Handles cmdRefresh.Click
        Try
            If ADConnectionManager.EnumerationMode = mGlob.ADEnumerationMode.ADModeEnumeration Then
                LoadDomainsToTreeForAD(tvwEnterprise, False)
            Else
                LoadDomainsToTree(tvwEnterprise)
            End If

        Catch Ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, C_STR_PROCNAME, "cmdRefresh_Click")

        End Try
    End Sub

End Class
End Namespace
