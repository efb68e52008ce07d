' Restores the enterprise tree's check marks from saved schedules, keeps a running count of
' checked items, and turns tree clicks and keystrokes into check changes. ToggleNodeCheck is the
' central routine: the mouse, keyboard and expand handlers, the two node finders and both schedule
' loaders all send their node changes through it. Two fields are shared. _isLoading makes
' ToggleNodeCheck return early, and _checkedCount holds the running tally. Each loader sets
' _isLoading to False before replaying stored rows, so every replayed check reaches
' ToggleNodeCheck.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace NtfsSecurityReports
Partial Friend Class EnterpriseSelectionForm
	Inherits System.Windows.Forms.Form

Private Sub HandleFormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
	' Clears the tree reference held in the shared report info once the form is gone.
	gobjReportInfo.ReportsTreeview = Nothing
End Sub

''' <summary>
''' Runs when a node is expanded, not when it is selected. A "torch" image on the first child marks
''' a node whose computers have not been loaded yet.
''' </summary>
Private Sub HandleDomainNodeSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwEnterprise.AfterExpand
	Dim lFromNode As System.Windows.Forms.TreeNode
	lFromNode = e.Node
		
	' Nodes with the "net" image are never filled from here.
	If lFromNode.ImageKey = "net" Then Exit Sub
	
	If lFromNode.FirstNode.ImageKey = "torch" Then
		My.Forms.MainForm.msg.Text = "Searching servers in '" & lFromNode.Text & "' domain..."
			' A locked selection loads the computers with the "unchecked" image. Otherwise they
			' get the "greencomputer" image, and the third argument changes from False to True.
			If _isSelectionLocked Then
				ReportHelpers.FillTreeWithComputersForEnterPrise(tvwEnterprise, lFromNode, False, "unchecked", "", True)
			Else
				ReportHelpers.FillTreeWithComputersForEnterPrise(tvwEnterprise, lFromNode, True, "greencomputer", "", True)
			End If
		System.Windows.Forms.Application.DoEvents()
		My.Forms.MainForm.msg.Text = ""
		'If any child nodes then propapage the parent node check status
		If lFromNode.Checked AndAlso (lFromNode.Checked = True Or lFromNode.Checked = False) Then
			' The flag is cleared first so ToggleNodeCheck does not return early for this replayed
			' check.
			_isLoading = False
			lFromNode.Checked = True
			ToggleNodeCheck(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(lFromNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
		End If
	End If
End Sub

Private Sub HandleTreeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvwEnterprise.KeyDown
	Dim KeyCode As Short = e.KeyCode
	Dim Shift As Short = e.KeyData \ &H10000
	' Keys that the helper says to ignore set _isLoading. ToggleNodeCheck then skips any click
	' that arrives while the flag is still set.
	_isLoading = ReportHelpers.IgnoreKeyboardInputForNodeSelection(KeyCode)

	If Not _isLoading AndAlso tvwEnterprise.SelectedNode IsNot Nothing Then
		KeyCode = 0
		' The check is flipped so ToggleNodeCheck counts the node in the state it is about to
		' have. The flip is undone right after the call.
		tvwEnterprise.SelectedNode.Checked = IIf(tvwEnterprise.SelectedNode.Checked = True, False, True)
		ToggleNodeCheck(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.SelectedNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
		tvwEnterprise.SelectedNode.Checked = IIf(tvwEnterprise.SelectedNode.Checked = True, False, True)
	End If
End Sub

Private Sub HandleTreeMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tvwEnterprise.MouseDown
	' MouseButtons values are bit flags. Left is &H100000 and right is &H200000, so this division
	' gives 1 for left and 2 for right.
	Dim Button As Short = e.Button \ &H100000
	Dim Shift As Short = System.Windows.Forms.Control.ModifierKeys \ &H10000
	Dim X As Single = VB6.PixelsToTwipsX(e.X)
	Dim Y As Single = VB6.PixelsToTwipsY(e.Y)

	' A right-button press sets _isLoading, so the NodeMouseClick that follows leaves checks and
	' counts untouched.
	_isLoading = (Button = 2)
End Sub

''' <summary>
''' Handles real clicks and is also called directly with synthetic click arguments. It updates
''' image-based check marks and the parent/child check state, then adjusts _checkedCount by the
''' number of items affected.
''' </summary>
Private Sub ToggleNodeCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvwEnterprise.NodeMouseClick
	Dim Node As System.Windows.Forms.TreeNode
	Dim lTotChildCount As Short
	Node = e.Node

	' Any runtime error in the steps below is skipped and execution moves to the next statement.
	On Error Resume Next
	If _isLoading Then
		Exit Sub
	Else
		tvwEnterprise.SelectedNode = Node
	End If

	If Node.Text = "Click here to add servers" Then
		Dim frm As New NTFSSECURITYMANAGEMENTSUITE.frmConfigureServers
		' The server setup dialog is modal. The tree is rebuilt after it closes, and the rest of
		' this method then continues with the same Node object.
		My.Forms.frmConfigureServers.ShowDialog()
		FillFileServerIntoTreeview(tvwEnterprise, True)
	End If

	' Nodes using the "unchecked1"/"checked1" image pair show their check state by image, and each
	' click swaps the image.
	If Node.ImageKey = "unchecked1" Then
		Node.ImageKey = "checked1"
		Node.SelectedImageKey = "checked1"
	ElseIf Node.ImageKey = "checked1" Then 
		Node.ImageKey = "unchecked1"
		Node.SelectedImageKey = "unchecked1"
	End If

	'not host node
	If Node.ImageKey <> "unchecked" And Node.ImageKey <> "checked" Then
		' A "greencomputer" node resets the count to exactly 1 instead of adding to it.
		If Node.ImageKey = "greencomputer" Then
			_checkedCount = 1
			Exit Sub
		Else
			_checkedCount = _checkedCount - 1
		End If
	Else
		' GetNodeCount(False) counts direct children only, so a node with no children is a leaf
		' host.
		If Node.GetNodeCount(0) = 0 Then
			If gobjReportInfo.AllowDomainSelection = True Then
				' With domain selection enabled, a leaf's change is passed up so the helper can
				' update its parent.
				ReportHelpers.SetParentNode(Node)
			End If
			If Node.Checked Then
				_checkedCount = _checkedCount + 1
			Else
				_checkedCount = _checkedCount - 1
			End If
			Exit Sub
		Else 'Nodes with childs
			If gobjReportInfo.AllowDomainSelection = True Then
				' The helper applies the parent's check to its children and returns a count that
				' is added or removed below. It stays 0 when domain selection is off, which leaves
				' the tally unchanged.
				lTotChildCount = ReportHelpers.SetChildNodes(Node, Node.Checked)
				If Not Node.Parent Is Nothing Then ReportHelpers.SetParentNode(Node)
			End If
			If Node.Checked Then
				_checkedCount = _checkedCount + lTotChildCount
			Else
				_checkedCount = _checkedCount - lTotChildCount
			End If
		End If
	End If

End Sub

''' <summary>
''' Searches only the top-level nodes, starting at the first root and following NextNode. Text must
''' match exactly, and only the first match is acted on.
''' </summary>
Private Sub FindAndCheckNode(ByRef lstrNodeText As String, Optional ByRef LoadComputer As Boolean = False)
	Dim lNode As System.Windows.Forms.TreeNode
	Dim lFirstNode As Boolean

	lNode = tvwEnterprise.Nodes.Item(0)
	lFirstNode = True
	Do While lFirstNode And Not lNode Is Nothing
		If lNode.Text = lstrNodeText Then
			If LoadComputer = False Then
				' Expanding raises AfterExpand, and HandleDomainNodeSelect may then load the
				' node's computers.
				lNode.Expand()
			Else
				' Setting False then True leaves the node checked whatever its prior state, before
				' ToggleNodeCheck counts it.
				lNode.Checked = False
				lNode.Checked = True
				ToggleNodeCheck(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(lNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
			End If
			' Clearing the flag ends the loop after the first match.
			lFirstNode = False
		End If
		lNode = lNode.NextNode
	Loop
End Sub

''' <summary>
''' Works the same way as FindAndCheckNode, except that a node found when not loading a computer is
''' also checked after it is expanded.
''' </summary>
Private Sub FindAndExpandNode(ByRef lstrNodeText As String, Optional ByRef LoadComputer As Boolean = False)
	Dim lNode As System.Windows.Forms.TreeNode
	Dim lFirstNode As Boolean
	
	lNode = tvwEnterprise.Nodes.Item(0)
	lFirstNode = True
	Do While lFirstNode And Not lNode Is Nothing
		If lNode.Text = lstrNodeText Then
			If LoadComputer = False Then
				lNode.Expand()
				lNode.Checked = True
			Else
				lNode.Checked = False
				lNode.Checked = True
				ToggleNodeCheck(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(lNode, System.Windows.Forms.MouseButtons.None, 0, 0, 0))
			End If
			lFirstNode = False
		End If
		lNode = lNode.NextNode
	Loop
End Sub

''' <summary>
''' Reapplies the schedules stored for one domain to the tree. With ExpandNode set, each scheduled
''' source is checked either as a whole node or host by host, depending on its scan option.
''' </summary>
Private Sub LoadScheduleNodes(ByRef ptvwTview As Object, ByVal lstrDomain As String, ByVal ExpandNode As Boolean)
	' Errors anywhere below are skipped, so a missing node or failed query does not stop the
	' remaining rows.
	On Error Resume Next
	Dim lstrHostName As String
	Dim cnSchedules As Object
	Dim rsSchedules As Object
	Dim rsdomHos As Object
	Dim lNewRecordSet As Boolean
	Dim lNewRecordSet1 As Boolean
	Dim lNewconn As Boolean
	Dim lstrsec As String = String.Empty
	Dim hwnd As IntPtr
	
	lNewRecordSet = False
	lNewconn = False
        lNewRecordSet1 = False

	    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
	
	hwnd = Me.Handle
	' Screen updates are suspended for the form while many nodes change. LockWindowUpdate(0) near
	' the end releases the lock.
	ReportHelpers.LockWindowUpdate(hwnd.ToInt32)
	
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            '****** Access implementation
            cnSchedules = CreateObject("ADODB.Connection")
            ' Access opens its own database file. The SQL branch instead picks a database and a
            ' table-name prefix, lstrsec, which stays empty for Access.
            lNewconn = ReportHelpers.OpenConnection(cnSchedules, StartupModule.GObj_DataHandler.DbName("TempScheduleInfo"))
        Else
                '****** SQL Part
                lNewconn = ReportHelpers.OpenDBConnectionEx(cnSchedules, StartupModule.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                lstrsec = StartupModule.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
	If lNewconn Then
            ' For domain "abc", this selects the rows whose [STab] equals the value that Quotes
            ' returns for "abc".
            Dim lstrSQL As String = "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lstrsec & "tblSchedules] where [STab] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(lstrDomain)
            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    rsSchedules = CreateObject("ADODB.Recordset")
                lNewRecordSet = ReportHelpers.OpenRecordSet(rsSchedules, lstrSQL, cnSchedules, ReportHelpers.CursorTypes.adOpenDynamic, ReportHelpers.LockTypes.adLockPessimistic)
            Else
                lNewRecordSet = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(cnSchedules, rsSchedules, lstrSQL)
            End If
                If lNewRecordSet Then
                    ' Cleared so every replayed check below reaches ToggleNodeCheck.
                    _isLoading = False
	Dim i As Short
                        If Not rsSchedules.EOF Then
                            If ExpandNode Then
                                Do While Not rsSchedules.EOF
                                    ' A result of 0 checks the source's whole top-level node. Any
                                    ' other value checks the domain's stored hosts one by one.
                                    i = ReportHelpers.GetDomainScanOption(rsSchedules("Src Name").value, lstrDomain, "", True)
                                    If i = 0 Then
                                        Call FindAndCheckNode(rsSchedules("Src Name").value, True)
                                    Else
                                        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                            rsdomHos = CreateObject("ADODB.Recordset")
                                            ' Reads the stored host list for the scheduled domain.
                                            lNewRecordSet1 = ReportHelpers.OpenRecordSet(rsdomHos, "Select [Domain Name], [Host Name] from tblDomainSummaryHostsList where [Domain Name] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(rsSchedules("Src Name").Value), cnSchedules, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockReadOnly)
                                        Else
                                            lNewRecordSet1 = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(cnSchedules, rsdomHos, "Select [Domain Name], [Host Name] from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lstrsec & "tblDomainSummaryHostsList] where [Domain Name] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(rsSchedules("Src Name").Value))
                                        End If
                                        If lNewRecordSet1 Then
                                            Do While Not rsdomHos.EOF
                                                ' Node keys are "D" + domain + "\" + host. For
                                                ' example, domain "abc" with host "srv1" gives
                                                ' "Dabc\srv1".
                                                lstrHostName = "D" & rsdomHos("Domain Name").value & "\" & rsdomHos("Host Name").value
                                                Dim lvNode As System.Windows.Forms.TreeNode = Nothing
                                                ' Find searches the whole tree. If no node matches,
                                                ' indexing the empty result raises an error that is
                                                ' skipped, so lvNode stays Nothing.
                                                lvNode = ptvwTview.Nodes.Find(lstrHostName, True)(0)
                                                If Not lvNode Is Nothing Then
                                                    lvNode.Checked = False
                                                Else
                                                    ' Expanding the domain loads its host nodes through
                                                    ' HandleDomainNodeSelect, so the lookup below can
                                                    ' find the host.
                                                    Call FindAndCheckNode(rsdomHos("Domain Name").value, False)
                                                End If
                                                ' A host found above was just unchecked, so this
                                                ' flip checks it. ToggleNodeCheck then counts it as
                                                ' a leaf.
                                                tvwEnterprise.Nodes.Find(lstrHostName, True)(0).Checked = IIf(tvwEnterprise.Nodes.Find(lstrHostName, True)(0).Checked = False, True, False)
                                                Call ToggleNodeCheck(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.Nodes.Find(lstrHostName, True)(0), System.Windows.Forms.MouseButtons.None, 0, 0, 0))
                                                rsdomHos.MoveNext()
                                            Loop
                                            If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                                                Call ReportHelpers.CloseRecordset(rsdomHos, True)
                                            Else
                                                Call ReportHelpers.CloseRecordsetEx(rsdomHos)
                                            End If
                                        End If
                                    End If
                                    rsSchedules.MoveNext()
                                Loop
                    
                            Else
                                ' Without expansion, each scheduled source is only matched against
                                ' the top-level nodes and checked.
                                Do While Not rsSchedules.EOF
                                    Call FindAndCheckNode(rsSchedules("Src Name").value, True)
                                    rsSchedules.MoveNext()
                                Loop
                            End If
                        End If
                        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                            Call ReportHelpers.CloseRecordset(rsSchedules, True)
                        Else
                            Call ReportHelpers.CloseRecordsetEx(rsSchedules)
                        End If
                    
                    End If
                    If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        Call ReportHelpers.CloseConnection(cnSchedules)
                    Else
                        Call ReportHelpers.CloseDBConnectionEx(cnSchedules)
                    End If
                End If
                ' Repainting is released whether or not the connection opened.
                ReportHelpers.LockWindowUpdate(0)
	    
	    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
	
End Sub

''' <summary>
''' Reapplies the schedules saved for one domain. Each row names a host key such as "Dabc\srv1", and
''' the matching host node's check is flipped.
''' </summary>
Private Sub SearchAndCheckSchedulesForHostNew(ByRef ptvwTview As Object, ByRef lstrDomain As String, ByRef ExpandNode As Boolean)
	On Error Resume Next
	Dim lNewconn As Boolean
	Dim cnSchedules As Object
	Dim rsSchedules As Object
	Dim lNewRecordSet As Boolean
	Dim nodX As System.Windows.Forms.TreeNode
	Dim lstrsec As String = String.Empty
	Dim hwnd As IntPtr
        
	lNewconn = False
	lNewRecordSet = False

	    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

	hwnd = Me.Handle
	ReportHelpers.LockWindowUpdate(hwnd.ToInt32)
	
        If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            '****** Access implementation
            cnSchedules = CreateObject("ADODB.Connection")
            lNewconn = ReportHelpers.OpenConnection(cnSchedules, StartupModule.GObj_DataHandler.DbName("TempScheduleInfo"))
        Else
            '****** SQL Part
                lNewconn = ReportHelpers.OpenDBConnectionEx(cnSchedules, StartupModule.GObj_DataHandler.SingleSQLDbName("TempScheduleInfo"))
                lstrsec = StartupModule.GObj_DataHandler.GetTableResName("TempScheduleInfo")
        End If
	If lNewconn Then
            ' The query has the same form as in LoadScheduleNodes. Both backends supply the table
            ' prefix in the same way.
            Dim lstrSQL As String = "Select * from [" & NTFSSecurityManagementSuiteCommon.ADConnectionManager.GetSQLTablesName() & lstrsec & "tblSchedules] where [STab] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(lstrDomain)
	If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            rsSchedules = CreateObject("ADODB.Recordset")
            lNewRecordSet = ReportHelpers.OpenRecordSet(rsSchedules, lstrSQL, cnSchedules, ReportHelpers.CursorTypes.adOpenDynamic, ReportHelpers.LockTypes.adLockPessimistic)
        Else
            lNewRecordSet = NTFSSecurityManagementSuiteCommon.mGlob.OpenRecordsetEx(cnSchedules, rsSchedules, lstrSQL)
        End If

            If lNewRecordSet Then
	    ' Cleared so each replayed host check reaches ToggleNodeCheck.
	    _isLoading = False
                If Not rsSchedules.EOF Then
                    Do While Not rsSchedules.EOF
                            If Not nodX Is Nothing Then
                                nodX.ImageKey = "unchecked"
                                nodX.SelectedImageKey = "unchecked"
                            Else
                                ' Takes the domain from the key. For "Dabc\srv1" the backslash is
                                ' at position 5, so Mid(key, 2, 3) gives "abc", and that root is
                                ' expanded to load its hosts.
                                Call FindAndCheckNode(Mid(rsSchedules("Src Name").value, 2, InStr(rsSchedules("Src Name").value, "\") - 2), False)
                            End If
                        ' The key is trimmed before the lookup. The node's check is inverted, and
                        ' ToggleNodeCheck then counts it in its new state.
                        tvwEnterprise.Nodes.Find(Trim(rsSchedules("Src Name").value), True)(0).Checked = IIf(tvwEnterprise.Nodes.Find(Trim(rsSchedules("Src Name").value), True)(0).Checked = True, False, True)
                        Call ToggleNodeCheck(tvwEnterprise, New System.Windows.Forms.TreeNodeMouseClickEventArgs(tvwEnterprise.Nodes.Find(Trim(rsSchedules("Src Name").value), True)(0), System.Windows.Forms.MouseButtons.None, 0, 0, 0))
                        rsSchedules.MoveNext()
                    Loop
                    
                End If
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseRecordset(rsSchedules, True)
                Else
                    Call ReportHelpers.CloseRecordsetEx(rsSchedules)
                End If
            End If
                If NTFSSecurityManagementSuiteCommon.ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    Call ReportHelpers.CloseConnection(cnSchedules)
                Else
                    Call ReportHelpers.CloseDBConnectionEx(cnSchedules)
                End If
        End If
	' Screen updates resume after all rows are applied, even when nothing was opened.
	Call ReportHelpers.LockWindowUpdate(0)
	
	    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
	
End Sub

End Class
End Namespace
