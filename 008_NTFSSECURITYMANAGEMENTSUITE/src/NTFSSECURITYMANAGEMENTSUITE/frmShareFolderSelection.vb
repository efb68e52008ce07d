Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports


Namespace NTFSSECURITYMANAGEMENTSUITE
Public Class frmShareFolderSelection

    ''' <summary>
    ''' Module name passed to WriteToLog by the Catch blocks of this form, so logged errors can be
    ''' traced back to this dialog.
    ''' </summary>
    Private Const C_MODULE_NAME As String = "NTFSSecurityManagementSuite-frmShareFolderSelection"
    ''' <summary>
    ''' Per-share details keyed by the lower-cased share path. AddSharestoRespectiveDomain adds one
    ''' SharedFolderInfo each time it creates a new share node, and ProcessSpecicUserShareInput
    ''' replaces the collection with an empty one on every call.
    ''' </summary>
    Public colSharedFoldersInfo As Collection
    ''' <summary>
    ''' Set by trvShares_KeyDown when the helper reports that the pressed key must not toggle a
    ''' node. The next NodeMouseClick sees it, clears it and returns without propagating any checks.
    ''' </summary>
    Private blnBlockKeyDownEvent As Boolean = False
    Private blnDeletionForHostSelection As Boolean = False
    ''' <summary>
    ''' Holds the report names and flags that the load, activation and host queries read.
    ''' cmdAddServer_Click also passes it to the host selection dialog.
    ''' </summary>
    Private ReportInfo As SearchInfo = New SearchInfo
    Private strTempReportName As String = String.Empty
    Private strReportName As String = String.Empty
    ''' <summary>
    ''' Read after the host selection dialog closes to decide whether the shares are reloaded.
    ''' </summary>
    Dim blnHostsExists As Boolean = False
    ''' <summary>
    ''' Scratch reference used only while AddSharestoRespectiveDomain builds one SharedFolderInfo;
    ''' it is set back to Nothing once the object is stored.
    ''' </summary>
    Dim objSharedFolder As SharedFolderInfo

    Public Property ReferenceListView As ListView


    ''' <summary>
    ''' To set the value for Search Info
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property OBJReportInfo() As SearchInfo
        Get
            ' Load reads ReferenceListView from this object, and Activated and the host queries
            ' read its report names and flags. It therefore has to be set before the form is
            ' shown.
            Return Me.ReportInfo
        End Get
        Set(value As SearchInfo)
            Me.ReportInfo = value
        End Set
    End Property
    ''' <summary>
    ''' To set the value for Report Name
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property SearchReportName() As String
        Get
            ' The backing field is separate from ReportInfo.SearchReportName.
            ' ProcessSpecicUserShareInput reads the ReportInfo member, not this property.
            Return Me.strReportName
        End Get
        Set(value As String)
            Me.strReportName = value
        End Set
    End Property
    ''' <summary>
    '''  To set the value for Temp report name
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property TempReportName() As String
        Get
            ' The backing field is separate from ReportInfo.TempReportName, which is the value
            ' ProcessSpecicUserShareInput uses to look up hosts.
            Return Me.strTempReportName
        End Get
        Set(value As String)
            Me.strTempReportName = value
        End Set
    End Property

    ''---------------------------------------------------------------------------
    ''   Procedure : trvShares_AfterCheck
    ''   Purpose   : To set the Ok button enable or disable based on the conditions
    ''---------------------------------------------------------------------------

    Private Sub trvShares_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles SharesTree.AfterCheck
        ' A checked node anywhere in the tree, at any depth, enables OK. AfterCheck is also raised
        ' when code sets Checked, such as SelectAllNodes, so the button follows those changes too.
        Me.OkButton.Enabled = IsAnyFolderSelectedInTreeview(SharesTree)
    End Sub
    ''---------------------------------------------------------------------------
    ''   Procedure : trvShares_KeyDown
    ''   Purpose   : Event called when the user press Key in treeview
    ''---------------------------------------------------------------------------

    Private Sub trvShares_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles SharesTree.KeyDown
        Dim intKeyCode As Short
        intKeyCode = CShort(e.KeyCode)
        Dim intShiftKey As Short
        Dim trvNode As TreeNode

        ' KeyData keeps the modifier flags above the low 16 bits, so integer division by 65536
        ' leaves only them. Shift+A is 0x10041 and gives 1; Ctrl+A is 0x20041 and gives 2.
        intShiftKey = e.KeyData \ 65536
        ' Reset on every key press, so only the latest key decides whether the following mouse
        ' click is skipped.
        blnBlockKeyDownEvent = False
        If SharesTree.SelectedNode IsNot Nothing Then
            ' Nodes whose image key is "Report" are left alone by the keyboard; only other nodes
            ' take part in check propagation.
            If SharesTree.SelectedNode.ImageKey <> "Report" Then
                blnBlockKeyDownEvent = ReportHelpers.IgnoreKeyboardInputForNodeSelection(intKeyCode)
                If blnBlockKeyDownEvent = False Then
                    intKeyCode = Nothing
                    trvNode = SharesTree.SelectedNode
                    ' The check is flipped here only while the propagation calls run, so
                    ' SetChildNodes and SetParentNode are given the state the node is about to
                    ' have.
                    trvNode.Checked = CBool(IIf(trvNode.Checked = True, False, True))
                    ' A leaf only needs its ancestors updated. A node with children first pushes
                    ' its new state down, then updates its ancestors if it is not a root.
                    If trvNode.GetNodeCount(False) = 0 Then
                        SetParentNode(trvNode)
                    Else
                        SetChildNodes(trvNode, (trvNode.Checked))
                        If trvNode.Parent IsNot Nothing Then
                            SetParentNode(trvNode)
                        End If
                    End If
                    ' Restores the value the node had before the key press, so this handler
                    ' changes only the children and ancestors, not the selected node's own check.
                    trvNode.Checked = CBool(IIf(trvNode.Checked = True, False, True))
                End If
            End If
        End If
    End Sub
    ''---------------------------------------------------------------------------
    ''   Procedure : trvShares_NodeMouseClick
    ''   Purpose   : Event called when the user check node
    ''---------------------------------------------------------------------------
    Private Sub trvShares_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles SharesTree.NodeMouseClick
        Dim intKeyCode As Short
        Dim trvNode As TreeNode
        trvNode = e.Node
        ' One click that follows a key the helper marked as ignored is swallowed. The flag is
        ' cleared so the next click is handled normally.
        If blnBlockKeyDownEvent = True Then
            blnBlockKeyDownEvent = False
            Exit Sub
        End If
        If trvNode.ImageKey <> "Report" Then
            ' Same propagation as the keyboard path, but it uses the node's current Checked value
            ' with no temporary flip.
            If trvNode.GetNodeCount(False) = 0 Then
                SetParentNode(trvNode)
            Else
                intKeyCode = SetChildNodes(trvNode, (trvNode.Checked))
                If trvNode.Parent IsNot Nothing Then
                    SetParentNode(trvNode)
                End If
            End If
        Else
            ' Clicking a "Report" node only moves focus and selection to it; its children and
            ' ancestors are not touched.
            Me.SharesTree.Focus()
            Me.SharesTree.SelectedNode = trvNode

        End If
    End Sub
    ''---------------------------------------------------------------------------
    ''   Procedure : IsAnyFolderSelectedInTreeview
    ''   Purpose   : To check if any node was selected in the treeview
    ''---------------------------------------------------------------------------
    Private Function IsAnyFolderSelectedInTreeview(ByRef trvReference As TreeView) As Boolean
        Dim trvNode As TreeNode
        ' Walks the root nodes in order and stops at the first checked node found at any depth. An
        ' empty tree returns False.
        Dim blnIsCheck As Boolean = False

        'Retrieve all checked node from folder treeview
        For Each trvNode In trvReference.Nodes
            If trvNode.Checked Then
                blnIsCheck = True
                Exit For
            End If
            ' An unchecked root is searched recursively through the overload below, which sets
            ' blnIsCheck by reference.
            IsAnyFolderSelectedInTreeview(trvNode, blnIsCheck)
            If blnIsCheck = True Then
                Exit For
            End If

        Next
        Return blnIsCheck
    End Function

    ''---------------------------------------------------------------------------
    ''   Procedure : IsAnyFolderSelectedInTreeview
    ''   Purpose   : To check if any node under was selected in the treeview
    ''---------------------------------------------------------------------------
    Private Sub IsAnyFolderSelectedInTreeview(treeNodeReference As TreeNode, ByRef reBlnIsCheck As Boolean)
        Dim childTreeNode As TreeNode

        ' Depth-first search: a checked node ends the search without visiting its children, and an
        ' unchecked leaf leaves the flag as it was.
        If treeNodeReference.Checked Then
            reBlnIsCheck = True
            Exit Sub
        End If

        'Check all the child node of a checked node
        For Each childTreeNode In treeNodeReference.Nodes
            IsAnyFolderSelectedInTreeview(childTreeNode, reBlnIsCheck)
            If reBlnIsCheck = True Then
                Exit Sub
            End If
        Next
    End Sub

    ''---------------------------------------------------------------------------
    ''   Procedure : frmShareFolderSelection_Activated
    ''   Purpose   : To mark the input as given when no shares are listed
    ''---------------------------------------------------------------------------

    Private Sub frmShareFolderSelection_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Runs only for Report255 when no saved search is loaded. Once the flag is set, later
        ' activations skip this block.
        If Me.ReportInfo.ReportName = "Report255" And Me.ReportInfo.IsSearchLoaded = False Then
            If ReportHelpers.IsInputAlreadyGiven = False Then
                If Me.Visible Then
                    ' Errors while reading the tree are ignored and the handler continues.
                    On Error Resume Next
                    If Me.SharesTree.Nodes.Count = 0 Then
                        ReportHelpers.IsInputAlreadyGiven = True
                    End If
                End If
            End If
        End If
    End Sub
    ''---------------------------------------------------------------------------
    ''   Procedure : frmShareFolderSelection_Load
    ''   Purpose   : Expand the Tree.
    ''---------------------------------------------------------------------------

    Private Sub frmShareFolderSelection_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Order matters: the tree is filled from the database first, and only then are share nodes
        ' matched against the checked items of the result list.
        Try
            Dim lvi As ListViewItem
            Dim strShare As String
            Dim objNode As TreeNode

            'To expand the tree.
            Me.SharesTree.ExpandAll()
            'Process the input from host selection dialog 
            ProcessSpecicUserShareInput(False)

            'To check the records which is ticked  in result.
            If Not OBJReportInfo.ReferenceListView Is Nothing Then
                For Each lvi In OBJReportInfo.ReferenceListView.CheckedItems
                    objNode = New TreeNode
                    strShare = String.Empty
                    strShare = lvi.Text
                    ' Share nodes are keyed by the fixed prefix plus the share path, and Find
                    ' searches every level. If a path has no node, indexing the empty result
                    ' throws; the Catch logs it and the remaining list items are not checked.
                    objNode = SharesTree.Nodes.Find("*$^&@" & strShare, True)(0)
                    objNode.Checked = True
                    ' Passes the checked share to SetParentNode, as the click handlers do for
                    ' leaves.
                    SetParentNode(objNode)
                Next
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_MODULE_NAME, "frmShareFolderSelection_Load")
        End Try

    End Sub

    ''---------------------------------------------------------------------------
    ''   Procedure : cmdOK_Click
    ''   Purpose   : To Process the selected node
    ''---------------------------------------------------------------------------
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles OkButton.Click
        ' Setting DialogResult before Close lets a ShowDialog caller tell OK apart from Cancel.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''---------------------------------------------------------------------------
    ''   Procedure : chkSelectAll_CheckedChanged
    ''   Purpose   : To Select or un select the nodes depends on conditions
    ''---------------------------------------------------------------------------
    Private Sub chkSelectAll_CheckedChanged(sender As Object, e As EventArgs) Handles SelectAllCheckBox.CheckedChanged
        Try

            ' Checking the box checks every node and clearing it unchecks every node, including
            ' nodes the user set one by one and "Report" nodes.
            If SelectAllCheckBox.Checked = True Then
                SelectAllNodes(SharesTree, True)
            Else
                SelectAllNodes(SharesTree, False)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_MODULE_NAME, "chkSelectAll_CheckedChanged")
        End Try
    End Sub

    ''---------------------------------------------------------------------------
    ''   Procedure : SelectAllNodes
    ''   Purpose   : To check/uncheck all the child node of a parent node
    ''   Inputs    : trvReference, blnState
    ''   Outputs   : ByRef trvReference, blnState
    ''---------------------------------------------------------------------------
    Public Sub SelectAllNodes(ByRef trvReference As TreeView, blnState As Boolean)
        Dim objNode As TreeNode
        Try
            ' Each root gets the state first, then its whole subtree through SelectAllSubNodes.
            ' These assignments raise AfterCheck, which keeps the OK button in step.
            For Each objNode In trvReference.Nodes

                objNode.Checked = blnState
                If objNode.Nodes.Count > 0 Then
                    SelectAllSubNodes(objNode, blnState)
                End If
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_MODULE_NAME, "SelectAllNodes")
        End Try
    End Sub

    ''---------------------------------------------------------------------------
    ''   Procedure : SelectAllSubNodes
    ''   Purpose   : To check/uncheck all the sub node of a child node
    ''   Inputs    : trvReference, blnState
    ''   Outputs   : ByRef trvReference, blnState
    ''---------------------------------------------------------------------------

    Public Sub SelectAllSubNodes(ByRef trvReferenceNode As TreeNode, blnState As Boolean)
        Dim objNode As TreeNode
        Try
            ' The recursion reaches every depth and ends at leaves, whose Nodes collection is
            ' empty.
            If trvReferenceNode.Nodes.Count > 0 Then
                For Each objNode In trvReferenceNode.Nodes

                    objNode.Checked = blnState
                    SelectAllSubNodes(objNode, blnState)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_MODULE_NAME, "SelectAllSubNodes")
        End Try
    End Sub

    ''---------------------------------------------------------------------------
    ''   Procedure : cmdAddServer_Click
    ''   Purpose   : To change the host selection mode
    ''---------------------------------------------------------------------------
    Private Sub cmdAddServer_Click(sender As Object, e As EventArgs) Handles AddComputersButton.Click

        ' Errors anywhere in this handler, including from the dialog, are skipped, and execution
        ' continues to the reload.
        On Error Resume Next
        ' Input is marked as given before the dialog opens, so the Activated handler's check for
        ' an empty tree no longer applies.
        ReportHelpers.IsInputAlreadyGiven = True

        'Show the host selection form
        Me.ReportInfo.HostSelectionDescriptionType = SearchInfo.PowerExportActionEnum.PowerExoprtActionSharedFolderSelection
        ' The enumeration type set here is the same literal that the share collection routines use
        ' as their task name.
        Me.ReportInfo.EnumObjectType = "Reports-Enumeration-Shares"
        My.Forms.EnterpriseSelectionForm.gobjReportInfo = OBJReportInfo
        My.Forms.EnterpriseSelectionForm.ShowDialog()
        ' Assigning Nothing to a My.Forms default instance disposes it, so the next use builds a
        ' fresh dialog instead of reusing this one.
        My.Forms.EnterpriseSelectionForm = Nothing
        ' Search reports reload through the host list saved for their report name, and other
        ' reports through the list for REPORT_ID. Both collect folders only when some host lacks a
        ' status row.
        If Not blnHostsExists Then
            If Me.ReportInfo.IsSearchReport = True Then
                ProcessSpecicUserShareInput(False)
            Else
                ProcessServerShareInput(False)
            End If
        End If
        Me.OkButton.Enabled = IsAnyFolderSelectedInTreeview(SharesTree)

    End Sub

    ''---------------------------------------------------------------------------
    ''   Procedure : ProcessExistingHostInput
    ''   Purpose   : To add the Server and its shared folders with the ReportName (1to1)
    ''   Inputs    : mColhostname 
    ''---------------------------------------------------------------------------
    Private Function ProcessExistingHostInput(ByVal mColhostname As List(Of String), ByVal mObjTree As System.Windows.Forms.TreeView, ByVal strDBName As String, ByVal strTemp As String, ByVal BlnUserNameFirst As Boolean) As Boolean
        Dim blnRetVal As Boolean = False
        Dim blnSucess As Boolean = False
        Dim mobjConnSQL As Object = Nothing
        Dim mobjRSSQL As Object = Nothing
        Dim blnIsOpen As Boolean = False
        Dim strHostName As String
        Dim hostaddress As String = String.Empty
        Dim strHostNames As String = String.Empty

        Try
            If mColhostname IsNot Nothing Then
                If mColhostname.Count > 0 Then
                    ' Each host is reduced to the part after its first backslash and written as a
                    ' UNC-style server name. For "CORP\FS01" and "FS02" the list becomes the
                    ' quoted forms of "\\FS01" and "\\FS02", joined by commas.
                    For Each strHostName In mColhostname
                        hostaddress = strHostName
                        If InStr(hostaddress, "\") <> 0 Then
                            hostaddress = Mid(hostaddress, InStr(hostaddress, "\") + 1)
                        End If
                        strHostNames = strHostNames & Quotes("\\" & hostaddress) & ","
                    Next
                End If
            End If

            ' A missing or empty host list leaves strHostNames empty, so no connection is opened
            ' and the tree stays as it was.
            If Len(strHostNames) <> 0 Then
                If strHostNames.EndsWith(",") Then
                    ' Drops the trailing comma left by the loop so the IN list is well formed.
                    strHostNames = strHostNames.Remove(Len(strHostNames) - 1, 1)
                End If
                ' Kept across Adds: it lists the shares of every server in the tree.
                If colSharedFoldersInfo Is Nothing Then colSharedFoldersInfo = New Collection
                ' Access reads the table by its plain name through an ADODB connection on
                ' strDBName. SQL Server puts the shared tables name and strTemp in front of the
                ' table name.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    mobjConnSQL = CreateObject("ADODB.Connection")
                    blnIsOpen = ReportHelpers.OpenConnection(mobjConnSQL, strDBName)
                    If blnIsOpen Then
                        mobjRSSQL = CreateObject("ADODB.Recordset")
                        blnSucess = ReportHelpers.OpenRecordSet(mobjRSSQL, "Select * from [tblShares] where [ServerName] in (" & strHostNames & ")", mobjConnSQL, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
                        If blnSucess Then
                            While mobjRSSQL.EOF = False
                                ' Each row becomes a domain, a computer and a share node, read by
                                ' the DomainName, ServerName and Share Path columns.
                                ' BlnUserNameFirst is passed on as the flag that drops the first
                                ' character of the domain.
                                AddSharestoRespectiveDomain(mobjRSSQL("DomainName").Value, mobjRSSQL("ServerName").Value, mobjRSSQL("Share Path").Value, SharesTree, BlnUserNameFirst)
                                mobjRSSQL.MoveNext()
                            End While
                            ' In both branches the recordset is closed before its connection,
                            ' using the helper pair that matches how each was opened.
                            ReportHelpers.CloseRecordset(mobjRSSQL)
                        End If
                        ReportHelpers.CloseConnection(mobjConnSQL)
                    End If
                Else
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                        blnIsOpen = ReportHelpers.OpenDBConnectionEx(mobjConnSQL, strDBName)
                        If blnIsOpen Then
                            blnSucess = mGlob.OpenRecordsetEx(mobjConnSQL, mobjRSSQL, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strTemp & "tblShares] where [ServerName] in (" & strHostNames & ")")
                            If blnSucess Then
                                While mobjRSSQL.EOF = False
                                    AddSharestoRespectiveDomain(mobjRSSQL("DomainName").Value, mobjRSSQL("ServerName").Value, mobjRSSQL("Share Path").Value, SharesTree, BlnUserNameFirst)
                                    mobjRSSQL.MoveNext()
                                End While
                                ReportHelpers.CloseRecordsetEx(mobjRSSQL)
                            End If
                            ReportHelpers.CloseDBConnectionEx(mobjConnSQL)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_MODULE_NAME, "")
        End Try
        Return blnRetVal

    End Function

    ''---------------------------------------------------------------------------
    ''   Procedure : HostSelChangedForObjectEnumeration_Profile
    ''   Purpose   : To check whether any host is changed for a perticular Report and resource  
    ''   Inputs    : strTaskName,strEnumObjectName,strResourceName
    ''   Outputs   : Boolean value
    ''---------------------------------------------------------------------------
    Private Function HostSelChangedForObjectEnumeration_Profile(ByRef strTaskName As String, ByRef strEnumObjectName As String, ByRef strResourceName As String) As Boolean
        Dim mobjConnSQL As Object = Nothing
        Dim mobjRSSQL As Object = Nothing
        Dim blnSucess As Boolean = False
        Dim blnIsOpen As Boolean = False
        Dim blnHostSelChanged As Boolean = False
        Dim strSQL As String
        Dim strHostName As String
        Dim strEnumObjectType As String
        Dim strGetRes As String = String.Empty

        ' Keeps the text after the first hyphen: "Reports-Enumeration-Shares" becomes
        ' "Enumeration-Shares". With no hyphen, InStr gives 0 and the whole name is kept; the
        ' result is matched against ReportName in tblStatus.
        strEnumObjectType = Mid(strEnumObjectName, InStr(strEnumObjectName, "-") + 1)


        ' The host list lives in the Power Search store. For SQL Server its table resource prefix
        ' goes into strGetRes; for Access, strGetRes stays empty.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            mobjConnSQL = CreateObject("ADODB.Connection")
            blnIsOpen = ReportHelpers.OpenConnection(mobjConnSQL, StartupModule.GObj_DataHandler.DbName("Power Search"))
        Else
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnIsOpen = ReportHelpers.OpenDBConnectionEx(mobjConnSQL, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))
                strGetRes = StartupModule.GObj_DataHandler.GetTableResName("Power Search")
            End If
        End If
        If blnIsOpen Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mobjRSSQL = CreateObject("ADODB.Recordset")
                blnSucess = ReportHelpers.OpenRecordSet(mobjRSSQL, "Select * from [tblHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName) & " And [Enum Object Type] = " & Quotes(strEnumObjectName), mobjConnSQL, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
            Else
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    blnSucess = mGlob.OpenRecordsetEx(mobjConnSQL, mobjRSSQL, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strGetRes & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName) & " And [Enum Object Type] = " & Quotes(strEnumObjectName))
                End If
            End If
            If blnSucess Then
                ' Hosts are checked in table order, and the loop stops at the first one with no
                ' status row for this report type. One such host is enough to return True.
                While mobjRSSQL.EOF = False
                    strHostName = mobjRSSQL("Host Name").Value
                    If InStr(strHostName, "\") <> 0 Then
                        strHostName = Mid(strHostName, InStr(strHostName, "\") + 1)
                    End If

                    'check whether any host is changed
                    strSQL = "Select * from [" & ADConnectionManager.GetSQLTablesName() & strGetRes & "tblStatus] where [Src] = " & Quotes("\\" & strHostName) & "  And [ReportName] = " & Quotes(strEnumObjectType)
                    ' HasData receives the query and the resource to read it from; a False result
                    ' counts as a changed host selection.
                    If ReportHelpers.HasData(strSQL, strResourceName) = False Then
                        blnHostSelChanged = True
                        Exit While
                    End If
                    mobjRSSQL.MoveNext()

                End While
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(mobjRSSQL)
                Else
                    ReportHelpers.CloseRecordsetEx(mobjRSSQL)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(mobjConnSQL)
            Else
                ReportHelpers.CloseDBConnectionEx(mobjConnSQL)
            End If
        End If

        Return blnHostSelChanged
    End Function


    ''---------------------------------------------------------------------------
    ''   Procedure : HostSelChangedForObjectEnumeration
    ''   Purpose   : To check whether any host is changed for a perticular Report and resource(1to1)
    ''   Inputs    : mColhostname,strEnumObjectName,strTaskName,mColHosts,strResourceName
    ''   Outputs   : Boolean value,Collection of hosts
    ''---------------------------------------------------------------------------
    Private Function HostSelChangedForObjectEnumeration(ByVal mColhostname As List(Of String), ByRef strEnumObjectName As String, ByRef strTaskName As String, ByRef mColHosts As List(Of String), ByVal strResourceName As String) As Boolean

        Dim mstrHostName As String
        Dim mSQL As String
        Dim strEnumObjectType As String
        Dim blnHostSelChanged As Boolean = False

        Try

            ' The result is set through the function name. It stays False unless some host lacks a
            ' status row, and an exception leaves whatever value was set before it.
            HostSelChangedForObjectEnumeration = False

            ' Under Access the table name has no resource prefix, so the passed name is blanked.
            ' The parameter is ByVal, so the caller's value is unchanged.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                strResourceName = String.Empty
            End If

            strEnumObjectType = Mid(strEnumObjectName, InStr(strEnumObjectName, "-") + 1)

            If mColhostname.Count > 0 Then
                For Each mstrHostName In mColhostname
                    ' Unlike HasHostSelectionChanged, every host is checked without an early exit.
                    ' Each host with no status row is appended to mColHosts at most once, and
                    ' names are used as given, without removing a domain part.
                    If Not String.IsNullOrEmpty(mstrHostName) Then

                        'check whether any host is changed
                        mSQL = "Select * from [" & ADConnectionManager.GetSQLTablesName() & strResourceName & "tblStatus] where [Src] = " & Quotes("\\" & mstrHostName) & "  And [ReportName] = " & Quotes(strEnumObjectType)
                        If ReportHelpers.HasData(mSQL, strTaskName) = False Then
                            HostSelChangedForObjectEnumeration = True
                            If Not String.IsNullOrEmpty(mstrHostName) Then
                                If Not mColHosts.Contains(mstrHostName) Then
                                    mColHosts.Add(mstrHostName)
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_MODULE_NAME, "HostSelChangedForObjectEnumeration_Profile")
        End Try
    End Function

    ''---------------------------------------------------------------------------
    ''   Procedure : HasHostSelectionChanged
    ''   Purpose   : To check whether the status of any of the given hosts is missing
    ''   Inputs    : mColHosts,strEnumObjectName,strReadRes,strResourceName
    ''   Outputs   : Boolean value
    ''---------------------------------------------------------------------------
    Private Function HasHostSelectionChanged(ByRef mColHosts As List(Of String), ByRef strEnumObjectName As String, ByRef strReadRes As String, ByVal strResourceName As String) As Boolean
        Dim blnHostSelChanged As Boolean
        Dim strHostAddress As String
        Dim strSQL As String = String.Empty
        blnHostSelChanged = False
        ' Same hyphen trim as above: "Reports-Enumeration-Shares" gives "Enumeration-Shares" for
        ' the ReportName match.
        Dim strEnumObjectType As String = Mid(strEnumObjectName, InStr(strEnumObjectName, "-") + 1)

        If mColHosts.Count > 0 Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ' This parameter is ByVal, so blanking it affects only this call.
                strResourceName = String.Empty
            End If
            For Each strHost As String In mColHosts
                ' "CORP\FS01" gives "FS01". A name without a backslash loses its first character
                ' instead, so "DFS01" gives "FS01".
                If InStr(strHost, "\") <> 0 Then
                    strHostAddress = Mid(strHost, InStr(strHost, "\") + 1)
                Else
                    strHostAddress = Mid(strHost, 2)
                End If
                strSQL = "Select * from [" & ADConnectionManager.GetSQLTablesName() & strResourceName & "tblStatus]where [Src] = " & Quotes("\\" & strHostAddress) & "  And [ReportName] = " & Quotes(strEnumObjectType)
                ' Stops at the first host lacking a status row. An empty host list returns False
                ' without any database query.
                If ReportHelpers.HasData(strSQL, strReadRes) = False Then
                    blnHostSelChanged = True
                    Exit For
                End If
            Next
        End If

        Return blnHostSelChanged
    End Function

    ''---------------------------------------------------------------------------
    ''   Procedure : ProcessServerShareInput
    ''   Purpose   : To Process input in the Server share collection
    ''   Inputs    : blnIsRefresh
    ''---------------------------------------------------------------------------
    Public Sub ProcessServerShareInput(ByVal blnIsRefresh As Boolean)
        Dim strTaskName As String
        Dim strReadRes As String
        Dim mColHosts As List(Of String)
        Dim intReportNum As Short
        ' "Report255" becomes 255. This routine acts only below 220 and
        ' ProcessSpecicUserShareInput only above it, so the two never both act for one report, and
        ' 220 itself is handled by neither.
        intReportNum = CShort(Replace(ReportHelpers.REPORT_ID, "Report", ""))

        If intReportNum < 220 Then
            mColHosts = New List(Of String)
            ' Hosts come from the list stored under REPORT_ID in the Power Search store.
            GetHostsforReps(ReportHelpers.REPORT_ID, mColHosts)
            Cursor.Current = Cursors.WaitCursor
            ' Without a refresh, folders are collected only when some host has no status row. A
            ' refresh always collects again for every host.
            If blnIsRefresh = False Then
                strTaskName = CStr("Reports-Enumeration-Shares")
                strReadRes = CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")))
                If HasHostSelectionChanged(mColHosts, strTaskName, strReadRes, StartupModule.GObj_DataHandler.GetTableResName("Enumerator")) = True Then
                    CollectFolders(mColHosts, False)
                End If
            Else
                CollectFolders(mColHosts, True)
            End If

            ' After collection, the tree is filled from tblShares in the Enumerator store for
            ' these hosts. Existing nodes are kept and only new domain, computer and share nodes
            ' are added.
            ProcessExistingHostInput(mColHosts, SharesTree, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator"))), StartupModule.GObj_DataHandler.GetTableResName("Enumerator"), True)

            Me.OkButton.Enabled = IsAnySharedFolderSelectedInTreeview(SharesTree)
            Cursor.Current = Cursors.Default
            SharesTree.ExpandAll()
        End If
    End Sub


    ''---------------------------------------------------------------------------
    ''   Procedure : ProcessSpecicUserShareInput
    ''   Purpose   :  Will Process input in the Specic user Share collection if Report is greater than 2.2.0
    ''   Inputs    : blnIsRefresh
    ''---------------------------------------------------------------------------

    Public Sub ProcessSpecicUserShareInput(ByVal blnIsRefresh As Boolean)
        Dim strTaskName As String
        Dim strReadRes As String
        Dim mColHosts As List(Of String)
        Dim intReportNum As Short

        ' A fresh collection is created on every call, before the report number check, so reports
        ' at or below 220 also end up with an empty collection.
        colSharedFoldersInfo = New Collection
        intReportNum = CShort(Replace(ReportHelpers.REPORT_ID, "Report", ""))

        If intReportNum > 220 Then
            mColHosts = New List(Of String)

            ' A report with no loaded search reads hosts saved under its temporary name; a loaded
            ' search reads them under its search name, both taken from ReportInfo.
            If Me.ReportInfo.IsSearchLoaded = False Then
                GetHostsforReps(Me.ReportInfo.TempReportName, mColHosts)
            Else
                GetHostsforReps(Me.ReportInfo.SearchReportName, mColHosts)
            End If
            Cursor.Current = Cursors.WaitCursor
            If blnIsRefresh = False Then
                strTaskName = CStr("Reports-Enumeration-Shares")
                strReadRes = CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")))
                If HasHostSelectionChanged(mColHosts, strTaskName, strReadRes, StartupModule.GObj_DataHandler.GetTableResName("Enumerator")) = True Then
                    CollectFolders(mColHosts, False)
                End If

            Else
                CollectFolders(mColHosts, True)
            End If
            ' Only a refresh clears the tree, after collection and before refilling. The nodes are
            ' rebuilt from the database, and checks the user had made are lost.
            If blnIsRefresh = True Then
                SharesTree.Nodes.Clear()
            End If

            ProcessExistingHostInput(mColHosts, SharesTree, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator"))), StartupModule.GObj_DataHandler.GetTableResName("Enumerator"), True)

            Me.OkButton.Enabled = IsAnySharedFolderSelectedInTreeview(SharesTree)
            Cursor.Current = Cursors.Default
            SharesTree.ExpandAll()
        End If
    End Sub


    ''---------------------------------------------------------------------------
    ''   Procedure : GetHostsforReps
    ''   Purpose   : To get the list of host for the given epmty report
    ''   Inputs    : strRepName
    ''   Outputs   : ByRef mColHosts
    ''---------------------------------------------------------------------------
    Private Sub GetHostsforReps(ByVal strRepName As String, ByRef mColHosts As List(Of String))

        Dim mobjConnSQL As Object = Nothing
        Dim mobjRSSQL As Object = Nothing
        Dim blnIsOpen As Boolean = False
        Dim blnSucess As Boolean = False
        Dim strHostName As String
        Dim strGetRes As String = String.Empty

        ' Opens the Power Search store: Access through a new ADODB connection, SQL Server through
        ' the helper, which also needs the table resource prefix. Any other backend leaves the
        ' list untouched.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            mobjConnSQL = CreateObject("ADODB.Connection")
            blnIsOpen = ReportHelpers.OpenConnection(mobjConnSQL, StartupModule.GObj_DataHandler.DbName("Power Search"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            blnIsOpen = ReportHelpers.OpenDBConnectionEx(mobjConnSQL, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))
            strGetRes = StartupModule.GObj_DataHandler.GetTableResName("Power Search")
        End If
        If blnIsOpen Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                mobjRSSQL = CreateObject("ADODB.Recordset")
                blnSucess = ReportHelpers.OpenRecordSet(mobjRSSQL, "Select * from tblHostsListForObjectEnum where [TaskName] = " & Quotes(strRepName), mobjConnSQL, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnSucess = mGlob.OpenRecordsetEx(mobjConnSQL, mobjRSSQL, "Select * from [" & ADConnectionManager.GetSQLTablesName() & strGetRes & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(strRepName))
            End If
            If blnSucess Then

                ' Rows are read forward-only. Blank host names are skipped, and names already in
                ' the list, including ones the caller put there, are not added twice.
                While mobjRSSQL.eof = False
                    strHostName = String.Empty
                    strHostName = mobjRSSQL("Host Name").value
                    If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strHostName) Then
                        If Not mColHosts.Contains(strHostName) Then
                            mColHosts.Add(strHostName)
                        End If
                    End If
                    mobjRSSQL.MoveNext()
                End While

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(mobjRSSQL)
                Else
                    ReportHelpers.CloseRecordsetEx(mobjRSSQL)
                End If

            End If

            ' The connection is closed with the helper that matches the backend it was opened
            ' with.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(mobjConnSQL)
            Else
                ReportHelpers.CloseDBConnectionEx(mobjConnSQL)
            End If

        End If

    End Sub


    ''---------------------------------------------------------------------------
    ''   Procedure : CollectFolders
    ''   Purpose   : To Collect the Folders from the FolderCollection table 
    ''   Inputs    : mColHosts,blnIsRefresh
    ''---------------------------------------------------------------------------
    Private Sub CollectFolders(ByVal mColHosts As List(Of String), ByVal blnIsRefresh As Boolean)

        Dim mobjEnumerator As NTFSChangeAuditorAnalyser.Enumerator
        Dim LColDomainUserNamePwd As List(Of DomainUserNameandPasswordInfo)
        Dim arrReadArea As String() = Nothing
        Dim InTempCnt As Integer
        Dim strComputerNameSave As String
        Dim strDomainName As String
        Dim strComputername As String
        Dim objDomainUserNameandPasswordInfo As DomainUserNameandPasswordInfo

        LColDomainUserNamePwd = New List(Of DomainUserNameandPasswordInfo)
        ' The shared data handler's resource and tab are set before the enumerator is created and
        ' given that handler. The settings stay on the handler after this call returns.
        StartupModule.GObj_DataHandler.GStr_Resource = "Reports"
        StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        mobjEnumerator = New NTFSChangeAuditorAnalyser.Enumerator
        mobjEnumerator.GObj_DataHandler = StartupModule.GObj_DataHandler

        'Form Folder Collection

        If mColHosts IsNot Nothing Then

            If mColHosts.Count > 0 Then
                ReDim arrReadArea(mColHosts.Count - 1)
            End If
            For InTempCnt = 0 To mColHosts.Count - 1
                strComputername = String.Empty
                strComputername = mColHosts(InTempCnt).ToString()
                strComputerNameSave = String.Empty
                strComputerNameSave = strComputername

                ' For "CORP\FS01" the computer becomes "FS01" and the domain "CORP". A name with
                ' no backslash keeps its full text as the computer and gets an empty domain.
                If InStr(strComputername, "\") <> 0 Then
                    strComputername = Mid(strComputername, InStr(strComputername, "\") + 1)
                End If
                arrReadArea(InTempCnt) = strComputername

                strDomainName = String.Empty
                If InStr(strComputerNameSave, "\") <> 0 Then
                    strDomainName = Mid(strComputerNameSave, 1, InStr(strComputerNameSave, "\") - 1)
                End If

                'Get the Domain, Computer, Username and Password details if present for particular computer in the scan list
                objDomainUserNameandPasswordInfo = New DomainUserNameandPasswordInfo
                ' Credentials are looked up per computer using this form's window handle. The
                ' object created on the line before is replaced by the helper's result.
                objDomainUserNameandPasswordInfo = ReportHelpers.GetComputerDomainNameUserNamePasswordList(strComputername, Me.Handle.ToInt32, strDomainName)
                LColDomainUserNamePwd.Add(objDomainUserNameandPasswordInfo)

            Next InTempCnt
            ' The Enumerator database or its SQL tables are checked before collection starts,
            ' according to the backend.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                StartupModule.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            ' One call collects folders for all hosts, with blnIsRefresh passed straight through.
            ' An empty host list still reaches this call, with an empty credential list.
            mobjEnumerator.CollectFolderWithDictionary(LColDomainUserNamePwd, blnIsRefresh)


        End If

        mobjEnumerator = Nothing
        arrReadArea = Nothing
    End Sub


    ''---------------------------------------------------------------------------
    ''   Procedure : AddSharestoRespectiveDomain
    ''   Purpose   : To Add Shares to respective domain of the particular host
    ''   Inputs    : strDomainName,strComputerName,strShareFolderName,trvTreeviewRef,blnRemoveFullName
    ''---------------------------------------------------------------------------
    Private Sub AddSharestoRespectiveDomain(ByVal strDomainName As String, ByVal strComputerName As String, ByVal strShareFolderName As String, ByRef trvTreeviewRef As TreeView, ByVal blnRemoveFullName As Boolean)

        Dim DomainName As String = String.Empty
        Dim ComputerName As String = String.Empty
        Dim blnToIncludeSubFolders As Boolean = False
        Dim intLevel As Integer = 0

        Try
            ' For "DCORP\FS01" the domain key is "DCORP"; with the flag set, the first character
            ' is dropped and it becomes "CORP".
            DomainName = GetDomianName(strDomainName, blnRemoveFullName)

            ' Only names starting with "\\" get a computer key: "\\FS01" becomes "FS01". Any other
            ' name leaves the key empty, so those shares are grouped under one unnamed computer
            ' node.
            If strComputerName.StartsWith("\\") Then
                ComputerName = strComputerName.Remove(0, 2)
            End If
            ' Domain, computer and share nodes are created only when their key is absent, so
            ' repeated rows and repeated loads add nothing twice.
            If Not trvTreeviewRef.Nodes.ContainsKey(DomainName) Then
                trvTreeviewRef.Nodes.Add(DomainName, DomainName)
            End If
            If Not trvTreeviewRef.Nodes(DomainName).Nodes.ContainsKey(ComputerName) Then
                trvTreeviewRef.Nodes(DomainName).Nodes.Add(ComputerName, ComputerName)
            End If
            ' The share key is the fixed prefix plus the share path, the same form that Load and
            ' GetCheckedItemsFromDatabase search for; the Tag holds the same string.
            If Not trvTreeviewRef.Nodes(DomainName).Nodes(ComputerName).Nodes.ContainsKey("*$^&@" & strShareFolderName) Then
                trvTreeviewRef.Nodes(DomainName).Nodes(ComputerName).Nodes.Add("*$^&@" & strShareFolderName, strShareFolderName).Tag = "*$^&@" & strShareFolderName
                objSharedFolder = New SharedFolderInfo
                objSharedFolder.SharedFolderName = strShareFolderName
                blnToIncludeSubFolders = objSharedFolder.IncludeSubFolders
                intLevel = objSharedFolder.SubFolderLevel
                ' Stored under the lower-cased path. If that key is already in the collection, Add
                ' raises an error, which the Catch logs after the tree node has been added.
                colSharedFoldersInfo.Add(objSharedFolder, LCase$(strShareFolderName))
                objSharedFolder = Nothing
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_MODULE_NAME, "AddSharestoRespectiveDomain")
        End Try

    End Sub

    ''---------------------------------------------------------------------------
    ''   Function : GetDomianName
    ''   Purpose   : To get the domain name from the formatted string
    ''   Inputs    : strFormattedName, blnRemoveFirstName
    ''---------------------------------------------------------------------------
    Public Function GetDomianName(ByVal strFormattedName As String, ByVal blnRemoveFirstName As Boolean) As String
        Dim strTempName As String = String.Empty
        Try
            strTempName = strFormattedName
            ' Keeps only the text before the first backslash: "CORP\FS01" gives "CORP". A name
            ' with no backslash is kept whole.
            If InStr(strTempName, "\") <> 0 Then
                strTempName = Mid(strTempName, 1, InStr(strTempName, "\") - 1)
            End If
            If blnRemoveFirstName = True Then
                ' Drops the first character when asked, so "DCORP" becomes "CORP". On an empty
                ' name Remove throws; the Catch logs it and the empty name is returned.
                strTempName = strTempName.Remove(0, 1)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_MODULE_NAME, "GetDomianName")
        End Try
        Return strTempName
    End Function
    ''---------------------------------------------------------------------------
    ''   Procedure : cmdCancel_Click
    ''   Purpose   : To cancel the form
    ''---------------------------------------------------------------------------

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles CancelButton.Click
        ' Cancel lets a ShowDialog caller tell a dismissal apart from OK.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''---------------------------------------------------------------------------
    ''   Procedure : cmdRefreshSharesCollection_Click
    ''   Purpose   : To call the Refresh stage
    ''---------------------------------------------------------------------------
    Private Sub cmdRefreshSharesCollection_Click(sender As Object, e As EventArgs) Handles RefreshButton.Click
        ' Same branch choice as after host selection, but with refresh set, so folders are
        ' collected again for every host regardless of status rows.
        If ReportInfo.IsSearchReport Then
            ProcessSpecicUserShareInput(True)
        Else
            ProcessServerShareInput(True)
        End If

        ' A refresh can clear the tree, so a host still typed in the Computer box is added again
        ' through the Add handler. That handler validates the name and loads it without a refresh.
        If Not String.IsNullOrEmpty(Me.txtComputer.Text.Trim()) Then
            Me.cmdAdd_Click(New Object(), New EventArgs())
        End If

        Me.OkButton.Enabled = IsAnyFolderSelectedInTreeview(SharesTree)
    End Sub


    ''---------------------------------------------------------------------------
    ''   Procedure : GetCheckedItemsFromDatabase
    ''   Purpose   : To check the shared folders stored for the given task in the tree
    ''   Inputs    : reTreeView, strTableName
    ''---------------------------------------------------------------------------

    Private Sub GetCheckedItemsFromDatabase(ByRef reTreeView As TreeView, ByRef strTableName As String)

        ' Errors are skipped line by line for the rest of this routine.
        On Error Resume Next
        Dim objConnection As Object = Nothing
        Dim objRS As Object = Nothing
        Dim blnConnBol As Boolean = False
        Dim blnRecordsetBol As Boolean = False
        Dim strReadRes As String = String.Empty
        Dim strSqlCommand As String
        Dim objNode As TreeNode

        Cursor.Current = Cursors.WaitCursor

        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objConnection = CreateObject("ADODB.Connection")
            blnConnBol = ReportHelpers.OpenConnection(objConnection, StartupModule.GObj_DataHandler.DbName("Power Search"))
        Else
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnConnBol = ReportHelpers.OpenDBConnectionEx(objConnection, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))
                strReadRes = StartupModule.GObj_DataHandler.GetTableResName("Power Search")
            End If
        End If
        ' Stored folder paths for the task come from tblSharedFoldersList in the Power Search
        ' store; under Access, strReadRes stays empty and the table is named plainly.
        strSqlCommand = "Select * from [" & ADConnectionManager.GetSQLTablesName() & strReadRes & "tblSharedFoldersList] where [TaskName] = " & Quotes(strTableName)

        If blnConnBol Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objRS = CreateObject("ADODB.Recordset")
                blnRecordsetBol = ReportHelpers.OpenRecordSet(objRS, strSqlCommand, objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
            Else
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    blnRecordsetBol = mGlob.OpenRecordsetEx(objConnection, objRS, strSqlCommand)
                End If

            End If
            If blnRecordsetBol Then
                Dim eol As Boolean = objRS.EOF

                While objRS.EOF = False
                    Dim strTempText As String = objRS("Folder Path").Value
                    objNode = New TreeNode
                    ' If a stored path has no matching share node, the indexing fails. Under
                    ' Resume Next, objNode keeps the detached node created on the line before, so
                    ' the check lands there and the tree is unaffected.
                    objNode = reTreeView.Nodes.Find("*$^&@" & strTempText, True)(0)
                    objNode.Checked = True
                    objRS.MoveNext()
                End While

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(objRS)
                Else
                    ReportHelpers.CloseRecordsetEx(objRS)
                End If

            End If

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(objConnection)
            Else
                ReportHelpers.CloseDBConnectionEx(objConnection)
            End If
        End If
        ReportHelpers.LockWindowUpdate(0)
        Cursor.Current = Cursors.Default

    End Sub

    ''---------------------------------------------------------------------------
    ''   Procedure : IsValidHostName
    ''   Purpose   : This procedure Name checks the String whether its valid Hostname or not, 
    ''   Inputs    : strName    - hostname
    ''   Returns   : Boolean   - True if Hostname is valid otherwise False
    ''   Comments  : The Name should be in the format as DomainName\RemoteAccess
    ''---------------------------------------------------------------------------
    Function IsValidHostName(ByVal strHostName As String) As Boolean
        Dim intPosition As Short
        Dim bolStatus As Boolean = False

        intPosition = 0

        If IsNothing(Trim(strHostName)) Then
            bolStatus = False
            Exit Function
        End If

        ' Any space fails the name. For example "CORP\FS01" passes, while "CORP FS\X", "\FS01",
        ' "CORP\" and "A\B\C" all fail.
        intPosition = CShort(InStr(strHostName, " "))
        If intPosition <> 0 Then
            bolStatus = False
            Exit Function
        End If

        intPosition = 0
        intPosition = CShort(InStr(strHostName, "\"))

        If intPosition = 0 Then
            bolStatus = False
            Exit Function
        ElseIf intPosition = 1 Or intPosition = Len(strHostName) Then
            bolStatus = False
            Exit Function
        End If

        ' Searches again from just after the first backslash; finding a second backslash fails the
        ' name.
        intPosition = CShort(InStr(intPosition + 1, strHostName, "\"))

        If intPosition <> 0 Then
            bolStatus = False
            Exit Function
        End If

        ' The earlier exits leave the function's default result, False; only this path assigns
        ' True.
        bolStatus = True
        Return bolStatus
    End Function


    ''---------------------------------------------------------------------------
    ''   Procedure : VerifyInputServerName
    ''   Purpose   : To verify the input server name is valid
    ''   Inputs    : strComputerName- Computername 
    ''   Returns   : Boolean - True if server name is valid
    ''                         False - if invalid server name 
    ''---------------------------------------------------------------------------
    Function VerifyInputServerName(ByVal strComputerName As String) As Boolean
        Dim strMsg As String = String.Empty
        ' Starts as False, so both the early exit and a logged exception return False. Only a name
        ' that passes IsValidHostName returns True.
        VerifyInputServerName = False

        Try

            If Not IsValidHostName(strComputerName) Then
                strMsg = "Enter a valid computer name in Domain\Computer format."
                MessageBox.Show(strMsg, "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Focus returns to the box only when it can take input.
                If txtComputer.Enabled = True Then
                    txtComputer.Focus()
                End If
                Exit Function
            End If

            VerifyInputServerName = True

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_MODULE_NAME, "VerifyInputServerName")
        End Try
    End Function


    ''---------------------------------------------------------------------------
    ''   Procedure : cmdAdd_Click
    ''   Purpose   : This event Invoke when user select the network path and click
    ''                           Add button.
    ''   Inputs    : eventSender-  Sending Object
    ''                           eventArgs -     argument
    ''---------------------------------------------------------------------------
    Private Sub cmdAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAdd.Click

        Dim strManualComputerName As String = String.Empty

        Try
            strManualComputerName = Me.txtComputer.Text.Trim()
            ' An invalid name is rejected with a message before any database work.
            If VerifyInputServerName(strManualComputerName) Then
                Dim strTemp As String
                strTemp = strManualComputerName
                ' A "D" is placed in front of the whole input, so "CORP\FS01" becomes
                ' "DCORP\FS01". The host-based lookups split at the backslash and still see
                ' "FS01", while CollectFolders passes the domain part "DCORP" to the credential
                ' lookup.
                strTemp = "D" & strTemp
                ProcessManualUserServerInput(strTemp, False)
            End If


        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, C_MODULE_NAME, "cmdAdd_Click")
        End Try

    End Sub
    ''---------------------------------------------------------------------------
    ''   Procedure : txtComputer_TextChanged
    ''   Purpose   : This event sets the button as enabled when text changed.
    ''   Inputs    : eventSender-  Sending Object
    ''                           eventArgs -     argument
    ''---------------------------------------------------------------------------
    Private Sub txtComputer_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtComputer.TextChanged
        ' Whitespace-only text counts as empty, so Add stays disabled until a visible character is
        ' typed.
        If Len(Trim(txtComputer.Text)) > 0 Then
            cmdAdd.Enabled = True
        Else
            cmdAdd.Enabled = False
        End If
    End Sub
    ''---------------------------------------------------------------------------
    ''   Procedure : txtComputer_KeyPress
    ''   Purpose   : Converts the keyed character to uppercase.
    ''   Inputs    : eventSender-  Sending Object
    ''                           eventArgs -     argument
    ''---------------------------------------------------------------------------
    Private Sub txtComputer_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtComputer.KeyPress
        Dim intKeyAscii As Short
        ' Each typed character is uppercased in place, so "a" reaches the box as "A". Characters
        ' with no uppercase form pass through unchanged.
        intKeyAscii = CShort(Asc(eventArgs.KeyChar))

        intKeyAscii = CShort(Asc(UCase(Chr(intKeyAscii))))
        eventArgs.KeyChar = Chr(intKeyAscii)

        ' Only a NUL character gives 0 and is swallowed; backspace and other control keys pass
        ' through.
        If intKeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''---------------------------------------------------------------------------
    ''   Procedure : ProcessManualUserServerInput
    ''   Purpose   : To Process Manual user Server Input 
    ''   Inputs    : strServerName - Computername
    ''---------------------------------------------------------------------------
    Public Sub ProcessManualUserServerInput(ByVal strServerName As String, ByVal blnIsRefresh As Boolean)
        Dim strTaskName As String
        Dim strReadRes As String
        Dim mColHosts As List(Of String)
        Dim intReportNum As Short

        ' Unlike ProcessSpecicUserShareInput, this routine keeps the existing collection, so the
        ' shares of a typed server are added alongside those already loaded.
        If colSharedFoldersInfo Is Nothing Then
            colSharedFoldersInfo = New Collection
        End If
        intReportNum = CShort(Replace(ReportHelpers.REPORT_ID, "Report", ""))

        'We have to Process only 2.2 version of reports
        If intReportNum > 220 Then
            ' The single typed server forms the whole host list, so only it is checked for status
            ' rows and collected.
            mColHosts = New List(Of String)

            If Not mColHosts.Contains(strServerName) Then
                mColHosts.Add(strServerName)
            End If
            Cursor.Current = Cursors.WaitCursor
            If blnIsRefresh = False Then
                strTaskName = CStr("Reports-Enumeration-Shares")
                strReadRes = CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator")))
                If HasHostSelectionChanged(mColHosts, strTaskName, strReadRes, StartupModule.GObj_DataHandler.GetTableResName("Enumerator")) = True Then
                    CollectFolders(mColHosts, False)
                End If
            Else
                CollectFolders(mColHosts, True)
            End If
            ' The tree is not cleared here; the typed server's domain, computer and share nodes
            ' are merged into what is already shown.
            ProcessExistingHostInput(mColHosts, SharesTree, CStr(IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, StartupModule.GObj_DataHandler.DbName("Enumerator"), StartupModule.GObj_DataHandler.SingleSQLDbName("Enumerator"))), StartupModule.GObj_DataHandler.GetTableResName("Enumerator"), True)
            Me.OkButton.Enabled = IsAnySharedFolderSelectedInTreeview(SharesTree)
            Cursor.Current = Cursors.Default
            Me.SharesTree.ExpandAll()
        End If

    End Sub


End Class
End Namespace
