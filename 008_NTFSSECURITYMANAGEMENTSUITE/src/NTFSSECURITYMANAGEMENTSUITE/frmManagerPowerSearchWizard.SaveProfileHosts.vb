' Saves Manager Power Search profile data to the backend database and drives the check boxes of
' the permissions tree in the wizard form. Most saves open either the Access file or the single
' SQL Server database, chosen by ADConnectionManager.BackEndDatabase. They delete the rows already
' stored for the same task name and enumeration type, append new rows through an empty recordset,
' and close the recordset before the connection. ValidateProfileAndStoreServers reads the computer
' list for the profile selected in DomainComboBox and hands it to SaveHostListForProfile, whose
' errors come back to it for logging, while CloseDbObjectsQuietly is the shared cleanup after a
' failed save. The tree handlers let ReportHelpers carry a node's check state to its parents and
' children, and the _hasReportName field passes a key press decision on to the next mouse click.
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmManagerPowerSearchWizard
    Inherits Form

    ''' <summary>
    ''' Stores one marker row for the scan profile, with an empty Host Name, HostOption 2 and the
    ''' profile name, after removing rows already held for the same task name and enumeration type.
    ''' Any backend other than Access is opened as the SQL Server database. If the connection cannot
    ''' be opened, nothing is written and no error is raised.
    ''' </summary>
    Private Sub AddAccountProfileToDbUserEnumeration(ByVal objScanProfileFullName As String, ByRef objEnumType As String, ByVal objProfileName As String)
        '---------------------------------------------------------------------------
        ' procedure name: AddAccountProfileToDbUserEnumeration
        ' purpose: This procedure will add the account profile to the Master Table for User Permission Enumeration.
        ' accepts: (1) Scan Profile Name - having the full path of the scan profile
        '---------------------------------------------------------------------------

        Dim objConnection As Object = Nothing
        Dim objRSTmp As Object = Nothing
        Dim bConnected As Boolean = False
        Dim bRSOpened As Boolean = False
        Dim objscanprofilename As String = String.Empty
        Dim strHostName As String = String.Empty
        Dim strReportName As String = String.Empty

        objscanprofilename = String.Empty
        bConnected = False
        bRSOpened = False

        Try
            ' The Access path creates the connection object here, while the SQL Server path passes
            ' the still empty variable to OpenDBConnectionEx.
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConnection = CreateObject("ADODB.Connection")
                bConnected = ReportHelpers.OpenConnection(objConnection, StartupModule.Gobj_Manager_DataHandler.DbName("Manager Power Search"))
            Else
                bConnected = ReportHelpers.OpenDBConnectionEx(objConnection, StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"))
            End If


            If bConnected = True Then
                objscanprofilename = objScanProfileFullName


                ' The delete runs before the recordset opens, so calling this again for the same
                ' TaskName and Enum Object Type replaces the earlier rows rather than adding to
                ' them.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    'Delete the existing profile from the table... in case the record already exists
                    objConnection.Execute("Delete from [tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(objscanprofilename) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(objEnumType), , mGlob.adExecuteNoRecords)
                    objRSTmp = CreateObject("ADODB.Recordset")
                    ' The where 1=2 condition matches no rows, so the recordset only supplies the
                    ' table's columns for AddNew and reads no existing data.
                    bRSOpened = ReportHelpers.OpenRecordSet(objRSTmp, "Select * from tblHostsListForObjectEnum where 1=2", objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                Else
                    'Delete the existing profile from the table... in case the record already exists
                    objConnection.Execute("Delete from [ManagerPowerSearchtblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(objscanprofilename) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(objEnumType), , mGlob.adExecuteNoRecords)
                    ' On SQL Server the same columns live in the table prefixed with
                    ' ManagerPowerSearch, and the recordset variable is not created here before
                    ' the call, unlike the Access branch.
                    bRSOpened = mGlob.OpenRecordsetEx(objConnection, objRSTmp, "Select * from [ManagerPowerSearchtblHostsListForObjectEnum] where 1=2")
                End If


                If bRSOpened = True Then
                    objRSTmp.AddNew()
                    objRSTmp("Host Name") = String.Empty
                    objRSTmp("TaskName") = objscanprofilename
                    objRSTmp("Enum Object Type") = objEnumType
                    objRSTmp("HostOption") = 2
                    objRSTmp("ProfileName") = objProfileName
                    objRSTmp.Update()

                    ' Each recordset and connection is closed with the helper that matches the
                    ' backend it was opened with.
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(objRSTmp, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(objRSTmp)
                    End If

                End If


                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objConnection)
                Else
                    ReportHelpers.CloseDBConnectionEx(objConnection)
                End If


            End If

        Catch ex As Exception
            ' VB sets Err from the caught exception, so its number and description are what gets
            ' logged.
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "AddAccountProfileToDBUserEnumeration")
            ' The two flags tell CloseDbObjectsQuietly which objects were actually opened before
            ' the failure.
            CloseDbObjectsQuietly(objConnection, objRSTmp, bRSOpened, bConnected)
        End Try

    End Sub

    ''' <summary>
    ''' Writes one host row for the task after deleting earlier rows for the same task name and
    ''' type, using the caller's HostOption. Unlike the account profile save, a backend that is
    ''' neither Access nor SQL Server leaves bConnected False, and the method then does nothing.
    ''' </summary>
    Private Sub AddServersForPermissionsReports(ByRef strHostName As String, ByRef objEnumType As String, ByVal objScanProfileFullName As String, ByVal iHostOption As Integer, ByVal objProfileName As String)
        '---------------------------------------------------------------------------
        ' procedure name: AddServersForPermissionsReports
        ' purpose: This procedure will add the host details to the Master Table for User Permission Enumeration.
        ' accepts: (1) HostName - having the Host Name
        '---------------------------------------------------------------------------

        Dim objConnection As Object = Nothing
        Dim objRSTmp As Object = Nothing
        Dim bConnected As Boolean = False
        Dim bRSOpened As Boolean = False
        Dim objscanprofilename As String = String.Empty
        Dim strReportName As String = String.Empty

        objscanprofilename = String.Empty
        bConnected = False
        bRSOpened = False

        Try
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConnection = CreateObject("ADODB.Connection")
                bConnected = ReportHelpers.OpenConnection(objConnection, StartupModule.Gobj_Manager_DataHandler.DbName("Manager Power Search"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                bConnected = ReportHelpers.OpenDBConnectionEx(objConnection, StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"))
            End If


            If bConnected = True Then
                objscanprofilename = objScanProfileFullName


                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    'Delete the existing profile from the table... in case the record already exists
                    objConnection.Execute("Delete from [tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(objScanProfileFullName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(objEnumType), , mGlob.adExecuteNoRecords)
                    objRSTmp = CreateObject("ADODB.Recordset")
                    bRSOpened = ReportHelpers.OpenRecordSet(objRSTmp, "Select * from tblHostsListForObjectEnum where 1=2", objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    'Delete the existing profile from the table... in case the record already exists
                    objConnection.Execute("Delete from [ManagerPowerSearchtblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(objScanProfileFullName) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(objEnumType), , mGlob.adExecuteNoRecords)
                    bRSOpened = mGlob.OpenRecordsetEx(objConnection, objRSTmp, "Select * from [ManagerPowerSearchtblHostsListForObjectEnum] where 1=2")
                End If

                If bRSOpened Then
                    ' Host Name comes from strHostName and Report Name from the task name itself.
                    ' For example, host "FS01" with task "TaskA" stores Host Name "FS01" and
                    ' Report Name "TaskA".
                    strReportName = strHostName
                    objRSTmp.AddNew()
                    objRSTmp("TaskName") = objScanProfileFullName
                    objRSTmp("Host Name") = strReportName
                    objRSTmp("Report Name") = objscanprofilename
                    objRSTmp("Enum Object Type") = objEnumType
                    objRSTmp("HostOption") = iHostOption
                    objRSTmp("ProfileName") = objProfileName
                    objRSTmp.Update()

                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        ReportHelpers.CloseRecordset(objRSTmp, True)
                    Else
                        ReportHelpers.CloseRecordsetEx(objRSTmp)
                    End If
                End If


                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseConnection(objConnection)
                Else
                    ReportHelpers.CloseDBConnectionEx(objConnection)
                End If

                ' Runs after this method's connection is closed and marks the task's host input as
                ' coming from the network. It still runs when the recordset failed to open, but
                ' not when the connection failed.
                Call ReportHelpers.SavePermissionReportHostInputOption(objscanprofilename, NTFSSecurityManagementSuiteCommon.mVariables.ReportHostInputOptionEnum.HostInputOptionFromNetwork, Nothing, vbNullString, 0, True, objScanProfileFullName)


            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "AddServersForPermissionsReportsInDBInteractive")
            CloseDbObjectsQuietly(objConnection, objRSTmp, bRSOpened, bConnected)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True once the selected profile's computers have been looked up and, if there are
    ''' any, saved under the type Reports-Enumeration-UserGroups. Without the full version the
    ''' profile must pass the evaluation domain check first, and a failed check shows the
    ''' restriction message and returns False. The placeholder or an empty selection returns False
    ''' with no message. Any exception, including one from a null SelectedItem or a database error
    ''' rethrown by SaveHostListForProfile, is logged and gives False.
    ''' </summary>
    Private Function ValidateProfileAndStoreServers(ByVal objScanProfileFullName As String) As Boolean

        Dim bResult As Boolean
        Dim objComputerList As List(Of String) = New List(Of String)()
        bResult = False

        Try
            If Not mGlob.GB_FullVersion Then
                If ((DomainComboBox.SelectedItem.ToString() <> "--Select a Profile--") And (DomainComboBox.SelectedItem.ToString() <> String.Empty)) Then
                    If (ReportHelpers.IsValidScanProfileDomainList(DomainComboBox.SelectedItem.ToString()) = False) Then
                        ReportHelpers.ShowAppEvalDomainRestrictionMessage()
                        bResult = False
                        Exit Function
                    Else
                        ReportHelpers.GetComputerListView(DomainComboBox.SelectedItem.ToString(), objComputerList)
                        ' An empty list skips the save but still returns True, so rows saved
                        ' earlier for this task stay in place, because the delete happens inside
                        ' SaveHostListForProfile.
                        If objComputerList.Count > 0 Then
                            Call SaveHostListForProfile(objScanProfileFullName, "Reports-Enumeration-UserGroups", objComputerList, DomainComboBox.SelectedItem.ToString())
                        End If
                        bResult = True
                    End If

                End If

            Else

                ' The full version skips the placeholder and domain checks and looks up whatever
                ' item is selected.
                ReportHelpers.GetComputerListView(DomainComboBox.SelectedItem.ToString(), objComputerList)
                If objComputerList.Count > 0 Then
                    Call SaveHostListForProfile(objScanProfileFullName, "Reports-Enumeration-UserGroups", objComputerList, DomainComboBox.SelectedItem.ToString())
                End If
                bResult = True

            End If

        Catch ex As Exception
            mGlob.WriteToLog(Err.Number, Err.Description, "NTFSMANAGER-Main-frmPowerSearchWizard", "ValidateProfileAndStoreServers")
        End Try
        Return bResult
    End Function

    ''' <summary>
    ''' Replaces the accounts stored for strTaskName in tblAccountsList with one row per grid row:
    ''' the row's Tag gives the server, the first cell gives the account name, and every row gets
    ''' strReportID. It always uses the Access connection helpers on strDBName, whatever backend is
    ''' configured. Because of On Error Resume Next, a failing step moves on to the next statement
    ''' instead of stopping.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileSearch(ByRef objListView As DataGridView, ByVal strTaskName As String, ByVal strReportID As String, ByVal strDBName As String)

        On Error Resume Next
        Dim lCount As Int16
        Dim objConnection As Object = Nothing
        Dim objRStmp As Object = Nothing

        ' The delete runs through its own helper before this connection opens, so the old rows for
        ' the task are gone even if the connection or recordset then fails to open.
        ReportHelpers.DeleteTableRows("tblAccountsList", strDBName, "[TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strTaskName))
        objConnection = CreateObject("ADODB.Connection")
        If ReportHelpers.OpenConnection(objConnection, strDBName) Then

            objRStmp = CreateObject("ADODB.Recordset")
            If ReportHelpers.OpenRecordSet(objRStmp, "Select * from [tblAccountsList] where 1=2", objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic) Then

                For lCount = 0 To objListView.Rows.Count - 1

                    objRStmp.AddNew()
                    ' When the task name is blank after trimming, TaskName is not assigned and
                    ' those rows are saved without it.
                    If (NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Trim(strTaskName)) = False) Then
                        objRStmp("TaskName").Value = strTaskName
                    End If

                    Dim strServer As String = String.Empty
                    strServer = CStr(objListView.Rows(lCount).Tag)
                    If Not String.IsNullOrEmpty(strServer) Then
                        ' A leading double backslash is dropped, so a Tag of \\SRV1 is stored as
                        ' SRV1, while SRV1 or an empty Tag is stored unchanged.
                        If strServer.StartsWith("\\") Then
                            strServer = strServer.Remove(0, 2)
                        End If
                    End If

                    objRStmp("ServerName").Value = strServer
                    objRStmp("Account Name").Value = objListView.Rows(lCount).Cells(0).Value
                    objRStmp("ReportID").Value = strReportID
                    objRStmp.Update()
                Next

                ReportHelpers.CloseRecordset(objRStmp, True)
            End If
            ReportHelpers.CloseConnection(objConnection)
        End If

    End Sub

    ''' <summary>
    ''' Database errors close what is open and go on to the caller.
    ''' ValidateProfileAndStoreServers catches and logs them.
    ''' </summary>
    Private Sub SaveHostListForProfile(ByVal objScanProfileFullName As String, ByRef objEnumType As String, ByRef objListOfServers As List(Of String), ByVal objProfileName As String)
        ' Writes one row per entry in objListOfServers under the task name and type, all with
        ' HostOption 2 and the given profile name, after deleting earlier rows for that task and
        ' type.
        Dim objConnection As Object = Nothing
        Dim objRSTmp As Object = Nothing
        Dim bConnected As Boolean = False
        Dim bRSOpened As Boolean = False
        Dim strReportName As String
        Dim strscanprofilename As String

        bConnected = False
        bRSOpened = False
        ' The connection is opened outside the Try, so an error while opening reaches the caller
        ' without cleanup, and a backend that is neither Access nor SQL Server writes nothing.
        If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
            objConnection = CreateObject("ADODB.Connection")
            bConnected = ReportHelpers.OpenConnection(objConnection, StartupModule.Gobj_Manager_DataHandler.DbName("Manager Power Search"))
        ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
            bConnected = ReportHelpers.OpenDBConnectionEx(objConnection, StartupModule.Gobj_Manager_DataHandler.SingleSQLDbName("Manager Power Search"))
        End If

        If bConnected = True Then
            Try
            strscanprofilename = objScanProfileFullName


            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                'Delete the existing profile from the table... in case the record already exists
                objConnection.Execute("Delete from [tblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strscanprofilename) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(objEnumType), , mGlob.adExecuteNoRecords)
                objRSTmp = CreateObject("ADODB.Recordset")
                bRSOpened = ReportHelpers.OpenRecordSet(objRSTmp, "Select * from tblHostsListForObjectEnum where 1=2", objConnection, ReportHelpers.CursorTypes.adOpenForwardOnly, ReportHelpers.LockTypes.adLockOptimistic)
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                'Delete the existing profile from the table... in case the record already exists
                objConnection.Execute("Delete from [ManagerPowerSearchtblHostsListForObjectEnum] where [TaskName] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(strscanprofilename) & " and [Enum Object Type] = " & NTFSSecurityManagementSuiteCommon.mGlob.Quotes(objEnumType), , mGlob.adExecuteNoRecords)
                bRSOpened = mGlob.OpenRecordsetEx(objConnection, objRSTmp, "Select * from [ManagerPowerSearchtblHostsListForObjectEnum] where 1=2")
            End If

            If bRSOpened = True Then
                ' For example, a list of three servers gives three rows that differ only in Host
                ' Name, which is the entry exactly as given. An empty list still deletes the old
                ' rows and adds none.
                For Each strItem As String In objListOfServers

                    Dim FileServerName As String = Nothing

                    strReportName = strItem

                    FileServerName = Mid(strReportName, InStr(strReportName, "\", CompareMethod.Binary) + 1)

                    objRSTmp.AddNew()
                    objRSTmp("Host Name") = strReportName
                    objRSTmp("TaskName") = strscanprofilename
                    objRSTmp("Enum Object Type") = objEnumType
                    objRSTmp("HostOption") = 2
                    objRSTmp("ProfileName") = objProfileName
                    objRSTmp.Update()
                Next

                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ReportHelpers.CloseRecordset(objRSTmp, True)
                Else
                    ReportHelpers.CloseRecordsetEx(objRSTmp)
                End If
            End If


            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(objConnection)
            Else
                ReportHelpers.CloseDBConnectionEx(objConnection)
            End If
            Catch
                ' Cleanup runs first, then Throw passes the same exception on so
                ' ValidateProfileAndStoreServers can log it and return False.
                CloseDbObjectsQuietly(objConnection, objRSTmp, bRSOpened, bConnected)
                Throw
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Closes the recordset and connection left open by an error, ignoring errors while closing.
    ''' </summary>
    Private Sub CloseDbObjectsQuietly(ByVal objConnection As Object, ByVal objRSTmp As Object, ByVal bRSOpened As Boolean, ByVal bConnected As Boolean)
        ' Errors from closing are ignored, so the connection still gets a close attempt when
        ' closing the recordset fails, and the caller's error handling is not interrupted.
        On Error Resume Next
        ' The flags prevent closing an object that never opened, for example when the failure came
        ' before the recordset was created.
        If bRSOpened AndAlso objRSTmp IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseRecordset(objRSTmp, True)
            Else
                ReportHelpers.CloseRecordsetEx(objRSTmp)
            End If
        End If
        If bConnected AndAlso objConnection IsNot Nothing Then
            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                ReportHelpers.CloseConnection(objConnection)
            Else
                ReportHelpers.CloseDBConnectionEx(objConnection)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True as soon as any node at any depth is checked, searching depth first and stopping
    ''' at the first hit; an empty tree returns False.
    ''' </summary>
    Private Function HasCheckedNodes(ByRef objNodes As TreeView) As Boolean

        Dim node As TreeNode
        Dim bIsChecked As Boolean = False

        For Each node In objNodes.Nodes
            If node.Checked = True Then
                bIsChecked = True
                Exit For
            Else
                ' For an unchecked root, the helper repeats the Checked test on the node itself
                ' and then searches its children.
                Call MarkIfAnyNodeChecked(node, bIsChecked)
                If bIsChecked = True Then Exit For
            End If
        Next node

        HasCheckedNodes = bIsChecked

    End Function

    ''' <summary>
    ''' Sets objIsChecked to True when objNode or any descendant is checked. It never sets it back
    ''' to False, so the caller must pass in False to get a meaningful answer.
    ''' </summary>
    Private Sub MarkIfAnyNodeChecked(ByVal objNode As TreeNode, ByRef objIsChecked As Boolean)

        Dim node As TreeNode

        If objNode.Checked Then
            objIsChecked = True
            Exit Sub
        End If

        For Each node In objNode.Nodes
            Call MarkIfAnyNodeChecked(node, objIsChecked)
            ' Ends the loop as soon as a deeper call has found a checked node.
            If objIsChecked = True Then Exit Sub
        Next node
    End Sub

    Private Sub HandleTreeViewEvent(sender As Object, e As TreeViewEventArgs) Handles PermissionsTreeView.AfterCheck

    End Sub

    ''' <summary>
    ''' Toggles the selected node from the keyboard unless it is a report node or ReportHelpers says
    ''' to ignore the key. That decision is kept in _hasReportName for the mouse click handler.
    ''' </summary>
    Private Sub HandleTreeKeyDown(sender As Object, e As KeyEventArgs) Handles PermissionsTreeView.KeyDown

        Dim KeyCode As Int16
        Dim Shift As Int16
        Dim objSelectedNode As TreeNode

        KeyCode = e.KeyCode
        Shift = (e.KeyData \ &H10000)
        ' Cleared on every key press, so only the latest key decides whether the next node mouse
        ' click is skipped.
        _hasReportName = False

        If (PermissionsTreeView.SelectedNode IsNot Nothing) AndAlso (PermissionsTreeView.SelectedNode.ImageKey <> "Report") Then
            ' True means the key is ignored for selection; the flag then stays True, and
            ' HandleTreeNodeMouseClick skips one click and clears it.
            _hasReportName = ReportHelpers.IgnoreKeyboardInputForNodeSelection(KeyCode)
            If _hasReportName = False Then
                KeyCode = 0
                objSelectedNode = PermissionsTreeView.SelectedNode
                ' The node is flipped first so SetParentNode and SetChildNodes work from the
                ' flipped state, and it is flipped back below.
                objSelectedNode.Checked = IIf(objSelectedNode.Checked = True, False, True)
                ' A leaf only updates its ancestors, while a node with children pushes its state
                ' down first and then updates its ancestors only when it is not a root.
                If objSelectedNode.GetNodeCount(False) = 0 Then
                    Call ReportHelpers.SetParentNode(objSelectedNode)
                Else
                    Call ReportHelpers.SetChildNodes(objSelectedNode, (objSelectedNode.Checked))
                    If objSelectedNode.Parent IsNot Nothing Then
                        Call ReportHelpers.SetParentNode(objSelectedNode)
                    End If
                End If
                ' Restores the node's own Checked value; the changes the helpers made to its
                ' parents and children remain.
                objSelectedNode.Checked = IIf(objSelectedNode.Checked = True, False, True)
            End If
        End If

    End Sub

    ''' <summary>
    ''' After a mouse click, spreads a node's current check state to its relatives, or only focuses
    ''' and selects a report node. One click is skipped when the last key press left _hasReportName
    ''' True.
    ''' </summary>
    Private Sub HandleTreeNodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles PermissionsTreeView.NodeMouseClick

        Dim objSelectedNode As TreeNode
        objSelectedNode = e.Node
        Dim ReturnValue As Int16

        If _hasReportName = True Then
            _hasReportName = False
            Exit Sub
        End If

        If (objSelectedNode.ImageKey <> "Report") Then
            ' Follows the same rule as the key handler, but uses the state the node already has,
            ' without flipping it.
            If (objSelectedNode.GetNodeCount(False) = 0) Then
                Call ReportHelpers.SetParentNode(objSelectedNode)
            Else
                ReturnValue = ReportHelpers.SetChildNodes(objSelectedNode, (objSelectedNode.Checked))
                If objSelectedNode.Parent IsNot Nothing Then
                    Call ReportHelpers.SetParentNode(objSelectedNode)
                End If
            End If
        Else
            'this is a report node
            PermissionsTreeView.Focus()
            PermissionsTreeView.SelectedNode = objSelectedNode
        End If

    End Sub

    Private Sub HandleUnusedEvent(sender As Object, e As EventArgs)
    End Sub

    Private Sub HandleIdleEvent(sender As Object, e As EventArgs)
    End Sub

End Class
End Namespace
