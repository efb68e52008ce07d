' Drives host selection in an enterprise tree view and the share enumeration that follows it.
' LoadTaskHosts reads the hosts saved under a task name and replays them as clicks on matching
' tree nodes. The refresh handlers refill the tree with domains, choosing image keys and whether
' cmdOK is the default button from gobjReportInfo.AllowDomainSelection. The recursive collectors
' gather checked nodes tagged "server" into a host-to-parent dictionary.
' ProcessManualUserServerInput checks for stored status rows, asks for credentials and collects
' when needed, then loads shares into the tree. Each database step branches on the back end:
' Access uses late-bound ADODB objects with the plain helpers, and the other back end uses the Ex
' helpers plus a table resource prefix.
Imports NTFSSecurityManagementSuiteCommon
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace NtfsSecurityReports
Partial Friend Class frmEnterpriseWithShares
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' For every row of tblHostsListForObjectEnum with this task name and a non-empty Host Name,
    ''' the matching node's check is toggled and the node is passed to HandleNodeMouseClick as if
    ''' clicked. objSender is not read in this body.
    ''' </summary>
    Private Sub LoadTaskHosts(ByRef objSender As Object, ByRef strTaskName As String)
        ' A failing statement is skipped and execution goes on with the next one. For example,
        ' when Nodes.Find returns an empty array, the "(0)" index throws and that row's toggle or
        ' click is dropped. Because of this, LockWindowUpdate(0) and the cursor reset at the end
        ' still run after errors.
        On Error Resume Next

        Dim strSQL As String

        Dim blnOK As Boolean
        Dim blnRsOK As Boolean
        Dim rs As Object = Nothing
        Dim DBCon As Object = Nothing
        Dim pobjTreeNode As TreeNode = Nothing
        Dim strResourceName As String
        blnOK = False
        blnRsOK = False
        strResourceName = String.Empty
        Cursor.Current = Cursors.WaitCursor
        ' Repainting is suspended while many nodes change; the matching LockWindowUpdate(0) near
        ' the end must stay on every path.
        LockWindowUpdate(Me.Handle.ToInt32)
        ' Only the non-Access branch fills strResourceName. For Access it stays empty, so the
        ' table name below is just GetSQLTablesName plus the base table name.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            DBCon = CreateObject("ADODB.Connection")
            blnOK = OpenConnection(DBCon, GObj_DataHandler.DbName("Power Search"))
        Else
            blnOK = OpenDBConnectionEx(DBCon, GObj_DataHandler.SingleSQLDbName("Power Search"))
            strResourceName = GObj_DataHandler.GetTableResName("Power Search")
        End If
        If blnOK Then
            ' The task name goes through Quotes before being concatenated into the WHERE clause.
            strSQL = "Select * from [" & ADConnectionManager.GetSQLTablesName() & strResourceName & "tblHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName)
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                rs = CreateObject("ADODB.Recordset")
                blnRsOK = OpenRecordSet(rs, strSQL, DBCon, CursorTypes.adOpenDynamic, LockTypes.adLockPessimistic)
            Else
                blnRsOK = OpenRecordsetEx(DBCon, rs, strSQL)
            End If
            If blnRsOK Then
                ' The flag is put in a known False state before HandleNodeMouseClick is invoked
                ' for the replayed rows.
                _ignoreNodeSelection = False
                If Not rs.EOF Then
                    Dim strHostName As String
                    While Not rs.EOF
                        strHostName = String.Empty

                        ' ToString on a DBNull value yields an empty string, so the IsNullOrEmpty
                        ' test below also screens nulls. The VB "And" evaluates both sides.
                        strHostName = rs("Host Name").value.ToString
                        If Not IsDBNull(rs("Host Name").value) And Not String.IsNullOrEmpty(strHostName) Then
                            ' pobjTreeNode is never assigned in this method, so the Else branch
                            ' runs for every row.
                            If pobjTreeNode IsNot Nothing Then
                                pobjTreeNode.ImageKey = "unchecked"
                                pobjTreeNode.SelectedImageKey = "unchecked"
                            Else
                                ' Passes the text from the second character up to the character
                                ' before the first backslash. If that backslash is at position 6,
                                ' characters 2 to 5 are passed. A value without a backslash gives
                                ' a length of -2, so Mid raises an error and the expansion is
                                ' skipped.
                                ExpandNodeByText(Mid(CStr(rs("Host Name").value), 2, InStr(CStr(rs("Host Name").value), "\") - 2), False)
                            End If


                            ' Searches all levels for the trimmed host name and inverts the first
                            ' match's Checked state: IIf yields False for a checked node and True
                            ' otherwise. When several nodes share the text, only the first is
                            ' affected.
                            tvwEnterprise.Nodes.Find(Trim(CStr(rs("Host Name").value)), True)(0).Checked = IIf(tvwEnterprise.Nodes.Find(Trim(CStr(rs("Host Name").value)), True)(0).Checked, False, True)
                            ' The Nothing arguments become MouseButtons.None and zero clicks and
                            ' coordinates, so the handler receives only the node.
                            Me.HandleNodeMouseClick(tvwEnterprise, New TreeNodeMouseClickEventArgs(tvwEnterprise.Nodes.Find(Trim(CStr(rs("Host Name").value)), True)(0), Nothing, Nothing, Nothing, Nothing))
                        End If

                        ' MoveNext stays outside the host-name test so that rows with empty names
                        ' still advance. Without it the While loop would never end.
                        rs.MoveNext()

                    End While
                End If
                ' The recordset is closed with the helper that matches the one used to open it;
                ' the Access path passes a True flag.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    blnRsOK = True
                    CloseRecordset(rs, blnRsOK)
                Else
                    CloseRecordsetEx(rs)
                End If
            End If
            ' The connection is closed whether or not the recordset opened.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                CloseConnection(DBCon)
            Else
                CloseDBConnectionEx(DBCon)
            End If
        End If
        LockWindowUpdate(0)
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub OnFormEventNoOp(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

    End Sub

    ''' <summary>
    ''' The form's KeyDown and MouseDown events are wired to empty bodies.
    ''' </summary>
    Private Sub OnTreeKeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

    End Sub

    Private Sub OnTreeMouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown

    End Sub

    Private Sub OnAddForestClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try

            ' The tree is refilled only when forest enumeration returns True; otherwise it is left
            ' unchanged.
            If ADConnectionManager.EnumerateDomainsInForest() Then
                ' With domain selection allowed, nodes get the "unchecked" image and cmdOK becomes
                ' the Enter default. Otherwise nodes get the "computers" image and cmdOK is not
                ' the default.
                If gobjReportInfo.AllowDomainSelection Then
                    FillTreeWithDomainsEX(Me.tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
                    VB6.SetDefault(cmdOK, True)
                Else
                    FillTreeWithDomainsEX(Me.tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
                    VB6.SetDefault(cmdOK, False)
                End If
            End If


        Catch ex As Exception
            ' VB fills the Err object when an exception is caught, so Err.Number and
            ' Err.Description describe ex. The entry is logged under the name
            ' tsbmnuAddForest_Click.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "tsbmnuAddForest_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Only declares a local string and has no other effect.
    ''' </summary>
    Private Sub HandleUnusedEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim strDomain As String = String.Empty
    End Sub

    Private Sub OnClearProfileClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ClearDomainProfile(False)
    End Sub

    ''' <summary>
    ''' Same refill as OnAddForestClick, without the forest enumeration check first.
    ''' </summary>
    Private Sub OnDomainSelectionRefresh(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        If gobjReportInfo.AllowDomainSelection Then
            FillTreeWithDomainsEX(Me.tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
            VB6.SetDefault(cmdOK, True)
        Else
            FillTreeWithDomainsEX(Me.tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
            VB6.SetDefault(cmdOK, False)
        End If
    End Sub

    Private Sub OnSeparatedDomainRefresh(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddDomainsToolButton.Click
        Dim strMachineNameInfo As String = ""
        Dim blnCredOK As Boolean = False
        ' The machine name and credential flag come back in locals that are not read afterwards;
        ' the call is made before the separator-based fill.
        ADConnectionManager.GetBindingOptions(strMachineNameInfo, blnCredOK, Nothing, True)
        If gobjReportInfo.AllowDomainSelection Then
            FillTreeWithDomainsEXWithSeperator(Me.tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "unchecked", False)
            VB6.SetDefault(cmdOK, True)
        Else
            FillTreeWithDomainsEXWithSeperator(Me.tvwEnterprise, gobjReportInfo.LoadOnlyDomain, False, "computers", False)
            VB6.SetDefault(cmdOK, False)
        End If
    End Sub

    ''' <summary>
    ''' Walks the first-level host nodes: the roots, or the children of Nodes(1) when blnHasRootNode
    ''' is set, which needs at least two root nodes. For each checked one, it ensures its computers
    ''' are filled, checks its children and gathers servers. It returns True when a first host-level
    ''' node exists. It returns False for an empty or Nothing tree, or when an error reaches
    ''' Err_Routine.
    ''' </summary>
    Public Function EnumerateAndValidateHostSelection_RT(ByRef objTreeview As TreeView, ByRef blnHasRootNode As Boolean) As Boolean
        Dim bln_CheckNode As Boolean
        On Error GoTo Err_Routine

        Dim blnOK As Boolean
        Dim blnIsChecked As Boolean
        Dim pobjFirstHostLevelNode As TreeNode
        Dim pobjSecondLevelNode As TreeNode
        Dim strDomain As String = String.Empty
        Dim strHostName As String = String.Empty

        blnOK = False
        blnIsChecked = False
        Dim SelectedComputers As New Dictionary(Of String, String)
        If objTreeview IsNot Nothing Then
            If objTreeview.Nodes.Count > 0 Then
                If blnHasRootNode Then
                    pobjFirstHostLevelNode = objTreeview.Nodes(1).FirstNode
                Else
                    pobjFirstHostLevelNode = objTreeview.Nodes(0)
                End If
                If pobjFirstHostLevelNode IsNot Nothing Then
                    While pobjFirstHostLevelNode IsNot Nothing
                        pobjSecondLevelNode = pobjFirstHostLevelNode.FirstNode
                        ' Every first-level node must have at least one child. FirstNode is
                        ' Nothing otherwise, reading ImageKey raises an error, and control jumps
                        ' to Err_Routine.
                        If pobjSecondLevelNode.ImageKey <> "torch" Then
                            While Not pobjSecondLevelNode Is Nothing
                                blnIsChecked = False
                                ' A node counts as checked through its Checked property when the
                                ' tree shows check boxes, and through an ImageKey of "checked"
                                ' otherwise.
                                If objTreeview.CheckBoxes Then
                                    blnIsChecked = pobjSecondLevelNode.Checked
                                Else
                                    blnIsChecked = IIf(pobjSecondLevelNode.ImageKey = "checked", True, False)
                                End If
                                If blnIsChecked Then
                                    If pobjSecondLevelNode.Parent IsNot Nothing Then
                                        strDomain = pobjSecondLevelNode.Parent.Text
                                        strHostName = pobjSecondLevelNode.Text
                                    End If
                                End If
                                pobjSecondLevelNode = pobjSecondLevelNode.NextNode
                            End While

                        End If
                        blnIsChecked = False
                        If objTreeview.CheckBoxes Then
                            blnIsChecked = pobjFirstHostLevelNode.Checked
                        Else
                            blnIsChecked = IIf(pobjFirstHostLevelNode.ImageKey = "checked", True, False)
                        End If

                        If blnIsChecked Then
                            strDomain = pobjFirstHostLevelNode.Text
                            ' When the first child still carries the "torch" image,
                            ' FillTreeWithComputersEX runs on this node first, so SetChildNodes
                            ' and the collection below work on the filled children.
                            If pobjFirstHostLevelNode.FirstNode.ImageKey = "torch" Then
                                FillTreeWithComputersEX(Me.tvwEnterprise, pobjFirstHostLevelNode, False, "greencomputer", "", True)
                            End If
                            SetChildNodes(pobjFirstHostLevelNode, True)
                            ' Scans tvwEnterprise rather than the objTreeview argument, and
                            ' rescans the whole tree for each checked node. The ContainsKey test
                            ' keeps each host name once.
                            CollectSelectedEvalServers(tvwEnterprise, SelectedComputers)
                        End If
                        pobjFirstHostLevelNode = pobjFirstHostLevelNode.NextNode
                    End While
                    ' bln_CheckNode is never assigned, so this always sets True once the loop has
                    ' run.
                    If bln_CheckNode = False Then
                        EnumerateAndValidateHostSelection_RT = True
                    Else
                        EnumerateAndValidateHostSelection_RT = False
                    End If
                End If
            End If
        End If
        Exit Function
' Logged under the name without the _RT suffix. The function result keeps its default of False.
Err_Routine:
        WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "EnumerateAndValidateHostSelection")
    End Function
    ''' <summary>
    ''' Same traversal as EnumerateAndValidateHostSelection_RT, but nothing is filled, checked or
    ''' collected; checked states are read only into locals.
    ''' </summary>
    Public Function EnumerateAndValidateHostSelection(ByRef objTreeview As TreeView, ByRef blnHasRootNode As Boolean) As Boolean
        Dim bln_CheckNode As Boolean
        On Error GoTo Err_Routine

        Dim blnOK As Boolean
        Dim blnIsChecked As Boolean
        Dim pobjFirstHostLevelNode As TreeNode
        Dim pobjSecondLevelNode As TreeNode
        Dim strDomain As String = String.Empty
        Dim strHostName As String = String.Empty

        blnOK = False
        blnIsChecked = False
        Dim SelectedComputers As New Dictionary(Of String, String)
        If objTreeview IsNot Nothing Then
            If objTreeview.Nodes.Count > 0 Then
                If blnHasRootNode Then
                    pobjFirstHostLevelNode = objTreeview.Nodes(1).FirstNode
                Else
                    pobjFirstHostLevelNode = objTreeview.Nodes(0)
                End If
                If pobjFirstHostLevelNode IsNot Nothing Then
                    While pobjFirstHostLevelNode IsNot Nothing
                        pobjSecondLevelNode = pobjFirstHostLevelNode.FirstNode
                        If pobjSecondLevelNode.ImageKey <> "torch" Then
                            While Not pobjSecondLevelNode Is Nothing
                                blnIsChecked = False
                                If objTreeview.CheckBoxes Then
                                    blnIsChecked = pobjSecondLevelNode.Checked
                                Else
                                    blnIsChecked = IIf(pobjSecondLevelNode.ImageKey = "checked", True, False)
                                End If
                                If blnIsChecked Then
                                    If pobjSecondLevelNode.Parent IsNot Nothing Then
                                        strDomain = pobjSecondLevelNode.Parent.Text
                                        strHostName = pobjSecondLevelNode.Text
                                    End If
                                End If
                                pobjSecondLevelNode = pobjSecondLevelNode.NextNode
                            End While

                        End If
                        blnIsChecked = False
                        If objTreeview.CheckBoxes Then
                            blnIsChecked = pobjFirstHostLevelNode.Checked
                        Else
                            blnIsChecked = IIf(pobjFirstHostLevelNode.ImageKey = "checked", True, False)
                        End If

                        If blnIsChecked Then
                            strDomain = pobjFirstHostLevelNode.Text
                        End If
                        pobjFirstHostLevelNode = pobjFirstHostLevelNode.NextNode
                    End While
                    If bln_CheckNode = False Then
                        EnumerateAndValidateHostSelection = True
                    Else
                        EnumerateAndValidateHostSelection = False
                    End If

                End If
            End If
        End If
        ' Repeated outside the guards, so True is also returned for a Nothing or empty tree. Only
        ' a trapped error leaves the default False.
        If bln_CheckNode = False Then
            EnumerateAndValidateHostSelection = True
        Else
            EnumerateAndValidateHostSelection = False
        End If
        Exit Function
Err_Routine:
        WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "EnumerateAndValidateHostSelection")
    End Function
    ''' <summary>
    ''' Each root is added when checked and then searched recursively; SearchSubNodes re-tests the
    ''' same root. The double visits are harmless because AddSelecetedPermisisonstoDictionary
    ''' ignores keys already present.
    ''' </summary>
    Public Sub CollectSelectedEvalServers(ByRef tvwItems As TreeView, ByRef SelectedComputers As Dictionary(Of String, String))
        Try
            For Each PresentNode As TreeNode In tvwItems.Nodes
                If PresentNode.Checked Then
                    AddSelecetedPermisisonstoDictionary(PresentNode, SelectedComputers)
                End If
                SearchSubNodes(PresentNode, SelectedComputers)
            Next
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "CollectSelectedEvalServers")
        End Try
    End Sub
    ''' <summary>
    ''' Only nodes whose Tag reads "server", ignoring case, are added, keyed by node text with the
    ''' parent's text as value (empty for a root). For example, "PC1" under "CORP" adds ("PC1",
    ''' "CORP"). A later "PC1" under "SALES" is ignored because the key exists. A null or other Tag
    ''' adds nothing.
    ''' </summary>
    Public Sub AddSelecetedPermisisonstoDictionary(ByVal CurrentNode As TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))
        Dim strCurrentHost As String = String.Empty
        Dim CDomain As String = String.Empty
        Dim ComputerType As String = String.Empty
        Try
            ComputerType = CStr(CurrentNode.Tag)
            If String.Equals("server", ComputerType, System.StringComparison.InvariantCultureIgnoreCase) Then
                strCurrentHost = CurrentNode.Text
                If CurrentNode.Parent IsNot Nothing Then
                    CDomain = CurrentNode.Parent.Text
                End If
                If Not SelectedComputers.ContainsKey(strCurrentHost) Then
                    SelectedComputers.Add(strCurrentHost, CDomain)
                Else
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "AddSelecetedPermisisonstoDictionary")
        End Try
    End Sub
    Public Sub SearchSubNodes(ByRef PresentNode As TreeNode, ByRef SelectedComputers As Dictionary(Of String, String))
        Try
            ' The node itself is tested here, and each child is tested in the loop and again in
            ' its own recursive call. The repeated adds are absorbed by the duplicate-key check.
            If PresentNode.Checked Then
                AddSelecetedPermisisonstoDictionary(PresentNode, SelectedComputers)

            End If
            If PresentNode.Nodes.Count > 0 Then

                For Each SubNode As TreeNode In PresentNode.Nodes
                    If SubNode.Checked Then
                        AddSelecetedPermisisonstoDictionary(SubNode, SelectedComputers)
                    End If
                    SearchSubNodes(SubNode, SelectedComputers)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmEnterpriseWithShare", "SearchSubNodes")
        End Try
    End Sub
    Public Sub ProcessManualUserServerInput(ByVal strServerName As String, ByVal blnIsRefresh As Boolean, ByVal ReferenceNode As TreeNode, ByVal ISProfile As Boolean)
        ' The shared collection is created on first use, so LoadShares and later steps can rely on
        ' it.
        If colSharedFoldersInfo Is Nothing Then
            colSharedFoldersInfo = New Collection
        End If

        Dim sReportNo As Int16
        ' The report number is REPORT_ID with "Report" removed, converted implicitly to Int16. For
        ' example, "Report221" gives 221 and the work runs, while "Report220" does nothing. A
        ' non-numeric remainder raises an error that nothing in this method handles.
        sReportNo = Replace(REPORT_ID, "Report", "")
        If sReportNo > 220 Then
            Dim pstrselectedServers As New List(Of String)
            Dim pDic_SelectedSessions As New Dictionary(Of String, String)

            ' The typed server becomes a one-item list for the list-based helpers.
            If Not pstrselectedServers.Contains(strServerName) Then
                pstrselectedServers.Add(strServerName)
            End If


            Cursor.Current = Cursors.WaitCursor
            Dim blnEnumStatus As Boolean
            ' A normal run collects only when at least one host lacks a status row, while a
            ' refresh always collects.
            If Not blnIsRefresh Then
                ' The database name is the Access file name or the single SQL database name,
                ' depending on the back end, and the table prefix comes from the Enumerator
                ' resource.
                blnEnumStatus = AnyHostMissingStatus(pstrselectedServers, "Reports-Enumeration-Shares", IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), GObj_DataHandler.GetTableResName("Enumerator"))

                If blnEnumStatus Then
                    PromptCredentialsAndCollect(pstrselectedServers, blnIsRefresh)
                End If
            Else
                PromptCredentialsAndCollect(pstrselectedServers, blnIsRefresh)
            End If

            ' Shares are loaded even when collection was skipped or the credential dialog was
            ' cancelled.
            LoadShares(pstrselectedServers, ReferenceNode, IIf(ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess, GObj_DataHandler.DbName("Enumerator"), GObj_DataHandler.SingleSQLDbName("Enumerator")), GObj_DataHandler.GetTableResName("Enumerator"), True, ISProfile)

            ' OK stays enabled only while some shared folder is selected in the tree.
            cmdOK.Enabled = IsAnySharedFolderSelectedInTreeview(tvwEnterprise)

            Cursor.Current = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Returns True at the first host with no tblStatus row for this report, and False for an empty
    ''' list or when every host has rows.
    ''' </summary>
    Private Function AnyHostMissingStatus(ByRef Computers As List(Of String), ByRef TaskName As String, ByRef DBName As String, ByVal strTableRes As String) As Boolean
        Dim blnOK As Boolean = False
        Dim strHostName As String = String.Empty
        Dim pstrSQL As String = String.Empty
        ' Keeps the text after the first hyphen. For "Reports-Enumeration-Shares" the hyphen is at
        ' 8, so strTab becomes "Enumeration-Shares".
        Dim strTab As String = Mid(TaskName, (InStr(TaskName, "-") + 1))
        If Computers.Count > 0 Then
            ' Access ignores the table resource prefix, so only GetSQLTablesName precedes
            ' tblStatus.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                strTableRes = String.Empty
            End If
            For Each strserver As String In Computers
                ' "CORP\PC1" gives "PC1". Without a backslash the name is kept whole, e.g.
                ' "PC1" stays "PC1". Src is then matched as "\\PC1".
                If InStr(strserver, "\") <> 0 Then
                    strHostName = Mid(strserver, (InStr(strserver, "\") + 1))
                Else
                    strHostName = strserver
                End If

                pstrSQL = "Select * from [" & ADConnectionManager.GetSQLTablesName() & strTableRes & "tblStatus]where [Src] = " & Quotes("\\" + strHostName) & "  And [ReportName] = " & Quotes(strTab)

                If Not HasData(pstrSQL, DBName) Then
                    blnOK = True
                    Exit For
                End If
            Next
        End If
        AnyHostMissingStatus = blnOK
    End Function

    ''' <summary>
    ''' For each "DOMAIN\HOST" entry, stored credentials are fetched and tested. When the test
    ''' fails, frmSession is shown for the host and the credentials are read again. After the loop,
    ''' the Enumerator store is checked and folder collection starts with the gathered credentials.
    ''' </summary>
    Private Sub PromptCredentialsAndCollect(ByVal lstServers As List(Of String), ByVal blnIsRefresh As Boolean)
        Dim dlgResult As DialogResult
        Dim objEnumerator As NTFSChangeAuditorAnalyser.Enumerator
        Dim lstCredentials As List(Of DomainUserNameandPasswordInfo)
        Dim strServers() As String = Nothing
        lstCredentials = New List(Of DomainUserNameandPasswordInfo)
        dlgResult = Nothing
        ' The shared data handler is given the resource and tab names before it is handed to the
        ' enumerator.
        GObj_DataHandler.GStr_Resource = "Reports"
        GObj_DataHandler.GStr_Tab = "Reports-Enumeration-Shares"
        objEnumerator = New NTFSChangeAuditorAnalyser.Enumerator
        objEnumerator.GObj_DataHandler = GObj_DataHandler
        If lstServers IsNot Nothing Then
            If lstServers.Count > 0 Then
                ' With an empty list no array is allocated and the loop below does not run, but
                ' the database check and collection still follow.
                ReDim strServers(lstServers.Count - 1)
            End If
            For intIndex As Integer = 0 To lstServers.Count - 1
                Dim strServer As String
                Dim strOriginalServer As String
                Dim strDomain As String
                Dim objCredInfo As DomainUserNameandPasswordInfo
                Dim objNewCredInfo As DomainUserNameandPasswordInfo
                strServer = String.Empty
                strServer = lstServers(intIndex).ToString
                strOriginalServer = String.Empty
                strOriginalServer = strServer
                objCredInfo = New DomainUserNameandPasswordInfo
                ' "CORP\PC1" yields server "PC1" and domain "CORP". A name without a backslash
                ' keeps its full text as the server, with an empty domain.
                If InStr(strServer, "\") <> 0 Then
                    strServer = Mid(strServer, InStr(strServer, "\") + 1)
                End If
                strServers(intIndex) = strServer
                strDomain = String.Empty
                If InStr(strOriginalServer, "\") <> 0 Then
                    strDomain = Mid(strOriginalServer, 1, InStr(strOriginalServer, "\") - 1)
                End If
                objCredInfo = GetComputerDomainNameUserNamePasswordList(strServer, Me.Handle.ToInt32, strDomain)
                ' When the NetBIOS domain lookup fails with the stored user name and password, the
                ' session dialog is shown for this host.
                If Not Utilities.GetNetBiosDomainName(strServer, objCredInfo.UserName, objCredInfo.Password, "", True, Nothing, "") Then
                    With My.Forms.frmSession
                        .ServerNameLabel.Text = strServer
                        dlgResult = .ShowDialog()
                        ' Cancel leaves the whole method, so no collection runs for any host,
                        ' including those already processed.
                        If dlgResult = DialogResult.Cancel Then
                            Exit Sub
                        End If
                        objNewCredInfo = New DomainUserNameandPasswordInfo
                        ' Credentials are read again after the dialog closes, so the list holds
                        ' the values as they stand after the dialog.
                        objNewCredInfo = GetComputerDomainNameUserNamePasswordList(strServer, Me.Handle.ToInt32, strDomain)
                        lstCredentials.Add(objNewCredInfo)
                    End With
                Else
                    lstCredentials.Add(objCredInfo)
                End If
            Next
            ' The Enumerator check matching the current back end runs before collection; any other
            ' back-end value skips both checks.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                GObj_DataHandler.CheckDb("Enumerator")
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                GObj_DataHandler.CheckSQLDBTables("Enumerator")
            End If
            ' The credential list is in the same order as lstServers, and the refresh flag is
            ' passed through unchanged.
            objEnumerator.CollectFolderWithDictionary(lstCredentials, blnIsRefresh)
        End If
        objEnumerator = Nothing
        strServers = Nothing
    End Sub
End Class
End Namespace
