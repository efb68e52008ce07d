' Saves the Power Search wizard's host, profile and account selections into the Power Search
' database, and keeps check marks consistent in the folder tree. Each save routine picks the
' Access or SQL Server back end from ADConnectionManager.BackEndDatabase. It deletes earlier rows
' for the same task and object type, opens an empty recordset to append fresh rows, then closes
' the recordset and the connection. ValidateProfileAndStoreServers checks the chosen profile and
' passes that profile's computer list to SaveHostEntriesForTask. The key-down and mouse-click
' handlers share _ignoreNextClick, so a key the helper decides to ignore also cancels the next
' node click event.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Stores one host-list row for a task, keyed by strHostOptionReportName as TaskName and
    ''' strReportType as Enum Object Type, carrying the profile name instead of a host. Any error is
    ''' logged and swallowed, so the caller gets no signal of failure.
    ''' </summary>
    Private Sub AddAccountProfileToDBUserEnumeration(ByVal strHostOptionReportName As String, ByRef strReportType As String, ByVal strRepProfileName As String)
        'Add selected servers to DB
        Dim bReturn As Boolean
        Dim objDBConnection As Object = Nothing
        Dim objSetHostsList As Object = Nothing
        Dim bRS As Boolean
        Dim strSQL As String = String.Empty
        Dim strHostName As String = String.Empty
        bReturn = False
        bRS = False
        Try
            ' Only Access gets a COM ADODB.Connection created here; every other back end falls to
            ' the Else branch and the SQL Server open helper.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objDBConnection = CreateObject("ADODB.Connection")
                bReturn = ReportHelpers.OpenConnection(objDBConnection, StartupModule.GObj_DataHandler.DbName("Power Search"))
            Else
                bReturn = ReportHelpers.OpenDBConnectionEx(objDBConnection, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If
            If bReturn Then
                strHostName = strHostOptionReportName

                'delete all already existed entries for same selection
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Removing earlier rows for the same task and object type first makes a
                    ' repeated save replace the stored entry instead of adding a duplicate.
                    objDBConnection.Execute("Delete from [tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strHostName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportType), , mGlob.adExecuteNoRecords)
                    objSetHostsList = CreateObject("ADODB.Recordset")
                    ' The always-false filter returns no rows but gives an updatable recordset
                    ' with the table's columns, which AddNew needs.
                    bRS = ReportHelpers.OpenRecordSet(objSetHostsList, "Select * from tblHostsListForObjectEnum where 1=2", objDBConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else
                    objDBConnection.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName() & "PowerSearchtblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strHostName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportType), , mGlob.adExecuteNoRecords)
                    bRS = OpenRecordsetEx(objDBConnection, objSetHostsList, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "PowerSearchtblHostsListForObjectEnum] where 1=2")
                End If
                ' If the recordset could not be opened, nothing is written, but the connection is
                ' still closed below.
                If bRS Then
                    objSetHostsList.AddNew()
                    ' The host name is left empty; this row holds only the task, object type, host
                    ' option and profile.
                    objSetHostsList("Host Name") = ""
                    objSetHostsList("TaskName") = strHostName
                    objSetHostsList("Enum Object Type") = strReportType
                    ' HostOption is fixed at 2 here, the same value SaveHostEntriesForTask writes
                    ' for each profile computer.
                    objSetHostsList("HostOption") = 2
                    objSetHostsList("ProfileName") = strRepProfileName
                    objSetHostsList.Update()
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(objSetHostsList, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(objSetHostsList)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objDBConnection)
                Else
                    ReportHelpers.CloseDBConnectionEx(objDBConnection)
                End If
            End If
        Catch ex As Exception
            ' The Err object holds the caught exception's number and description, so the log
            ' records which step failed.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "AddAccountProfileToDBUserEnumeration")
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the host-list entry for strTaskName and strReportName with a single row for
    ''' strHostName, then records the report's host input option. strHostName and strReportName are
    ''' ByRef but are only read.
    ''' </summary>
    Private Sub AddServersForPermissionsReportsInDBInteractive(ByRef strHostName As String, ByRef strReportName As String, ByVal strTaskName As String, ByVal intGroupNum As Integer, ByVal strProfileName As String)
        'Add selected servers to DB
        Dim bReturn As Boolean
        Dim objDBConnection As Object = Nothing
        Dim objSetHostsList As Object = Nothing
        Dim bRS As Boolean
        Dim strHostEntry As String
        Dim strSum As String = String.Empty
        Dim strSQL As String = ""
        bReturn = False
        bRS = False
        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objDBConnection = CreateObject("ADODB.Connection")
                bReturn = ReportHelpers.OpenConnection(objDBConnection, StartupModule.GObj_DataHandler.DbName("Power Search"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                bReturn = ReportHelpers.OpenDBConnectionEx(objDBConnection, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If
            If bReturn Then
                ' The task name is reused as the report name, both for the Report Name column and
                ' for the input-option call after the connection closes.
                strSum = strTaskName
                'delete all already existed entries for same selection
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    objDBConnection.Execute("Delete from [tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportName), , mGlob.adExecuteNoRecords)
                    objSetHostsList = CreateObject("ADODB.Recordset")
                    bRS = ReportHelpers.OpenRecordSet(objSetHostsList, "Select * from tblHostsListForObjectEnum where 1=2", objDBConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    objDBConnection.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName() & "PowerSearchtblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportName), , mGlob.adExecuteNoRecords)
                    bRS = OpenRecordsetEx(objDBConnection, objSetHostsList, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "PowerSearchtblHostsListForObjectEnum] where 1=2")
                End If
                If bRS Then
                    strHostEntry = strHostName
                    objSetHostsList.AddNew()
                    objSetHostsList("TaskName") = strTaskName
                    objSetHostsList("Host Name") = strHostEntry
                    objSetHostsList("Report Name") = strSum
                    objSetHostsList("Enum Object Type") = strReportName
                    ' Here the host option comes from the caller instead of the fixed 2 used by
                    ' the profile-based routines.
                    objSetHostsList("HostOption") = intGroupNum
                    objSetHostsList("ProfileName") = strProfileName
                    objSetHostsList.Update()
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(objSetHostsList, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(objSetHostsList)
                    End If
                End If
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objDBConnection)
                Else
                    ReportHelpers.CloseDBConnectionEx(objDBConnection)
                End If
                ' Runs only after the connection has opened and then been closed. It does not
                ' depend on bRS, so it still runs when the recordset failed to open.
                ReportHelpers.SavePermissionReportHostInputOption(strSum, NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork, Nothing, Nothing, 0, True, strTaskName)
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "AddServersForPermissionsReportsInDBInteractive")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the selected profile passes the checks. Its computers are saved when
    ''' that list is not empty.
    ''' </summary>
    Private Function ValidateProfileAndStoreServers(ByVal strReportName As String) As Boolean
        Dim arrComputerList As New System.Collections.Generic.List(Of String)
        ValidateProfileAndStoreServers = False
        Try
            If Not GB_FullVersion Then
                ' Both comparisons are always evaluated because And does not short-circuit. When
                ' the placeholder entry is selected, the function returns False without a message.
                If AccountComboBox.SelectedItem.ToString <> "--Select a Profile--" And AccountComboBox.SelectedItem.ToString <> String.Empty Then
                    ' Restricted versions refuse a profile whose domain list fails the evaluation
                    ' check, show the restriction message, and return False.
                    If ReportHelpers.IsValidScanProfileDomainList(AccountComboBox.SelectedItem.ToString) = False Then
                        ReportHelpers.ShowAppEvalDomainRestrictionMessage()
                        ValidateProfileAndStoreServers = False
                        Exit Function
                    End If
                    ReportHelpers.GetComputerListView(AccountComboBox.SelectedItem.ToString, arrComputerList)
                    ' An empty computer list saves nothing, so rows from an earlier save stay in
                    ' the table, yet the function still returns True.
                    If arrComputerList.Count > 0 Then
                        SaveHostEntriesForTask(strReportName, "Reports-Enumeration-UserGroups", arrComputerList, AccountComboBox.SelectedItem.ToString)
                    End If
                    ValidateProfileAndStoreServers = True
                End If
            Else
                ' The full version skips the placeholder and domain checks and passes the selected
                ' text straight to the computer lookup.
                ReportHelpers.GetComputerListView(AccountComboBox.SelectedItem.ToString, arrComputerList)
                If arrComputerList.Count > 0 Then
                    SaveHostEntriesForTask(strReportName, "Reports-Enumeration-UserGroups", arrComputerList, AccountComboBox.SelectedItem.ToString)
                End If
                ValidateProfileAndStoreServers = True
            End If
        Catch ex As Exception
            ' This also catches the NullReferenceException thrown when no item is selected. The
            ' function then returns the False it was given at the start.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "ValidateProfileAndStoreServers")
        End Try
    End Function

    ''' <summary>
    ''' Rewrites the tblAccountsList rows for strTaskName from the grid. Each grid row's first cell
    ''' gives the account, and its Tag gives the server. Only the Access helpers are used, with
    ''' strDBName as the database.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileSearch(ByRef objListView As DataGridView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)
        ' With Resume Next, a failing statement is skipped and the loop keeps going, so a bad row
        ' can leave a partly filled record and nothing reports it.
        On Error Resume Next
        Dim intRow As Short
        Dim objOBJConnection As Object = Nothing
        Dim objAccountsList As Object = Nothing
        'delete all already existed entries for same selection
        ReportHelpers.DeleteTableRows("tblAccountsList", strDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
        ' The delete above runs through its own helper before this connection opens, so old rows
        ' are removed even if this open fails.
        objOBJConnection = CreateObject("ADODB.Connection")
        If ReportHelpers.OpenConnection(objOBJConnection, strDBName) Then
            objAccountsList = CreateObject("ADODB.Recordset")
            If ReportHelpers.OpenRecordSet(objAccountsList, "Select * from [tblAccountsList] where 1=2", objOBJConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic) Then
                For intRow = 0 To objListView.Rows.Count - 1
                    ' The prompt row that invites the user to add accounts is not an account and
                    ' is never saved.
                    If objListView.Rows(intRow).Cells(0).Value = "Click here to add user or group accounts" Then
                        Continue For
                    End If
                    objAccountsList.AddNew()
                    ' A blank or whitespace-only task name leaves the TaskName column unset on the
                    ' new row.
                    If Not NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Trim(strTaskName)) Then
                        objAccountsList("TaskName").Value = strTaskName
                    End If
                    Dim strHostName As String = String.Empty
                    ' The row's Tag holds the server. A leading UNC prefix is stripped, so a Tag
                    ' of "\\FS01" is stored as "FS01".
                    strHostName = objListView.Rows(intRow).Tag
                    If Not String.IsNullOrEmpty(strHostName) Then
                        If strHostName.StartsWith("\\") Then
                            strHostName = strHostName.Remove(0, 2)
                        End If
                    End If
                    ' A row with no Tag is stored with an empty server name instead of a null.
                    If IsNothing(strHostName) Then
                        strHostName = ""
                    End If
                    objAccountsList("ServerName").Value = strHostName
                    objAccountsList("Account Name").Value = objListView.Rows(intRow).Cells(0).Value
                    objAccountsList("ReportID").Value = strReportID
                    objAccountsList.Update()
                Next
                ReportHelpers.CloseRecordset(objAccountsList, True)
            End If
            ReportHelpers.CloseConnection(objOBJConnection)
        End If
    End Sub
    ''' <summary>
    ''' Replaces all host-list rows for the task and object type with one row per computer in
    ''' arrComputerList, each tagged with the profile and host option 2.
    ''' </summary>
    Private Sub SaveHostEntriesForTask(ByVal strDomainOptionReportName As String, ByRef strReportType As String, ByRef arrComputerList As System.Collections.Generic.List(Of String), ByVal strRepProfileName As String)
        Dim bReturn As Boolean
        Dim objDBConnection As Object = Nothing
        Dim objSetComputerList As Object = Nothing
        bReturn = False
        Dim bRS As Boolean = False
        ' There is no Try block here, so a database error goes back to the caller;
        ' ValidateProfileAndStoreServers catches and logs it.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objDBConnection = CreateObject("ADODB.Connection")
            bReturn = ReportHelpers.OpenConnection(objDBConnection, StartupModule.GObj_DataHandler.DbName("Power Search"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            bReturn = ReportHelpers.OpenDBConnectionEx(objDBConnection, StartupModule.GObj_DataHandler.SingleSQLDbName("Power Search"))
        End If
        If bReturn Then
            'delete all already existed entries for same selection
            Dim strHostName As String = strDomainOptionReportName
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objDBConnection.Execute("Delete from [tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strHostName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportType), , mGlob.adExecuteNoRecords)
                objSetComputerList = CreateObject("ADODB.Recordset")
                bRS = ReportHelpers.OpenRecordSet(objSetComputerList, "Select * from tblHostsListForObjectEnum where 1=2", objDBConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                objDBConnection.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName() & "PowerSearchtblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strHostName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strReportType), , mGlob.adExecuteNoRecords)
                bRS = OpenRecordsetEx(objDBConnection, objSetComputerList, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "PowerSearchtblHostsListForObjectEnum] where 1=2")
            End If
            If bRS Then
                ' Each entry is written unchanged as Host Name, so a value such as "DOMAIN\PC1"
                ' keeps its domain prefix.
                For Each strHost As String In arrComputerList
                    Dim strshost As String = Nothing
                    Dim strHost2 As String = strHost
                    strshost = Mid(strHost2, InStr(strHost2, "\") + 1)
                    objSetComputerList.AddNew()
                    objSetComputerList("Host Name") = strHost2
                    objSetComputerList("TaskName") = strHostName
                    objSetComputerList("Enum Object Type") = strReportType
                    objSetComputerList("HostOption") = 2
                    objSetComputerList("ProfileName") = strRepProfileName
                    objSetComputerList.Update()
                Next
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(objSetComputerList, True)
                Else
                    ReportHelpers.CloseRecordsetEx(objSetComputerList)
                End If
            End If
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(objDBConnection)
            Else
                ReportHelpers.CloseDBConnectionEx(objDBConnection)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks every root node and its subtree depth-first, and stops at the first checked node. For
    ''' example, an unchecked root with one checked grandchild returns True.
    ''' </summary>
    Private Function HasAnyCheckedNode(ByRef tvwOU As System.Windows.Forms.TreeView) As Boolean
        Dim ChNODEcOUNT As Boolean = False
        For Each oNode As TreeNode In tvwOU.Nodes
            If oNode.Checked Then
                ChNODEcOUNT = True
                Exit For
            Else
                ' The ByRef flag carries the result out of the recursive scan; once it is set, the
                ' outer loop stops visiting roots.
                Call ScanNodeForChecked(oNode, ChNODEcOUNT)
                If ChNODEcOUNT Then
                    Exit For
                End If
            End If
        Next
        Return ChNODEcOUNT
    End Function
    ''' <summary>
    ''' Sets ChNODE to True if CNODE or any node below it is checked. It returns as soon as the flag
    ''' is set, so the rest of the subtree is not scanned.
    ''' </summary>
    Private Sub ScanNodeForChecked(ByVal CNODE As System.Windows.Forms.TreeNode, ByRef ChNODE As Boolean)
        If CNODE.Checked Then
            ChNODE = True
            Return
        End If
        Dim chNode1 As System.Windows.Forms.TreeNode
        For Each chNode1 In CNODE.Nodes
            Call ScanNodeForChecked(chNode1, ChNODE)
            If ChNODE Then
                Return
            End If
        Next
    End Sub

    Private Sub OnTreeViewNodeEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles FolderTreeView.AfterCheck

    End Sub

    ''' <summary>
    ''' Applies a keyboard check toggle to the node's children and parents. The key handler clears
    ''' _ignoreNextClick on every key press and sets it only when the helper says this key should be
    ''' ignored.
    ''' </summary>
    Private Sub OnTreeViewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FolderTreeView.KeyDown
        Dim KeyCode As Short = e.KeyCode
        Dim nSelNode As System.Windows.Forms.TreeNode
        Dim iShift As Short = e.KeyData \ &H10000
        _ignoreNextClick = False

        ' Nodes whose image key is "Report" take no part in check propagation.
        If FolderTreeView.SelectedNode IsNot Nothing AndAlso FolderTreeView.SelectedNode.ImageKey <> "Report" Then
            _ignoreNextClick = ReportHelpers.IgnoreKeyboardInputForNodeSelection(KeyCode)
            If Not _ignoreNextClick Then
                KeyCode = 0
                nSelNode = FolderTreeView.SelectedNode
                ' The node is flipped first so that SetChildNodes and SetParentNode see the state
                ' the node is moving to.
                nSelNode.Checked = IIf(nSelNode.Checked = True, False, True)
                ' A leaf only updates its ancestors. A branch pushes its new state down to its
                ' children and, when it has a parent, also updates upward.
                If nSelNode.GetNodeCount(False) = 0 Then
                    ReportHelpers.SetParentNode(nSelNode)
                Else
                    ReportHelpers.SetChildNodes(nSelNode, nSelNode.Checked)
                    If nSelNode.Parent IsNot Nothing Then
                        ReportHelpers.SetParentNode(nSelNode)
                    End If
                End If
                ' Flipping back restores the node's own check flag, so only its relatives keep the
                ' propagated state.
                nSelNode.Checked = IIf(nSelNode.Checked = True, False, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Propagates a mouse click on a node's check state to its children and parents, using the same
    ''' rules as the key handler.
    ''' </summary>
    Private Sub OnTreeViewNodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles FolderTreeView.NodeMouseClick
        Dim nCurSelNode As System.Windows.Forms.TreeNode
        Dim nCheckCnt As Short
        nCurSelNode = e.Node
        ' A click that follows an ignored key is swallowed once, and the flag is cleared so later
        ' clicks work normally.
        If _ignoreNextClick Then
            _ignoreNextClick = False
            Exit Sub
        End If
        If nCurSelNode.ImageKey <> "Report" Then
            If nCurSelNode.GetNodeCount(False) = 0 Then
                ReportHelpers.SetParentNode(nCurSelNode)
            Else
                nCheckCnt = ReportHelpers.SetChildNodes(nCurSelNode, nCurSelNode.Checked)
                If nCurSelNode.Parent IsNot Nothing Then
                    ReportHelpers.SetParentNode(nCurSelNode)
                End If
            End If
        Else
            ' Clicking a Report node changes no check marks; it only focuses the tree and selects
            ' that node.
            FolderTreeView.Focus()
            FolderTreeView.SelectedNode = nCurSelNode
        End If
    End Sub

    Private Sub OnWizardEventPrimary(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub OnWizardEventSecondary(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub
End Class
End Namespace
