' Lets the user pick servers, shares and accounts in a wizard form and turns those picks into grid
' rows and enumeration runs. Clicks or Enter/Space on the two server trees copy the chosen nodes
' into tvwSelected, under its "shares" or "dc" branch. CollectSelectedShares2 and
' LoadSharesFromDatabase later read the "shares" branch back, splitting each "DOMAIN\SERVER" entry
' at its backslash. Shares read from the database become rows in grdFolders through AddShareRow,
' which also records them in the _selectedShares collection. UpdateControlStates and
' UpdateRemoveButtonState set the buttons from the current row counts. The tree handlers share
' _isRefreshing as a one-shot flag that makes the next toggle call do nothing.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmBRWizardForPermission
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Enabled or disabled with the other folder options by UpdateControlStates, according to
    ''' whether grdFolders has any rows.
    ''' </summary>
    Public WithEvents chkSelectAllFolders As System.Windows.Forms.CheckBox
    Public WithEvents chkIncludeMember As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Joins the checked account kinds into a quoted, comma-separated list and then refreshes the
    ''' remove and cancel buttons. With User and the local group box checked, the text grows to
    ''' "'User','&lt;local group text&gt;'," and the trailing comma is then cut off.
    ''' </summary>
    Private Sub BuildAccountFilter(ByRef ListViewControl_ As ListView, ByRef key As String, ByRef text As String)
        On Error Resume Next
        Dim strValue As String = ""

        If chkUser.CheckState = System.Windows.Forms.CheckState.Checked Then
            strValue = strValue & "'User',"
        End If

        If chkGlobalGroup.CheckState = System.Windows.Forms.CheckState.Checked Then
            strValue = strValue & "'" & chkGlobalGroup.Text & "',"
        End If

        If chkLocalGroup.CheckState = System.Windows.Forms.CheckState.Checked Then
            strValue = strValue & "'" & chkLocalGroup.Text & "',"
        End If

        ' Trimming only when something was appended keeps Len - 1 from going below zero on an
        ' empty string.
        If Not ISEmpty(strValue) Then
            strValue = Strings.Left(strValue, Len(strValue) - 1)
        End If

        Call UpdateRemoveButtonState()

    End Sub

    ''' <summary>
    ''' For each "DOMAIN\SERVER" string, gets a credential record for that server, then runs one
    ''' folder enumeration over all of them. The GObj_DataHandler resource and tab must be set
    ''' before the Enumerator receives the handler.
    ''' </summary>
    Private Sub CollectSharePaths(ByVal usernamelist As List(Of String))
        Dim objReportManager As NTFSChangeAuditorAnalyser.Enumerator
        Dim udtComputerName As NTFSSecurityManagementSuiteCommon.DomainUserNameandPasswordInfo
        Dim udtComputerNameList As List(Of NTFSSecurityManagementSuiteCommon.DomainUserNameandPasswordInfo)
        Dim i As Integer
        Dim strShareServerName() As String = Nothing

        udtComputerNameList = New List(Of NTFSSecurityManagementSuiteCommon.DomainUserNameandPasswordInfo)
        GObj_DataHandler.GStr_Resource = "Reports"
        GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        objReportManager = New NTFSChangeAuditorAnalyser.Enumerator
        objReportManager.GObj_DataHandler = GObj_DataHandler

        ' When the list is empty the array stays Nothing, but the loop runs 0 To -1 and never
        ' indexes it.
        If Not usernamelist Is Nothing Then
            If usernamelist.Count > 0 Then
                ReDim strShareServerName(usernamelist.Count - 1)
            End If

            For i = 0 To usernamelist.Count - 1
                Dim strComputerName As String
                Dim serverNameList As List(Of String)
                Dim strDomainName1 As String
                Dim strDomainName2 As String
                strComputerName = String.Empty
                serverNameList = New List(Of String)
                strComputerName = usernamelist(i).ToString
                udtComputerName = New DomainUserNameandPasswordInfo()
                strDomainName1 = String.Empty
                strDomainName1 = strComputerName

                ' "CORP\FS01" gives the computer name "FS01" here and the domain "CORP" below.
                ' Without a backslash the whole text is the computer name and the domain stays
                ' empty.
                If InStr(strComputerName, "\") <> 0 Then
                    strComputerName = Mid(strComputerName, InStr(strComputerName, "\") + 1)
                End If

                strShareServerName(i) = strComputerName

                strDomainName2 = String.Empty
                If InStr(strDomainName1, "\") <> 0 Then
                    strDomainName2 = Mid(strDomainName1, 1, InStr(strDomainName1, "\") - 1)
                End If

                ' The form's window handle is passed so the helper has a parent window for any
                ' prompt it shows.
                udtComputerName = ReportHelpers.GetComputerDomainNameUserNamePasswordList(strComputerName, Me.Handle.ToInt32(), strDomainName2)

                udtComputerNameList.Add(udtComputerName)

            Next

            ' The Enumerator tables are checked in whichever backend is configured before
            ' collection starts. Any other backend value skips the check.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            objReportManager.CollectFolderWithDictionary(udtComputerNameList, False)
        End If

        objReportManager = Nothing
        strShareServerName = Nothing

    End Sub

    ''' <summary>
    ''' Does the same work as CollectSharePaths, but reads the server names from the children of the
    ''' "shares" node in tvwSelected rather than from a list.
    ''' </summary>
    Private Sub CollectSelectedShares2()
        Dim sCount As Short
        Dim objReportManager As NTFSChangeAuditorAnalyser.Enumerator
        Dim udtComputerNameList As List(Of NTFSSecurityManagementSuiteCommon.DomainUserNameandPasswordInfo)

        Dim node As TreeNode
        Dim strShareServerName() As String = Nothing
        Dim node1 As TreeNode

        udtComputerNameList = New List(Of NTFSSecurityManagementSuiteCommon.DomainUserNameandPasswordInfo)
        GObj_DataHandler.GStr_Resource = "Reports"
        GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        objReportManager = New NTFSChangeAuditorAnalyser.Enumerator
        objReportManager.GObj_DataHandler = GObj_DataHandler

        ' Returns Nothing when tvwSelected has no "shares" node, and then nothing is collected.
        node = tvwSelected.Nodes("shares")

        If Not node Is Nothing Then
            If node.GetNodeCount(False) > 0 Then
                ReDim strShareServerName(node.GetNodeCount(False) - 1)
            End If

            sCount = 0
            node1 = node.FirstNode
            While Not node1 Is Nothing
                Dim strComputerName As String
                Dim strDomainName2 As String
                Dim udtComputerName As NTFSSecurityManagementSuiteCommon.DomainUserNameandPasswordInfo
                Dim strDomainName1 As String = String.Empty
                strComputerName = node1.Text

                strDomainName1 = node1.Text

                udtComputerName = New DomainUserNameandPasswordInfo()

                If InStr(strComputerName, "\") <> 0 Then
                    strComputerName = Mid(strComputerName, InStr(strComputerName, "\") + 1)
                End If

                strShareServerName(sCount) = strComputerName

                strDomainName2 = String.Empty

                If InStr(strDomainName1, "\") <> 0 Then
                    strDomainName2 = Mid(strDomainName1, 1, InStr(strDomainName1, "\") - 1)
                End If

                ' Moving to the next sibling before the lookup does not change the result, because
                ' every later step uses only the strings already copied from node1.
                node1 = node1.NextNode
                udtComputerName = ReportHelpers.GetComputerDomainNameUserNamePasswordList(strComputerName, Me.Handle.ToInt32(), strDomainName2)

                udtComputerNameList.Add(udtComputerName)
                sCount = sCount + 1
            End While

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If

            objReportManager.CollectFolderWithDictionary(udtComputerNameList, False)
        End If

        objReportManager = Nothing
        strShareServerName = Nothing
    End Sub

    ''' <summary>
    ''' Builds a SQL IN list from the servers under "shares", reads the matching tblShares rows
    ''' through ADO and adds each share path to grdFolders. With On Error Resume Next, a failing
    ''' statement is skipped and execution goes on with the next one.
    ''' </summary>
    Private Sub LoadSharesFromDatabase(ByRef ListViewControl_ As DataGridView, ByRef key As String, ByRef colSharedFolders As Collection)
        On Error Resume Next

        Dim cnObject As Object = Nothing
        Dim rsObject As Object = Nothing
        Dim node As TreeNode
        Dim stext As String
        Dim sSharedFolderNamestring As String = ""
        node = tvwSelected.Nodes("shares")

        If Not node Is Nothing Then
            If node.GetNodeCount(False) > 0 Then
                Dim node2 As TreeNode = node.FirstNode
                While Not node2 Is Nothing

                    stext = node2.Text
                    ' "CORP\FS01" becomes "FS01", and Quotes then wraps "\\FS01" for the
                    ' ServerName comparison.
                    If InStr(stext, "\") <> 0 Then
                        stext = Mid(stext, InStr(stext, "\") + 1)
                    End If

                    sSharedFolderNamestring = sSharedFolderNamestring & Quotes("\\" & stext) & ","

                    node2 = node2.NextNode
                End While
            End If
        End If

        ' With two servers the clause takes the form ( q1 , q2 ), with the trailing comma removed.
        ' No selected servers means no query at all.
        If Len(sSharedFolderNamestring) <> 0 Then
            sSharedFolderNamestring = "(" & Strings.Left(sSharedFolderNamestring, Len(sSharedFolderNamestring) - 1) & ")"

            cnObject = CreateObject("ADODB.Connection")
            If (ReportHelpers.OpenConnection(cnObject, key)) Then
                rsObject = CreateObject("ADODB.Recordset")
                ' A forward-only, read-only cursor is enough because the rows are read once, in
                ' order.
                If (ReportHelpers.OpenRecordSet(rsObject, "Select * from [tblShares] where [ServerName] in " & sSharedFolderNamestring, cnObject, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)) Then

                    Do While Not rsObject.EOF

                        ' Rows always go to grdFolders. AddShareRow skips paths already
                        ' in the grid, and the DomainName value ends up in the row's Tag.
                        Call AddShareRow(grdFolders, rsObject("Share Path").Value, _selectedShares, rsObject("DomainName").Value)
                        rsObject.MoveNext()
                    Loop
                    ReportHelpers.CloseRecordset(rsObject, True)
                End If
                ReportHelpers.CloseConnection(cnObject)
            End If
        End If

        ' Selects the first row so that actions working on the selected row have a target right
        ' away.
        If grdFolders.Rows.Count > 0 Then
            grdFolders.Rows(0).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Sets every folder-related control from whether grdFolders has rows. Some report keys get
    ''' their own rules for the owner and inherited-from options.
    ''' </summary>
    Private Sub UpdateControlStates()
        cmdEditFolderSettings.Enabled = grdFolders.Rows.Count > 0
        chkSelectAllFolders.Enabled = grdFolders.Rows.Count > 0
        chkHideIdenticalPermissions.Enabled = grdFolders.Rows.Count > 0
        chkIncludeMembership.Enabled = grdFolders.Rows.Count > 0
        chkIncludeSID.Enabled = grdFolders.Rows.Count > 0
        chkIncludeMember.Enabled = grdFolders.Rows.Count > 0
        chkIncludeFiles.Enabled = grdFolders.Rows.Count > 0

        ' For Report222 and Report223 the owner option is shown but always disabled and cleared.
        ' For other reports it is cleared whenever it becomes disabled, so a hidden choice never
        ' carries into the report.
        If _reportSelection.ReportKey = "Report222" Or _reportSelection.ReportKey = "Report223" Then
            chkShowOwner.Visible = True
            lblShowOwner.Visible = True
            chkShowOwner.Enabled = False
            chkShowOwner.Checked = False
        Else
            chkShowOwner.Enabled = grdFolders.Rows.Count > 0
            If Not chkShowOwner.Enabled Then
                chkShowOwner.Checked = False
            End If
        End If

        ' Needs at least two rows and a selected shared folder. With a single row it stays
        ' disabled even if that row is selected.
        cmdCancel.Enabled = grdFolders.Rows.Count > 1 And IsAnySharedFolderSelectedInListviewBR(grdFolders)
        FinishButton.Enabled = grdFolders.Rows.Count > 0

        ' These report keys hide the inherited-from option and force it off, whatever the grid
        ' holds.
        If _reportSelection.ReportKey = "Report213" Or _reportSelection.ReportKey = "Report214" Or _reportSelection.ReportKey = "Report215" Or _reportSelection.ReportKey = "Report224" Or _reportSelection.ReportKey = "Report225" Or _reportSelection.ReportKey = "Report210" Then
            chkShowInheritedFrom.Checked = False
            chkShowInheritedFrom.Enabled = False
            chkShowInheritedFrom.Visible = False
        Else
            chkShowInheritedFrom.Enabled = grdFolders.Rows.Count > 0
            chkShowInheritedFrom.Visible = True
        End If

        cmdPreview.Enabled = grdFolders.Rows.Count > 0
    End Sub

    ''' <summary>
    ''' Adds one share row to the grid and an entry to pDictionary, unless ListItemPresentBR finds
    ''' the key already in the grid. sharedfoldername ends up in the row's Tag on the direct path
    ''' and is passed to AddFolderOptionsRow on the invoked path.
    ''' </summary>
    Private Sub AddShareRow(ByRef source As System.Windows.Forms.DataGridView, ByRef key As String, ByRef pDictionary As Collection, ByVal sharedfoldername As String)
        On Error Resume Next
        Dim strKey As String = ""
        Dim sLevel As Short
        Dim strSelectedNodes() As String = Nothing
        Dim udtParam As SharedFolderInfo
        Dim strShareServer As String = String.Empty
        Dim strSharedFolderTitle As String = String.Empty
        Dim blnIncludeSubFolders As Boolean
        Dim RowId As Integer
        Dim grid As DataGridView

        If Not source Is Nothing Then
            Err.Clear()
            If strSelectedNodes Is Nothing Then
                If Not ListItemPresentBR(source, key) Then
                    Err.Clear()
                    udtParam = New SharedFolderInfo

                    udtParam.SharedFolderName = key
                    blnIncludeSubFolders = udtParam.IncludeSubFolders
                    sLevel = udtParam.SubFolderLevel

                    ' When GetComputerNameFromUncPath returns False, the key is treated as a whole
                    ' server. "FS01" is then shown as "FS01 (All Shares)".
                    If Not GetComputerNameFromUncPath(key, strShareServer) Then
                        strShareServer = key
                        strSharedFolderTitle = " (All Shares)"

                    Else
                        strSharedFolderTitle = ""
                    End If

                    ' The collection key is the lower-cased path, so the same share in different
                    ' letter case maps to one key. A duplicate key raises an error that On Error
                    ' Resume Next passes over, and the grid row is still added.
                    pDictionary.Add(udtParam, LCase(key), Nothing, Nothing)
                    udtParam = Nothing

                    ' Grid rows must be created on the thread that owns the control, so a call
                    ' from another thread goes through Invoke to
                    ' ReportHelpers.AddFolderOptionsRow.
                    If source.InvokeRequired Then
                        grid = source
                        strKey = key
                        source.Invoke(New Action(Of DataGridView, String, Boolean, String)(AddressOf NtfsSecurityReports.ReportHelpers.AddFolderOptionsRow), grid, strKey + strSharedFolderTitle, blnIncludeSubFolders, sharedfoldername)
                    Else
                        RowId = source.Rows.Add()

                        ' The columns are name, include-subfolders flag, level, and the Edit and
                        ' Remove link cells. OnEditFolderSettingsClick reads the level text "All"
                        ' as level 0.
                        source.Rows(RowId).Cells(0).Value = key + strSharedFolderTitle
                        source.Rows(RowId).Cells(1).Value = blnIncludeSubFolders
                        source.Rows(RowId).Cells(2).Value = "All"
                        source.Rows(RowId).Cells(3).Value = "Edit..."
                        source.Rows(RowId).Cells(4).Value = "Remove"
                        source.Rows(RowId).Cells(3).Style.ForeColor = Color.Blue

                        source.Rows(RowId).Cells(3).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                        source.Rows(RowId).Cells(4).Style.ForeColor = Color.Blue
                        source.Rows(RowId).Cells(4).Style.Font = New Font("Tahoma", 9, FontStyle.Underline)
                        source.Rows(RowId).Tag = sharedfoldername
                    End If
                    ' Clears the selection that adding a row can leave behind, so no row counts as
                    ' selected.
                    grdFolders.ClearSelection()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both the remove button and cmdCancel depend only on whether grdSelectedAccounts has rows.
    ''' </summary>
    Private Sub UpdateRemoveButtonState()
        If grdSelectedAccounts.Rows.Count > 0 Then
            cmdRemoveAccntFromList.Enabled = True
        Else
            cmdRemoveAccntFromList.Enabled = False
        End If

        If grdSelectedAccounts.Rows.Count > 0 Then
            cmdCancel.Enabled = True
        Else
            cmdCancel.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Nodes whose first child carries the "torch" image have not been filled yet. Expanding one
    ''' loads its computers as "unchecked" nodes, and the status text shows while the search runs.
    ''' </summary>
    Private Sub LoadSharedFolderComputers(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwSharedFolderListServers.AfterExpand
        Dim node As TreeNode = e.Node

        If node.FirstNode.ImageKey = "torch" Then
            MainForm.msg.Text = "Searching servers in '" & node.Text & "' domain..."
            FillTreeWithComputers(tvwSharedFolderListServers, node, False, "unchecked", "", True)
            ' Lets the status bar repaint before the message is cleared.
            Application.DoEvents()
            MainForm.msg.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Arrow, Home and End keys set _isRefreshing, so the next ToggleSharedFolderNode call only
    ''' clears the flag and changes no check state. Any other key clears the flag.
    ''' </summary>
    Private Sub OnSharedFolderTreeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwSharedFolderListServers.KeyDown
        Dim KeyCode As Short = CShort(e.KeyCode)
        Dim Shift As Short = CShort(e.KeyData \ &H10000)

        Select Case KeyCode
            Case System.Windows.Forms.Keys.End, System.Windows.Forms.Keys.Home, System.Windows.Forms.Keys.Left, System.Windows.Forms.Keys.Up, System.Windows.Forms.Keys.Right, System.Windows.Forms.Keys.Down
                _isRefreshing = True

            Case Else
                _isRefreshing = False
        End Select
    End Sub

    Private Sub OnSharedFolderTreeKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tvwSharedFolderListServers.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))


        ' Enter (13) and Space (32) have the same numeric values in Keys as their character codes,
        ' so the comparison works on the typed character.
        If KeyAscii = System.Windows.Forms.Keys.Enter Or KeyAscii = System.Windows.Forms.Keys.Space Then
            KeyAscii = 0
            _isRefreshing = False

            ' A synthetic click on the selected node reuses the mouse toggle logic. The flag is
            ' cleared first so that the toggle is not skipped.
            Call ToggleSharedFolderNode(tvwSharedFolderListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwSharedFolderListServers.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
        End If

        e.KeyChar = Chr(KeyAscii)

        ' Returning character 0 and setting Handled stops the tree from processing Enter or Space
        ' itself.
        If KeyAscii = 0 Then
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Switches a server node between "checked" and "unchecked" and mirrors the change under the
    ''' "shares" node of tvwSelected, keyed and titled by the node's Name.
    ''' </summary>
    Private Sub ToggleSharedFolderNode(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwSharedFolderListServers.NodeMouseClick
        Dim node As TreeNode = e.Node
        On Error Resume Next

        If _isRefreshing Then
            _isRefreshing = False
            Exit Sub
        End If

        ' Only server nodes carry these two images. Domain and placeholder nodes are ignored.
        If node.ImageKey <> "unchecked" And node.ImageKey <> "checked" Then Exit Sub

        node.ImageKey = IIf(node.ImageKey = "unchecked", "checked", "unchecked")
        node.SelectedImageKey = node.ImageKey

        If node.ImageKey = "unchecked" Then
            ' Find searches all levels and the first match is removed. If nothing matches,
            ' indexing the empty result raises an error that On Error Resume Next passes over.
            tvwSelected.Nodes.Remove(tvwSelected.Nodes.Find(node.Name, True)(0))
        ElseIf node.ImageKey = "checked" Then
            tvwSelected.Nodes("shares").Nodes.Add(node.Name, node.Name)
        End If

        ' cmdCancel follows whether any share is still selected.
        cmdCancel.Enabled = tvwSelected.Nodes("shares").GetNodeCount(False) > 0

    End Sub

    ''' <summary>
    ''' Works like the shared-folder tree's expand handler, but adds computers with the
    ''' "greencomputer" image.
    ''' </summary>
    Private Sub LoadUserListComputers(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwUserListServers.AfterExpand
        Dim node As TreeNode = e.Node

        If node.FirstNode.ImageKey = "torch" Then
            MainForm.msg.Text = "Searching servers in '" & node.Text & "' domain..."
            FillTreeWithComputers(tvwUserListServers, node, False, "greencomputer", "", True)
            Application.DoEvents()
            MainForm.msg.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Any key clears _isRefreshing, so in the user tree a keyboard or mouse toggle is never
    ''' skipped.
    ''' </summary>
    Private Sub OnUserTreeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwUserListServers.KeyDown
        Dim KeyCode As Short = CShort(e.KeyCode)
        Dim Shift As Short = CShort(e.KeyData \ &H10000)
        _isRefreshing = False
    End Sub

    Private Sub OnUserTreeKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tvwUserListServers.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If KeyAscii = System.Windows.Forms.Keys.Enter Or KeyAscii = System.Windows.Forms.Keys.Space Then
            KeyAscii = 0
            _isRefreshing = False
            ToggleUserComputerNode(tvwUserListServers, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwUserListServers.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
        End If

        e.KeyChar = Chr(KeyAscii)

        If KeyAscii = 0 Then
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' MouseButtons.Right is &amp;H200000, so the division gives 2, which matches the VB6
    ''' right-button constant, while Left gives 1. _isEnumerating is therefore True only for a
    ''' right-button press.
    ''' </summary>
    Private Sub OnUserTreeMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvwUserListServers.MouseDown
        Dim Button As Short = CShort(e.Button \ &H100000)
        Dim Shift As Short = CShort(System.Windows.Forms.Control.ModifierKeys \ &H10000)
        Dim x As Single = VB6.PixelsToTwipsX(e.X)
        Dim y As Single = VB6.PixelsToTwipsY(e.Y)
        _isEnumerating = Button = VB6.MouseButtonConstants.RightButton
    End Sub

    ''' <summary>
    ''' Keeps at most one computer under the "dc" node. The branch is emptied first, and a
    ''' "DC"-prefixed node is added only when the clicked node is a computer, so clicking a domain
    ''' node just clears the choice.
    ''' </summary>
    Private Sub ToggleUserComputerNode(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwUserListServers.NodeMouseClick
        Dim node As TreeNode = e.Node
        On Error Resume Next

        If _isRefreshing Then
            _isRefreshing = False
            Exit Sub
        End If

        Err.Clear()
        ClearChildNodes(tvwSelected, tvwSelected.Nodes("dc"))

        Err.Clear()

        If node.ImageKey = "greencomputer" Then
            tvwSelected.Nodes("dc").Nodes.Add("DC" & node.Name, node.Name)
        End If

        cmdCancel.Enabled = tvwSelected.Nodes("dc").GetNodeCount(False) > 0

    End Sub

    ''' <summary>
    ''' SuppressKeyPress also marks the key handled and prevents the KeyPress event, so Enter here
    ''' adds the folder once and the KeyPress handler does not add it again.
    ''' </summary>
    Private Sub OnFolderPathKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFolderPath.KeyDown
        If e.KeyValue = System.Windows.Forms.Keys.Enter Then
            AddFolder(cmdAddFolder, New System.EventArgs())
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub OnFolderPathTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFolderPath.TextChanged
        ' A path made only of spaces leaves the add button disabled.
        cmdAddFolder.Enabled = Not (Len(Trim(txtFolderPath.Text)) = 0)
    End Sub

    ''' <summary>
    ''' The character is written back unchanged. Handled is set only when a NUL character arrives.
    ''' </summary>
    Private Sub OnFolderPathKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFolderPath.KeyPress
        Dim KeyAscii As Short = CShort(Asc(e.KeyChar))

        If KeyAscii = System.Windows.Forms.Keys.Enter Then
            AddFolder(cmdAddFolder, New System.EventArgs())
        End If

        e.KeyChar = ChrW(AscW(e.KeyChar))
        If KeyAscii = 0 Then
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' Each header click flips the list's Sorting between Descending and Ascending and installs a
    ''' new comparer for that column. The comparer receives Ascending when Sorting becomes
    ''' Descending and None when it becomes Ascending. If Sorting is None, neither branch runs and
    ''' Sort reuses the current comparer.
    ''' </summary>
    Private Sub lvwAccountsList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvwAccountsList.ColumnClick
        Dim ch As ColumnHeader = lvwAccountsList.Columns.Item(e.Column)

        If lvwAccountsList.Sorting = Windows.Forms.SortOrder.Ascending Then
            lvwAccountsList.Sorting = Windows.Forms.SortOrder.Descending
            lvwAccountsList.ListViewItemSorter = New ListViewItemComparer(e.Column, Windows.Forms.SortOrder.Ascending)
        ElseIf lvwAccountsList.Sorting = Windows.Forms.SortOrder.Descending Then
            lvwAccountsList.Sorting = Windows.Forms.SortOrder.Ascending
            lvwAccountsList.ListViewItemSorter = New ListViewItemComparer(e.Column, Windows.Forms.SortOrder.None)
        End If

        lvwAccountsList.Sort()
    End Sub

    ''' <summary>
    ''' A double-click in the account list runs the same handler as a click on cmdAddAccntToList.
    ''' </summary>
    Private Sub OnAddAccountClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwAccountsList.DoubleClick
        OnRemoveAccountClick(cmdAddAccntToList, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Copies the selected grid row into a SharedFolderInfo and shows frmFolderOptions modally. The
    ''' level text "All" or "Not Applicable" becomes 0, and any other text such as "3" is converted
    ''' to that number.
    ''' </summary>
    Private Sub OnEditFolderSettingsClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEditFolderSettings.Click
        If grdFolders.SelectedRows.Count > 0 Then
            Dim udtSharedFolder As New SharedFolderInfo
            udtSharedFolder.SharedFolderName = CStr(grdFolders.SelectedRows.Item(0).Cells(0).Value)
            udtSharedFolder.IncludeSubFolders = CBool(grdFolders.SelectedRows.Item(0).Cells(1).Value)
            If grdFolders.SelectedRows.Item(0).Cells(2).Value = "All" Or grdFolders.SelectedRows.Item(0).Cells(2).Value = "Not Applicable" Then
                udtSharedFolder.SubFolderLevel = 0
            Else
                udtSharedFolder.SubFolderLevel = CShort(grdFolders.SelectedRows.Item(0).Cells(2).Value)
            End If
            ' The dialog receives the shared collection and the grid itself through
            ' gSharedFolderInfo, not copies of the row values.
            udtSharedFolder.SharedFoldersListCollection = _selectedShares
            udtSharedFolder.SourceSharedFoldersDataGridView = grdFolders
            frmFolderOptions.gSharedFolderInfo = udtSharedFolder
            frmFolderOptions.ShowDialog()
            frmFolderOptions = Nothing
            udtSharedFolder = Nothing
        Else
            MessageBox.Show("Select a folder in the list", "Pelvera NTFS Security Management Suite", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' A newly added item has only its own text as SubItems(0), so the Else branch normally runs
    ''' and inserts the second column from the source item, or an empty string if the source has
    ''' none.
    ''' </summary>
    Private Sub AddItemToListView(ByRef ListViewControl_ As ListView, ByRef item As ListViewItem)
        Dim listItemObj As ListViewItem

        listItemObj = ListViewControl_.Items.Add(item.Name, item.Text, "")
        If listItemObj.SubItems.Count > 1 Then
            listItemObj.SubItems(0).Text = item.SubItems(0).Text
        Else
            listItemObj.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, If(item.SubItems.Count > 1, item.SubItems(1).Text, "")))
        End If

    End Sub

    ''' <summary>
    ''' Same as AddItemToListView, but takes the key and text from cell 0 and the second column from
    ''' cell 1. A cell value of Nothing makes ToString throw.
    ''' </summary>
    Private Sub AddRowToListView(ByRef ListViewControl_ As ListView, ByRef item As DataGridViewRow)
        Dim listItemObj As ListViewItem

        listItemObj = ListViewControl_.Items.Add(item.Cells.Item(0).Value.ToString(), item.Cells.Item(0).Value.ToString(), "")
        If listItemObj.SubItems.Count > 1 Then
            listItemObj.SubItems(0).Text = item.Cells.Item(1).Value.ToString()
        Else
            listItemObj.SubItems.Insert(1, New ListViewItem.ListViewSubItem(Nothing, item.Cells.Item(1).Value.ToString()))
        End If

    End Sub

    ''' <summary>
    ''' Like AddRowToListView, but also stores cell 2 in the Tag of the second column.
    ''' </summary>
    Private Sub AddRowToListViewWithTag(ByRef ListViewControl_ As ListView, ByRef item As DataGridViewRow)
        Dim listItemObj As ListViewItem

        listItemObj = ListViewControl_.Items.Add(item.Cells.Item(0).Value.ToString(), item.Cells.Item(0).Value.ToString(), "")
        If listItemObj.SubItems.Count > 1 Then
            listItemObj.SubItems(0).Text = item.Cells.Item(1).Value.ToString()
            listItemObj.SubItems(0).Tag = item.Cells.Item(2).Value.ToString

        Else
            Dim lsi As New ListViewItem.ListViewSubItem
            lsi.Text = item.Cells.Item(1).Value.ToString()
            lsi.Tag = item.Cells.Item(2).Value.ToString
            listItemObj.SubItems.Insert(1, lsi)
        End If
    End Sub

    ''' <summary>
    ''' Runs on cmdAddAccntToList clicks and only refreshes the button states from the
    ''' selected-accounts grid.
    ''' </summary>
    Private Sub OnRemoveAccountClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddAccntToList.Click
        UpdateRemoveButtonState()
        cmdCancel.Enabled = grdSelectedAccounts.Rows.Count > 0
    End Sub
End Class
End Namespace
