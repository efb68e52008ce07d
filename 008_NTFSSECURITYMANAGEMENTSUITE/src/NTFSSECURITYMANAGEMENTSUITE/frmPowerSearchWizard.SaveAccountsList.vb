' Builds three lists of permission names from whichever tree view the wizard's options select, and
' saves account lists and host lists into Power Search report tables in either an Access or a SQL
' Server back end. CollectSelectedPermissions picks the tree, then passes each root node to
' AddSelecetedPermisisonstoList and walks its descendants with SearchSubNodes; the first method
' sorts checked nodes into the lists by their Tag prefix. The save methods share one sequence:
' delete the task's old rows, open a connection and an empty recordset, add one record per input
' item, then close the recordset before the connection. Most methods log errors through WriteToLog
' instead of raising them.
Imports NTFSSecurityManagementSuiteCommon.ADConnectionManager
Imports NTFSSecurityManagementSuiteCommon
Imports NtfsSecurityReports.StartupModule
Imports NtfsSecurityReports.ReportHelpers
Imports System.ServiceProcess

Namespace NTFSSECURITYMANAGEMENTSUITE
Partial Public Class frmPowerSearchWizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills BasicPermissions, AdvancedPermissions and CommonPermissions from the checked nodes of
    ''' one tree. The lists are cleared first, so each call rebuilds them rather than appending. A
    ''' checked node reaches AddSelecetedPermisisonstoList twice, once from the loop here and once
    ''' at the top of SearchSubNodes, and the Contains checks there keep each name only once.
    ''' </summary>
    Public Sub CollectSelectedPermissions()
        Try
            BasicPermissions.Clear()
            AdvancedPermissions.Clear()
            CommonPermissions.Clear()

            ' ACEOption chooses the tree. For "DACL", the radio buttons choose between the folder
            ' tree and the permission tree. Any value other than the three tested leaves all three
            ' lists empty.
            If Me.ACEOption = "DACL" Then
                If (Me.AllFoldersRadioButton.Checked = True) Then
                    For Each objNode As TreeNode In Me.FolderTreeView.Nodes
                        If objNode.Checked = True Then
                            AddSelecetedPermisisonstoList(objNode)
                        End If
                        SearchSubNodes(objNode)
                    Next
                End If
                If (Me.SelectedFoldersRadioButton.Checked = True) Then
                    For Each objNode As TreeNode In Me.PermissionTreeView.Nodes
                        If objNode.Checked = True Then
                            AddSelecetedPermisisonstoList(objNode)
                        End If
                        SearchSubNodes(objNode)
                    Next
                End If
            ElseIf Me.ACEOption = "SACL" Then

                ' The "SACL" branch reads no radio button and always walks TrusteeTreeView.
                For Each objNode As TreeNode In Me.TrusteeTreeView.Nodes
                    If objNode.Checked = True Then
                        AddSelecetedPermisisonstoList(objNode)
                    End If
                    SearchSubNodes(objNode)
                Next
            ElseIf Me.ACEOption = "ACL" Then
                ' For "ACL", OwnRadioButton selects SecurityTreeView and ParentRadioButton selects
                ' AuditTreeView. The two tests are independent, so if both buttons were checked,
                ' both trees would be walked.
                If (Me.OwnRadioButton.Checked = True) Then
                    For Each objNode As TreeNode In Me.SecurityTreeView.Nodes
                        If objNode.Checked = True Then
                            AddSelecetedPermisisonstoList(objNode)
                        End If
                        SearchSubNodes(objNode)
                    Next
                End If

                If (Me.ParentRadioButton.Checked = True) Then
                    For Each objNode As TreeNode In Me.AuditTreeView.Nodes
                        If objNode.Checked = True Then
                            AddSelecetedPermisisonstoList(objNode)
                        End If
                        SearchSubNodes(objNode)
                    Next
                End If

            End If


        Catch ex As Exception
            ' Err.Number and Err.Description describe the caught exception. Lists filled before
            ' the failure keep their contents.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "CollectSelectedPermissions")
        End Try
    End Sub
    ''' <summary>
    ''' Sorts one node into a list by the first characters of its Tag, ignoring case. For example,
    ''' Tag "Root..." is skipped, "B..." goes to Basic, "a..." to Advanced, "f1..." to Common, and
    ''' any other prefix is ignored. A node with no Tag makes StartsWith throw; that error is caught
    ''' and logged, so the node is left out.
    ''' </summary>
    Public Sub AddSelecetedPermisisonstoList(ByVal CurrentNode As TreeNode)
        Dim strNodeType As String = String.Empty
        Dim strPermissionName As String = String.Empty
        Try
            strNodeType = CurrentNode.Tag
            ' The "Root" test must come before the single-letter tests, or root nodes would be
            ' classified by their first letter.
            If strNodeType.StartsWith("Root", StringComparison.InvariantCultureIgnoreCase) = True Then
                Exit Sub
            End If

            ' Lists are keyed by the node's display text, so two nodes with the same text and kind
            ' count as one entry.
            strPermissionName = CurrentNode.Text

            If strNodeType.StartsWith("b", StringComparison.InvariantCultureIgnoreCase) = True Then
                If BasicPermissions.Contains(strPermissionName) = False Then
                    BasicPermissions.Add(strPermissionName)
                End If
            ElseIf strNodeType.StartsWith("a", StringComparison.InvariantCultureIgnoreCase) = True Then
                If AdvancedPermissions.Contains(strPermissionName) = False Then
                    AdvancedPermissions.Add(strPermissionName)
                End If
            ElseIf strNodeType.StartsWith("F1", StringComparison.InvariantCultureIgnoreCase) = True Then
                If CommonPermissions.Contains(strPermissionName) = False Then
                    CommonPermissions.Add(strPermissionName)
                End If
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "AddSelecetedPermisisonstoList")
        End Try
    End Sub
    ''' <summary>
    ''' Depth-first recursion over every descendant. Unchecked nodes are still descended into, so a
    ''' checked child under an unchecked parent is found. A node with no children ends the
    ''' recursion.
    ''' </summary>
    Public Sub SearchSubNodes(ByRef PresentNode As TreeNode)
        Try
            If PresentNode.Checked = True Then
                AddSelecetedPermisisonstoList(PresentNode)
            End If
            If PresentNode.Nodes.Count > 0 Then
                For Each objChildNode As TreeNode In PresentNode.Nodes
                    If objChildNode.Checked = True Then
                        AddSelecetedPermisisonstoList(objChildNode)
                    End If
                    SearchSubNodes(objChildNode)
                Next
            End If
        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "SearchSubNodes")
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the saved account list for a task with the rows of the grid, choosing table names
    ''' and helper calls by back end. This method has no Try block, so errors from the database
    ''' helpers or the recordset reach the caller.
    ''' </summary>
    Public Sub SaveAccountsListForSearch(ByRef objListView As System.Windows.Forms.DataGridView, _
                                        ByVal strTaskName As String, ByVal strReportID As String, _
                                        ByVal strHostName As String, ByVal strDBName As String)
        Dim ret As Boolean = False
        Dim rows As Short
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        ret = False
        Dim blnIsRecordSetOpen As Boolean = False
        If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            ' The old rows for this task are removed first, so saving twice gives one copy, not
            ' two. Quotes wraps the task name for the criteria text.
            DeleteTableRows("tblAccountsList", strDBName, "[TaskName] = " & Quotes(strTaskName))
            objConnection = CreateObject("ADODB.Connection")
            ret = NtfsSecurityReports.ReportHelpers.OpenConnection(objConnection, strDBName)
        Else
            ' SQL Server table names are the prefix returned by GetSQLTablesName followed by
            ' "PowerSearchtblAccountsList", enclosed in brackets.
            NtfsSecurityReports.ReportHelpers.ZapSQLTable("[" + ADConnectionManager.GetSQLTablesName() + "PowerSearchtblAccountsList]", strDBName, "[TaskName] = " & Quotes(strTaskName))
            ret = NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(objConnection, strDBName)
        End If
        If (ret = True) Then
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                objRecordset = CreateObject("ADODB.Recordset")
                ' "where 1=2" matches no rows. It opens an empty recordset that still carries the
                ' table's columns, so it can be used only for AddNew. The optimistic lock type
                ' allows Update.
                blnIsRecordSetOpen = NtfsSecurityReports.ReportHelpers.OpenRecordSet(objRecordset, "Select * from [tblAccountsList] where 1=2", objConnection, NtfsSecurityReports.ReportHelpers.CursorTypes.adOpenForwardOnly, NtfsSecurityReports.ReportHelpers.LockTypes.adLockOptimistic)
            Else
                blnIsRecordSetOpen = mGlob.OpenRecordsetEx(objConnection, objRecordset, "Select * from [" + ADConnectionManager.GetSQLTablesName() + "PowerSearchtblAccountsList] where 1=2")
            End If
            If (blnIsRecordSetOpen = True) Then
                ' The row index is a Short, so a grid with more than 32,767 rows would overflow.
                For rows = 0 To objListView.Rows.Count - 1 Step 1
                    ' The grid's prompt row, with the text "Click here to add user or group
                    ' accounts", is not an account and is skipped.
                    If (objListView.Rows(rows).Cells(0).Value = "Click here to add user or group accounts") Then Continue For
                    objRecordset.AddNew()
                    ' TaskName is written only when it is not blank after trimming. Otherwise the
                    ' column keeps its default.
                    If ISEmpty(Trim(strTaskName)) = False Then
                        objRecordset("TaskName").Value = strTaskName
                    End If
                    ' When no host name is passed, the row's Tag supplies it. Because strHostName
                    ' itself is assigned, the first non-empty Tag is reused for every later row.
                    If (String.IsNullOrEmpty(strHostName)) Then
                        strHostName = objListView.Rows(rows).Tag
                    End If
                    ' A missing host is stored as an empty string, not as a null.
                    If IsNothing(strHostName) Then strHostName = ""
                    objRecordset("ServerName").Value = strHostName
                    objRecordset("Account Name").Value = objListView.Rows(rows).Cells(0).Value
                    objRecordset("ReportID").Value = strReportID
                    objRecordset.Update()
                Next
                ' Access recordsets close through CloseRecordset, and SQL Server recordsets
                ' through CloseRecordsetEx. The recordset is closed before its connection.
                If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                    NtfsSecurityReports.ReportHelpers.CloseRecordset(objRecordset, True)
                Else
                    NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(objRecordset)
                End If
            End If
            If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
                NtfsSecurityReports.ReportHelpers.CloseConnection(objConnection)
            Else
                NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(objConnection)
            End If
        End If
        If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            NtfsSecurityReports.ReportHelpers.CloseRecordset(objRecordset, True)
        Else
            NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(objRecordset)
        End If
        If (ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess) Then
            NtfsSecurityReports.ReportHelpers.CloseConnection(objConnection)
        Else
            NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(objConnection)
        End If
    End Sub
    ''' <summary>
    ''' Does the same account-list save as the SQL Server branch above, with error handling added.
    ''' On failure the error is logged and the recordset and connection are closed, and Finally
    ''' clears the recordset reference in every case.
    ''' </summary>
    Public Sub SaveAccountsListSQLSearch(ByRef objListView As System.Windows.Forms.DataGridView, _
                                        ByVal strTaskName As String, ByVal strReportID As String, _
                                        ByVal strHostName As String, ByVal strDBName As String)
        Dim rows As Short
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        Dim strServerName As String = String.Empty
        Try
            ' The task's existing rows are deleted before the connection below is opened.
            NtfsSecurityReports.ReportHelpers.ZapSQLTable("[" + ADConnectionManager.GetSQLTablesName() + "PowerSearchtblAccountsList]", strDBName, "[TaskName] = " & Quotes(strTaskName))
            If (NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(objConnection, strDBName)) Then
                If (mGlob.OpenRecordsetEx(objConnection, objRecordset, "Select * from [" + ADConnectionManager.GetSQLTablesName() + "PowerSearchtblAccountsList] where 1=2")) Then
                    For rows = 0 To objListView.Rows.Count - 1 Step 1
                        If (objListView.Rows(rows).Cells(0).Value = "Click here to add user or group accounts") Then Continue For
                        objRecordset.AddNew()
                        If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Trim(strTaskName)) = False Then
                            objRecordset("TaskName").Value = strTaskName
                        End If
                        ' As in the method above, once a row's Tag fills the host name, that value
                        ' stays for the remaining rows.
                        If (String.IsNullOrEmpty(strHostName)) Then
                            strHostName = objListView.Rows(rows).Tag
                        End If
                        If IsNothing(strHostName) Then strHostName = ""
                        objRecordset("ServerName").Value = strHostName
                        objRecordset("Account Name").Value = objListView.Rows(rows).Cells(0).Value
                        objRecordset("ReportID").Value = strReportID

                        objRecordset.Update()
                    Next
                    NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(objRecordset)
                End If
                NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(objConnection)
            End If

        Catch ex As Exception
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "SaveAccountsListSQLSearch")
            NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(objRecordset)
            NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(objConnection)
        Finally
            objRecordset = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Saves the account list for a scan profile in the SQL Server tables. The server name is taken
    ''' from each row's own Tag, not from a parameter. On Error Resume Next makes a failing
    ''' statement be skipped while execution continues, so a bad row can still reach Update with
    ''' some columns unset.
    ''' </summary>
    Public Sub SaveAccountsListForScanProfileSQLSearch(ByRef objListView As System.Windows.Forms.DataGridView, _
                                                       ByVal strTaskName As String, _
                                                       ByVal strReportID As String, _
                                                       ByVal strDBName As String)
        On Error Resume Next
        Dim rows As Short
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing

        NtfsSecurityReports.ReportHelpers.ZapSQLTable("[" + ADConnectionManager.GetSQLTablesName() + "PowerSearchtblAccountsList]", strDBName, "[TaskName] = " & Quotes(strTaskName))
        If (NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(objConnection, strDBName)) Then
            If (mGlob.OpenRecordsetEx(objConnection, objRecordset, "Select * from [" + ADConnectionManager.GetSQLTablesName() + "PowerSearchtblAccountsList] where 1=2")) Then
                Dim strServerName As String
                For rows = 0 To objListView.Rows.Count - 1 Step 1
                    If (objListView.Rows(rows).Cells(0).Value = "Click here to add user or group accounts") Then Continue For
                    objRecordset.AddNew()
                    If NTFSSecurityManagementSuiteCommon.mGlob.ISEmpty(Trim(strTaskName)) = False Then
                        objRecordset("TaskName").Value = strTaskName
                    End If
                    ' Reset on every row, so each record gets its own row's server name.
                    strServerName = String.Empty
                    strServerName = objListView.Rows(rows).Tag
                    If (Not String.IsNullOrEmpty(strServerName)) Then
                        ' A UNC-style prefix is stripped. For example, Tag "\\fs01" is stored as
                        ' "fs01", and a Tag without the prefix is stored unchanged.
                        If (strServerName.StartsWith("\\")) Then
                            strServerName = strServerName.Remove(0, 2)
                        End If
                    End If
                    If IsNothing(strServerName) Then strServerName = ""
                    objRecordset("ServerName").Value = strServerName
                    objRecordset("Account Name").Value = objListView.Rows(rows).Cells(0).Value
                    objRecordset("ReportID").Value = strReportID

                    objRecordset.Update()
                Next
                NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(objRecordset)
            End If
            NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(objConnection)
        End If
        objRecordset = Nothing
    End Sub
    ''' <summary>
    ''' Writes one host row per entry in objNodes for a task and object type into the Power Search
    ''' database. Access opens the database named by DbName and SQL Server the one named by
    ''' SingleSQLDbName. With any other back end, blnRetVal stays False and nothing is written.
    ''' </summary>
    Private Sub AddHostsForPermissionsReportsInDBInteractiveScanProfile(ByRef strObjectName As String, ByRef objNodes As List(Of String), _
                                                                        ByVal strTaskName As String, ByVal intHostOption As Integer, ByVal strProfileName As String)

        Dim blnRetVal As Boolean = False
        Dim objConnection As Object = Nothing
        Dim objRecordset As Object = Nothing
        blnRetVal = False
        Dim blnIsRecordSetOpen As Boolean = False
        Try

            If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                objConnection = CreateObject("ADODB.Connection")
                blnRetVal = NtfsSecurityReports.ReportHelpers.OpenConnection(objConnection, GObj_DataHandler.DbName("Power Search"))
            ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                blnRetVal = NtfsSecurityReports.ReportHelpers.OpenDBConnectionEx(objConnection, GObj_DataHandler.SingleSQLDbName("Power Search"))
            End If
            If blnRetVal = True Then

                ' The report name saved with each host is the task name.
                Dim strReportName As String = strTaskName
                Dim strTemp As String
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    ' Only rows matching both the task and the object type are deleted, so rows
                    ' for other object types under the same task remain. adExecuteNoRecords tells
                    ' ADO that the command returns no rows.
                    objConnection.Execute("Delete from [tblHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName) & " and [Enum Object Type] = " & Quotes(strObjectName), , adExecuteNoRecords)
                    objRecordset = CreateObject("ADODB.Recordset")
                    blnIsRecordSetOpen = NtfsSecurityReports.ReportHelpers.OpenRecordSet(objRecordset, "Select * from tblHostsListForObjectEnum where 1=2", objConnection, NtfsSecurityReports.ReportHelpers.CursorTypes.adOpenForwardOnly, NtfsSecurityReports.ReportHelpers.LockTypes.adLockOptimistic)
                ElseIf ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.SQLServer Then
                    objConnection.Execute("Delete from [" & ADConnectionManager.GetSQLTablesName() & "PowerSearchtblHostsListForObjectEnum] where [TaskName] = " & Quotes(strTaskName) & " and [Enum Object Type] = " & Quotes(strObjectName), , adExecuteNoRecords)
                    ' The same empty-schema recordset technique as for the account list, using the
                    ' prefixed SQL Server table name.
                    blnIsRecordSetOpen = mGlob.OpenRecordsetEx(objConnection, objRecordset, "Select * from [" & ADConnectionManager.GetSQLTablesName() & "PowerSearchtblHostsListForObjectEnum] where 1=2")
                End If
                If blnIsRecordSetOpen = True Then
                    For Each strTemp In objNodes
                        Dim strFilePath As String = Nothing
                        ' Each list entry is stored as the Host Name exactly as given.
                        Dim strHostName As String = strTemp
                        strFilePath = Mid(strHostName, InStr(strHostName, "\") + 1)
                        objRecordset.AddNew()
                        objRecordset("TaskName") = strTaskName
                        objRecordset("Host Name") = strHostName
                        objRecordset("Report Name") = strReportName
                        objRecordset("Enum Object Type") = strObjectName
                        ' HostOption and ProfileName are the same for every row written in one
                        ' call.
                        objRecordset("HostOption") = intHostOption
                        objRecordset("ProfileName") = strProfileName
                        objRecordset.Update()
                    Next
                    If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                        NtfsSecurityReports.ReportHelpers.CloseRecordset(objRecordset, True)
                    Else
                        NtfsSecurityReports.ReportHelpers.CloseRecordsetEx(objRecordset)
                    End If
                End If
                ' The connection is closed only when it was opened, after the recordset has been
                ' closed.
                If ADConnectionManager.BackEndDatabase = mGlob.backendDatabase.MSAccess Then
                    NtfsSecurityReports.ReportHelpers.CloseConnection(objConnection)
                Else
                    NtfsSecurityReports.ReportHelpers.CloseDBConnectionEx(objConnection)
                End If
            End If
        Catch ex As Exception
            ' Rows added before a failure may already be saved. The recordset and connection are
            ' not closed on this path.
            WriteToLog(Err.Number, Err.Description, "NTFSSecurityManagementSuite-Main-frmPowerSearchWizard", "AddHostsForPermissionsReportsInDBInteractiveScanProfile")
        End Try
    End Sub
End Class
End Namespace
