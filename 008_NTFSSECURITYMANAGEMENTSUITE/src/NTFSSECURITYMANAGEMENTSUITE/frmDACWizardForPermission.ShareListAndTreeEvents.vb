' Wires the permission wizard's server and user trees, the folder-path box and the account list to
' the form's grids and its tvwSelected summary tree, and keeps the buttons enabled to match.
' Ticking a server in the shared-folder tree adds or removes a child under the "shares" node of
' tvwSelected. The collection and database routines walk those children, split each text at its
' first backslash, and then either look up credentials for the Enumerator or query tblShares to
' fill FolderGrid through AddSharedFolderRow. The key handlers set the form-level
' _isArrowKeyNavigation flag, and the node-click handlers read and reset it.
Imports System
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.Data.SqlClient
Imports System.Security.Principal
Imports System.DirectoryServices
Imports Pelvera.NTFSManager.Analyser
Imports System.Collections.Generic
Imports Pelvera.NTFSSuite.DomainScanner.Utility
Imports Pelvera.NTFSSuite.Ribbon
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmDACWizardForPermission
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds a comma-separated list of single-quoted account types from the ticked boxes, then
    ''' refreshes the account buttons. For example, with User and the local-group box ticked the
    ''' list becomes "'User','&lt;local group text&gt;'". On Error Resume Next lets any failure pass
    ''' without stopping the routine.
    ''' </summary>
    Private Sub BuildAccountTypeFilter(ByRef lstview As ListView, ByRef subTitle As String, ByRef strDomain As String)
        On Error Resume Next
        Dim strFilter As String = ""
        If chkUser.CheckState = CheckState.Checked Then
            strFilter = strFilter & "'User',"
        End If
        If chkGlobalGroup.CheckState = CheckState.Checked Then
            strFilter = strFilter & "'" & chkGlobalGroup.Text & "',"
        End If
        If chkLocalGroup.CheckState = CheckState.Checked Then
            strFilter = strFilter & "'" & chkLocalGroup.Text & "',"
        End If
        ' Each appended entry ends in a comma, so the last character is cut off here.
        If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(strFilter) Then
            strFilter = Strings.Left(strFilter, Len(strFilter) - 1)
        End If
        UpdateAccountListButtons()
    End Sub

    ''' <summary>
    ''' For each "domain\server" string, resolves credentials through ReportHelpers in input order,
    ''' makes sure the backend has the Enumerator tables, and hands the whole credential list to one
    ''' CollectFolderWithDictionary call.
    ''' </summary>
    Private Sub CollectSharesForServers(ByVal listOfshares As List(Of String))
        Dim objEnum As NTFSChangeAuditorAnalyser.Enumerator
        Dim lstAuthenticationInfo As New List(Of DomainUserNameandPasswordInfo)
        Dim strFolder() As String = Nothing

        ' The resource and tab are set on the shared data handler before the new enumerator is
        ' given that handler.
        StartupModule.GObj_DataHandler.GStr_Resource = "Reports"
        StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        objEnum = New NTFSChangeAuditorAnalyser.Enumerator()
        objEnum.GObj_DataHandler = StartupModule.GObj_DataHandler
        ' A Nothing list skips all work. An empty list still reaches the table check and the
        ' enumeration, but with no credentials.
        If Not listOfshares Is Nothing Then
            If listOfshares.Count > 0 Then

                ReDim strFolder(listOfshares.Count - 1)
            End If
            For index As Integer = 0 To listOfshares.Count - 1
                Dim sShare As String = String.Empty
                Dim lstAuthFromList As New List(Of String)
                Dim sDomain As String
                sShare = listOfshares(index).ToString()
                Dim objAuth As New DomainUserNameandPasswordInfo
                Dim strUNC As String = String.Empty

                'get the account from the UNC path
                strUNC = sShare
                ' Keeps the text after the first backslash. "CORP\FS01" gives "FS01" and "A\B\C"
                ' gives "B\C". Text without a backslash is kept whole.
                If InStr(sShare, "\") <> 0 Then
                    sShare = Mid(sShare, InStr(sShare, "\") + 1)
                End If

                strFolder(index) = sShare

                'get the serverdomain name
                sDomain = String.Empty
                ' The part before the first backslash is the domain. "CORP\FS01" gives "CORP", and
                ' text with no backslash leaves sDomain empty.
                If InStr(strUNC, "\") <> 0 Then
                    sDomain = Mid(strUNC, 1, InStr(strUNC, "\") - 1)
                End If

                ' The lookup takes the server part, this form's window handle and the domain part.
                ' Its result is appended, so the list order follows listOfshares.
                objAuth = ReportHelpers.GetComputerDomainNameUserNamePasswordList(sShare, Me.Handle.ToInt32, sDomain)
                lstAuthenticationInfo.Add(objAuth)
            Next
            ' Only the Access and SQL Server backends get a table check. Any other backend value
            ' goes straight to enumeration.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                'MS ACCESS
                StartupModule.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                'SQL
                StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            objEnum.CollectFolderWithDictionary(lstAuthenticationInfo, False)
        End If
        objEnum = Nothing
        strFolder = Nothing
    End Sub

    ''' <summary>
    ''' Runs the same credential lookup and enumeration as CollectSharesForServers, but reads its
    ''' servers from the children of the "shares" node in tvwSelected, which
    ''' OnSharedFolderTreeNodeClick fills.
    ''' </summary>
    Private Sub CollectSelectedShares3()
        Dim intCount As Short
        Dim objEnum As NTFSChangeAuditorAnalyser.Enumerator
        Dim strFolder() As String = Nothing
        Dim objrootnodeShare As TreeNode, objnodeShare As TreeNode
        Dim strText As String
        Dim lstAuthenticationInfo As New List(Of DomainUserNameandPasswordInfo)

        StartupModule.GObj_DataHandler.GStr_Resource = "Reports"
        StartupModule.GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        objEnum = New NTFSChangeAuditorAnalyser.Enumerator()
        objEnum.GObj_DataHandler = StartupModule.GObj_DataHandler
        ' The string indexer looks the node up by key and yields Nothing when no "shares" node
        ' exists, and then nothing below runs.
        objrootnodeShare = tvwSelected.Nodes("shares")
        If Not objrootnodeShare Is Nothing Then
            If objrootnodeShare.GetNodeCount(False) > 0 Then
                ' GetNodeCount(False) counts only direct children, which matches the
                ' FirstNode/NextNode sibling walk below.
                ReDim strFolder(objrootnodeShare.GetNodeCount(False) - 1)
            End If
            intCount = 0
            objnodeShare = objrootnodeShare.FirstNode
            Do While Not objnodeShare Is Nothing
                Dim objAuth As DomainUserNameandPasswordInfo
                Dim strUNC As String = String.Empty
                Dim sDomain As String = String.Empty
                strText = objnodeShare.Text
                strUNC = objnodeShare.Text
                objAuth = New DomainUserNameandPasswordInfo
                'get the account from the UNC path
                If InStr(strText, "\") <> 0 Then
                    strText = Mid(strText, InStr(strText, "\") + 1)
                End If
                strFolder(intCount) = strText

                'get the serverdomain name
                If InStr(strUNC, "\") <> 0 Then
                    sDomain = Mid(strUNC, 1, InStr(strUNC, "\") - 1)
                End If

                ' Moving to the next sibling here does not affect the lookup, because strText and
                ' sDomain were already taken from the current node.
                objnodeShare = objnodeShare.NextNode
                objAuth = ReportHelpers.GetComputerDomainNameUserNamePasswordList(strText, Me.Handle.ToInt32, sDomain)
                lstAuthenticationInfo.Add(objAuth)
                intCount = intCount + 1
            Loop
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                'MS ACCESS
                StartupModule.GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                'SQL
                StartupModule.GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            objEnum.CollectFolderWithDictionary(lstAuthenticationInfo, False)
        End If
        objEnum = Nothing
        strFolder = Nothing
    End Sub

    ''' <summary>
    ''' Turns the selected server nodes into a SQL IN list, reads the matching tblShares rows over a
    ''' late-bound ADO connection, and adds each row's "Share Path" with its "DomainName" to
    ''' FolderGrid. subTitle is passed to ReportHelpers.OpenConnection.
    ''' </summary>
    Private Sub LoadSharesFromDatabase(ByRef dgvSharedFoldersList As DataGridView, ByRef subTitle As String, ByRef clcSharedFoldersCollection As Collection)
        On Error Resume Next
        Dim strConnection As Object, objRS As Object
        Dim objrootnodeShare As TreeNode
        Dim strText As String
        Dim strTempShareStr As String = ""
        objrootnodeShare = tvwSelected.Nodes("shares")
        If Not objrootnodeShare Is Nothing Then
            If objrootnodeShare.GetNodeCount(False) > 0 Then
                Dim objnodeShare As TreeNode = objrootnodeShare.FirstNode
                Do While Not objnodeShare Is Nothing
                    strText = objnodeShare.Text
                    If InStr(strText, "\") <> 0 Then
                        strText = Mid(strText, InStr(strText, "\") + 1)
                    End If
                    ' Each node contributes its text after the first backslash, prefixed with
                    ' "\\". For example, "CORP\FS01" gives "\\FS01", which then goes through
                    ' mGlob.Quotes and gets a trailing comma.
                    strTempShareStr = strTempShareStr & NTFSSecurityManagementSuiteCommon.mGlob.Quotes("\\" & strText) & ","
                    objnodeShare = objnodeShare.NextNode
                Loop
            End If
        End If
        ' A non-zero length counts as True. Two nodes give "x,y," and then "(x,y)": the trailing
        ' comma is dropped and the list is wrapped in parentheses.
        If Len(strTempShareStr) Then
            strTempShareStr = "(" & Strings.Left(strTempShareStr, Len(strTempShareStr) - 1) & ")"
            ' The ADO objects are created with CreateObject and held as Object, so every member
            ' call on them is late-bound.
            strConnection = CreateObject("ADODB.Connection")
            If ReportHelpers.OpenConnection(strConnection, subTitle) Then
                objRS = CreateObject("ADODB.Recordset")
                ' The forward-only, read-only cursor allows one pass, which is all the
                ' EOF/MoveNext loop needs.
                If ReportHelpers.OpenRecordSet(objRS, "Select * from [tblShares] where [ServerName] in " & strTempShareStr, strConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly) Then
                    Do While Not objRS.EOF
                        AddSharedFolderRow(FolderGrid, objRS("Share Path").Value, _sharedFoldersCollection, objRS("DomainName").Value)
                        objRS.MoveNext()
                    Loop
                    ' The recordset is closed only when it opened. The connection is closed
                    ' whenever OpenConnection succeeded.
                    ReportHelpers.CloseRecordset(objRS, True)
                End If
                ReportHelpers.CloseConnection(strConnection)
            End If
        End If
        ' Selecting the first row leaves a current folder for OnEditFolderSettingsClick, which
        ' reads SelectedRows(0).
        If FolderGrid.Rows.Count > 0 Then
            FolderGrid.Rows(0).Selected = True
        End If
    End Sub

#Region "Control Toggle"
    ''' <summary>
    ''' Enables the folder-related controls only while FolderGrid has more than one row, so a grid
    ''' with one row disables them all.
    ''' </summary>
    Private Sub UpdateShareButtonStates()

        cmdEditFolderSettings.Enabled = (FolderGrid.Rows.Count > 1)

        chkSelectAllFolders.Enabled = (FolderGrid.Rows.Count > 1)

        chkHideIdenticalPermissions.Enabled = (FolderGrid.Rows.Count > 1)

        chkIncludeMembership.Enabled = (FolderGrid.Rows.Count > 1)

        chkIncludeSID.Enabled = (FolderGrid.Rows.Count > 1)

        ' Cancel also needs a selected folder. Because And does not short-circuit, the selection
        ' helper runs even when the row test fails.
        cmdCancel.Enabled = ((FolderGrid.Rows.Count > 1) And (ReportHelpers.IsAnySharedFolderSelectedInListviewBR(FolderGrid)))

        _cmdEditSecurity.Enabled = (FolderGrid.Rows.Count > 1)
    End Sub

    ''' <summary>
    ''' Applies the same enable rules as UpdateShareButtonStates, but counts ServerGrid rows and
    ''' checks ServerGrid's selection.
    ''' </summary>
    Private Sub UpdatePathButtonStates()

        cmdEditFolderSettings.Enabled = (ServerGrid.Rows.Count > 1)

        chkSelectAllFolders.Enabled = (ServerGrid.Rows.Count > 1)

        chkHideIdenticalPermissions.Enabled = (ServerGrid.Rows.Count > 1)

        chkIncludeMembership.Enabled = (ServerGrid.Rows.Count > 1)

        chkIncludeSID.Enabled = (ServerGrid.Rows.Count > 1)

        cmdCancel.Enabled = ((ServerGrid.Rows.Count > 1) And (ReportHelpers.IsAnySharedFolderSelectedInListviewBR(ServerGrid)))

        _cmdEditSecurity.Enabled = (ServerGrid.Rows.Count > 1)
    End Sub

#End Region
    ''' <summary>
    ''' Adds one folder to the collection and the grid unless ReportHelpers.ListItemPresentBR
    ''' already finds it in the grid. The grid row gets the display text, the subfolder flag, the
    ''' level "All", Edit and Remove link cells, and serverName in its Tag.
    ''' </summary>
    Private Sub AddSharedFolderRow(ByRef dgvSharedFoldersList As DataGridView, ByRef strSharedFolder As String, ByRef clcSharedFoldersCollection As Collection, ByVal serverName As String)
        On Error Resume Next
        Dim intTempCount As Short
        Dim arrFolders() As String = Nothing
        Dim objSharedFoldersInfoObject As NTFSSecurityManagementSuiteCommon.SharedFolderInfo
        Dim strShareName As String = String.Empty
        Dim strTemp As String = String.Empty
        Dim lintIndex As Integer

        If Not dgvSharedFoldersList Is Nothing Then
            Err.Clear()
            If arrFolders Is Nothing Then
                If Not ReportHelpers.ListItemPresentBR(dgvSharedFoldersList, strSharedFolder) Then
                    Err.Clear()
                    objSharedFoldersInfoObject = New NTFSSecurityManagementSuiteCommon.SharedFolderInfo()

                    objSharedFoldersInfoObject.SharedFolderName = strSharedFolder
                    ' These values are read from a SharedFolderInfo just created, so the row shows
                    ' that class's default subfolder setting.
                    Dim blnIncludeSubFolders As Boolean = objSharedFoldersInfoObject.IncludeSubFolders
                    Dim shtSubFolderLevel As Short = objSharedFoldersInfoObject.SubFolderLevel

                    ' When no computer name can be taken from the path, the whole path stands in
                    ' as the share name and " (All Shares)" is added to the displayed text.
                    If Not NTFSSecurityManagementSuiteCommon.mGlob.GetComputerNameFromUncPath(strSharedFolder, strShareName) Then
                        strShareName = strSharedFolder
                        strTemp = " (All Shares)"
                    Else
                        strTemp = ""
                    End If

                    ' The key is the lower-cased path, so paths that differ only in case share one
                    ' key. A duplicate key raises an error that On Error Resume Next passes over,
                    ' and the grid row is still added.
                    clcSharedFoldersCollection.Add(Item:=objSharedFoldersInfoObject, Key:=LCase(strSharedFolder))
                    objSharedFoldersInfoObject = Nothing

                    ' When called from a thread that does not own the grid, the row is added on
                    ' the UI thread through Invoke and ReportHelpers.AddFolderOptionsRow.
                    ' Otherwise the cells are filled directly below.
                    If (dgvSharedFoldersList.InvokeRequired) Then
                        Dim grid As DataGridView = dgvSharedFoldersList
                        Dim sharedFolder As String = strSharedFolder
                        dgvSharedFoldersList.Invoke(New Action(Of DataGridView, String, Boolean, String)(AddressOf NtfsSecurityReports.ReportHelpers.AddFolderOptionsRow), grid, String.Concat(sharedFolder, strTemp), blnIncludeSubFolders, serverName)
                    Else
                        lintIndex = dgvSharedFoldersList.Rows.Add()
                        dgvSharedFoldersList.Rows(lintIndex).Cells(0).Value = String.Concat(strSharedFolder, strTemp)
                        dgvSharedFoldersList.Rows(lintIndex).Cells(1).Value = blnIncludeSubFolders
                        ' OnEditFolderSettingsClick reads "All" back as subfolder level 0.
                        dgvSharedFoldersList.Rows(lintIndex).Cells(2).Value = "All"
                        dgvSharedFoldersList.Rows(lintIndex).Cells(3).Value = "Edit..."
                        dgvSharedFoldersList.Rows(lintIndex).Cells(4).Value = "Remove"

                        ' The Edit and Remove cells are drawn as blue, underlined Tahoma 9 text.
                        dgvSharedFoldersList.Rows(lintIndex).Cells(3).Style.ForeColor = System.Drawing.Color.Blue
                        dgvSharedFoldersList.Rows(lintIndex).Cells(3).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                        dgvSharedFoldersList.Rows(lintIndex).Cells(4).Style.ForeColor = System.Drawing.Color.Blue
                        dgvSharedFoldersList.Rows(lintIndex).Cells(4).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                        ' The Tag keeps serverName, which is the DomainName column when the row
                        ' comes from LoadSharesFromDatabase.
                        dgvSharedFoldersList.Rows(lintIndex).Tag = serverName
                    End If

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Remove and Cancel are enabled exactly when UserGrid has at least one row.
    ''' </summary>
    Private Sub UpdateAccountListButtons()
        If UserGrid.Rows.Count > 0 Then
            cmdRemoveAccntFromList.Enabled = True
        Else
            cmdRemoveAccntFromList.Enabled = False
        End If
        If UserGrid.Rows.Count > 0 Then
            cmdCancel.Enabled = True
        Else
            cmdCancel.Enabled = False
        End If
    End Sub
#Region "Domain TreeView"
    Private Sub OnSharedFolderTreeExpand(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwSharedFolderListServers.AfterExpand

        Dim objCurrentNode As TreeNode

        ' A first child with the "torch" image key marks a domain whose computers are not loaded
        ' yet. FillTreeWithComputers then fills it with nodes using the "unchecked" image, which
        ' the click handler toggles.
        objCurrentNode = eventArgs.Node

        ' To load the computers if the selected node is a domain
        If (objCurrentNode.FirstNode.ImageKey = "torch") Then

            My.Forms.MainForm.msg.Text = "Searching servers in '" & objCurrentNode.Text & "' domain..."

            ' Calling FillTreeWithComputers to populate the selected domain with computers.
            ReportHelpers.FillTreeWithComputers(Me.tvwSharedFolderListServers, objCurrentNode, False, "unchecked", "", True)

            ' DoEvents lets the form process pending messages before the status text is cleared.
            System.Windows.Forms.Application.DoEvents()

            My.Forms.MainForm.msg.Text = ""

        End If
    End Sub

    ''' <summary>
    ''' Arrow, Home and End keys set _isArrowKeyNavigation, and any other key clears it. The next
    ''' OnSharedFolderTreeNodeClick call therefore returns at once after a navigation key.
    ''' </summary>
    Private Sub OnSharedFolderTreeKeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwSharedFolderListServers.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        Select Case KeyCode

            Case System.Windows.Forms.Keys.End, System.Windows.Forms.Keys.Home, System.Windows.Forms.Keys.Left, System.Windows.Forms.Keys.Up, System.Windows.Forms.Keys.Right, System.Windows.Forms.Keys.Down
                _isArrowKeyNavigation = True
            Case Else
                _isArrowKeyNavigation = False
        End Select
    End Sub
    ''' <summary>
    ''' Enter (13) or Space (32) clears the flag and calls the click handler with the selected node
    ''' and MouseButtons.None. The character is then replaced by Chr(0) and marked handled.
    ''' </summary>
    Private Sub OnSharedFolderTreeKeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles tvwSharedFolderListServers.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        If KeyAscii = 13 Or KeyAscii = 32 Then
            KeyAscii = 0
            _isArrowKeyNavigation = False
            Call OnSharedFolderTreeNodeClick(tvwSharedFolderListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwSharedFolderListServers.SelectedNode, Windows.Forms.MouseButtons.None, 0, 0, 0))
        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Flips a server node between the "checked" and "unchecked" images and mirrors the change in
    ''' tvwSelected under "shares", using the node's Name as both key and text. Nodes with any other
    ''' image, such as domains, are ignored.
    ''' </summary>
    Private Sub OnSharedFolderTreeNodeClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwSharedFolderListServers.NodeMouseClick

        Dim objCurrentNode As TreeNode
        objCurrentNode = eventArgs.Node
        On Error Resume Next

        If _isArrowKeyNavigation Then
            _isArrowKeyNavigation = False
            Exit Sub
        End If

        If (objCurrentNode.ImageKey <> "unchecked") And (objCurrentNode.ImageKey <> "checked") Then
            ' (If the node is either checked or unchecked and if the node image changes from checked to unchecked or vice versa only then we have to remove or add it from the tvwSelected
            Exit Sub
        End If

        ' IIf evaluates both branches, which is harmless here because both are string literals.
        objCurrentNode.ImageKey = VB.IIf(objCurrentNode.ImageKey = "unchecked", "checked", "unchecked")
        ' Setting SelectedImageKey to the same key keeps the node showing its new state while it
        ' is selected.
        objCurrentNode.SelectedImageKey = objCurrentNode.ImageKey

        ' Removal searches all of tvwSelected by key and removes the first match. If nothing
        ' matches, the indexing error is passed over by On Error Resume Next.
        If objCurrentNode.ImageKey = "unchecked" Then
            'If Node is unchecked then remove it from the tvwSelected
            tvwSelected.Nodes.Remove(tvwSelected.Nodes.Find(objCurrentNode.Name, True)(0))
        ElseIf objCurrentNode.ImageKey = "checked" Then
            'If Node is checked then add it to tvwSelected
            tvwSelected.Nodes("shares").Nodes.Add(objCurrentNode.Name, objCurrentNode.Name)
        End If

        ' Cancel stays enabled while at least one share is selected.
        Me.cmdCancel.Enabled = (tvwSelected.Nodes("shares").GetNodeCount(False) > 0)

    End Sub

#End Region

#Region "User TreeView"
    Private Sub OnUserTreeExpand(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeViewEventArgs) Handles tvwUserListServers.AfterExpand

        Dim objCurrentNode As TreeNode

        ' Loads a domain's computers the first time it is expanded, as the shared-folder tree
        ' does, but with the "greencomputer" image that OnUserTreeNodeClick accepts.
        objCurrentNode = eventArgs.Node

        ' To load the computers if the selected node is a domain
        If (objCurrentNode.FirstNode.ImageKey = "torch") Then

            My.Forms.MainForm.msg.Text = "Searching servers in '" & objCurrentNode.Text & "' domain..."

            ' Calling FillTreeWithComputers to populate the selected domain with computers.
            ReportHelpers.FillTreeWithComputers(Me.tvwUserListServers, objCurrentNode, False, "greencomputer", "", True)

            System.Windows.Forms.Application.DoEvents()

            My.Forms.MainForm.msg.Text = ""

        End If
    End Sub

    ''' <summary>
    ''' Every key clears the flag, which is shared with the shared-folder tree. A flag left set by
    ''' that tree is cleared here before the next user-tree click.
    ''' </summary>
    Private Sub OnUserTreeKeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles tvwUserListServers.KeyDown
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000
        _isArrowKeyNavigation = False

    End Sub
    ''' <summary>
    ''' Enter or Space acts like a click on the selected node, then the key is swallowed by setting
    ''' its character to Chr(0) and Handled to True.
    ''' </summary>
    Private Sub OnUserTreeKeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles tvwUserListServers.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        If KeyAscii = 13 Or KeyAscii = 32 Then
            KeyAscii = 0
            _isArrowKeyNavigation = False
            Call OnUserTreeNodeClick(tvwUserListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwUserListServers.SelectedNode, Windows.Forms.MouseButtons.None, 0, 0, 0))
        End If
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Records in _isInitialized whether the right button was pressed. MouseButtons.Right is
    ''' &amp;H200000, and dividing by &amp;H100000 gives 2 on both sides of the comparison. Left
    ''' (&amp;H100000) gives 1 and yields False.
    ''' </summary>
    Private Sub TrackRightButton(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles tvwUserListServers.MouseDown
        Dim Button As Short = eventArgs.Button \ &H100000
        Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim Y As Single = VB6.PixelsToTwipsY(eventArgs.Y)
        _isInitialized = (Button = System.Windows.Forms.MouseButtons.Right \ &H100000)

    End Sub

#End Region

#Region "Collection"
    ''' <summary>
    ''' Keeps at most one domain-controller choice. Each click clears the "dc" children first, and
    ''' only a "greencomputer" node is added back, with the key "DC" plus its Name. Clicking any
    ''' other node leaves "dc" empty.
    ''' </summary>
    Private Sub OnUserTreeNodeClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwUserListServers.NodeMouseClick

        Dim objCurrentNode As TreeNode
        objCurrentNode = eventArgs.Node
        On Error Resume Next

        If _isArrowKeyNavigation Then
            _isArrowKeyNavigation = False
            Exit Sub
        End If

        Err.Clear()
        ReportHelpers.ClearChildNodes(tvwSelected, tvwSelected.Nodes("dc"))
        Err.Clear()

        If objCurrentNode.ImageKey = "greencomputer" Then
            tvwSelected.Nodes("dc").Nodes.Add("DC" & objCurrentNode.Name, objCurrentNode.Name)
        End If

        Me.cmdCancel.Enabled = (tvwSelected.Nodes("dc").GetNodeCount(False) > 0)

    End Sub
#End Region

#Region "AuditTextBox"
    ''' <summary>
    ''' Enter runs AddFolder as if cmdAddFolder were clicked. SuppressKeyPress stops the matching
    ''' KeyPress event, so OnFolderPathKeyPress does not run AddFolder a second time.
    ''' </summary>
    Private Sub OnAddFolderKeyDown(ByVal sender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtFolderPath.KeyDown
        If eventArgs.KeyValue = 13 Then
            AddFolder(cmdAddFolder, New System.EventArgs())
            eventArgs.SuppressKeyPress = True
        End If
    End Sub
    Private Sub UpdateAddFolderButton(ByVal sender As Object, ByVal eventArgs As System.EventArgs) Handles txtFolderPath.TextChanged
        ' The Add button is enabled only while the trimmed text has at least one character.
        Me.cmdAddFolder.Enabled = Len(VB.Trim(Me.txtFolderPath.Text)) <> 0
    End Sub

    Private Sub OnFolderPathKeyPress(ByVal sender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles txtFolderPath.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        If KeyAscii = 13 Then
            AddFolder(Me.cmdAddFolder, New System.EventArgs())
        End If

        ' Reassigns the same character, and Handled is set only for character code 0.
        eventArgs.KeyChar = ChrW(AscW(eventArgs.KeyChar))
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub
#End Region

#Region "ListView Sorting"
    ''' <summary>
    ''' Alternates the Sorting property between Ascending and Descending on each column click and
    ''' installs a comparer for the clicked column. When Sorting is None, neither branch runs and
    ''' Sort reuses the current sorter.
    ''' </summary>
    Private Sub lvwAccountsList_ColumnClick(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ColumnClickEventArgs) Handles lvwAccountsList.ColumnClick
        Dim objColHeader As System.Windows.Forms.ColumnHeader = Me.lvwAccountsList.Columns(eventArgs.Column)
        If lvwAccountsList.Sorting = Windows.Forms.SortOrder.Ascending Then
            Me.lvwAccountsList.Sorting = Windows.Forms.SortOrder.Descending
            Me.lvwAccountsList.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column, System.Windows.Forms.SortOrder.Ascending)
        ElseIf lvwAccountsList.Sorting = Windows.Forms.SortOrder.Descending Then
            Me.lvwAccountsList.Sorting = Windows.Forms.SortOrder.Ascending
            Me.lvwAccountsList.ListViewItemSorter = New ListViewItemComparer(eventArgs.Column, System.Windows.Forms.SortOrder.None)
        End If
        Me.lvwAccountsList.Sort()
    End Sub
#End Region

    ''' <summary>
    ''' A double-click on the account list runs the same handler as the add-account button, with
    ''' that button as the sender.
    ''' </summary>
    Private Sub OnAddAccountClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lvwAccountsList.DoubleClick
        RefreshAccountButtons(Me.cmdAddAccntToList, New System.EventArgs())
    End Sub
    ''' <summary>
    ''' Copies the first selected FolderGrid row into a SharedFolderInfo and opens frmFolderOptions
    ''' modally with it. The form's folder collection and the grid are passed as well, so the dialog
    ''' can work on them. Without a selected row, a message is shown and nothing opens.
    ''' </summary>
    Private Sub OnEditFolderSettingsClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEditFolderSettings.Click

        Dim objFolder As SharedFolderInfo
        If FolderGrid.SelectedRows.Count > 0 Then
            objFolder = New SharedFolderInfo()

            objFolder.SharedFolderName = CType(FolderGrid.SelectedRows(0).Cells(0).Value, String)
            objFolder.IncludeSubFolders = CType(FolderGrid.SelectedRows(0).Cells(1).Value, Boolean)

            ' Check whether the folder level is set to "All" or "Not Applicable" in the grid
            If (FolderGrid.SelectedRows(0).Cells(2).Value = "All") Or (FolderGrid.SelectedRows(0).Cells(2).Value = "Not Applicable") Then
                objFolder.SubFolderLevel = 0
            Else
                ' Any other level text, such as "3", is converted to the Short 3.
                objFolder.SubFolderLevel = CType(FolderGrid.SelectedRows(0).Cells(2).Value, Short)
            End If

            ' Set the shared folder collection
            objFolder.SharedFoldersListCollection = _sharedFoldersCollection

            ' The dialog receives the source grid together with the folder info.
            objFolder.SourceSharedFoldersDataGridView = FolderGrid
            ' Open the Folder options dialog.
            frmFolderOptions.gSharedFolderInfo = objFolder
            frmFolderOptions.ShowDialog()

            frmFolderOptions = Nothing
            objFolder = Nothing

        Else
            System.Windows.Forms.MessageBox.Show("Select a folder in the list", "Pelvera NTFS Security Management Suite", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
            Return
        End If
    End Sub
    ''' <summary>
    ''' Adds an item to lstview with ndx's key and text and no image, then puts
    ''' ndx.SubItems(0).Text, which is ndx's own text, into the second column. A newly added item
    ''' holds only its own text as SubItems(0), so the Else branch is the one that inserts the
    ''' column.
    ''' </summary>
    Private Sub ListViewInsertItemWithTag(ByRef lstview As ListView, ByRef ndx As ListViewItem)
        Dim objNewItem As System.Windows.Forms.ListViewItem
        objNewItem = lstview.Items.Add(ndx.Name, ndx.Text, "")
        If objNewItem.SubItems.Count > 1 Then
            objNewItem.SubItems(0).Text = ndx.SubItems(0).Text
        Else
            objNewItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, ndx.SubItems(0).Text))
        End If
    End Sub
    ''' <summary>
    ''' Adds a list item keyed and labelled by cell 0 of the grid row, with cell 1 as the second
    ''' column. The item's single initial subitem means the insert branch is the one taken.
    ''' </summary>
    Private Sub AddRowToListView(ByRef lstview As ListView, ByRef loRS As DataGridViewRow)
        Dim objNewItem As System.Windows.Forms.ListViewItem
        objNewItem = lstview.Items.Add(loRS.Cells(0).Value.ToString(), loRS.Cells(0).Value.ToString(), "")
        If objNewItem.SubItems.Count > 1 Then
            objNewItem.SubItems(0).Text = loRS.Cells(1).Value.ToString()
        Else
            objNewItem.SubItems.Insert(1, New System.Windows.Forms.ListViewItem.ListViewSubItem(Nothing, loRS.Cells(1).Value.ToString()))
        End If
    End Sub

    ''' <summary>
    ''' Works like AddRowToListView, but also stores cell 2 in the Tag of the second-column subitem.
    ''' </summary>
    Private Sub AddRowWithTagToListView(ByRef lstview As ListView, ByRef loRS As DataGridViewRow)
        Dim objNewItem As System.Windows.Forms.ListViewItem
        objNewItem = lstview.Items.Add(loRS.Cells(0).Value.ToString(), loRS.Cells(0).Value.ToString(), "")
        If objNewItem.SubItems.Count > 1 Then
            objNewItem.SubItems(0).Text = loRS.Cells(1).Value.ToString()
            objNewItem.SubItems(0).Tag = loRS.Cells(2).Value.ToString()
        Else
            Dim objSubItem As New System.Windows.Forms.ListViewItem.ListViewSubItem
            objSubItem.Text = loRS.Cells(1).Value.ToString()
            objSubItem.Tag = loRS.Cells(2).Value.ToString()
            objNewItem.SubItems.Insert(1, objSubItem)
        End If
    End Sub

    ''' <summary>
    ''' Handles the add-account button and the list double-click by refreshing the remove and cancel
    ''' buttons from UserGrid's row count.
    ''' </summary>
    Private Sub RefreshAccountButtons(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddAccntToList.Click
        UpdateAccountListButtons()
        cmdCancel.Enabled = (UserGrid.Rows.Count > 0)
    End Sub

End Class
End Namespace
